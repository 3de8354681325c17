''' <summary>
''' Loads point records from info.xml in the given folder and appends them to the caller's list,
''' which is also returned. Each child of the root element becomes a Dados.Ponto built from its
''' first five children (id, name, two coordinates, radius). Each child after those becomes a
''' Dados.Pagina with id, image, sound and text. If the file cannot be opened, the list comes back
''' unchanged.
''' </summary>
Public Class xmlRead
    Dim Hotspots As New ArrayList
    Dim fs As IO.FileStream
    Dim xd As Xml.XmlDocument
    ''' <summary>
    ''' Uses the en-US format with a '.' decimal separator, so coordinates parse the same way
    ''' whatever the machine's culture.
    ''' </summary>
    Private nfi As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat

    Sub New()
        nfi.NumberDecimalSeparator = "."
    End Sub
    Public Function LerXML(ByRef directoria As String, ByRef info As ArrayList) As ArrayList
        Dim path As New System.Text.StringBuilder
        ' The file name is appended directly, so the folder path must already end with a
        ' separator.
        path.Append(directoria).Append("info.xml")

        Try
            fs = New IO.FileStream(path.ToString, IO.FileMode.Open)
        Catch ex As Exception
            fs = Nothing
        End Try

        If Not fs Is Nothing Then
            xd = New Xml.XmlDocument
            Try
                xd.Load(fs)
            Finally
                fs.Close()
            End Try
            Dim xnode As Xml.XmlNode
            Dim elem As Xml.XmlElement = xd.DocumentElement
            Dim tam2 As Integer = elem.FirstChild.ChildNodes.Count
            Dim n1 As Integer
            Dim n2 As Integer = 0
            For Each xnode In elem.ChildNodes
                Dim p As Dados.Ponto = Nothing
                p.id = elem.ChildNodes(n2).ChildNodes(0).InnerText
                p.nome = elem.ChildNodes(n2).ChildNodes(1).InnerText
                p.posx = Convert.ToDouble(elem.ChildNodes(n2).ChildNodes(2).InnerText, nfi)
                p.posy = Convert.ToDouble(elem.ChildNodes(n2).ChildNodes(3).InnerText, nfi)
                p.raio = Convert.ToInt16(elem.ChildNodes(n2).ChildNodes(4).InnerText)
                p.paginas = New ArrayList
                tam2 = elem.ChildNodes(n2).ChildNodes.Count

                ' Pages start at child index 5, so a point with exactly five children gets an
                ' empty page list.
                For n1 = 5 To tam2 - 1
                    Dim pg As Dados.Pagina = Nothing
                    pg.id = elem.ChildNodes(n2).ChildNodes(n1).ChildNodes(0).InnerText
                    pg.imagem = elem.ChildNodes(n2).ChildNodes(n1).ChildNodes(1).InnerText
                    pg.som = elem.ChildNodes(n2).ChildNodes(n1).ChildNodes(2).InnerText
                    pg.texto = elem.ChildNodes(n2).ChildNodes(n1).ChildNodes(3).InnerText
                    p.paginas.Add(pg)
                Next
                p.visitado = "N"
                info.Add(p)
                n2 += 1
            Next

            xd = Nothing
        End If
        Return info

    End Function
End Class
