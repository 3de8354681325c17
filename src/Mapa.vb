''' <summary>
''' Draws a map tile: the points of conteudo_mapa, the GPS status text and the arrows on the four
''' edge zones that PictureBox1_Click reads to move to the neighbour tiles.
''' </summary>
Public Class Mapa
    Private _imagem As Bitmap

    ''' <summary>
    ''' mensagens holds the texts of the chosen language; the map itself draws only the texts it
    ''' is given.
    ''' </summary>
    Sub New(ByVal mensagens As ArrayList)
    End Sub

    ''' <summary>
    ''' The tile last drawn by ApresentarMapa.
    ''' </summary>
    Public ReadOnly Property Imagem() As Bitmap
        Get
            Return _imagem
        End Get
    End Property

    ''' <summary>
    ''' Draws on the tile at link each point of conteudo_mapa (five entries a point: id, name, x,
    ''' y, flag), in blue for the current position ("A"), green when visited ("Y") and red when
    ''' not yet ("N"), with gpsinfo on a white strip above the bottom arrow.
    ''' </summary>
    Public Sub ApresentarMapa(ByVal link As String, ByVal conteudo_mapa As ArrayList, ByVal gpsinfo As String)
        Dim tile As New Bitmap(link)
        ' The tile drawn before is freed: on the GPS timer this runs every tick.
        If _imagem IsNot Nothing Then
            _imagem.Dispose()
        End If
        _imagem = New Bitmap(tile)
        tile.Dispose()
        Dim g As Graphics = Graphics.FromImage(_imagem)
        Dim letra As New Font("Tahoma", 7.0!, FontStyle.Bold)

        For i As Int32 = 0 To conteudo_mapa.Count - 5 Step 5
            Dim cor As New SolidBrush(Color.Red)
            If conteudo_mapa(i + 4) = "A" Then
                cor.Color = Color.Blue
            ElseIf conteudo_mapa(i + 4) = "Y" Then
                cor.Color = Color.Green
            End If
            g.FillEllipse(cor, conteudo_mapa(i + 2) - 5, conteudo_mapa(i + 3) - 5, 10, 10)
            g.DrawString(conteudo_mapa(i + 1), letra, cor, conteudo_mapa(i + 2) + 6, conteudo_mapa(i + 3) - 6)
        Next

        ' Right, left, up and down zones.
        Dim seta As New SolidBrush(Color.Black)
        g.FillPolygon(seta, New Point() {New Point(226, 137), New Point(239, 147), New Point(226, 157)})
        g.FillPolygon(seta, New Point() {New Point(14, 137), New Point(1, 147), New Point(14, 157)})
        g.FillPolygon(seta, New Point() {New Point(110, 14), New Point(120, 1), New Point(130, 14)})
        g.FillPolygon(seta, New Point() {New Point(110, 280), New Point(120, 293), New Point(130, 280)})

        If gpsinfo <> "" Then
            g.FillRectangle(New SolidBrush(Color.White), 0, 264, 240, 14)
            g.DrawString(gpsinfo, letra, seta, 2, 265)
        End If
        g.Dispose()
    End Sub
End Class
