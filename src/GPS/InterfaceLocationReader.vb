' Defines an angle format choice and the members a GPS reader exposes: open a serial port at a
' baud rate, parse received text into position and fix quality, then close.
Namespace GPS
Public Enum AngleFormat
    Defaulting
    Nmea
End Enum


Public Interface InterfaceLocationReader

    Property GPSText() As String
    Property Lat() As Double
    Property Lng() As Double
    Property Status() As String
    Property Sats() As Integer
    Property HDOP() As Integer
    ReadOnly Property isOpen() As Boolean

    Sub Open(ByRef baud As Integer, ByRef port As String, ByRef mensagens As ArrayList)
    Sub Close()
    Sub Init()
    Sub GPSParser()
End Interface
End Namespace
