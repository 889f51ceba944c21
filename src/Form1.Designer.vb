Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents menuQuit As System.Windows.Forms.MenuItem
    Friend WithEvents menuStart As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents menuNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents picPaused As System.Windows.Forms.PictureBox
    Friend WithEvents picPerfect As System.Windows.Forms.PictureBox
    Friend WithEvents picDone As System.Windows.Forms.PictureBox
    Friend WithEvents picOver As System.Windows.Forms.PictureBox
    Friend WithEvents picFinish As System.Windows.Forms.PictureBox
    Friend WithEvents picHighScore As System.Windows.Forms.PictureBox
    Friend WithEvents menuHighScores As System.Windows.Forms.MenuItem
    Friend WithEvents picHS As System.Windows.Forms.PictureBox
    Friend WithEvents txtHS As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu2 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuDone As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu3 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuOk As System.Windows.Forms.MenuItem

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.menuStart = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.menuNew = New System.Windows.Forms.MenuItem
        Me.menuHighScores = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.menuAbout = New System.Windows.Forms.MenuItem
        Me.menuQuit = New System.Windows.Forms.MenuItem
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.Timer2 = New System.Windows.Forms.Timer
        Me.picPaused = New System.Windows.Forms.PictureBox
        Me.picPerfect = New System.Windows.Forms.PictureBox
        Me.picDone = New System.Windows.Forms.PictureBox
        Me.picOver = New System.Windows.Forms.PictureBox
        Me.picFinish = New System.Windows.Forms.PictureBox
        Me.picHighScore = New System.Windows.Forms.PictureBox
        Me.picHS = New System.Windows.Forms.PictureBox
        Me.txtHS = New System.Windows.Forms.TextBox
        Me.MainMenu2 = New System.Windows.Forms.MainMenu
        Me.mnuDone = New System.Windows.Forms.MenuItem
        Me.MainMenu3 = New System.Windows.Forms.MainMenu
        Me.mnuOk = New System.Windows.Forms.MenuItem
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.menuStart)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'menuStart
        '
        Me.menuStart.Text = "Start"
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.menuNew)
        Me.MenuItem1.MenuItems.Add(Me.menuHighScores)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem1.MenuItems.Add(Me.menuAbout)
        Me.MenuItem1.MenuItems.Add(Me.menuQuit)
        Me.MenuItem1.Text = "Menu"
        '
        'menuNew
        '
        Me.menuNew.Text = "New Game"
        '
        'menuHighScores
        '
        Me.menuHighScores.Text = "High Scores"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'menuAbout
        '
        Me.menuAbout.Text = "About"
        '
        'menuQuit
        '
        Me.menuQuit.Text = "Exit"
        '
        'Timer2
        '
        Me.Timer2.Interval = 4
        '
        'picPaused
        '
        Me.picPaused.Image = CType(resources.GetObject("picPaused.Image"), System.Drawing.Image)
        Me.picPaused.Location = New System.Drawing.Point(48, 152)
        Me.picPaused.Size = New System.Drawing.Size(94, 23)
        Me.picPaused.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picPaused.Visible = False
        '
        'picPerfect
        '
        Me.picPerfect.Image = CType(resources.GetObject("picPerfect.Image"), System.Drawing.Image)
        Me.picPerfect.Location = New System.Drawing.Point(24, 24)
        Me.picPerfect.Size = New System.Drawing.Size(136, 104)
        Me.picPerfect.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picPerfect.Visible = False
        '
        'picDone
        '
        Me.picDone.Image = CType(resources.GetObject("picDone.Image"), System.Drawing.Image)
        Me.picDone.Location = New System.Drawing.Point(8, 80)
        Me.picDone.Size = New System.Drawing.Size(112, 88)
        Me.picDone.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'picOver
        '
        Me.picOver.Image = CType(resources.GetObject("picOver.Image"), System.Drawing.Image)
        Me.picOver.Location = New System.Drawing.Point(88, 104)
        Me.picOver.Size = New System.Drawing.Size(88, 64)
        Me.picOver.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picOver.Visible = False
        '
        'picFinish
        '
        Me.picFinish.Image = CType(resources.GetObject("picFinish.Image"), System.Drawing.Image)
        Me.picFinish.Location = New System.Drawing.Point(40, 56)
        Me.picFinish.Size = New System.Drawing.Size(130, 100)
        Me.picFinish.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFinish.Visible = False
        '
        'picHighScore
        '
        Me.picHighScore.Location = New System.Drawing.Point(56, 8)
        Me.picHighScore.Size = New System.Drawing.Size(112, 96)
        Me.picHighScore.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picHighScore.Visible = False
        '
        'picHS
        '
        Me.picHS.Image = CType(resources.GetObject("picHS.Image"), System.Drawing.Image)
        Me.picHS.Location = New System.Drawing.Point(8, 8)
        Me.picHS.Size = New System.Drawing.Size(88, 64)
        Me.picHS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picHS.Visible = False
        '
        'txtHS
        '
        Me.txtHS.BackColor = System.Drawing.Color.Black
        Me.txtHS.ForeColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(128, Byte))
        Me.txtHS.Location = New System.Drawing.Point(24, 136)
        Me.txtHS.Size = New System.Drawing.Size(112, 25)
        Me.txtHS.Text = ""
        Me.txtHS.Visible = False
        '
        'MainMenu2
        '
        Me.MainMenu2.MenuItems.Add(Me.mnuDone)
        '
        'mnuDone
        '
        Me.mnuDone.Text = "Done"
        '
        'MainMenu3
        '
        Me.MainMenu3.MenuItems.Add(Me.mnuOk)
        '
        'mnuOk
        '
        Me.mnuOk.Text = "Ok"
        '
        'Form1
        '
        Me.Controls.Add(Me.txtHS)
        Me.Controls.Add(Me.picHS)
        Me.Controls.Add(Me.picHighScore)
        Me.Controls.Add(Me.picFinish)
        Me.Controls.Add(Me.picOver)
        Me.Controls.Add(Me.picDone)
        Me.Controls.Add(Me.picPerfect)
        Me.Controls.Add(Me.picPaused)
        Me.Menu = Me.MainMenu3
        Me.Text = "Stack 'Em"

    End Sub

#End Region

End Class
