Namespace GPS
''' <summary>
''' Reads an NMEA 0183 receiver on a serial port. GGA and RMC sentences give Lat and Lng in
''' decimal degrees (south and west negative, 0 without a fix), Status ("A" fix, "V" none), Sats
''' and HDOP; GPSText is the status line shown on the map.
''' </summary>
Public Class GPSReader
    Implements InterfaceLocationReader

    Private porta As IO.Ports.SerialPort
    ' Text received after the last whole sentence.
    Private recebido As String = ""

    Public Property GPSText() As String = "" Implements InterfaceLocationReader.GPSText
    Public Property Lat() As Double Implements InterfaceLocationReader.Lat
    Public Property Lng() As Double Implements InterfaceLocationReader.Lng
    Public Property Status() As String = "V" Implements InterfaceLocationReader.Status
    Public Property Sats() As Integer Implements InterfaceLocationReader.Sats
    Public Property HDOP() As Integer Implements InterfaceLocationReader.HDOP

    Public ReadOnly Property isOpen() As Boolean Implements InterfaceLocationReader.isOpen
        Get
            Return porta IsNot Nothing AndAlso porta.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Opens the port; one that cannot be opened leaves isOpen False, after message 12.
    ''' </summary>
    Public Sub Open(ByRef baud As Integer, ByRef port As String, ByRef mensagens As ArrayList) Implements InterfaceLocationReader.Open
        Try
            porta = New IO.Ports.SerialPort(port, baud)
            porta.Open()
        Catch ex As Exception
            porta = Nothing
            MsgBox(mensagens.Item(12) & " " & port, MsgBoxStyle.Critical, "GPS")
        End Try
    End Sub

    ''' <summary>
    ''' Starts without a position, dropping what the port received before.
    ''' </summary>
    Public Sub Init() Implements InterfaceLocationReader.Init
        recebido = ""
        Lat = 0
        Lng = 0
        Status = "V"
        If isOpen Then
            porta.DiscardInBuffer()
        End If
    End Sub

    Public Sub GPSParser() Implements InterfaceLocationReader.GPSParser
        If Not isOpen Then
            Exit Sub
        End If
        ' ReadExisting waits for data when none has arrived, so it is only called when some has.
        If porta.BytesToRead > 0 Then
            recebido &= porta.ReadExisting()
        End If
        Dim fim As Int32 = recebido.LastIndexOf(vbLf)
        If fim < 0 Then
            Exit Sub
        End If
        Dim frases() As String = recebido.Substring(0, fim).Split(vbLf)
        recebido = recebido.Substring(fim + 1)

        For Each frase As String In frases
            ' The fields before the checksum: $GPGGA,time,lat,N,lng,W,quality,sats,hdop,...
            ' and $GPRMC,time,status,lat,N,lng,W,...
            Dim campos() As String = frase.Trim().Split("*"c)(0).Split(","c)
            If campos(0).EndsWith("GGA") And campos.Length > 8 Then
                Sats = Val(campos(7))
                HDOP = Val(campos(8))
                Posicao(campos(2), campos(3), campos(4), campos(5), Val(campos(6)) > 0)
            ElseIf campos(0).EndsWith("RMC") And campos.Length > 6 Then
                Status = campos(2)
                Posicao(campos(3), campos(4), campos(5), campos(6), Status = "A")
            End If
        Next
        GPSText = "GPS " & Status & "  Sats " & Sats & "  HDOP " & HDOP & "  " & _
            Lat.ToString("0.00000", Globalization.CultureInfo.InvariantCulture) & " " & _
            Lng.ToString("0.00000", Globalization.CultureInfo.InvariantCulture)
    End Sub

    Private Sub Posicao(ByVal latitude As String, ByVal ns As String, ByVal longitude As String, ByVal ew As String, ByVal fix As Boolean)
        Lat = 0
        Lng = 0
        If fix Then
            Lat = Graus(latitude, ns = "S")
            Lng = Graus(longitude, ew = "W")
        End If
    End Sub

    ''' <summary>
    ''' NMEA's ddmm.mmmm (dddmm.mmmm for longitude) in decimal degrees.
    ''' </summary>
    Private Function Graus(ByVal valor As String, ByVal negativo As Boolean) As Double
        Dim v As Double = Val(valor)
        Dim g As Double = Math.Floor(v / 100) + (v Mod 100) / 60
        If negativo Then
            g = -g
        End If
        Return g
    End Function

    Public Sub Close() Implements InterfaceLocationReader.Close
        porta.Close()
        porta = Nothing
    End Sub
End Class
End Namespace
