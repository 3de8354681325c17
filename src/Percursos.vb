''' <summary>
''' The routes of the ELDATRA folder, listed in its index percursos.xml. Each child of the root
''' is a route whose children are read by position: 0 language, 1 name, 2 folder, 3 general map.
''' </summary>
Public Class Percursos
    Private pasta As String
    Private rotas As New ArrayList
    Private link_mapa As String

    Sub New(ByVal directoria As String)
        pasta = directoria
    End Sub

    ''' <summary>
    ''' Reads the index; False when it cannot be read or lists no route.
    ''' </summary>
    Public Function Ler() As Boolean
        Try
            Dim fs As New IO.FileStream(pasta & "percursos.xml", IO.FileMode.Open)
            Dim xd As New Xml.XmlDocument
            xd.Load(fs)
            fs.Close()
            For Each xnode As Xml.XmlNode In xd.DocumentElement.ChildNodes
                rotas.Add(New String() {xnode.ChildNodes(0).InnerText, xnode.ChildNodes(1).InnerText, _
                    xnode.ChildNodes(2).InnerText, xnode.ChildNodes(3).InnerText})
            Next
        Catch ex As Exception
            Return False
        End Try
        Return rotas.Count > 0
    End Function

    ''' <summary>
    ''' The languages of the routes, after the placeholder "Escolha/Select".
    ''' </summary>
    Public Function Lingua() As ArrayList
        Dim linguas As New ArrayList
        linguas.Add("Escolha/Select")
        For Each rota As String() In rotas
            If Not linguas.Contains(rota(0)) Then
                linguas.Add(rota(0))
            End If
        Next
        Return linguas
    End Function

    ''' <summary>
    ''' The names of the routes in idioma, after the placeholder "Escolha/Select".
    ''' </summary>
    Public Function Percurso(ByVal idioma As String) As ArrayList
        Dim nomes As New ArrayList
        nomes.Add("Escolha/Select")
        For Each rota As String() In rotas
            If rota(0) = idioma Then
                nomes.Add(rota(1))
            End If
        Next
        Return nomes
    End Function

    ''' <summary>
    ''' The folder of the route, ending with the separator. It also keeps the route's general
    ''' map for LinkMapa.
    ''' </summary>
    Public Function Directoria(ByVal idioma As String, ByVal percurso As String) As String
        For Each rota As String() In rotas
            If rota(0) = idioma And rota(1) = percurso Then
                link_mapa = rota(3)
                Return rota(2) & IO.Path.DirectorySeparatorChar
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The general map file of the route last given to Directoria.
    ''' </summary>
    Public Function LinkMapa() As String
        Return link_mapa
    End Function
End Class
