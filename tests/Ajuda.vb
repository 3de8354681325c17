Imports System.Reflection

''' <summary>
''' Runs the program in the test's output folder, where the build puts xml\mensagens.xml and
''' ELDATRA, reaches its private members as its own handlers do, and answers its dialogs.
''' </summary>
Module Ajuda
    Private Const Membros As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Function Campo(ByVal obj As Object, ByVal nome As String) As Object
        Return obj.GetType().GetField(nome, Membros).GetValue(obj)
    End Function

    Function Chamar(ByVal obj As Object, ByVal nome As String, ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(nome, Membros).Invoke(obj, args)
    End Function

    ''' <summary>
    ''' Starts mGuia; with a language it chooses it, and with a route it goes forward, closing
    ''' the introduction.
    ''' </summary>
    Function Abrir(Optional ByVal lingua As String = Nothing, Optional ByVal percurso As String = Nothing) As mGuia.mGuia
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim f As New mGuia.mGuia
        f.Show()
        If lingua IsNot Nothing Then
            f.cbIdioma.SelectedItem = lingua
        End If
        If percurso IsNot Nothing Then
            f.cbPercurso.SelectedItem = percurso
            Quando("Content", Sub(c) c.Close())
            Chamar(f, "MenuItem1_Click", Nothing, Nothing)
        End If
        Return f
    End Function

    ''' <summary>
    ''' Runs acao once on the first open form of the class named tipo, from a timer that ticks
    ''' inside the modal loop of ShowDialog or MsgBox.
    ''' </summary>
    Sub Quando(ByVal tipo As String, ByVal acao As Action(Of Object))
        Dim relogio As New Timer With {.Interval = 200}
        AddHandler relogio.Tick, Sub()
                                     For Each f As Form In Application.OpenForms
                                         If f.GetType().Name = tipo Then
                                             relogio.Stop()
                                             acao(f)
                                             Exit For
                                         End If
                                     Next
                                 End Sub
        relogio.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box with its button botao (0 is OK or Yes, 1 is No); its text
    ''' and title are added to the list.
    ''' </summary>
    Function Responder(Optional ByVal botao As Integer = 0) As List(Of String)
        Dim visto As New List(Of String)
        Quando("MessageBoxForm", Sub(m)
                                     visto.Add(Campo(m, "msgbox_text"))
                                     visto.Add(m.Text)
                                     CType(Campo(m, "buttons"), Button())(botao).PerformClick()
                                 End Sub)
        Return visto
    End Function

    ''' <summary>
    ''' A tap on PictureBox1 at (x, y) of the picture: the pointer is put there first, because
    ''' PictureBox1_Click reads Control.MousePosition.
    ''' </summary>
    Sub Tocar(ByVal f As mGuia.mGuia, ByVal x As Integer, ByVal y As Integer)
        Cursor.Position = f.PictureBox1.PointToScreen(New Point(x, y))
        Application.DoEvents()
        Chamar(f, "PictureBox1_Click", Nothing, Nothing)
    End Sub
End Module
