''' <summary>
''' The records of a route: its points of interest with their pages (info.xml) and its map
''' tiles (mapa_gps.xml).
''' </summary>
Public Class Dados

    ''' <summary>
    ''' A point of interest. posx is the latitude and posy the longitude; raio is the arrival
    ''' half-width in millionths of a degree; visitado is "Y" once seen, else "N".
    ''' </summary>
    Public Structure Ponto
        Public id As Int32
        Public nome As String
        Public posx As Double
        Public posy As Double
        Public raio As Int16
        Public paginas As ArrayList
        Public visitado As String
    End Structure

    ''' <summary>
    ''' A page of a point: image, sound and text, the files named relative to the route folder.
    ''' </summary>
    Public Structure Pagina
        Public id As String
        Public imagem As String
        Public som As String
        Public texto As String
    End Structure

    ''' <summary>
    ''' A map tile: latOrigem/lngOrigem its north-west corner, latDestino/lngDestino its
    ''' south-east corner, dif_Lat/dif_Long its span in degrees and dif_px/dif_py in pixels.
    ''' </summary>
    Public Structure Mapas
        Public id As Int32
        Public link_mapa As String
        Public latOrigem As Double
        Public lngOrigem As Double
        Public latDestino As Double
        Public lngDestino As Double
        Public dif_Lat As Double
        Public dif_Long As Double
        Public dif_px As Double
        Public dif_py As Double
    End Structure

End Class
