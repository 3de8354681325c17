''' <summary>
''' dwState flags of SHFullScreen (aygshell.dll).
''' </summary>
Public Enum EN_LAYOUT_FLAGS
    ' SHFS_HIDETASKBAR: hides the taskbar over the window that makes the call.
    LAYOUT_FULLSCREEN = &H2
End Enum
