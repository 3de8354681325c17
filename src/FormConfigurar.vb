''' <summary>
''' Chooses the GPS receiver's serial port and baud rate and saves them to config.xml in the
''' application folder: the port first, the baud rate second, as mGuia.GPS_Config reads them.
''' </summary>
Public Class FormConfigurar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This is the full path of config.xml. AppPath is concatenated as given, so it must end with
    ''' the separator, or be "" for the current folder as the tests pass it.
    ''' </summary>
    Private ficheiro As String

    Friend WithEvents lblPorta As New System.Windows.Forms.Label
    Friend WithEvents lblBaud As New System.Windows.Forms.Label
    Friend WithEvents cbPorta As New System.Windows.Forms.ComboBox
    Friend WithEvents cbBaud As New System.Windows.Forms.ComboBox
    Friend WithEvents mnu_configurar As New System.Windows.Forms.MainMenu
    Friend WithEvents mnuGuardar As New System.Windows.Forms.MenuItem
    Friend WithEvents mnuVoltar As New System.Windows.Forms.MenuItem

    ''' <summary>
    ''' mensagens gives the texts: 7 port, 8 baud rate, 9 save, 4 back.
    ''' </summary>
    Public Sub New(ByVal owner As Form, ByVal AppPath As String, ByVal mensagens As ArrayList)
        ficheiro = AppPath & "config.xml"

        Me.lblPorta.Bounds = New Rectangle(54, 100, 126, 14)
        Me.lblPorta.Text = mensagens.Item(7)
        Me.cbPorta.Bounds = New Rectangle(56, 116, 120, 20)
        ' These are the serial ports present when the form is built. A port set through Text that
        ' is not in the list still shows, and it is saved as text.
        Me.cbPorta.Items.AddRange(System.IO.Ports.SerialPort.GetPortNames())
        Me.lblBaud.Bounds = New Rectangle(54, 150, 126, 14)
        Me.lblBaud.Text = mensagens.Item(8)
        Me.cbBaud.Bounds = New Rectangle(56, 166, 120, 20)
        Me.cbBaud.Items.AddRange(New Object() {"4800", "9600", "19200", "38400", "57600", "115200"})
        ' 4800 is preselected, so a first save with no stored values still writes a baud rate.
        Me.cbBaud.SelectedIndex = 0
        Me.mnuGuardar.Text = mensagens.Item(9)
        Me.mnuVoltar.Text = mensagens.Item(4)
        Me.mnu_configurar.MenuItems.Add(Me.mnuGuardar)
        Me.mnu_configurar.MenuItems.Add(Me.mnuVoltar)

        ' The saved values are shown first.
        If IO.File.Exists(ficheiro) Then
            Dim doc As New Xml.XmlDocument()
            doc.Load(ficheiro)
            ' The values are read by position, not by element name: child 0 is the port and child
            ' 1 the baud rate, the order that mnuGuardar writes. Setting Text rather than
            ' SelectedIndex keeps a saved port that is no longer listed.
            Me.cbPorta.Text = doc.DocumentElement.ChildNodes(0).InnerText
            Me.cbBaud.Text = doc.DocumentElement.ChildNodes(1).InnerText
        End If

        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = Color.White
        Me.ClientSize = New System.Drawing.Size(240, 298)
        Me.Controls.Add(Me.lblPorta)
        Me.Controls.Add(Me.cbPorta)
        Me.Controls.Add(Me.lblBaud)
        Me.Controls.Add(Me.cbBaud)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Menu = Me.mnu_configurar
        Me.Text = "GPS"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
    End Sub

    Private Sub mnuGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGuardar.Click
        Dim doc As New Xml.XmlDocument()
        ' A new document is built on each save, so the file always holds exactly these two
        ' elements in this order, whatever it held before.
        doc.LoadXml("<config><porta/><baud/></config>")
        doc.DocumentElement.ChildNodes(0).InnerText = cbPorta.Text
        doc.DocumentElement.ChildNodes(1).InnerText = cbBaud.Text
        ' Save overwrites the file. If Save throws, Close is skipped and the form stays open.
        doc.Save(ficheiro)
        Me.Close()
    End Sub

    Private Sub mnuVoltar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVoltar.Click
        ' Back leaves config.xml as it was.
        Me.Close()
    End Sub
End Class
