''' <summary>
''' Locates the ELDATRA folder, that holds the routes, in the application folder.
''' </summary>
Public Class LocalizarPercursos
    Private pasta_aplicacao As String
    ''' <summary>
    ''' The ELDATRA folder ending with the separator, or "" while it is not found.
    ''' </summary>
    Public Directoria As String = ""

    Sub New(ByVal AppPath As String)
        pasta_aplicacao = AppPath
    End Sub

    Public Sub ObterPasta()
        Dim pasta As String = pasta_aplicacao & "ELDATRA"
        If IO.Directory.Exists(pasta) Then
            Directoria = pasta & IO.Path.DirectorySeparatorChar
        End If
    End Sub
End Class
