' Runs a full-screen tour-guide form on a Windows CE device. At load it finds the courses folder
' and fills the language list. Choosing a language loads the localized message list and the course
' list. The Forward menu then loads the chosen course's general map, its points of interest into
' info and its tile table into mapas. determinar_pontos_mapa turns info and the current tile into
' the flat conteudo_mapa records, which desenhar_mapa hands to Mapa for drawing and
' PictureBox1_Click hit-tests. In GPS mode tmHotspots stores fixes in lat and lng and opens a
' point's content when the position enters its box, while tmMapa moves to the tile holding the
' fix; a confirmed exit goes through sair_aplicacao and timerSaida.
Imports System.ComponentModel

Imports System.Globalization

Imports System.Reflection
Imports System.Xml
Imports System.IO
Imports System.Text

Public Class mGuia

    Private m_Updating As Boolean
    Private backgroundImage As Image
    Private imagem1 As Image
    Private imgBotao As Image
    Private nivel_zoom As Int32 = 2 ' nivel de zoom no mapa 0 - Normal ; 1 - Zoom 1; 2 - Zoom 2
    Private Hotspots As New ArrayList()
    Public hora_antiga As Date
    Public myXML As xmlRead
    Public ocor_parado As Int32 = 0
    Private nome_pagina As String
    Private pagina_anterior As String
    Private conteudo_activo As Boolean = False
    Private pagina_actual As String
    Private numero_de_filhos As Int32
    Private numero_de_pais As Int32

    ''' <summary>
    ''' Language code chosen in cbIdioma; mensagem() matches it against element names in
    ''' mensagens.xml and it is passed to the course look-ups.
    ''' </summary>
    Private idioma As String
    ''' <summary>
    ''' Folder of the chosen course, used as a prefix; the tile, XML and content paths of the course
    ''' are built by appending to it.
    ''' </summary>
    Private directoria As String
    ''' <summary>
    ''' Root folder of all courses, as found by LocalizarPercursos at load.
    ''' </summary>
    Public Shared direct_percursos As String
    Public myMapa As Mapa
    Public myPercursos As Percursos
    ''' <summary>
    ''' Localized texts in the order they appear in mensagens.xml; callers read them by position (0,
    ''' 1, 5, 6, 10, 11, 13, 15, 16), so that order in the file must be kept.
    ''' </summary>
    Private mensagens As New ArrayList()
    Private nome_mapa As String
    ''' <summary>
    ''' One Dados.Mapas record per tile from mapa_gps.xml, in file order; mapas(0) is the tile shown
    ''' when no position has chosen one.
    ''' </summary>
    Private mapas As New ArrayList()
    Private Shared directoria_aplicacao As String
    Private percurso As String
    '** Pontos de Interesse **'
    Private info As New ArrayList()
    ''' <summary>
    ''' Bitmap of the general map or of the last tile loaded; it is disposed before each
    ''' replacement.
    ''' </summary>
    Private mapa As Bitmap = Nothing
    Private nfi As NumberFormatInfo   'Informação do formato da linguagem
    Private formConteudo As Form
    Private _bPlaySounds As Boolean   'Sound PlayBack flag

    ''' <summary>
    ''' Tile currently shown; an id of 0, the value of a new record, is taken by redesenha_mapa as
    ''' no tile chosen yet.
    ''' </summary>
    Private dados_mapa As New Dados.Mapas
    ''' <summary>
    ''' Cleared while a Content dialog is open or GPS is switched off, so tmMapa_Tick does not move
    ''' or redraw the map meanwhile.
    ''' </summary>
    Private actualiza_mapa As Boolean = True
    ''' <summary>
    ''' Flat list of five-item records: id, name, x, y, visited flag. PictureBox1_Click relies on
    ''' this stride.
    ''' </summary>
    Private conteudo_mapa As New ArrayList()

    Friend Declare Function PlaySound Lib "Coredll" Alias _
    "PlaySoundW" (ByVal lpszName As String, ByVal hModule As Int32, _
    ByVal dwFlags As Int32) As Int32

    Friend Const SND_ASYNC As Int32 = &H1
    Friend Const SND_FILENAME As Int32 = &H20000

    ''' <summary>
    ''' With flags 0 no asynchronous flag is set, so the caller waits until the sound has finished.
    ''' </summary>
    Private Sub PlaySound(ByRef sName As String)
        PlaySound(sName, 0, 0)
    End Sub
    ''' <summary>
    ''' Full path of the tile on screen; Nothing until a tile is first shown, which
    ''' PictureBox1_Click checks before taking the name apart.
    ''' </summary>
    Private link As String
    ''' <summary>
    ''' False until MenuItem4 first shows a tile; after that the same menu toggles between tile and
    ''' general map.
    ''' </summary>
    Private viuMapa As Boolean = False
    Private link_mapa_geral As String
    Private id_mapa As Int32
    ''' <summary>
    ''' Created at load but opened only from MenuItem7 with the settings in config.xml.
    ''' </summary>
    Private gps As Global.mGuia.GPS.InterfaceLocationReader
    Private baud As Int32
    Private port As String
    Private t As System.Threading.Thread
    ''' <summary>
    ''' Status text passed to Mapa with every draw; it comes from the GPS reader or from messages 5
    ''' and 6.
    ''' </summary>
    Private gpsinfo As String = ""

    ''' <summary>
    ''' Nothing until sair_aplicacao creates it; mGuia_Closing uses that to skip the confirmation
    ''' once the exit has begun.
    ''' </summary>
    Friend WithEvents timerSaida As System.Windows.Forms.Timer
    Public Declare Unicode Function volume_saida Lib "coredll.dll" Alias "waveOutSetVolume" (ByVal hMod As IntPtr, ByVal lVolume As Integer) As Integer
    <System.Runtime.InteropServices.DllImport("aygshell.dll")> _
    Public Shared Function SHFullScreen(ByVal hwndRequester As IntPtr, ByVal dwState As Integer) As Integer
        ' The parameters passed to the function dictate that
        ' we want it to hide the taskbar on the window that 
        ' spawned the call. 
    End Function
    ''' <summary>
    ''' Shows the wait cursor while the form is built and loads the embedded background picture that
    ''' OnPaint stretches over the form.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Cursor.Show()

        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        backgroundImage = New Bitmap([Assembly].GetExecutingAssembly().GetManifestResourceStream("mGuia.fundo2.gif"))
        Me.BackColor = Color.FromArgb(255, 255, 255)
    End Sub

    ''' <summary>
    ''' Paints backgroundImage scaled to the whole client area, so replacing that field and calling
    ''' Refresh, as sair_aplicacao does, changes the whole screen.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

      ' Use the pre-existingPaintEventArgs to get the Graphics...
        Dim g As Graphics = e.Graphics

      ' Draw the template background to the screen.
        g.DrawImage(backgroundImage, Me.ClientRectangle, New Rectangle(0, 0, backgroundImage.Width, backgroundImage.Height), GraphicsUnit.Pixel)

    End Sub

    Public Shared Sub configurar()

    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The Main Entry point to the Application.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Shared Sub Main()

        ' Any exception that escapes the form's message loop is shown in a critical box, and the
        ' program then ends.
        Try
            System.Windows.Forms.Application.Run(New mGuia)
        Catch ex As System.Exception
            MsgBox(" " & ex.Message, MsgBoxStyle.Critical, "ERRO")
        End Try

        System.Windows.Forms.Cursor.Hide()

    End Sub

    ''' <summary>
    ''' Cuts CodeBase just after its last backslash, so a CodeBase of \Program Files\Guide\app.exe
    ''' yields \Program Files\Guide\; application files are found by appending their names to this.
    ''' </summary>
    Public Shared ReadOnly Property AppPath() As String
        Get
            Dim s As String = _
                System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
            s = s.Substring(0, s.LastIndexOf("\") + 1)
            Return s
        End Get
    End Property
    ''' <summary>
    ''' Sets the number format, finds the courses folder, goes full screen and fills the language
    ''' list; the GPS reader is only created here, not opened.
    ''' </summary>
    Private Sub GPSEnguia_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
  Handles MyBase.Load
        'gamb France locale setting
        nfi = New CultureInfo("en-US", False).NumberFormat
        ' Coordinates in the XML files are parsed with nfi, so "." is their decimal separator
        ' whatever the device culture.
        nfi.NumberDecimalSeparator = "."

        directoria_aplicacao = AppPath
        'buscar directoria da aplicaçao

        Dim importa As LocalizarPercursos = New LocalizarPercursos(AppPath)
        importa.ObterPasta()
        direct_percursos = importa.Directoria

        volume_saida(System.IntPtr.Zero, 39321)
        janela()

        PlaySound("notify.wav")

        ''pr si - ler percursos
        Percursos()
        ''pr si - fim

        Me.cbIdioma.Focus()
        gps = New Global.mGuia.GPS.GPSReader()

    End Sub

#Region "Metodos grupo de cabeçalho..."
    Private Sub janela()

        SHFullScreen(Me.Handle, EN_LAYOUT_FLAGS.LAYOUT_FULLSCREEN)
        Me.Refresh()

    End Sub

    '** Ler Percurso
    Private Sub Percursos()
        ' When no course can be read the program is told to exit; otherwise the language combo is
        ' bound to the languages found.
        myPercursos = New Percursos(direct_percursos)

        If myPercursos.Ler Then

            Me.cbIdioma.DataSource = myPercursos.Lingua

        Else
            MsgBox("The application will be finished, because isn't possible to read any course. Verify if the courses exists in the ""ELDATRA"" folder.", MsgBoxStyle.Critical, "Erro")
            System.Windows.Forms.Application.Exit()

        End If
    End Sub

    ''' <summary>
    ''' The placeholder "Escolha/Select" leaves only itself in the course list. A real language
    ''' reloads mensagens before the menu texts are read from it by position.
    ''' </summary>
    Private Sub cbIdioma_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cbIdioma.SelectedValueChanged
        Dim cb_Percurso As New ArrayList()
        If CStr(Me.cbIdioma.SelectedValue) <> "Escolha/Select" Then
            idioma = CStr(Me.cbIdioma.SelectedValue)

            cb_Percurso = myPercursos.Percurso(idioma)

            ' mensagem() only appends, so the list is emptied first or the texts of two languages
            ' would mix and shift every index.
            mensagens.Clear()
            mensagem()
            MenuItem1.Text = mensagens.Item(13)
            MenuItem5.Text = mensagens.Item(1)
            MenuItem3.Text = mensagens.Item(1)
            Me.Refresh()
        Else
            cb_Percurso.Add("Escolha/Select")
        End If

        Me.cbPercurso.DataSource = cb_Percurso
    End Sub

    ''' <summary>
    ''' Finds the root child whose element name equals idioma and appends the inner text of each of
    ''' its children in document order; if no element matches, the list stays empty.
    ''' </summary>
    Private Sub mensagem()
        Dim msg As XmlNode
        Dim directoria As New StringBuilder()
        Dim stream As FileStream = Nothing
        directoria.Append(directoria_aplicacao).Append("xml\mensagens.xml")
        Try
            stream = New FileStream(directoria.ToString(), FileMode.Open)

        Catch ex As System.Exception
        End Try
        Dim doc As New XmlDocument()
        ' With no resolver, external resources named in the file are not fetched while loading.
        doc.XmlResolver = Nothing
        doc.Load(stream)
        Dim root As XmlElement = doc.DocumentElement
        Dim children As XmlNode
        For cont As Int32 = 0 To root.ChildNodes.Count - 1
            children = root.ChildNodes(cont)
            If idioma = children.LocalName Then
                For d As Int32 = 0 To children.ChildNodes.Count - 1
                    msg = children.ChildNodes(d)
                    mensagens.Add(msg.InnerText)
                Next
                Exit For
            End If
        Next
        stream.Close()
        directoria = Nothing
        doc = Nothing
    End Sub

    ''' <summary>
    ''' Forward: needs both a language and a course. It removes the selection controls, loads the
    ''' general map, shows the first point's content and reads the tile table, and only then
    ''' installs the main menu.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MenuItem1.Click

        If CStr(cbIdioma.SelectedValue) = "Escolha/Select" Then
            Exit Sub
        Else

            If CStr(cbPercurso.SelectedValue) <> "Escolha/Select" Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                System.Windows.Forms.Cursor.Show()
                Me.Refresh()

                percurso = CStr(Me.cbPercurso.SelectedValue)

                Me.Controls.Remove(Me.cbPercurso)
                Me.Controls.Remove(Me.cbIdioma)

                Me.Controls.Remove(Me.lblPercurso)
                Me.Controls.Remove(Me.lblIdioma)
                Me.Controls.Remove(Me.Label1)

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                System.Windows.Forms.Cursor.Show()
                Me.Refresh()

                ' directoria must be set here, before Carregar_Percurso and carregar_mapas, which
                ' read files under it.
                directoria = direct_percursos & myPercursos.Directoria(idioma, percurso)
                Dim directoria_mapa As String = directoria & myPercursos.LinkMapa()
                link_mapa_geral = directoria_mapa
                If mapa IsNot Nothing Then
                    mapa.Dispose()
                End If
                mapa = New Bitmap(directoria_mapa)

                ' myPercursos is released after its last use, LinkMapa, so nothing after this line
                ' may read it.
                myPercursos = Nothing

                ' Carregar_Percurso puts mapa into PictureBox1, so it runs before mapa is set to
                ' Nothing below; the picture box still holds the bitmap.
                Carregar_Percurso()
                carregar_mapas()

                Me.Menu = Me.mnu_principal
                Me.Focus()
                mapa = Nothing

            Else
                MsgBox(mensagens.Item(15), MsgBoxStyle.Critical, mensagens.Item(16))
            End If

        End If

        System.Windows.Forms.Cursor.Hide()

    End Sub

    ''' <summary>
    ''' Fills info with the points of interest of the course folder.
    ''' </summary>
    Private Sub lerXMLHotspots()
        myXML = New xmlRead
        info = myXML.LerXML(directoria, info)
        myXML = Nothing
    End Sub
    ''' <summary>
    ''' Colocar as variaveis nome_pagina e pagina_anterior a blanck e a blanck
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Inicial()
        ' Equal values mean Verifica_Hotspot sees no change of page and opens nothing until a
        ' hotspot is actually entered.
        pagina_anterior = "NULL"
        nome_pagina = "NULL"
    End Sub

    ''' <summary>
    ''' Shows the first point of interest modally before the map appears, then drops it from info,
    ''' so later map and hotspot code only see the rest. info(0) is read, so the course must define
    ''' at least one point.
    ''' </summary>
    Private Sub Carregar_Percurso()

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Cursor.Show()
        myMapa = New Mapa(mensagens)

        lerXMLHotspots()
        Inicial()

        'Primeiro Ponto
        Dim ponto As Dados.Ponto = CType(info(0), Dados.Ponto)
        Dim nome_ponto As String = ponto.nome
        formConteudo = New Content(Me, AppPath, ponto.paginas, directoria, nome_ponto, mensagens)

        formConteudo.ShowDialog()
        If Not formConteudo Is Nothing Then
            formConteudo.Dispose()
        End If

        Me.PictureBox1.Image = mapa
        Me.PictureBox1.Visible = True

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        System.Windows.Forms.Cursor.Show()
        System.Windows.Forms.Cursor.Hide()

        'PR apos Leitura do Primeiro Ponto  remover o mesmo
        info.RemoveAt(0)
    End Sub

    ''' <summary>
    ''' Each root child must hold ten elements in this order: id, map file, latOrigem, lngOrigem,
    ''' latDestino, lngDestino, dif_Lat, dif_Long, dif_px, dif_py. If the file cannot be opened,
    ''' mapas stays empty.
    ''' </summary>
    Private Sub carregar_mapas()
        Dim gpsdoc As String = directoria & "mapa_gps.xml"
        Dim stream As FileStream = Nothing
        Dim root As XmlElement
        Dim doc As XmlDocument
        Try
            stream = New FileStream(gpsdoc, FileMode.Open)
        Catch ex As System.Exception
        End Try
        Dim novo_mapa As Dados.Mapas
        Dim cont As Int32
        If Not stream Is Nothing Then
            doc = New XmlDocument()
            doc.XmlResolver = Nothing
            doc.Load(stream)
            root = doc.DocumentElement
            cont = 0
            ' cont advances with the For Each, so each row is read by its index.
            For Each node As XmlNode In root.ChildNodes
                novo_mapa.id = CInt(root.ChildNodes(cont).ChildNodes(0).InnerText)
                novo_mapa.link_mapa = root.ChildNodes(cont).ChildNodes(1).InnerText
                novo_mapa.latOrigem = Convert.ToDouble(root.ChildNodes(cont).ChildNodes(2).InnerText, nfi)
                novo_mapa.lngOrigem = Convert.ToDouble(root.ChildNodes(cont).ChildNodes(3).InnerText, nfi)
                novo_mapa.latDestino = Convert.ToDouble(root.ChildNodes(cont).ChildNodes(4).InnerText, nfi)
                novo_mapa.lngDestino = Convert.ToDouble(root.ChildNodes(cont).ChildNodes(5).InnerText, nfi)
                novo_mapa.dif_Lat = Convert.ToDouble(root.ChildNodes(cont).ChildNodes(6).InnerText, nfi)
                novo_mapa.dif_Long = Convert.ToDouble(root.ChildNodes(cont).ChildNodes(7).InnerText, nfi)
                novo_mapa.dif_px = Convert.ToDouble(root.ChildNodes(cont).ChildNodes(8).InnerText, nfi)
                novo_mapa.dif_py = Convert.ToDouble(root.ChildNodes(cont).ChildNodes(9).InnerText, nfi)
                mapas.Add(novo_mapa)
                cont += 1
            Next
            stream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Asks the exit question with messages 10 and 11 and starts the credits on Yes.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MenuItem3.Click
        '** guia
        Dim mensagem As String = CStr(mensagens.Item(10))
        Dim tit As String = CStr(mensagens.Item(11))
        Dim resposta As MsgBoxResult = _
        MsgBox(mensagem, MsgBoxStyle.YesNo, tit)
        If resposta = _
            MsgBoxResult.Yes Then
            sair_aplicacao()
        End If
    End Sub

#End Region

    Private Sub mGuia_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' An empty message list means no language was chosen yet. Closing then goes on without the
        ' confirmation, which needs messages 10 and 11; so it does once the credits are shown.
        If mensagens.Count <> 0 And timerSaida Is Nothing Then
            '** guia
            Dim mensagem As String = CStr(mensagens.Item(10))
            Dim tit As String = CStr(mensagens.Item(11))
            Dim resposta As MsgBoxResult = _
            MsgBox(mensagem, MsgBoxStyle.YesNo, tit)
            If resposta = _
                MsgBoxResult.Yes Then
                sair_aplicacao()
            End If
            ' The form stays for the credits, or because the answer was No.
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Stops GPS and the map timer, swaps the background for the credits picture and hides map and
    ''' menu. It then plays the closing sound and starts the five-second timer that ends the
    ''' program.
    ''' </summary>
    Private Sub sair_aplicacao()
        If Not gps Is Nothing Then
            If gps.isOpen Then
                gps.Close()
                tmMapa.Enabled = False
            End If
        End If

        backgroundImage = New Bitmap([Assembly].GetExecutingAssembly().GetManifestResourceStream("mGuia.creditos.gif"))
        Me.PictureBox1.Visible = False
        Me.Menu = Nothing
        Me.Refresh()
        PlaySound("Loudest.wav")

        timerSaida = New System.Windows.Forms.Timer
        timerSaida.Interval = 5000
        timerSaida.Enabled = True
    End Sub

    Private Sub timerSaida_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerSaida.Tick
        Try
            ' Exit is called here and again in Finally, so the program is told to end even if the
            ' first call throws.
            Application.Exit()
        Catch ex As Exception
        Finally
            Application.Exit()

        End Try

    End Sub

    ''' <summary>
    ''' Closing the form raises mGuia_Closing, so the exit confirmation applies here too.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The first press loads and draws the first tile. Later presses toggle between the general map
    ''' and the current tile, and the menu text records which one is showing.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        If Not viuMapa Then ''' Se ainda nao viu mapa
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            System.Windows.Forms.Cursor.Show()

            MenuItem4.Text = "- Zoom"

            Dim ponto As Dados.Ponto = CType(info(0), Dados.Ponto)

            Dim link_mapa As String

            ' The first tile always comes from mapas(0), whatever the position.
            Me.dados_mapa = mapas.Item(0)
            link_mapa = dados_mapa.link_mapa

            id_mapa = 1

            link = directoria & link_mapa

            If Not (mapa Is Nothing) Then
                mapa.Dispose()
            End If

            mapa = New Bitmap(link)

            determinar_pontos_mapa()
            desenhar_mapa()
            System.Windows.Forms.Cursor.Hide()
            viuMapa = True

        Else ''' Ja ter visto o mapa
            ' "- Zoom" means the tile is showing, so the general map is loaded and "+ Zoom" is
            ' offered; otherwise the tile is drawn again from link.
            If MenuItem4.Text = "- Zoom" Then
                MenuItem4.Text = "+ Zoom"
                If Not (mapa Is Nothing) Then
                    mapa.Dispose()
                End If

                mapa = New Bitmap(link_mapa_geral)

                Me.PictureBox1.Image = Me.mapa
            Else
                MenuItem4.Text = "- Zoom"
                If Not (mapa Is Nothing) Then
                    mapa.Dispose()
                End If

                desenhar_mapa()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Hands the tile path, the point records and the GPS status to Mapa, which builds the picture
    ''' shown; link must already point at a tile.
    ''' </summary>
    Sub desenhar_mapa()
        myMapa.ApresentarMapa(link, conteudo_mapa, gpsinfo)

        Me.PictureBox1.Image = myMapa.Imagem
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        System.Windows.Forms.Cursor.Hide()
    End Sub
    ''' <summary>
    ''' Rebuilds conteudo_mapa for dados_mapa. It adds a record for the current position when there
    ''' is a fix, then one for each point lying inside the tile, with posx as latitude and posy as
    ''' longitude. Inside means latDestino ≤ lat ≤ latOrigem and lngOrigem ≤ lng ≤ lngDestino.
    ''' </summary>
    Private Sub determinar_pontos_mapa()
        conteudo_mapa.Clear()

        Dim lat_inf, lng_inf, lat_sup, lng_sup, dif_px, dif_py, dif_lat, dif_long As Double

        lat_sup = dados_mapa.latOrigem
        lat_inf = dados_mapa.latDestino
        lng_inf = dados_mapa.lngOrigem
        lng_sup = dados_mapa.lngDestino
        dif_py = dados_mapa.dif_py
        dif_lat = dados_mapa.dif_Lat
        dif_px = dados_mapa.dif_px
        dif_long = dados_mapa.dif_Long

        Dim newX, newY As Int32
        If lat <> 0 And lng <> 0 Then
            ' Converts degrees to pixels from the tile's top-left corner: y = (lat - latOrigem) *
            ' dif_py / dif_Lat and x = (lng - lngOrigem) * dif_px / dif_Long. dif_Lat is south
            ' minus north, so with latOrigem 38.72, dif_Lat -0.01 and dif_py 300 a latitude of
            ' 38.715 gives y = 150. The assignment to Int32 rounds the result.
            newY = (lat - lat_sup) * dif_py / dif_lat
            newX = (lng - lng_inf) * dif_px / dif_long

            ' The position record has id 0 and flag "A"; point records carry their visitado value
            ' instead.
            conteudo_mapa.Add(0)
            conteudo_mapa.Add("Ponto Actual")
            conteudo_mapa.Add(newX)
            conteudo_mapa.Add(newY)
            conteudo_mapa.Add("A")

        End If

        Dim ponto As Dados.Ponto

        For i As Int32 = 0 To info.Count - 1
            ponto = info(i)

            If ponto.posx <= lat_sup And ponto.posx >= lat_inf And ponto.posy >= lng_inf And ponto.posy <= lng_sup Then
                conteudo_mapa.Add(ponto.id)
                conteudo_mapa.Add(ponto.nome)
                newY = (ponto.posx - lat_sup) * dif_py / dif_lat
                newX = (ponto.posy - lng_inf) * dif_px / dif_long

                conteudo_mapa.Add(newX)
                conteudo_mapa.Add(newY)
                conteudo_mapa.Add(ponto.visitado)
            End If


        Next

    End Sub
    ''' <summary>
    ''' Clicks on a point's marker open that point's content. Clicks in the four edge zones move to
    ''' a neighbouring tile whose name differs by one in one of its two numbers.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        Dim mp As System.Drawing.Point
        ' Control.MousePosition is in screen coordinates, turned into PictureBox1's.
        mp = PictureBox1.PointToClient(Control.MousePosition)

        Dim x, y As Integer


        x = mp.X
        y = mp.Y

        Dim i As Int32
        'hotspots

        For i = 2 To conteudo_mapa.Count - 1
            ' A hit needs the click strictly within 10 px of the record's x and of its y.
            If (conteudo_mapa(i) > x - 10 And conteudo_mapa(i) < x + 10) AndAlso (conteudo_mapa(i + 1) > y - 10 And conteudo_mapa(i + 1) < y + 10) Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                System.Windows.Forms.Cursor.Show()

                Dim ponto As Int32
                ' The id two slots back chooses the point. info is indexed as id - 1, and the
                ' changed point is written back in place of the old one.
                ponto = conteudo_mapa(i - 2)
                Dim novo_ponto As Dados.Ponto
                novo_ponto = info(ponto - 1)
                novo_ponto.visitado = "Y"
                info.Insert(ponto - 1, novo_ponto)
                info.RemoveAt(ponto)
                Dim nome_ponto As String = novo_ponto.nome

                If novo_ponto.paginas.Count = 0 Then
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    System.Windows.Forms.Cursor.Hide()
                    Exit Sub
                End If

                If formConteudo IsNot Nothing Then
                    formConteudo = Nothing
                End If

                If formConteudo Is Nothing Then
                    actualiza_mapa = False
                    formConteudo = New Content(Me, AppPath, novo_ponto.paginas, directoria, nome_ponto, mensagens)
                End If
                formConteudo.ShowDialog()
                actualiza_mapa = True
                formConteudo.Dispose()
                formConteudo = Nothing
                ' This is the flag slot of the same record, so the redraw shows the point as
                ' visited.
                conteudo_mapa.Item(i + 2) = "Y"
                desenhar_mapa()
                System.Windows.Forms.Cursor.Hide()


            End If
            ' With Next's own step, i moves by five, onto the x slot of the next record.
            i = i + 4
        Next
        ' No tile has been shown yet (first screen, or the general map just after Forward).
        If link Is Nothing Then Exit Sub
        ' The tile name is taken apart as prefix, row digit, "_" and column digit. For
        ' "...\mapa1_2.jpg" (the platform's separator), id1 = 2, id_zoom = 1 and link1 ends as
        ' "mapa". Each number must be a single digit, because exactly two and then one character
        ' are cut off.
        Dim link1 As String
        link1 = link.Substring(0, link.LastIndexOf("."))
        link1 = link1.Substring(link1.LastIndexOf(Path.DirectorySeparatorChar) + 1)
        Dim dif1 As Int32 = link1.LastIndexOf("_") + 1
        Dim id1 As Int32 = link1.Substring(dif1, link1.Length - dif1)
        link1 = link1.Substring(0, link1.Length - 2)

        Dim dif2 As Int32 = link1.Length - 1
        Dim id_zoom As Int32 = link1.Substring(dif2, link1.Length - dif2)
        link1 = link1.Substring(0, link1.Length - 1)


        ''Zoom
        If x >= 225 And x <= 240 And y >= 132 And y <= 162 Then '' Zoom In
            ' Right edge zone: looks for the tile whose second number is one higher, e.g.
            ' mapa1_3.jpg from mapa1_2.jpg.
            Dim nome1 As String = link1 + id_zoom.ToString & "_" & id1 + 1 & ".jpg"
            Dim nome2 As String
            ' Only the file names after the last backslash are compared; when no tile matches, the
            ' screen stays as it was.
            For cont As Int32 = 0 To mapas.Count - 1
                dados_mapa = mapas.Item(cont)
                nome2 = dados_mapa.link_mapa.Substring(dados_mapa.link_mapa.LastIndexOf("\") + 1)
                If nome2 = nome1 Then
                    link = directoria & dados_mapa.link_mapa
                    determinar_pontos_mapa()
                    id_mapa = dados_mapa.id
                    desenhar_mapa()
                    Exit Sub
                End If
            Next
        End If

        ' Left edge zone: second number one lower, e.g. mapa1_1.jpg; nothing happens at 0.
        If x >= 0 And x <= 15 And y >= 132 And y <= 162 Then ''Zoom out
            If id1 = 0 Then
                Exit Sub
            End If
            Dim nome1 As String = link1 + id_zoom.ToString & "_" & id1 - 1 & ".jpg"
            Dim nome2 As String
            For cont As Int32 = 0 To mapas.Count - 1
                dados_mapa = mapas.Item(cont)
                nome2 = dados_mapa.link_mapa.Substring(dados_mapa.link_mapa.LastIndexOf("\") + 1)
                If nome2 = nome1 Then
                    link = directoria & dados_mapa.link_mapa
                    determinar_pontos_mapa()
                    id_mapa = dados_mapa.id
                    desenhar_mapa()
                    Exit Sub
                End If
            Next
        End If

        ' Top zone: first number one lower, e.g. mapa0_2.jpg from mapa1_2.jpg; nothing happens at
        ' 0.
        If x >= 105 And x <= 135 And y >= 0 And y <= 15 Then ''Cima
            If id_zoom = 0 Then
                Exit Sub
            End If
            Dim nome1 As String = link1 + (id_zoom - 1).ToString & "_" & id1.ToString & ".jpg"
            Dim nome2 As String
            For cont As Int32 = 0 To mapas.Count - 1
                dados_mapa = mapas.Item(cont)
                nome2 = dados_mapa.link_mapa.Substring(dados_mapa.link_mapa.LastIndexOf("\") + 1)
                If nome2 = nome1 Then
                    link = directoria & dados_mapa.link_mapa
                    determinar_pontos_mapa()
                    id_mapa = dados_mapa.id
                    desenhar_mapa()
                    Exit Sub
                End If
            Next
        End If


        ' Bottom zone: first number one higher, e.g. mapa2_2.jpg from mapa1_2.jpg.
        If x >= 105 And x <= 135 And y >= 279 And y <= 294 Then ''Baixo
            Dim nome1 As String = link1 + (id_zoom + 1).ToString & "_" & id1.ToString & ".jpg"
            Dim nome2 As String
            For cont As Int32 = 0 To mapas.Count - 1
                dados_mapa = mapas.Item(cont)
                nome2 = dados_mapa.link_mapa.Substring(dados_mapa.link_mapa.LastIndexOf("\") + 1)
                If nome2 = nome1 Then
                    link = directoria & dados_mapa.link_mapa
                    determinar_pontos_mapa()
                    id_mapa = dados_mapa.id
                    desenhar_mapa()
                    Exit Sub
                End If
            Next
        End If

    End Sub

    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    MenuItem9.Click
        ' Opens the settings form modally and disposes of it when it closes.
        Dim configurar As Form = New FormConfigurar(Me, AppPath, mensagens)
        configurar.ShowDialog()
        If Not configurar Is Nothing Then
            configurar.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Restarts GPS with the port and baud rate from config.xml; the timers start only if the port
    ''' opened. The map is redrawn either way, falling back to the first tile when none is chosen.
    ''' </summary>
    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    MenuItem7.Click

        If gps.isOpen = True Then
            gps.Close()
        End If

        If GPS_Config() Then

            gps.Open(baud, port, mensagens)
            gps.Init()

            If gps.isOpen Then

                tmMapa.Enabled = True
                tmHotspots.Enabled = True
                actualiza_mapa = True

            End If

        Else
            MsgBox(mensagens.Item(0), MsgBoxStyle.Critical, "GPS")

        End If
        redesenha_mapa()

    End Sub

    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    MenuItem8.Click
        ' Zeroing lat and lng makes the redraw drop the position record and stops the position
        ' checks in Actualiza_posicao and tmHotspots_Tick.
        If gps.isOpen = True Then
            gps.Close()
            gpsinfo = mensagens.Item(5)  'OFF                
            lat = 0
            lng = 0
            actualiza_mapa = False
            tmHotspots.Enabled = False
            determinar_pontos_mapa()
            desenhar_mapa()
        End If
    End Sub
    Private Sub tmMapa_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    tmMapa.Tick
        ' Skipped while a Content dialog is open or GPS is off.
        If actualiza_mapa Then
            Actualiza_posicao()
        End If
    End Sub

    ''' <summary>
    ''' Picks mapas(0) when no tile is chosen yet, so link is set before drawing.
    ''' </summary>
    Sub redesenha_mapa()

        If dados_mapa.id = 0 Then
            dados_mapa = mapas.Item(0)
            id_mapa = dados_mapa.id
            link = directoria & dados_mapa.link_mapa
            determinar_pontos_mapa()
        End If
        desenhar_mapa()
        MenuItem4.Text = "- Zoom"

    End Sub
    ''' <summary>
    ''' With a fix, moves to the first tile in mapas whose bounds contain it and redraws. Otherwise
    ''' it redraws with a status text.
    ''' </summary>
    Sub Actualiza_posicao()

        Dim i As Int32
        Dim link_mapa As String
        Dim registo_mapa As New Dados.Mapas


        If Not lat = 0 And Not lng = 0 Then
            For i = 0 To mapas.Count - 1
                registo_mapa = mapas.Item(i)
                ' Example: a tile with latOrigem 38.72, latDestino 38.71, lngOrigem -9.15 and
                ' lngDestino -9.14 contains lat 38.715, lng -9.145.
                If lat <= registo_mapa.latOrigem And lat >= registo_mapa.latDestino And lng <= registo_mapa.lngDestino And lng >= registo_mapa.lngOrigem Then
                    ' link changes only when the tile changes; the points are rebuilt on every
                    ' call because the position record moves.
                    If Not dados_mapa.id = registo_mapa.id Then
                        dados_mapa = registo_mapa
                        link_mapa = dados_mapa.link_mapa
                        id_mapa = dados_mapa.id
                        link = directoria & link_mapa
                    End If
                    determinar_pontos_mapa()

                    desenhar_mapa()
                    gpsinfo = gps.GPSText
                    Exit Sub

                End If
            Next
        End If

        ' No fix with GPS open shows the reader's text; no fix with GPS closed shows message 5; a
        ' fix outside every tile shows message 6.
        If lat = 0 And lng = 0 And gps.isOpen Then
            gpsinfo = gps.GPSText
        ElseIf lat = 0 And lng = 0 Then
            gpsinfo = mensagens.Item(5)
        Else
            gpsinfo = mensagens.Item(6)
        End If
        desenhar_mapa()
        MenuItem4.Text = "- Zoom"
    End Sub

    ''' <summary>
    ''' Returns False when config.xml is missing or cannot be opened; otherwise sets port and baud
    ''' and returns True.
    ''' </summary>
    Function GPS_Config() As Boolean
        Dim gpsdoc As String = AppPath & "config.xml"
        Dim stream As FileStream = Nothing
        If Not File.Exists(gpsdoc) Then
            Return False
        End If

        Try
            stream = New FileStream(gpsdoc, FileMode.Open)
        Catch
            Return False
        End Try
        Dim doc As New XmlDocument()
        doc.XmlResolver = Nothing
        doc.Load(stream)
        Dim root As XmlElement = doc.DocumentElement
        ' The first child holds the port name and the second the baud rate, converted to Int32 on
        ' assignment.
        port = root.ChildNodes.Item(0).InnerText
        baud = root.ChildNodes.Item(1).InnerText
        stream.Close()
        Return True

    End Function

    'rotina de verificação de HOTSPOTS
    'out: obtém o ponto de interesse associado a um hotspot
    Private lat_inf, lat_sup, lon_inf, lon_sup As Double
    ''' <summary>
    ''' Last nonzero fix; 0 in both means no fix. MenuItem8 resets them.
    ''' </summary>
    Private lat, lng As Double

    ''' <summary>
    ''' Marks the first point whose box contains the fix as visited and opens its content. Content
    ''' opens only when that point differs from the last one shown, so staying inside a hotspot does
    ''' not reopen it on every tick.
    ''' </summary>
    Private Sub Verifica_Hotspot()

        Dim i As Int32
        Dim ponto As New Dados.Ponto()
        Dim dif As Double
        'Verifica de 100 em 100 m
        For i = 0 To info.Count - 1
            ponto = info.Item(i)
            ' Half-width of the box in degrees, e.g. raio 100 gives 0.0001, so a point at posx
            ' 38.7 matches latitudes strictly between 38.6999 and 38.7001.
            dif = ponto.raio / 1000000

            lat_inf = ponto.posx - dif
            lat_sup = ponto.posx + dif
            lon_inf = ponto.posy - dif
            lon_sup = ponto.posy + dif

            If lat > lat_inf And lat < lat_sup _
                And lng > lon_inf And lng < lon_sup Then
                ponto.visitado = "Y"
                ' Writes the changed point back in place of the old one at index i.
                info.Insert(i, ponto)
                info.RemoveAt(i + 1)
                Me.nome_pagina = ponto.nome
                Exit For
            End If
        Next

        If pagina_anterior <> nome_pagina Then
            pagina_anterior = nome_pagina

            If formConteudo IsNot Nothing Then
                formConteudo = Nothing
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            System.Windows.Forms.Cursor.Show()

            If ponto.paginas.Count = 0 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                System.Windows.Forms.Cursor.Hide()
                Exit Sub
            End If
            Dim nome_ponto As String = ponto.nome

            If formConteudo Is Nothing Then
                actualiza_mapa = False
                formConteudo = New Content(Me, AppPath, ponto.paginas, directoria, nome_ponto, mensagens)
            End If
            formConteudo.ShowDialog()
            actualiza_mapa = True
            System.Windows.Forms.Cursor.Hide()

            formConteudo.Dispose()
            formConteudo = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Polls the GPS reader, keeps the last nonzero coordinates, checks hotspots while there is a
    ''' fix, and stops itself once the port has closed.
    ''' </summary>
    Private Sub tmHotspots_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tmHotspots.Tick
        gps.GPSParser()

        gpsinfo = gps.GPSText

        ' A zero reading keeps the previous value, so a lost fix does not clear the position.
        If gps.Lat <> 0 Then
            lat = gps.Lat
        End If

        If gps.Lng <> 0 Then
            lng = gps.Lng
        End If

        If Not lat = 0 And Not lng = 0 Then
            Verifica_Hotspot()

        End If
        If Not gps.isOpen Then
            tmHotspots.Enabled = False
        End If
    End Sub
End Class
