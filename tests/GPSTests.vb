''' <summary>
''' GPS: configuration, the receiver read through the stand-in's pseudo-terminal, position on the
''' map, arrival at a point, off.
''' </summary>
Public Class GPSTests
    ''' <summary>
    ''' Starts the receiver stand-in (stubs/gpsfake) on the positions given; porta is its port.
    ''' </summary>
    Private Function Receptor(ByRef porta As String, ParamArray posicoes() As String) As Process
        ' The positions go to a temporary file, one per line, which gpsfake replays. Its
        ' pseudo-terminal is that file name plus .tty.
        Dim rota = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(rota, posicoes)
        porta = rota & ".tty"
        Dim stubs = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs")
        Dim p = Process.Start(IO.Path.Combine(stubs, "gpsfake"), porta & " " & rota)
        ' The loop waits until the pseudo-terminal exists, since opening the port before then
        ' would fail.
        While Not IO.File.Exists(porta)
            Threading.Thread.Sleep(50)
        End While
        Return p
    End Function

    ''' <summary>
    ''' Runs the two timers' ticks, as the program's timers do, until condicao holds (10 s at most).
    ''' </summary>
    Private Sub Esperar(ByVal f As mGuia.mGuia, ByVal condicao As Func(Of Boolean))
        ' 100 rounds of 100 ms give the 10 s limit. If condicao never holds, the loop just ends
        ' and the next assert reports it.
        For i As Integer = 1 To 100
            Threading.Thread.Sleep(100)
            ' Both ticks are called directly from the test thread in a fixed order each round, so
            ' the program's own timers are not needed.
            Chamar(f, "tmHotspots_Tick", Nothing, Nothing)
            Chamar(f, "tmMapa_Tick", Nothing, Nothing)
            If condicao() Then
                Exit Sub
            End If
        Next
    End Sub

    <Fact>
    Sub ConfigOnShowsThePositionOpensAPointOnArrivalAndOff()
        Dim f = Abrir("English", "Old Town")
        ' Without config.xml, turning the GPS on must only show the not-configured message.
        IO.File.Delete("config.xml")
        Dim visto = Responder()
        f.MenuItem7.PerformClick()
        Assert.Equal(New String() {"The GPS is not configured: choose Menu, GPS, Config.", "GPS"}, visto.ToArray())

        Dim porta As String = Nothing
        ' The first position is at the Square, the second lies on tile mapa0_1, and the third is
        ' outside the map.
        Dim simulador = Receptor(porta, "38.7175 -9.1450", "38.7172 -9.1380", "38.7300 -9.1200")
        ' The handler is registered before MenuItem9 opens the dialog modally; the timer fills in
        ' the dialog and saves it inside that loop.
        Quando("FormConfigurar", Sub(o)
                                     Dim c As mGuia.FormConfigurar = o
                                     c.cbPorta.Text = porta
                                     c.cbBaud.Text = "4800"
                                     c.mnuGuardar.PerformClick()
                                 End Sub)
        f.MenuItem9.PerformClick()
        ' A new FormConfigurar reads config.xml back, which proves the port was saved. The ten
        ' integers only supply the texts read at indexes 4, 7, 8 and 9.
        Assert.Equal(porta, New mGuia.FormConfigurar(f, "", New ArrayList From {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}).cbPorta.Text)

        Dim chegadas As New List(Of String)
        ' An arrival opens a Content titled with the point's name. The handler records it and
        ' closes it so the tick loop can go on.
        Quando("Content", Sub(c)
                              chegadas.Add(c.Text)
                              c.Close()
                          End Sub)
        f.MenuItem7.PerformClick()
        ' The text "4800" from config.xml becomes the integer field baud.
        Assert.Equal(4800, Campo(f, "baud"))
        Dim gpsinfo = Function() CStr(Campo(f, "gpsinfo"))
        Dim conteudo = Function() CType(Campo(f, "conteudo_mapa"), ArrayList)
        Esperar(f, Function() chegadas.Count > 0)
        Assert.Equal(New String() {"Square"}, chegadas.ToArray())
        Esperar(f, Function() IO.Path.GetFileName(Campo(f, "link")) = "mapa0_1.jpg")
        ' StartsWith is used because the text goes on past the position. Lat 38.7172 and Lng
        ' -9.138 print with five decimals in invariant culture.
        Assert.StartsWith("GPS A  Sats 8  HDOP 1  38.71720 -9.13800", gpsinfo())
        ' The current position takes the first five entries: id 0, its name, pixel (48, 167) on
        ' the tile, and flag A.
        Assert.Equal(New Object() {0, "Ponto Actual", 48, 167, "A"}, conteudo().GetRange(0, 5).ToArray())
        Esperar(f, Function() gpsinfo() = "Position outside the map")
        Assert.Equal("Position outside the map", gpsinfo())
        ' Passing the Square again does not open it a second time.
        Esperar(f, Function() IO.Path.GetFileName(Campo(f, "link")) = "mapa0_0.jpg")
        Assert.Single(chegadas)

        f.MenuItem8.PerformClick()
        Assert.Equal("GPS off", gpsinfo())
        ' After the GPS is turned off, no entry carries the current-position flag A.
        Assert.DoesNotContain("A", conteudo().ToArray())
        Assert.False(CType(Campo(f, "gps"), mGuia.GPS.InterfaceLocationReader).isOpen)
        simulador.Kill()
        ' config.xml is removed so the other tests start unconfigured.
        IO.File.Delete("config.xml")
        f.Dispose()
    End Sub

    <Fact>
    Sub GPSReaderParsesHemispheresAndNoFix()
        Dim porta As String = Nothing
        ' Positions in the south-east and north-west check both signs, and "no fix" checks the
        ' return to 0 with status V.
        Dim simulador = Receptor(porta, "-33.8688 151.2093", "40.7128 -74.0060", "no fix")
        Dim gps As New mGuia.GPS.GPSReader()
        ' mensagens is Nothing; Open reads it only when the port fails to open.
        gps.Open(4800, porta, Nothing)
        gps.Init()
        Dim lidos As New List(Of String)
        ' The loop samples 50 times over about 5 s and keeps each distinct reading, since sentence
        ' timing varies.
        For i As Integer = 1 To 50
            Threading.Thread.Sleep(100)
            gps.GPSParser()
            ' Four decimals in invariant culture print 151.2093 with a dot under any culture.
            Dim lido = String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.0000} {1:0.0000} {2} {3}", gps.Lat, gps.Lng, gps.Status, gps.Sats)
            If Not lidos.Contains(lido) Then
                lidos.Add(lido)
            End If
        Next
        gps.Close()
        simulador.Kill()
        Assert.Contains("-33.8688 151.2093 A 8", lidos)
        Assert.Contains("40.7128 -74.0060 A 8", lidos)
        Assert.Contains("0.0000 0.0000 V 0", lidos)
    End Sub

    <Fact>
    Sub APortThatCannotBeOpenedIsReportedAndStaysClosed()
        Dim gps As New mGuia.GPS.GPSReader()
        Dim visto = Responder()
        ' Index 12 holds the message text; the box shows it followed by a space and the port.
        gps.Open(4800, "/nenhuma/porta", New ArrayList From {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, "Cannot open the port"})
        gps.Init()
        ' Init and GPSParser are called with the port closed, and the test then checks that isOpen
        ' stays False.
        gps.GPSParser()
        Assert.False(gps.isOpen)
        Assert.Equal("Cannot open the port /nenhuma/porta", visto(0))
    End Sub
End Class
