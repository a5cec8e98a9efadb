Imports System
Imports System.IO
Imports System.IO.FileStream
Imports System.IO.File
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds the main window of a map tool, where a .map file is opened and meta data is saved to
    ''' or loaded from .data files. InitializeComponent creates every control, dialog and the
    ''' File/Tools/Options/About menu, then adds group-box children before the form's own controls,
    ''' so layout runs once when it resumes. The Tools menu and some controls start hidden or
    ''' disabled. WithEvents lets handlers bind with Handles.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents freespace As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    ''' <summary>
    ''' Set as the form's Menu, with top items in index order File, Tools, Options, About.
    ''' </summary>
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Options menu: Show Dependencies and Fix Missing both start checked.
    ''' </summary>
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A menu item whose text is "-" draws as a separator line.
    ''' </summary>
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Tools menu, kept invisible from startup.
    ''' </summary>
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.filename1 = New System.Windows.Forms.TextBox()
        Me.magic1 = New System.Windows.Forms.TextBox()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.tagtype1 = New System.Windows.Forms.ComboBox()
        Me.tagtype2 = New System.Windows.Forms.ComboBox()
        Me.tagtype3 = New System.Windows.Forms.ComboBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tagtypex = New System.Windows.Forms.ComboBox()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.tagtypex2 = New System.Windows.Forms.ComboBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.recursive = New System.Windows.Forms.CheckBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.namebox = New System.Windows.Forms.TextBox()
        Me.offset = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ident = New System.Windows.Forms.TextBox()
        Me.metasize = New System.Windows.Forms.TextBox()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem12 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem13 = New System.Windows.Forms.MenuItem()
        Me.MenuItem14 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem15 = New System.Windows.Forms.MenuItem()
        Me.MenuItem16 = New System.Windows.Forms.MenuItem()
        Me.MenuItem17 = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.askto = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.rawdata = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.rawdata2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.prog = New System.Windows.Forms.TextBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.id = New System.Windows.Forms.ComboBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.freespace = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'filename1
        '
        Me.filename1.BackColor = System.Drawing.Color.White
        Me.filename1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.filename1.Enabled = False
        Me.filename1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.filename1.ForeColor = System.Drawing.Color.Black
        Me.filename1.Location = New System.Drawing.Point(4, 4)
        Me.filename1.Name = "filename1"
        Me.filename1.Size = New System.Drawing.Size(248, 20)
        Me.filename1.TabIndex = 1
        Me.filename1.Text = ""
        '
        'magic1
        '
        Me.magic1.BackColor = System.Drawing.Color.White
        Me.magic1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.magic1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.magic1.ForeColor = System.Drawing.Color.Black
        Me.magic1.Location = New System.Drawing.Point(300, 4)
        Me.magic1.Name = "magic1"
        Me.magic1.Size = New System.Drawing.Size(72, 20)
        Me.magic1.TabIndex = 5
        Me.magic1.Text = ""
        Me.magic1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TreeView1
        '
        Me.TreeView1.BackColor = System.Drawing.Color.White
        Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TreeView1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView1.ImageIndex = -1
        Me.TreeView1.Location = New System.Drawing.Point(4, 52)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.SelectedImageIndex = -1
        Me.TreeView1.Size = New System.Drawing.Size(368, 244)
        Me.TreeView1.TabIndex = 6
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Map File(*.map)|*.map"
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.White
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(392, 356)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(112, 20)
        Me.Button3.TabIndex = 15
        Me.Button3.Text = "Save Meta"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(260, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 16)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Magic:"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "Meta Data(*.data)|*.data"
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.Filter = "Meta Data(*.data)|*.data"
        '
        'tagtype1
        '
        Me.tagtype1.BackColor = System.Drawing.Color.White
        Me.tagtype1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tagtype1.Enabled = False
        Me.tagtype1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tagtype1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.tagtype1.ItemHeight = 14
        Me.tagtype1.Location = New System.Drawing.Point(4, 12)
        Me.tagtype1.MaxDropDownItems = 100
        Me.tagtype1.Name = "tagtype1"
        Me.tagtype1.Size = New System.Drawing.Size(64, 22)
        Me.tagtype1.Sorted = True
        Me.tagtype1.TabIndex = 18
        '
        'tagtype2
        '
        Me.tagtype2.BackColor = System.Drawing.Color.White
        Me.tagtype2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tagtype2.Enabled = False
        Me.tagtype2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tagtype2.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.tagtype2.ItemHeight = 14
        Me.tagtype2.Location = New System.Drawing.Point(4, 36)
        Me.tagtype2.MaxDropDownItems = 100
        Me.tagtype2.Name = "tagtype2"
        Me.tagtype2.Size = New System.Drawing.Size(64, 22)
        Me.tagtype2.Sorted = True
        Me.tagtype2.TabIndex = 19
        '
        'tagtype3
        '
        Me.tagtype3.BackColor = System.Drawing.Color.White
        Me.tagtype3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tagtype3.Enabled = False
        Me.tagtype3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tagtype3.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.tagtype3.ItemHeight = 14
        Me.tagtype3.Location = New System.Drawing.Point(4, 60)
        Me.tagtype3.MaxDropDownItems = 100
        Me.tagtype3.Name = "tagtype3"
        Me.tagtype3.Size = New System.Drawing.Size(64, 22)
        Me.tagtype3.Sorted = True
        Me.tagtype3.TabIndex = 20
        '
        'label1
        '
        Me.label1.BackColor = System.Drawing.Color.Transparent
        Me.label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.Location = New System.Drawing.Point(392, 84)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(40, 16)
        Me.label1.TabIndex = 22
        Me.label1.Text = "Offset:"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(392, 132)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Size:"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(392, 108)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Ident:"
        '
        'tagtypex
        '
        Me.tagtypex.BackColor = System.Drawing.Color.White
        Me.tagtypex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tagtypex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tagtypex.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.tagtypex.ItemHeight = 14
        Me.tagtypex.Location = New System.Drawing.Point(4, 460)
        Me.tagtypex.MaxDropDownItems = 100
        Me.tagtypex.Name = "tagtypex"
        Me.tagtypex.Size = New System.Drawing.Size(56, 22)
        Me.tagtypex.Sorted = True
        Me.tagtypex.TabIndex = 30
        '
        'ListBox1
        '
        Me.ListBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.ItemHeight = 14
        Me.ListBox1.Location = New System.Drawing.Point(4, 300)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(368, 156)
        Me.ListBox1.TabIndex = 31
        '
        'tagtypex2
        '
        Me.tagtypex2.BackColor = System.Drawing.Color.White
        Me.tagtypex2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tagtypex2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tagtypex2.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.tagtypex2.ItemHeight = 14
        Me.tagtypex2.Location = New System.Drawing.Point(60, 460)
        Me.tagtypex2.MaxDropDownItems = 100
        Me.tagtypex2.Name = "tagtypex2"
        Me.tagtypex2.Size = New System.Drawing.Size(312, 22)
        Me.tagtypex2.Sorted = True
        Me.tagtypex2.TabIndex = 32
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.Color.White
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(392, 460)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(112, 20)
        Me.Button4.TabIndex = 33
        Me.Button4.Text = "Swap"
        '
        'recursive
        '
        Me.recursive.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.recursive.Location = New System.Drawing.Point(516, 304)
        Me.recursive.Name = "recursive"
        Me.recursive.Size = New System.Drawing.Size(80, 16)
        Me.recursive.TabIndex = 34
        Me.recursive.Text = "Recursive"
        Me.recursive.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.recursive.Visible = False
        '
        'namebox
        '
        Me.namebox.BackColor = System.Drawing.Color.White
        Me.namebox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.namebox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.namebox.ForeColor = System.Drawing.Color.Black
        Me.namebox.Location = New System.Drawing.Point(4, 28)
        Me.namebox.Name = "namebox"
        Me.namebox.Size = New System.Drawing.Size(368, 20)
        Me.namebox.TabIndex = 35
        Me.namebox.Text = ""
        '
        'offset
        '
        Me.offset.BackColor = System.Drawing.Color.White
        Me.offset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.offset.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.offset.ForeColor = System.Drawing.Color.Black
        Me.offset.Location = New System.Drawing.Point(432, 84)
        Me.offset.Name = "offset"
        Me.offset.Size = New System.Drawing.Size(72, 20)
        Me.offset.TabIndex = 36
        Me.offset.Text = ""
        Me.offset.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.tagtype3)
        Me.GroupBox1.Controls.Add(Me.tagtype2)
        Me.GroupBox1.Controls.Add(Me.tagtype1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(432, 152)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(72, 88)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = False
        '
        'ident
        '
        Me.ident.BackColor = System.Drawing.Color.White
        Me.ident.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ident.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ident.ForeColor = System.Drawing.Color.Black
        Me.ident.Location = New System.Drawing.Point(432, 108)
        Me.ident.Name = "ident"
        Me.ident.Size = New System.Drawing.Size(72, 20)
        Me.ident.TabIndex = 37
        Me.ident.Text = ""
        Me.ident.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'metasize
        '
        Me.metasize.BackColor = System.Drawing.Color.White
        Me.metasize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.metasize.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.metasize.ForeColor = System.Drawing.Color.Black
        Me.metasize.Location = New System.Drawing.Point(432, 132)
        Me.metasize.Name = "metasize"
        Me.metasize.Size = New System.Drawing.Size(72, 20)
        Me.metasize.TabIndex = 38
        Me.metasize.Text = ""
        Me.metasize.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem15, Me.MenuItem6, Me.MenuItem5})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem3, Me.MenuItem12, Me.MenuItem2, Me.MenuItem13, Me.MenuItem14, Me.MenuItem4})
        Me.MenuItem1.Text = "File"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 0
        Me.MenuItem3.Text = "Open"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 1
        Me.MenuItem12.Text = "Close"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "-"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 3
        Me.MenuItem13.Text = "Magic Calculator"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 4
        Me.MenuItem14.Text = "-"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 5
        Me.MenuItem4.Text = "Exit"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 1
        Me.MenuItem15.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem16, Me.MenuItem17})
        Me.MenuItem15.Text = "Tools"
        Me.MenuItem15.Visible = False
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 0
        Me.MenuItem16.Text = "Tag Adder"
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 1
        Me.MenuItem17.Text = "Move map stuff"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 2
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem9, Me.MenuItem10, Me.MenuItem11, Me.askto})
        Me.MenuItem6.Text = "Options"
        '
        'MenuItem9
        '
        Me.MenuItem9.Checked = True
        Me.MenuItem9.Index = 0
        Me.MenuItem9.RadioCheck = True
        Me.MenuItem9.Text = "Show Dependencies"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 1
        Me.MenuItem10.RadioCheck = True
        Me.MenuItem10.Text = "Show Lone ID's"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 2
        Me.MenuItem11.Text = "-"
        '
        'askto
        '
        Me.askto.Checked = True
        Me.askto.Index = 3
        Me.askto.RadioCheck = True
        Me.askto.Text = "Fix Missing"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 3
        Me.MenuItem5.Text = "About"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(4, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 24)
        Me.Label5.TabIndex = 39
        Me.Label5.Text = "Size:"
        '
        'rawdata
        '
        Me.rawdata.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rawdata.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rawdata.Location = New System.Drawing.Point(36, 16)
        Me.rawdata.Name = "rawdata"
        Me.rawdata.Size = New System.Drawing.Size(72, 16)
        Me.rawdata.TabIndex = 40
        Me.rawdata.Text = "0"
        Me.rawdata.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.rawdata2)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.rawdata)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(392, 300)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(112, 52)
        Me.GroupBox2.TabIndex = 41
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Raw Data:"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(4, 32)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(32, 16)
        Me.Label6.TabIndex = 41
        Me.Label6.Text = "Size:"
        '
        'rawdata2
        '
        Me.rawdata2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rawdata2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rawdata2.Location = New System.Drawing.Point(36, 32)
        Me.rawdata2.Name = "rawdata2"
        Me.rawdata2.Size = New System.Drawing.Size(72, 16)
        Me.rawdata2.TabIndex = 42
        Me.rawdata2.Text = "0"
        Me.rawdata2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.White
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(392, 380)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(112, 20)
        Me.Button1.TabIndex = 42
        Me.Button1.Text = "Inject Meta"
        '
        'Button5
        '
        Me.Button5.BackColor = System.Drawing.Color.White
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(392, 244)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(112, 24)
        Me.Button5.TabIndex = 43
        Me.Button5.Text = "Save Changes"
        '
        'prog
        '
        Me.prog.Location = New System.Drawing.Point(528, 32)
        Me.prog.Name = "prog"
        Me.prog.Size = New System.Drawing.Size(104, 22)
        Me.prog.TabIndex = 45
        Me.prog.Text = "0"
        Me.prog.Visible = False
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.Color.White
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.Location = New System.Drawing.Point(392, 436)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(112, 20)
        Me.Button6.TabIndex = 47
        Me.Button6.Text = "Mass Swap"
        '
        'id
        '
        Me.id.BackColor = System.Drawing.Color.White
        Me.id.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.id.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.id.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.id.ItemHeight = 14
        Me.id.Location = New System.Drawing.Point(528, 56)
        Me.id.MaxDropDownItems = 100
        Me.id.Name = "id"
        Me.id.Size = New System.Drawing.Size(88, 22)
        Me.id.TabIndex = 48
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(376, 4)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(144, 20)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 49
        '
        'freespace
        '
        Me.freespace.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' 16 high, not 12: Mono draws no text in a label lower than its font's line.
        Me.freespace.Location = New System.Drawing.Point(444, 30)
        Me.freespace.Name = "freespace"
        Me.freespace.Size = New System.Drawing.Size(68, 16)
        Me.freespace.TabIndex = 51
        Me.freespace.Text = "0"
        Me.freespace.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(376, 28)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(144, 20)
        Me.Label7.TabIndex = 52
        Me.Label7.Text = " Free Space:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(376, 52)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(144, 244)
        Me.Panel1.TabIndex = 53
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 15)
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(522, 298)
        Me.Controls.Add(Me.freespace)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.id)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.prog)
        Me.Controls.Add(Me.metasize)
        Me.Controls.Add(Me.ident)
        Me.Controls.Add(Me.offset)
        Me.Controls.Add(Me.namebox)
        Me.Controls.Add(Me.magic1)
        Me.Controls.Add(Me.filename1)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.recursive)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.tagtypex2)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.tagtypex)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' FixedSingle, not FixedToolWindow: Mono draws no main menu on a tool window.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Text = "Xinject"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
