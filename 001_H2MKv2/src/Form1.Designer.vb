Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents file As System.Windows.Forms.MenuItem
    Friend WithEvents close As System.Windows.Forms.MenuItem
    Friend WithEvents haloOne As System.Windows.Forms.MenuItem
    Friend WithEvents haloTwo As System.Windows.Forms.MenuItem
    Friend WithEvents hht As System.Windows.Forms.MenuItem
    Friend WithEvents hmt As System.Windows.Forms.MenuItem
    Friend WithEvents sparkedit As System.Windows.Forms.MenuItem
    Friend WithEvents xinject As System.Windows.Forms.MenuItem
    Friend WithEvents adi As System.Windows.Forms.MenuItem
    Friend WithEvents chtwor As System.Windows.Forms.MenuItem
    Friend WithEvents dotHalo As System.Windows.Forms.MenuItem
    Friend WithEvents htwox As System.Windows.Forms.MenuItem
    Friend WithEvents ppfmake As System.Windows.Forms.MenuItem
    Friend WithEvents ppfpatch As System.Windows.Forms.MenuItem
    Friend WithEvents encrypto As System.Windows.Forms.MenuItem
    Friend WithEvents insolence As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents prometheus As System.Windows.Forms.MenuItem
    Friend WithEvents serenity As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.file = New System.Windows.Forms.MenuItem
        Me.close = New System.Windows.Forms.MenuItem
        Me.haloOne = New System.Windows.Forms.MenuItem
        Me.hht = New System.Windows.Forms.MenuItem
        Me.hmt = New System.Windows.Forms.MenuItem
        Me.sparkedit = New System.Windows.Forms.MenuItem
        Me.xinject = New System.Windows.Forms.MenuItem
        Me.haloTwo = New System.Windows.Forms.MenuItem
        Me.adi = New System.Windows.Forms.MenuItem
        Me.chtwor = New System.Windows.Forms.MenuItem
        Me.dotHalo = New System.Windows.Forms.MenuItem
        Me.htwox = New System.Windows.Forms.MenuItem
        Me.insolence = New System.Windows.Forms.MenuItem
        Me.prometheus = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.serenity = New System.Windows.Forms.MenuItem
        Me.ppfmake = New System.Windows.Forms.MenuItem
        Me.ppfpatch = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.encrypto = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.file, Me.haloOne, Me.haloTwo, Me.MenuItem5, Me.MenuItem6})
        '
        'file
        '
        Me.file.Index = 0
        Me.file.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.close})
        Me.file.Text = "&File"
        '
        'close
        '
        Me.close.Index = 0
        Me.close.Text = "&Close"
        '
        'haloOne
        '
        Me.haloOne.Index = 1
        Me.haloOne.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.hht, Me.hmt, Me.sparkedit, Me.xinject})
        Me.haloOne.Text = "Halo &1"
        '
        'hht
        '
        Me.hht.Index = 0
        Me.hht.Text = "HHT"
        '
        'hmt
        '
        Me.hmt.Index = 1
        Me.hmt.Text = "HMT"
        '
        'sparkedit
        '
        Me.sparkedit.Index = 2
        Me.sparkedit.Text = "Sparkedit"
        '
        'xinject
        '
        Me.xinject.Index = 3
        Me.xinject.Text = "Xinject"
        '
        'haloTwo
        '
        Me.haloTwo.Index = 2
        Me.haloTwo.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.adi, Me.chtwor, Me.dotHalo, Me.htwox, Me.insolence, Me.prometheus})
        Me.haloTwo.Text = "Halo &2"
        '
        'adi
        '
        Me.adi.Index = 0
        Me.adi.Text = "ADI"
        '
        'chtwor
        '
        Me.chtwor.Index = 1
        Me.chtwor.Text = "CH2R"
        '
        'dotHalo
        '
        Me.dotHalo.Index = 2
        Me.dotHalo.Text = "DotHalo"
        '
        'htwox
        '
        Me.htwox.Index = 3
        Me.htwox.Text = "H2X"
        '
        'insolence
        '
        Me.insolence.Index = 4
        Me.insolence.Text = "Insolence"
        '
        'prometheus
        '
        Me.prometheus.Index = 5
        Me.prometheus.Text = "Prometheus"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 3
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.serenity, Me.ppfmake, Me.ppfpatch})
        Me.MenuItem5.Text = "&Patching"
        '
        'serenity
        '
        Me.serenity.Index = 0
        Me.serenity.Text = "Serenity"
        '
        'ppfmake
        '
        Me.ppfmake.Index = 1
        Me.ppfmake.Text = "PPF - Make"
        '
        'ppfpatch
        '
        Me.ppfpatch.Index = 2
        Me.ppfpatch.Text = "PPF - Patch"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 4
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.encrypto})
        Me.MenuItem6.Text = "&Signing"
        '
        'encrypto
        '
        Me.encrypto.Index = 0
        Me.encrypto.Text = "Encryptomatic"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("One Stroke Script LET", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 40)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Written By SampleAuthor"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 4.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(320, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "None of thse applications written by Me, just this parent app, all application cr" & _
        "edit goes to original authors."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(320, 54)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Text = "Halo 2 Modding Kit v 2"
        Me.ResumeLayout(False)

    End Sub

End Class
