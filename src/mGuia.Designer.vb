Partial Public Class mGuia
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.Controls Is Nothing) Then
                components = New System.ComponentModel.Container


                For Each c As Control In New ArrayList(Me.Controls)
                    c.Dispose()
                Next

            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblIdioma As System.Windows.Forms.Label
    Friend WithEvents lblPercurso As System.Windows.Forms.Label
    Friend WithEvents cbIdioma As System.Windows.Forms.ComboBox
    Friend WithEvents cbPercurso As System.Windows.Forms.ComboBox
    Friend WithEvents mnu_inicial As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_principal As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents tmMapa As System.Windows.Forms.Timer
    Friend WithEvents tmHotspots As System.Windows.Forms.Timer
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem

    Private Sub InitializeComponent()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblIdioma = New System.Windows.Forms.Label
        Me.lblPercurso = New System.Windows.Forms.Label
        Me.cbIdioma = New System.Windows.Forms.ComboBox
        Me.cbPercurso = New System.Windows.Forms.ComboBox
        Me.mnu_inicial = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnu_principal = New System.Windows.Forms.MainMenu
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.tmMapa = New System.Windows.Forms.Timer
        Me.tmHotspots = New System.Windows.Forms.Timer
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(240, 298)
        Me.PictureBox1.Visible = False
        '
        'lblIdioma
        '
        Me.lblIdioma.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Bold)
        Me.lblIdioma.Location = New System.Drawing.Point(54, 166)
        Me.lblIdioma.Name = "lblIdioma"
        Me.lblIdioma.Size = New System.Drawing.Size(126, 12)
        Me.lblIdioma.Text = "Idioma/Language"
        Me.lblIdioma.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblPercurso
        '
        Me.lblPercurso.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Bold)
        Me.lblPercurso.Location = New System.Drawing.Point(54, 209)
        Me.lblPercurso.Name = "lblPercurso"
        Me.lblPercurso.Size = New System.Drawing.Size(126, 12)
        Me.lblPercurso.Text = "Percurso/Course"
        Me.lblPercurso.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cbIdioma
        '
        Me.cbIdioma.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold)
        Me.cbIdioma.Location = New System.Drawing.Point(56, 180)
        Me.cbIdioma.Name = "cbIdioma"
        Me.cbIdioma.Size = New System.Drawing.Size(120, 20)
        Me.cbIdioma.TabIndex = 4
        '
        'cbPercurso
        '
        Me.cbPercurso.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold)
        Me.cbPercurso.Location = New System.Drawing.Point(56, 223)
        Me.cbPercurso.Name = "cbPercurso"
        Me.cbPercurso.Size = New System.Drawing.Size(120, 20)
        Me.cbPercurso.TabIndex = 3
        '
        'mnu_inicial
        '
        Me.mnu_inicial.MenuItems.Add(Me.MenuItem1)
        Me.mnu_inicial.MenuItems.Add(Me.MenuItem5)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Avançar"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "Sair"
        '
        'mnu_principal
        '
        Me.mnu_principal.MenuItems.Add(Me.MenuItem4)
        Me.mnu_principal.MenuItems.Add(Me.MenuItem2)
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = " + Zoom"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem10)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem2.Text = "Menu"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "Sair"
        '
        'MenuItem6
        '
        Me.MenuItem6.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem6.MenuItems.Add(Me.MenuItem8)
        Me.MenuItem6.MenuItems.Add(Me.MenuItem9)
        Me.MenuItem6.Text = "GPS"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "On"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "Off"
        '
        'MenuItem9
        '
        Me.MenuItem9.Text = "Config"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(15, 134)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(210, 20)
        Me.Label1.Text = "GUIA TURÍSTICO MÓVEL"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tmMapa
        '
        Me.tmMapa.Interval = 2000
        '
        'tmHotspots
        '
        Me.tmHotspots.Interval = 1000
        '
        'MenuItem10
        '
        Me.MenuItem10.Text = "-"
        '
        'mGuia
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(240, 298)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblPercurso)
        Me.Controls.Add(Me.lblIdioma)
        Me.Controls.Add(Me.cbPercurso)
        Me.Controls.Add(Me.cbIdioma)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.Menu = Me.mnu_inicial
        Me.MinimizeBox = False
        Me.Name = "mGuia"
        Me.Text = "MobileGuide"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
