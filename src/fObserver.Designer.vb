Partial Class fObserver
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Main0 As System.Windows.Forms.MenuItem
    Friend WithEvents Main1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents panelwelcome As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents panelvideoliveptz As System.Windows.Forms.Panel
    Friend WithEvents panelvideoliveoutput As System.Windows.Forms.Panel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents UcImageButton1 As mobserver.ucImageButton
    Friend WithEvents UcImageButton2 As mobserver.ucImageButton
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents panelvideorecordptz As System.Windows.Forms.Panel
    Friend WithEvents panelvideorecordcontrol As System.Windows.Forms.Panel
    Friend WithEvents dzoominimages1 As System.Windows.Forms.ImageList
    Friend WithEvents dzoominimages2 As System.Windows.Forms.ImageList
    Friend WithEvents dzoomoutimages1 As System.Windows.Forms.ImageList
    Friend WithEvents dzoomoutimages2 As System.Windows.Forms.ImageList
    Friend WithEvents mzoominimages1 As System.Windows.Forms.ImageList
    Friend WithEvents mzoominimages2 As System.Windows.Forms.ImageList
    Friend WithEvents mzoomoutimages1 As System.Windows.Forms.ImageList
    Friend WithEvents mzoomoutimages2 As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fObserver))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.Main0 = New System.Windows.Forms.MenuItem()
        Me.Main1 = New System.Windows.Forms.MenuItem()
        Me.menuitemsetup = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.menuitemfull = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.menuitemrecord = New System.Windows.Forms.MenuItem()
        Me.menuitemlive = New System.Windows.Forms.MenuItem()
        Me.menuitemlist = New System.Windows.Forms.MenuItem()
        Me.menuitemclose = New System.Windows.Forms.MenuItem()
        Me.demotimer = New System.Windows.Forms.Timer()
        Me.panelvideolive = New System.Windows.Forms.Panel()
        Me.panelvideoliveptz = New System.Windows.Forms.Panel()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.UcImageButton2 = New ucImageButton()
        Me.dzoomoutimages1 = New System.Windows.Forms.ImageList()
        Me.dzoomoutimages2 = New System.Windows.Forms.ImageList()
        Me.UcImageButton1 = New ucImageButton()
        Me.dzoominimages1 = New System.Windows.Forms.ImageList()
        Me.dzoominimages2 = New System.Windows.Forms.ImageList()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.IcFixedPicture1 = New icFixedPicture()
        Me.IcFixedPicture2 = New icFixedPicture()
        Me.UcLiveViewer21 = New ucLiveViewer2()
        Me.panelvideoliveoutput = New System.Windows.Forms.Panel()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.panellist = New System.Windows.Forms.Panel()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.panelwelcome = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.mzoominimages1 = New System.Windows.Forms.ImageList()
        Me.mzoominimages2 = New System.Windows.Forms.ImageList()
        Me.mzoomoutimages1 = New System.Windows.Forms.ImageList()
        Me.mzoomoutimages2 = New System.Windows.Forms.ImageList()
        Me.panelsetup = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.panelvideorecord = New System.Windows.Forms.Panel()
        Me.UcLiveViewer22 = New ucLiveViewer2()
        Me.panelvideorecordcontrol = New System.Windows.Forms.Panel()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.UcReplayController1 = New ucReplayController()
        Me.panelvideorecordptz = New System.Windows.Forms.Panel()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.UcImageButton3 = New ucImageButton()
        Me.UcImageButton4 = New ucImageButton()
        Me.IcFixedPicture3 = New icFixedPicture()
        Me.IcFixedPicture4 = New icFixedPicture()
        Me.panelrecord = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.UcSimpleGrid1 = New ucSimpleGrid()
        Me.panellogin = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.panelvideolive.SuspendLayout()
        Me.panelvideoliveptz.SuspendLayout()
        Me.panelvideoliveoutput.SuspendLayout()
        Me.panellist.SuspendLayout()
        Me.panelwelcome.SuspendLayout()
        Me.panelsetup.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.panelvideorecord.SuspendLayout()
        Me.panelvideorecordcontrol.SuspendLayout()
        Me.panelvideorecordptz.SuspendLayout()
        Me.panelrecord.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.panellogin.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.Main0)
        Me.MainMenu1.MenuItems.Add(Me.Main1)
        '
        'Main0
        '
        Me.Main0.Enabled = False
        Me.Main0.Text = ""
        '
        'Main1
        '
        Me.Main1.Enabled = False
        Me.Main1.MenuItems.Add(Me.menuitemsetup)
        Me.Main1.MenuItems.Add(Me.MenuItem2)
        Me.Main1.MenuItems.Add(Me.menuitemfull)
        Me.Main1.MenuItems.Add(Me.MenuItem3)
        Me.Main1.MenuItems.Add(Me.menuitemrecord)
        Me.Main1.MenuItems.Add(Me.menuitemlive)
        Me.Main1.MenuItems.Add(Me.menuitemlist)
        Me.Main1.MenuItems.Add(Me.menuitemclose)
        Me.Main1.Text = "Menu"
        '
        'menuitemsetup
        '
        Me.menuitemsetup.Enabled = False
        Me.menuitemsetup.Text = "menuitemsetup"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'menuitemfull
        '
        Me.menuitemfull.Enabled = False
        Me.menuitemfull.Text = "menuitemfull"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'menuitemrecord
        '
        Me.menuitemrecord.Enabled = False
        Me.menuitemrecord.Text = "menuitemrecord"
        '
        'menuitemlive
        '
        Me.menuitemlive.Enabled = False
        Me.menuitemlive.Text = "menuitemlive"
        '
        'menuitemlist
        '
        Me.menuitemlist.Enabled = False
        Me.menuitemlist.Text = "menuitemlist"
        '
        'menuitemclose
        '
        Me.menuitemclose.Text = "menuitemclose"
        '
        'demotimer
        '
        '
        'panelvideolive
        '
        Me.panelvideolive.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelvideolive.BackColor = System.Drawing.Color.DimGray
        Me.panelvideolive.Controls.Add(Me.panelvideoliveptz)
        Me.panelvideolive.Controls.Add(Me.UcLiveViewer21)
        Me.panelvideolive.Controls.Add(Me.panelvideoliveoutput)
        Me.panelvideolive.Location = New System.Drawing.Point(0, 0)
        Me.panelvideolive.Name = "panelvideolive"
        Me.panelvideolive.Size = New System.Drawing.Size(240, 268)
        Me.panelvideolive.Visible = False
        '
        'panelvideoliveptz
        '
        Me.panelvideoliveptz.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelvideoliveptz.BackColor = System.Drawing.Color.DimGray
        Me.panelvideoliveptz.Controls.Add(Me.Button7)
        Me.panelvideoliveptz.Controls.Add(Me.UcImageButton2)
        Me.panelvideoliveptz.Controls.Add(Me.UcImageButton1)
        Me.panelvideoliveptz.Controls.Add(Me.ComboBox1)
        Me.panelvideoliveptz.Controls.Add(Me.IcFixedPicture1)
        Me.panelvideoliveptz.Controls.Add(Me.IcFixedPicture2)
        Me.panelvideoliveptz.Location = New System.Drawing.Point(0, 0)
        Me.panelvideoliveptz.Name = "panelvideoliveptz"
        Me.panelvideoliveptz.Size = New System.Drawing.Size(240, 28)
        '
        'Button7
        '
        Me.Button7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button7.BackColor = System.Drawing.Color.Gray
        Me.Button7.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button7.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button7.Location = New System.Drawing.Point(192, 4)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(20, 20)
        Me.Button7.TabIndex = 3
        Me.Button7.Tag = ""
        Me.Button7.Text = " S"
        '
        'UcImageButton2
        '
        Me.UcImageButton2.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton2.Images1 = Me.dzoomoutimages1
        Me.UcImageButton2.Images2 = Me.dzoomoutimages2
        Me.UcImageButton2.Location = New System.Drawing.Point(28, 4)
        Me.UcImageButton2.Name = "UcImageButton2"
        Me.UcImageButton2.Size = New System.Drawing.Size(20, 20)
        Me.UcImageButton2.TabIndex = 1
        Me.UcImageButton2.Tag = "0"
        '
        'dzoomoutimages1
        '
        Me.dzoomoutimages1.ImageSize = New System.Drawing.Size(20, 20)
        Me.dzoomoutimages1.Images.Clear()
        Me.dzoomoutimages1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.dzoomoutimages1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'dzoomoutimages2
        '
        Me.dzoomoutimages2.ImageSize = New System.Drawing.Size(40, 40)
        Me.dzoomoutimages2.Images.Clear()
        Me.dzoomoutimages2.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.dzoomoutimages2.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        '
        'UcImageButton1
        '
        Me.UcImageButton1.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton1.Images1 = Me.dzoominimages1
        Me.UcImageButton1.Images2 = Me.dzoominimages2
        Me.UcImageButton1.Location = New System.Drawing.Point(4, 4)
        Me.UcImageButton1.Name = "UcImageButton1"
        Me.UcImageButton1.Size = New System.Drawing.Size(20, 20)
        Me.UcImageButton1.TabIndex = 0
        Me.UcImageButton1.Tag = "0"
        '
        'dzoominimages1
        '
        Me.dzoominimages1.ImageSize = New System.Drawing.Size(20, 20)
        Me.dzoominimages1.Images.Clear()
        Me.dzoominimages1.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.dzoominimages1.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        '
        'dzoominimages2
        '
        Me.dzoominimages2.ImageSize = New System.Drawing.Size(40, 40)
        Me.dzoominimages2.Images.Clear()
        Me.dzoominimages2.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.dzoominimages2.Images.Add(CType(resources.GetObject("resource7"), System.Drawing.Image))
        '
        'ComboBox1
        '
        Me.ComboBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox1.BackColor = System.Drawing.Color.LightGray
        Me.ComboBox1.Enabled = False
        Me.ComboBox1.ForeColor = System.Drawing.Color.DimGray
        Me.ComboBox1.Location = New System.Drawing.Point(88, 4)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(100, 22)
        Me.ComboBox1.TabIndex = 2
        '
        'IcFixedPicture1
        '
        Me.IcFixedPicture1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IcFixedPicture1.AnchorMargin = New System.Drawing.Size(4, 4)
        Me.IcFixedPicture1.Image = CType(resources.GetObject("IcFixedPicture1.Image"), System.Drawing.Image)
        Me.IcFixedPicture1.Location = New System.Drawing.Point(216, 4)
        Me.IcFixedPicture1.Name = "IcFixedPicture1"
        Me.IcFixedPicture1.Size = New System.Drawing.Size(20, 20)
        Me.IcFixedPicture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.IcFixedPicture1.Tag = "0"
        '
        'IcFixedPicture2
        '
        Me.IcFixedPicture2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IcFixedPicture2.AnchorMargin = New System.Drawing.Size(4, 4)
        Me.IcFixedPicture2.Image = CType(resources.GetObject("IcFixedPicture2.Image"), System.Drawing.Image)
        Me.IcFixedPicture2.Location = New System.Drawing.Point(216, 4)
        Me.IcFixedPicture2.Name = "IcFixedPicture2"
        Me.IcFixedPicture2.Size = New System.Drawing.Size(20, 20)
        Me.IcFixedPicture2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.IcFixedPicture2.Tag = "0"
        Me.IcFixedPicture2.Visible = False
        '
        'UcLiveViewer21
        '
        Me.UcLiveViewer21.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcLiveViewer21.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UcLiveViewer21.Location = New System.Drawing.Point(0, 28)
        Me.UcLiveViewer21.Name = "UcLiveViewer21"
        Me.UcLiveViewer21.Size = New System.Drawing.Size(240, 212)
        Me.UcLiveViewer21.TabIndex = 0
        '
        'panelvideoliveoutput
        '
        Me.panelvideoliveoutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelvideoliveoutput.BackColor = System.Drawing.Color.DimGray
        Me.panelvideoliveoutput.Controls.Add(Me.Button12)
        Me.panelvideoliveoutput.Controls.Add(Me.Button11)
        Me.panelvideoliveoutput.Controls.Add(Me.Button10)
        Me.panelvideoliveoutput.Controls.Add(Me.Button9)
        Me.panelvideoliveoutput.Controls.Add(Me.Button6)
        Me.panelvideoliveoutput.Controls.Add(Me.Button5)
        Me.panelvideoliveoutput.Controls.Add(Me.Button4)
        Me.panelvideoliveoutput.Controls.Add(Me.Button3)
        Me.panelvideoliveoutput.Controls.Add(Me.NumericUpDown2)
        Me.panelvideoliveoutput.Location = New System.Drawing.Point(0, 240)
        Me.panelvideoliveoutput.Name = "panelvideoliveoutput"
        Me.panelvideoliveoutput.Size = New System.Drawing.Size(240, 28)
        '
        'Button12
        '
        Me.Button12.BackColor = System.Drawing.Color.Gray
        Me.Button12.Enabled = False
        Me.Button12.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button12.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button12.Location = New System.Drawing.Point(144, 8)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(16, 16)
        Me.Button12.TabIndex = 7
        Me.Button12.Tag = "8"
        Me.Button12.Text = " 8"
        '
        'Button11
        '
        Me.Button11.BackColor = System.Drawing.Color.Gray
        Me.Button11.Enabled = False
        Me.Button11.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button11.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button11.Location = New System.Drawing.Point(124, 8)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(16, 16)
        Me.Button11.TabIndex = 6
        Me.Button11.Tag = "7"
        Me.Button11.Text = " 7"
        '
        'Button10
        '
        Me.Button10.BackColor = System.Drawing.Color.Gray
        Me.Button10.Enabled = False
        Me.Button10.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button10.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button10.Location = New System.Drawing.Point(104, 8)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(16, 16)
        Me.Button10.TabIndex = 5
        Me.Button10.Tag = "6"
        Me.Button10.Text = " 6"
        '
        'Button9
        '
        Me.Button9.BackColor = System.Drawing.Color.Gray
        Me.Button9.Enabled = False
        Me.Button9.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button9.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button9.Location = New System.Drawing.Point(84, 8)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(16, 16)
        Me.Button9.TabIndex = 4
        Me.Button9.Tag = "5"
        Me.Button9.Text = " 5"
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.Color.Gray
        Me.Button6.Enabled = False
        Me.Button6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button6.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button6.Location = New System.Drawing.Point(64, 8)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(16, 16)
        Me.Button6.TabIndex = 3
        Me.Button6.Tag = "4"
        Me.Button6.Text = " 4"
        '
        'Button5
        '
        Me.Button5.BackColor = System.Drawing.Color.Gray
        Me.Button5.Enabled = False
        Me.Button5.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button5.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button5.Location = New System.Drawing.Point(44, 8)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(16, 16)
        Me.Button5.TabIndex = 2
        Me.Button5.Tag = "3"
        Me.Button5.Text = " 3"
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.Color.Gray
        Me.Button4.Enabled = False
        Me.Button4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button4.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button4.Location = New System.Drawing.Point(24, 8)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(16, 16)
        Me.Button4.TabIndex = 1
        Me.Button4.Tag = "2"
        Me.Button4.Text = " 2"
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.Gray
        Me.Button3.Enabled = False
        Me.Button3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button3.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button3.Location = New System.Drawing.Point(4, 8)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(16, 16)
        Me.Button3.TabIndex = 0
        Me.Button3.Tag = "1"
        Me.Button3.Text = " 1"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.BackColor = System.Drawing.Color.LightGray
        Me.NumericUpDown2.Enabled = False
        Me.NumericUpDown2.ForeColor = System.Drawing.Color.DimGray
        Me.NumericUpDown2.Location = New System.Drawing.Point(168, 4)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(48, 22)
        Me.NumericUpDown2.TabIndex = 8
        Me.NumericUpDown2.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'panellist
        '
        Me.panellist.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panellist.BackColor = System.Drawing.Color.DimGray
        Me.panellist.Controls.Add(Me.TreeView1)
        Me.panellist.Location = New System.Drawing.Point(0, 0)
        Me.panellist.Name = "panellist"
        Me.panellist.Size = New System.Drawing.Size(240, 268)
        Me.panellist.Visible = False
        '
        'TreeView1
        '
        Me.TreeView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeView1.ForeColor = System.Drawing.Color.DimGray
        Me.TreeView1.Location = New System.Drawing.Point(0, 0)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.ShowPlusMinus = False
        Me.TreeView1.ShowRootLines = False
        Me.TreeView1.Size = New System.Drawing.Size(240, 268)
        Me.TreeView1.TabIndex = 0
        '
        'panelwelcome
        '
        Me.panelwelcome.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelwelcome.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.panelwelcome.Controls.Add(Me.PictureBox3)
        Me.panelwelcome.Controls.Add(Me.PictureBox2)
        Me.panelwelcome.Controls.Add(Me.Label2)
        Me.panelwelcome.Controls.Add(Me.Label1)
        Me.panelwelcome.Controls.Add(Me.PictureBox1)
        Me.panelwelcome.Controls.Add(Me.Label15)
        Me.panelwelcome.Controls.Add(Me.Label8)
        Me.panelwelcome.Location = New System.Drawing.Point(0, 0)
        Me.panelwelcome.Name = "panelwelcome"
        Me.panelwelcome.Size = New System.Drawing.Size(240, 268)
        '
        'PictureBox3
        '
        Me.PictureBox3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(130, 152)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(50, 26)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox3.Tag = "1"
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(60, 152)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(50, 26)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox2.Tag = "0"
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label2.Location = New System.Drawing.Point(4, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(232, 16)
        Me.Label2.Text = "Zvolte prosím Váš jazyk:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label1.Location = New System.Drawing.Point(4, 108)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(232, 16)
        Me.Label1.Text = "Please select your language:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(56, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(125, 99)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'Label15
        '
        Me.Label15.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label15.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label15.Location = New System.Drawing.Point(160, 252)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(76, 12)
        Me.Label15.Text = "v."
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label8.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label8.Location = New System.Drawing.Point(4, 252)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(76, 12)
        Me.Label8.Text = "NORTEVIO Mobile"
        '
        'mzoominimages1
        '
        Me.mzoominimages1.ImageSize = New System.Drawing.Size(20, 20)
        Me.mzoominimages1.Images.Clear()
        Me.mzoominimages1.Images.Add(CType(resources.GetObject("resource8"), System.Drawing.Image))
        Me.mzoominimages1.Images.Add(CType(resources.GetObject("resource9"), System.Drawing.Image))
        '
        'mzoominimages2
        '
        Me.mzoominimages2.ImageSize = New System.Drawing.Size(40, 40)
        Me.mzoominimages2.Images.Clear()
        Me.mzoominimages2.Images.Add(CType(resources.GetObject("resource10"), System.Drawing.Image))
        Me.mzoominimages2.Images.Add(CType(resources.GetObject("resource11"), System.Drawing.Image))
        '
        'mzoomoutimages1
        '
        Me.mzoomoutimages1.ImageSize = New System.Drawing.Size(20, 20)
        Me.mzoomoutimages1.Images.Clear()
        Me.mzoomoutimages1.Images.Add(CType(resources.GetObject("resource12"), System.Drawing.Image))
        Me.mzoomoutimages1.Images.Add(CType(resources.GetObject("resource13"), System.Drawing.Image))
        '
        'mzoomoutimages2
        '
        Me.mzoomoutimages2.ImageSize = New System.Drawing.Size(40, 40)
        Me.mzoomoutimages2.Images.Clear()
        Me.mzoomoutimages2.Images.Add(CType(resources.GetObject("resource14"), System.Drawing.Image))
        Me.mzoomoutimages2.Images.Add(CType(resources.GetObject("resource15"), System.Drawing.Image))
        '
        'panelsetup
        '
        Me.panelsetup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelsetup.BackColor = System.Drawing.Color.DimGray
        Me.panelsetup.Controls.Add(Me.Label9)
        Me.panelsetup.Controls.Add(Me.Button2)
        Me.panelsetup.Controls.Add(Me.TabControl1)
        Me.panelsetup.Location = New System.Drawing.Point(0, 0)
        Me.panelsetup.Name = "panelsetup"
        Me.panelsetup.Size = New System.Drawing.Size(240, 268)
        Me.panelsetup.Visible = False
        '
        'Label9
        '
        Me.Label9.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label9.Location = New System.Drawing.Point(4, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 16)
        Me.Label9.Text = "Label9"
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.BackColor = System.Drawing.Color.Gray
        Me.Button2.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button2.Location = New System.Drawing.Point(164, 2)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(72, 24)
        Me.Button2.TabIndex = 0
        Me.Button2.Text = "Button2"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.None
        Me.TabControl1.Location = New System.Drawing.Point(0, 28)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 240)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.PictureBox5)
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Controls.Add(Me.Panel2)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Location = New System.Drawing.Point(0, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(240, 217)
        Me.TabPage1.Text = "TabPage1"
        '
        'PictureBox5
        '
        Me.PictureBox5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(204, 180)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Panel1.Controls.Add(Me.NumericUpDown1)
        Me.Panel1.Controls.Add(Me.RadioButton2)
        Me.Panel1.Controls.Add(Me.RadioButton1)
        Me.Panel1.Location = New System.Drawing.Point(12, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(224, 24)
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.BackColor = System.Drawing.Color.LightGray
        Me.NumericUpDown1.Enabled = False
        Me.NumericUpDown1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.NumericUpDown1.ForeColor = System.Drawing.Color.DimGray
        Me.NumericUpDown1.Location = New System.Drawing.Point(160, 2)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(44, 20)
        Me.NumericUpDown1.TabIndex = 2
        Me.NumericUpDown1.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'RadioButton2
        '
        Me.RadioButton2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.RadioButton2.ForeColor = System.Drawing.Color.Gainsboro
        Me.RadioButton2.Location = New System.Drawing.Point(88, 4)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(64, 16)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.Text = "RadioButton2"
        '
        'RadioButton1
        '
        Me.RadioButton1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.RadioButton1.ForeColor = System.Drawing.Color.Gainsboro
        Me.RadioButton1.Location = New System.Drawing.Point(4, 4)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(80, 16)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.Text = "RadioButton1"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Panel2.Controls.Add(Me.CheckBox3)
        Me.Panel2.Controls.Add(Me.CheckBox2)
        Me.Panel2.Controls.Add(Me.CheckBox1)
        Me.Panel2.Location = New System.Drawing.Point(12, 68)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(224, 64)
        '
        'CheckBox3
        '
        Me.CheckBox3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.CheckBox3.ForeColor = System.Drawing.Color.Gainsboro
        Me.CheckBox3.Location = New System.Drawing.Point(0, 44)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(220, 16)
        Me.CheckBox3.TabIndex = 5
        Me.CheckBox3.Text = "CheckBox3"
        '
        'CheckBox2
        '
        Me.CheckBox2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.CheckBox2.ForeColor = System.Drawing.Color.Gainsboro
        Me.CheckBox2.Location = New System.Drawing.Point(0, 24)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(220, 16)
        Me.CheckBox2.TabIndex = 4
        Me.CheckBox2.Text = "CheckBox2"
        '
        'CheckBox1
        '
        Me.CheckBox1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.CheckBox1.ForeColor = System.Drawing.Color.Gainsboro
        Me.CheckBox1.Location = New System.Drawing.Point(0, 4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(220, 16)
        Me.CheckBox1.TabIndex = 3
        Me.CheckBox1.Text = "CheckBox1"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label11.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label11.Location = New System.Drawing.Point(8, 52)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(228, 16)
        Me.Label11.Text = "Label11"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label10.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label10.Location = New System.Drawing.Point(8, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(228, 16)
        Me.Label10.Text = "Label10"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.TextBox4)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.PictureBox6)
        Me.TabPage2.Location = New System.Drawing.Point(0, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(232, 214)
        Me.TabPage2.Text = "TabPage2"
        '
        'TextBox4
        '
        Me.TextBox4.BackColor = System.Drawing.Color.LightGray
        Me.TextBox4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox4.ForeColor = System.Drawing.Color.DimGray
        Me.TextBox4.Location = New System.Drawing.Point(16, 28)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(196, 19)
        Me.TextBox4.TabIndex = 0
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label14.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label14.Location = New System.Drawing.Point(8, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(228, 16)
        Me.Label14.Text = "Label14"
        '
        'PictureBox6
        '
        Me.PictureBox6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(196, 177)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'panelvideorecord
        '
        Me.panelvideorecord.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelvideorecord.BackColor = System.Drawing.Color.DimGray
        Me.panelvideorecord.Controls.Add(Me.UcLiveViewer22)
        Me.panelvideorecord.Controls.Add(Me.panelvideorecordcontrol)
        Me.panelvideorecord.Controls.Add(Me.panelvideorecordptz)
        Me.panelvideorecord.Location = New System.Drawing.Point(0, 0)
        Me.panelvideorecord.Name = "panelvideorecord"
        Me.panelvideorecord.Size = New System.Drawing.Size(240, 268)
        Me.panelvideorecord.Visible = False
        '
        'UcLiveViewer22
        '
        Me.UcLiveViewer22.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcLiveViewer22.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UcLiveViewer22.Location = New System.Drawing.Point(0, 28)
        Me.UcLiveViewer22.Name = "UcLiveViewer22"
        Me.UcLiveViewer22.Size = New System.Drawing.Size(240, 212)
        Me.UcLiveViewer22.TabIndex = 4
        '
        'panelvideorecordcontrol
        '
        Me.panelvideorecordcontrol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelvideorecordcontrol.BackColor = System.Drawing.Color.DimGray
        Me.panelvideorecordcontrol.Controls.Add(Me.ComboBox2)
        Me.panelvideorecordcontrol.Controls.Add(Me.Label13)
        Me.panelvideorecordcontrol.Controls.Add(Me.UcReplayController1)
        Me.panelvideorecordcontrol.Location = New System.Drawing.Point(0, 240)
        Me.panelvideorecordcontrol.Name = "panelvideorecordcontrol"
        Me.panelvideorecordcontrol.Size = New System.Drawing.Size(240, 28)
        '
        'ComboBox2
        '
        Me.ComboBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox2.BackColor = System.Drawing.Color.LightGray
        Me.ComboBox2.ForeColor = System.Drawing.Color.DimGray
        Me.ComboBox2.Items.Add("1:4")
        Me.ComboBox2.Items.Add("1:2")
        Me.ComboBox2.Items.Add("1:1")
        Me.ComboBox2.Items.Add("2:1")
        Me.ComboBox2.Items.Add("4:1")
        Me.ComboBox2.Location = New System.Drawing.Point(192, 4)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(44, 22)
        Me.ComboBox2.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label13.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label13.Location = New System.Drawing.Point(4, 6)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(48, 16)
        '
        'UcReplayController1
        '
        Me.UcReplayController1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.UcReplayController1.BackColor = System.Drawing.Color.DimGray
        Me.UcReplayController1.Location = New System.Drawing.Point(53, 0)
        Me.UcReplayController1.Name = "UcReplayController1"
        Me.UcReplayController1.Size = New System.Drawing.Size(134, 28)
        Me.UcReplayController1.TabIndex = 0
        '
        'panelvideorecordptz
        '
        Me.panelvideorecordptz.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelvideorecordptz.BackColor = System.Drawing.Color.DimGray
        Me.panelvideorecordptz.Controls.Add(Me.LinkLabel1)
        Me.panelvideorecordptz.Controls.Add(Me.Button8)
        Me.panelvideorecordptz.Controls.Add(Me.UcImageButton3)
        Me.panelvideorecordptz.Controls.Add(Me.UcImageButton4)
        Me.panelvideorecordptz.Controls.Add(Me.IcFixedPicture3)
        Me.panelvideorecordptz.Controls.Add(Me.IcFixedPicture4)
        Me.panelvideorecordptz.Location = New System.Drawing.Point(0, 0)
        Me.panelvideorecordptz.Name = "panelvideorecordptz"
        Me.panelvideorecordptz.Size = New System.Drawing.Size(240, 28)
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.LinkLabel1.BackColor = System.Drawing.Color.DimGray
        Me.LinkLabel1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Underline)
        Me.LinkLabel1.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.LinkLabel1.Location = New System.Drawing.Point(72, 8)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(96, 16)
        Me.LinkLabel1.TabIndex = 2
        Me.LinkLabel1.Text = "LinkLabel1"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button8
        '
        Me.Button8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button8.BackColor = System.Drawing.Color.Gray
        Me.Button8.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Button8.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button8.Location = New System.Drawing.Point(192, 4)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(20, 20)
        Me.Button8.TabIndex = 3
        Me.Button8.Tag = ""
        Me.Button8.Text = " S"
        '
        'UcImageButton3
        '
        Me.UcImageButton3.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton3.Images1 = Me.dzoomoutimages1
        Me.UcImageButton3.Images2 = Me.dzoomoutimages2
        Me.UcImageButton3.Location = New System.Drawing.Point(28, 4)
        Me.UcImageButton3.Name = "UcImageButton3"
        Me.UcImageButton3.Size = New System.Drawing.Size(20, 20)
        Me.UcImageButton3.TabIndex = 1
        Me.UcImageButton3.Tag = "0"
        '
        'UcImageButton4
        '
        Me.UcImageButton4.BackColor = System.Drawing.Color.DimGray
        Me.UcImageButton4.Images1 = Me.dzoominimages1
        Me.UcImageButton4.Images2 = Me.dzoominimages2
        Me.UcImageButton4.Location = New System.Drawing.Point(4, 4)
        Me.UcImageButton4.Name = "UcImageButton4"
        Me.UcImageButton4.Size = New System.Drawing.Size(20, 20)
        Me.UcImageButton4.TabIndex = 0
        Me.UcImageButton4.Tag = "0"
        '
        'IcFixedPicture3
        '
        Me.IcFixedPicture3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IcFixedPicture3.AnchorMargin = New System.Drawing.Size(4, 4)
        Me.IcFixedPicture3.Image = CType(resources.GetObject("IcFixedPicture3.Image"), System.Drawing.Image)
        Me.IcFixedPicture3.Location = New System.Drawing.Point(216, 4)
        Me.IcFixedPicture3.Name = "IcFixedPicture3"
        Me.IcFixedPicture3.Size = New System.Drawing.Size(20, 20)
        Me.IcFixedPicture3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.IcFixedPicture3.Tag = "0"
        '
        'IcFixedPicture4
        '
        Me.IcFixedPicture4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IcFixedPicture4.AnchorMargin = New System.Drawing.Size(4, 4)
        Me.IcFixedPicture4.Image = CType(resources.GetObject("IcFixedPicture4.Image"), System.Drawing.Image)
        Me.IcFixedPicture4.Location = New System.Drawing.Point(216, 4)
        Me.IcFixedPicture4.Name = "IcFixedPicture4"
        Me.IcFixedPicture4.Size = New System.Drawing.Size(20, 20)
        Me.IcFixedPicture4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.IcFixedPicture4.Tag = "0"
        Me.IcFixedPicture4.Visible = False
        '
        'panelrecord
        '
        Me.panelrecord.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelrecord.BackColor = System.Drawing.Color.DimGray
        Me.panelrecord.Controls.Add(Me.Panel5)
        Me.panelrecord.Controls.Add(Me.Panel4)
        Me.panelrecord.Location = New System.Drawing.Point(0, 0)
        Me.panelrecord.Name = "panelrecord"
        Me.panelrecord.Size = New System.Drawing.Size(240, 268)
        Me.panelrecord.Visible = False
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BackColor = System.Drawing.Color.DimGray
        Me.Panel5.Controls.Add(Me.Label12)
        Me.Panel5.Controls.Add(Me.LinkLabel2)
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(240, 28)
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label12.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label12.Location = New System.Drawing.Point(4, 8)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(100, 16)
        '
        'LinkLabel2
        '
        Me.LinkLabel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel2.BackColor = System.Drawing.Color.DimGray
        Me.LinkLabel2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Underline)
        Me.LinkLabel2.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.LinkLabel2.Location = New System.Drawing.Point(140, 8)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(96, 16)
        Me.LinkLabel2.TabIndex = 0
        Me.LinkLabel2.Text = "LinkLabel2"
        Me.LinkLabel2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Panel4.Controls.Add(Me.ListBox1)
        Me.Panel4.Controls.Add(Me.UcSimpleGrid1)
        Me.Panel4.Location = New System.Drawing.Point(0, 28)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(240, 240)
        '
        'ListBox1
        '
        Me.ListBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.ListBox1.BackColor = System.Drawing.Color.LightGray
        Me.ListBox1.Font = New System.Drawing.Font("Tahoma", 7.5!, System.Drawing.FontStyle.Regular)
        Me.ListBox1.ForeColor = System.Drawing.Color.DimGray
        Me.ListBox1.Location = New System.Drawing.Point(14, 112)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(211, 122)
        Me.ListBox1.TabIndex = 1
        '
        'UcSimpleGrid1
        '
        Me.UcSimpleGrid1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.UcSimpleGrid1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UcSimpleGrid1.Location = New System.Drawing.Point(14, 4)
        Me.UcSimpleGrid1.Name = "UcSimpleGrid1"
        Me.UcSimpleGrid1.Size = New System.Drawing.Size(211, 106)
        Me.UcSimpleGrid1.TabIndex = 0
        '
        'panellogin
        '
        Me.panellogin.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panellogin.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.panellogin.Controls.Add(Me.Label7)
        Me.panellogin.Controls.Add(Me.Button1)
        Me.panellogin.Controls.Add(Me.PictureBox4)
        Me.panellogin.Controls.Add(Me.Label6)
        Me.panellogin.Controls.Add(Me.Label5)
        Me.panellogin.Controls.Add(Me.TextBox3)
        Me.panellogin.Controls.Add(Me.TextBox2)
        Me.panellogin.Controls.Add(Me.Label3)
        Me.panellogin.Controls.Add(Me.TextBox1)
        Me.panellogin.Controls.Add(Me.Label4)
        Me.panellogin.Location = New System.Drawing.Point(0, 0)
        Me.panellogin.Name = "panellogin"
        Me.panellogin.Size = New System.Drawing.Size(240, 268)
        Me.panellogin.Visible = False
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label7.Location = New System.Drawing.Point(8, 160)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(224, 32)
        Me.Label7.Text = "Label7"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Label7.Visible = False
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Button1.BackColor = System.Drawing.Color.Gray
        Me.Button1.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Button1.Location = New System.Drawing.Point(84, 128)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(72, 24)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Button1"
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(4, 4)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label6.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label6.Location = New System.Drawing.Point(4, 104)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 16)
        Me.Label6.Text = "Label6"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label5.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label5.Location = New System.Drawing.Point(4, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.Text = "Label5"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TextBox3
        '
        Me.TextBox3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.TextBox3.BackColor = System.Drawing.Color.LightGray
        Me.TextBox3.ForeColor = System.Drawing.Color.DimGray
        Me.TextBox3.Location = New System.Drawing.Point(64, 100)
        Me.TextBox3.MaxLength = 100
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(112, 21)
        Me.TextBox3.TabIndex = 2
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.TextBox2.BackColor = System.Drawing.Color.LightGray
        Me.TextBox2.ForeColor = System.Drawing.Color.DimGray
        Me.TextBox2.Location = New System.Drawing.Point(64, 72)
        Me.TextBox2.MaxLength = 100
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox2.Size = New System.Drawing.Size(112, 21)
        Me.TextBox2.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label3.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label3.Location = New System.Drawing.Point(4, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.Text = "Label3"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.TextBox1.BackColor = System.Drawing.Color.LightGray
        Me.TextBox1.ForeColor = System.Drawing.Color.DimGray
        Me.TextBox1.Location = New System.Drawing.Point(64, 44)
        Me.TextBox1.MaxLength = 100
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(112, 21)
        Me.TextBox1.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label4.Location = New System.Drawing.Point(4, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(232, 16)
        Me.Label4.Text = "Label4"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'fObserver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.DimGray
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.panelwelcome)
        Me.Controls.Add(Me.panelvideolive)
        Me.Controls.Add(Me.panellogin)
        Me.Controls.Add(Me.panelsetup)
        Me.Controls.Add(Me.panelvideorecord)
        Me.Controls.Add(Me.panelrecord)
        Me.Controls.Add(Me.panellist)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "fObserver"
        Me.Text = "NORTEVIO Mobile Observer"
        Me.panelvideolive.ResumeLayout(False)
        Me.panelvideoliveptz.ResumeLayout(False)
        Me.panelvideoliveoutput.ResumeLayout(False)
        Me.panellist.ResumeLayout(False)
        Me.panelwelcome.ResumeLayout(False)
        Me.panelsetup.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.panelvideorecord.ResumeLayout(False)
        Me.panelvideorecordcontrol.ResumeLayout(False)
        Me.panelvideorecordptz.ResumeLayout(False)
        Me.panelrecord.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.panellogin.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
