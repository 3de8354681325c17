''' <summary>
''' The route map: zoom, taps on points and on the edge zones, and how Mapa draws a tile.
''' </summary>
Public Class MapaTests
    ''' <summary>
    ''' Reads the form's link field through Campo and keeps only the file name, so the assertions
    ''' compare tile names such as mapa0_0.jpg whatever folder they sit in.
    ''' </summary>
    Private Function Tile(ByVal f As mGuia.mGuia) As String
        Return IO.Path.GetFileName(Campo(f, "link"))
    End Function

    <Fact>
    Sub ZoomShowsTheFirstTileWithItsPointsAndBack()
        Dim f = Abrir("English", "Old Town")
        ' The general map is kept so the test can check that a tap leaves this same image in
        ' place, and that leaving zoom puts back one with matching pixels.
        Dim geral As Image = f.PictureBox1.Image
        ' No tile yet: a tap on the general map does nothing.
        Tocar(f, 120, 149)
        Assert.Same(geral, f.PictureBox1.Image)
        ' The first click enters zoom and flips the menu text, so the text shows the current
        ' state.
        f.MenuItem4.PerformClick()
        Assert.Equal("- Zoom", f.MenuItem4.Text)
        Assert.Equal("mapa0_0.jpg", Tile(f))
        ' The Square, at 38.7175 -9.145, is drawn not yet visited in the middle of tile 0_0.
        Assert.Equal(New Object() {1, "Square", 120, 149, "N"}, CType(Campo(f, "conteudo_mapa"), ArrayList).ToArray())
        Assert.Equal(Color.Red.ToArgb(), CType(f.PictureBox1.Image, Bitmap).GetPixel(120, 149).ToArgb())
        f.MenuItem4.PerformClick()
        Assert.Equal("+ Zoom", f.MenuItem4.Text)
        ' Leaving zoom redraws the general map as a new image, so the check is on a pixel rather
        ' than the reference.
        Assert.NotSame(geral, f.PictureBox1.Image)
        Assert.Equal(CType(geral, Bitmap).GetPixel(60, 74), CType(f.PictureBox1.Image, Bitmap).GetPixel(60, 74))
        f.MenuItem4.PerformClick()
        Assert.Equal("- Zoom", f.MenuItem4.Text)
        f.Dispose()
    End Sub

    <Fact>
    Sub TappingAPointOpensItsPagesAndMarksItVisited()
        Dim f = Abrir("English", "Old Town")
        f.MenuItem4.PerformClick()
        Dim nome As String = Nothing
        ' The handler records the Content window's title and closes it, so the tap returns to the
        ' map.
        Quando("Content", Sub(c)
                              nome = c.Text
                              c.Close()
                          End Sub)
        Tocar(f, 125, 145)
        Assert.Equal("Square", nome)
        Assert.Equal("Y", CType(Campo(f, "info"), ArrayList)(0).visitado)
        ' The tap at 125,145 lands a few pixels from the flag at 120,149 and still counts, and the
        ' flag is redrawn green.
        Assert.Equal(Color.Green.ToArgb(), CType(f.PictureBox1.Image, Bitmap).GetPixel(120, 149).ToArgb())
        f.Dispose()
    End Sub

    <Fact>
    Sub EdgeZonesLeadToTheNeighbourTilesAndStopAtTheBorder()
        Dim f = Abrir("English", "Old Town")
        f.MenuItem4.PerformClick()
        Dim vistos As New List(Of String)
        ' Tiles are named row_column in a two by two grid: left and up at 0_0 stay put, right
        ' gives 0_1 and then stops, down gives 1_1 and then stops, left gives 1_0, and up returns
        ' to 0_0.
        For Each zona As Point In New Point() {New Point(10, 140), New Point(120, 5), New Point(230, 150), _
            New Point(230, 150), New Point(120, 285), New Point(120, 285), New Point(10, 140), New Point(120, 5)}
            Tocar(f, zona.X, zona.Y)
            vistos.Add(Tile(f))
        Next
        Assert.Equal(New String() {"mapa0_0.jpg", "mapa0_0.jpg", "mapa0_1.jpg", "mapa0_1.jpg", _
            "mapa1_1.jpg", "mapa1_1.jpg", "mapa1_0.jpg", "mapa0_0.jpg"}, vistos.ToArray())
        f.Dispose()
    End Sub

    <Fact>
    Sub MapaDrawsEachFlagWhereConteudoMapaPutsItAndTheStatusText()
        ' The tile path below is relative, so it is resolved against the test output folder.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim m As New mGuia.Mapa(New ArrayList)
        Dim tile = IO.Path.Combine("ELDATRA", "centre", "mapa1_0.jpg")
        ' The list is flat, five items per flag (number, name, x, y, state): A is drawn blue, Y
        ' green and N red.
        m.ApresentarMapa(tile, New ArrayList From {0, "Ponto Actual", 40, 60, "A", 1, "P1", 100, 200, "Y", 2, "P2", 180, 90, "N"}, "")
        Assert.Equal(Color.Blue.ToArgb(), m.Imagem.GetPixel(40, 60).ToArgb())
        Assert.Equal(Color.Green.ToArgb(), m.Imagem.GetPixel(100, 200).ToArgb())
        Assert.Equal(Color.Red.ToArgb(), m.Imagem.GetPixel(180, 90).ToArgb())
        ' The four edge zones are marked.
        For Each zona As Point In New Point() {New Point(230, 147), New Point(8, 147), New Point(120, 8), New Point(120, 287)}
            Assert.Equal(Color.Black.ToArgb(), m.Imagem.GetPixel(zona.X, zona.Y).ToArgb())
        Next
        ' This pixel is sampled before any status text is drawn, so the second call shows that the
        ' text turns it white.
        Dim sem_texto As Color = m.Imagem.GetPixel(1, 270)
        m.ApresentarMapa(tile, New ArrayList, "GPS off")
        Assert.Equal(Color.White.ToArgb(), m.Imagem.GetPixel(1, 270).ToArgb())
        Assert.NotEqual(Color.White.ToArgb(), sem_texto.ToArgb())
    End Sub
End Class
