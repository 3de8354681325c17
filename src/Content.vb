''' <summary>
''' The pages of a point of interest, one at a time: the point's name, the page's image and text,
''' and its sound, played when the page is shown. The menu moves to the previous and the next
''' page and goes back.
''' </summary>
Public Class Content
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Indexed by pagina_actual, and MostrarPagina converts each item to Dados.Pagina, so every
    ''' entry must be one. An empty list is allowed, because Load then shows nothing.
    ''' </summary>
    Private paginas As ArrayList
    Private directoria As String
    ''' <summary>
    ''' This is the index of the page on screen. Only the two page handlers change it, one step at a
    ''' time, and it stays within 0 to Count-1 because MostrarPagina enables each button only while
    ''' that step lands inside the list.
    ''' </summary>
    Private pagina_actual As Int32 = 0

    Friend WithEvents lblNome As New System.Windows.Forms.Label
    Friend WithEvents pbImagem As New System.Windows.Forms.PictureBox
    Friend WithEvents txtTexto As New System.Windows.Forms.TextBox
    Friend WithEvents mnu_conteudo As New System.Windows.Forms.MainMenu
    Friend WithEvents mnuAnterior As New System.Windows.Forms.MenuItem
    Friend WithEvents mnuSeguinte As New System.Windows.Forms.MenuItem
    Friend WithEvents mnuVoltar As New System.Windows.Forms.MenuItem

    ''' <summary>
    ''' paginas holds the point's Dados.Pagina records, whose files are in directoria; mensagens
    ''' gives the menu texts (2 previous, 3 next, 4 back).
    ''' </summary>
    Public Sub New(ByVal owner As Form, ByVal AppPath As String, ByVal paginas As ArrayList, _
    ByVal directoria As String, ByVal nome_ponto As String, ByVal mensagens As ArrayList)
        Me.paginas = paginas
        Me.directoria = directoria

        Me.lblNome.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblNome.Bounds = New Rectangle(0, 0, 240, 20)
        Me.lblNome.Text = nome_ponto
        Me.lblNome.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.pbImagem.Bounds = New Rectangle(0, 20, 240, 150)
        Me.pbImagem.SizeMode = PictureBoxSizeMode.StretchImage
        Me.txtTexto.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.txtTexto.Bounds = New Rectangle(0, 172, 240, 126)
        Me.txtTexto.Multiline = True
        Me.txtTexto.ReadOnly = True
        Me.txtTexto.ScrollBars = ScrollBars.Vertical
        ' mensagens must hold at least five items, because index 4 is read. With the list {0, 1,
        ' "Previous", "Next", "Back"} the menu reads Previous, Next, Back.
        Me.mnuAnterior.Text = mensagens.Item(2)
        Me.mnuSeguinte.Text = mensagens.Item(3)
        Me.mnuVoltar.Text = mensagens.Item(4)
        Me.mnu_conteudo.MenuItems.Add(Me.mnuAnterior)
        Me.mnu_conteudo.MenuItems.Add(Me.mnuSeguinte)
        Me.mnu_conteudo.MenuItems.Add(Me.mnuVoltar)
        ' Both page buttons start disabled, so a point with no pages, for which Load skips
        ' MostrarPagina, offers only the back item.
        Me.mnuAnterior.Enabled = False
        Me.mnuSeguinte.Enabled = False

        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = Color.White
        Me.ClientSize = New System.Drawing.Size(240, 298)
        Me.Controls.Add(Me.lblNome)
        Me.Controls.Add(Me.pbImagem)
        Me.Controls.Add(Me.txtTexto)
        ' There is no control box and no border, so the back item of the menu is the way out that
        ' this form offers.
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Menu = Me.mnu_conteudo
        Me.Text = nome_ponto
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
    End Sub

    Private Sub Content_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The layout flag hides the taskbar over this window, as EN_LAYOUT_FLAGS describes.
        mGuia.SHFullScreen(Me.Handle, EN_LAYOUT_FLAGS.LAYOUT_FULLSCREEN)
        ' A point with no pages shows its name only.
        If paginas.Count > 0 Then
            MostrarPagina()
        End If
    End Sub

    Private Sub MostrarPagina()
        ' The item comes out of the ArrayList as Object and is converted to a Pagina here, so an
        ' entry of another type fails at this line.
        Dim pg As Dados.Pagina = paginas(pagina_actual)
        ' The previous page's bitmap is disposed before it is replaced, so paging back and forth
        ' does not keep old images. On the first page Image is Nothing, so this step is skipped.
        If pbImagem.Image IsNot Nothing Then
            pbImagem.Image.Dispose()
        End If
        ' directoria must end with the separator, since the file name is appended directly;
        ' "centro\" & "a.png" gives "centro\a.png".
        pbImagem.Image = New Bitmap(directoria & pg.imagem)
        txtTexto.Text = pg.texto
        ' With three pages, index 0 gives Previous off and Next on, and index 2 gives Previous on
        ' and Next off. A single page leaves both off.
        mnuAnterior.Enabled = pagina_actual > 0
        mnuSeguinte.Enabled = pagina_actual < paginas.Count - 1
        ' SND_ASYNC makes the call return at once, so the page stays usable while its sound plays.
        mGuia.PlaySound(directoria & pg.som, 0, mGuia.SND_ASYNC Or mGuia.SND_FILENAME)
    End Sub

    Private Sub mnuAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAnterior.Click
        ' The index cannot go below 0, because this item is disabled on the first page.
        pagina_actual -= 1
        MostrarPagina()
    End Sub

    Private Sub mnuSeguinte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSeguinte.Click
        ' The index cannot pass the last page, because MostrarPagina disables this item there.
        pagina_actual += 1
        MostrarPagina()
    End Sub

    Private Sub mnuVoltar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVoltar.Click
        Me.Close()
    End Sub
End Class
