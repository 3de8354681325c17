<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The first screen: start, language, forward with a route and the introduction, exit.
''' </summary>
Public Class InicioTests
    <Fact>
    Sub StartListsTheLanguagesOfEldatra()
        ' Abrir without a language leaves the route list at its placeholder.
        Dim f = Abrir()
        ' The placeholder comes first, then each language once, in the order of the index.
        Assert.Equal(New Object() {"Escolha/Select", "Português", "English"}, CType(f.cbIdioma.DataSource, ArrayList).ToArray())
        Assert.Equal("Escolha/Select", f.cbPercurso.SelectedValue)
        f.Dispose()
    End Sub

    <Fact>
    Sub ChoosingALanguageListsItsRoutesAndTranslatesTheMenu()
        Dim f = Abrir("English")
        Assert.Equal(New Object() {"Escolha/Select", "Old Town"}, CType(f.cbPercurso.DataSource, ArrayList).ToArray())
        ' The menu texts come from the messages of the chosen language.
        Assert.Equal("Forward", f.MenuItem1.Text)
        Assert.Equal("Exit", f.MenuItem5.Text)
        ' A second choice replaces the messages instead of appending to them.
        f.cbIdioma.SelectedItem = "Português"
        Assert.Equal("Avançar", f.MenuItem1.Text)
        Assert.Equal(New Object() {"Escolha/Select", "Centro Histórico"}, CType(f.cbPercurso.DataSource, ArrayList).ToArray())
        f.Dispose()
    End Sub

    <Fact>
    Sub ForwardWithoutARouteShowsMessage15()
        Dim f = Abrir("English")
        Dim visto = Responder()
        ' The route is still the placeholder, so Forward shows the message and keeps the first
        ' menu.
        Chamar(f, "MenuItem1_Click", Nothing, Nothing)
        Assert.Equal(New String() {"Choose a course.", "Course"}, visto.ToArray())
        Assert.Same(f.mnu_inicial, f.Menu)
        f.Dispose()
    End Sub

    <Fact>
    Sub ForwardShowsTheIntroductionPageByPageThenTheGeneralMap()
        Dim f = Abrir("English")
        f.cbPercurso.SelectedItem = "Old Town"
        Dim textos As New List(Of String)
        ' The handler is registered before MenuItem1_Click, because the introduction is shown
        ' modally. It pages forward, then back, then leaves.
        Quando("Content", Sub(o)
                              Dim c As mGuia.Content = o
                              textos.Add(c.lblNome.Text)
                              textos.Add(c.txtTexto.Text)
                              c.mnuSeguinte.PerformClick()
                              textos.Add(c.txtTexto.Text)
                              ' Old Town's introduction has two pages, so Next is disabled on the
                              ' second.
                              textos.Add(c.mnuSeguinte.Enabled.ToString)
                              c.mnuAnterior.PerformClick()
                              textos.Add(c.txtTexto.Text)
                              c.mnuVoltar.PerformClick()
                          End Sub)
        Chamar(f, "MenuItem1_Click", Nothing, Nothing)
        Dim primeira = "Welcome to the Old Town course: two stops, the Square and the Viewpoint."
        Assert.Equal(New String() {"Old Town", primeira, "Use + Zoom to see the map in detail and tap a point to get to know it.", "False", primeira}, textos.ToArray())
        ' After the introduction, the main menu replaces the first one and the general map fills
        ' the 240x298 picture.
        Assert.Same(f.mnu_principal, f.Menu)
        Assert.Equal(New Size(240, 298), f.PictureBox1.Image.Size)
        ' The introduction is left out of the points.
        Assert.Equal(2, CType(Campo(f, "info"), ArrayList).Count)
        f.Dispose()
    End Sub

    <Fact>
    Sub AnIntroductionWithoutPagesShowsItsNameOnly()
        ' With no pages and an empty folder, the constructor only reads mensagens items 2 to 4.
        Dim c As New mGuia.Content(Nothing, "", New ArrayList, "", "Intro", New ArrayList From {0, 1, "Previous", "Next", "Back"})
        c.Show()
        Assert.Equal("Intro", c.lblNome.Text)
        ' Load skipped MostrarPagina, so no image was loaded.
        Assert.Null(c.pbImagem.Image)
        Assert.False(c.mnuSeguinte.Enabled)
        c.Dispose()
    End Sub

    <Fact>
    Sub ExitOnTheFirstScreenClosesWithoutAsking()
        Dim f = Abrir()
        ' Before a route is chosen, Exit closes without the confirmation box.
        f.MenuItem5.PerformClick()
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Sub ExitAsksOnceThenShowsTheCreditsAndCloses()
        Dim f = Abrir("English", "Old Town")
        ' Button 1 answers No, so the form stays open.
        Dim visto = Responder(1)
        f.Close()
        Assert.Equal(New String() {"Do you want to leave the guide?", "Exit"}, visto.ToArray())
        Assert.False(f.IsDisposed)

        visto = Responder()
        ' MenuItem3 asks again and is answered Yes; the two strings recorded are that box's text
        ' and title.
        f.MenuItem3.PerformClick()
        Assert.Equal(2, visto.Count)
        ' The menu is removed and a 5 s timer is set before the exit.
        Assert.Null(f.Menu)
        Assert.Equal(5000, f.timerSaida.Interval)
        ' What the timer's Application.Exit does, without ending the test run: the form closes
        ' without a second question.
        f.timerSaida.Stop()
        f.Close()
        Assert.True(f.IsDisposed)
    End Sub
End Class
