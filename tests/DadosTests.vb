''' <summary>
''' The data the jobs rest on, read by position: the route index, info.xml and the messages.
''' </summary>
Public Class DadosTests
    <Fact>
    Sub RouteIndexIsFoundAndReadByPosition()
        ' With the temp folder as current directory and AppPath "", there is no ELDATRA folder, so
        ' Directoria stays "".
        Environment.CurrentDirectory = IO.Path.GetTempPath()
        Dim sem As New mGuia.LocalizarPercursos("")
        sem.ObterPasta()
        Assert.Equal("", sem.Directoria)
        ' No index: the start shows its message and ends.
        Assert.False(New mGuia.Percursos(sem.Directoria).Ler())

        ' The output folder holds ELDATRA, so the relative path "ELDATRA" plus the separator is
        ' found.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim pasta As New mGuia.LocalizarPercursos("")
        pasta.ObterPasta()
        Assert.Equal("ELDATRA" & IO.Path.DirectorySeparatorChar, pasta.Directoria)
        Dim percursos As New mGuia.Percursos(pasta.Directoria)
        Assert.True(percursos.Ler())
        ' The language and the name must both match. Directoria also stores the route's map, which
        ' LinkMapa returns on the next line.
        Assert.Equal("centro" & IO.Path.DirectorySeparatorChar, percursos.Directoria("Português", "Centro Histórico"))
        Assert.Equal("mapa_geral.png", percursos.LinkMapa())
        ' A name taken from another language gives "" rather than a folder.
        Assert.Equal("", percursos.Directoria("Português", "Old Town"))
        ' A language absent from the index yields only the placeholder.
        Assert.Equal(New Object() {"Escolha/Select"}, percursos.Percurso("Deutsch").ToArray())
    End Sub

    <Fact>
    Sub InfoXmlGivesPagesFromTheSixthChildWhateverTheCulture()
        ' A folder of its own under temp lets info.xml be written without touching the test data.
        Dim pasta = IO.Path.Combine(IO.Path.GetTempPath(), "mGuiaInfo") & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(pasta)
        ' Children are read by position whatever their tags are. The first point has five children
        ' and no pages, and the second has two p pages after its fifth child.
        IO.File.WriteAllText(pasta & "info.xml", "<pontos>" & _
            "<ponto><i>0</i><n>Intro</n><a>38.5</a><b>-9.25</b><r>0</r></ponto>" & _
            "<ponto><i>1</i><n>P</n><a>38.7175</a><b>-9.145</b><r>500</r>" & _
            "<p><i>1</i><m>a.png</m><s>a.wav</s><t>Um</t></p><p><i>2</i><m>b.png</m><s>b.wav</s><t>Dois</t></p></ponto></pontos>")
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' pt-PT uses a comma as its decimal separator, so a culture-sensitive parse would misread
        ' "38.7175". The asserts check that the values still come out as 38.7175 and -9.145.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-PT")
        Dim leitor As New mGuia.xmlRead
        Dim info = leitor.LerXML(pasta, New ArrayList)
        ' The culture is restored at once so the asserts and later tests run in the original
        ' culture.
        Threading.Thread.CurrentThread.CurrentCulture = cultura
        ' A folder without info.xml leaves the points as they are, also on a second call.
        Assert.Same(info, leitor.LerXML(pasta & "nenhum" & IO.Path.DirectorySeparatorChar, info))
        Assert.Equal(2, info.Count)

        Dim intro As mGuia.Dados.Ponto = info(0)
        Dim ponto As mGuia.Dados.Ponto = info(1)
        Assert.Empty(intro.paginas)
        Assert.Equal(-9.25, intro.posy)
        ' visitado starts as "N", and raio is an Int16, hence CShort(500) for the equality.
        Assert.Equal(New Object() {1, "P", 38.7175, -9.145, CShort(500), "N"}, New Object() {ponto.id, ponto.nome, ponto.posx, ponto.posy, ponto.raio, ponto.visitado})
        Dim pagina As mGuia.Dados.Pagina = ponto.paginas(1)
        Assert.Equal(New String() {"2", "b.png", "b.wav", "Dois"}, New String() {pagina.id, pagina.imagem, pagina.som, pagina.texto})
    End Sub

    <Fact>
    Sub EachLanguageHoldsEveryMessageAtItsIndex()
        Dim f = Abrir()
        For Each lingua As String In New String() {"Português", "English"}
            f.cbIdioma.SelectedItem = lingua
            Dim mensagens As ArrayList = Campo(f, "mensagens")
            ' Each language holds 17 messages. Every index except 14 must be non-empty.
            Assert.Equal(17, mensagens.Count)
            For Each usada As Integer In New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 15, 16}
                Assert.NotEqual("", mensagens(usada))
            Next
        Next
        f.Dispose()
    End Sub
End Class
