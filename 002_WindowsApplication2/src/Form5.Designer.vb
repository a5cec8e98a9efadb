Option Explicit On
Partial Class Form5
    Inherits System.Windows.Forms.Form

    Friend WithEvents missingname As System.Windows.Forms.Label
    Friend WithEvents tagtypex As System.Windows.Forms.ComboBox
    Friend WithEvents tagtypex2 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.missingname = New System.Windows.Forms.Label
        Me.tagtypex = New System.Windows.Forms.ComboBox
        Me.tagtypex2 = New System.Windows.Forms.ComboBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'missingname
        '
        Me.missingname.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.missingname.Location = New System.Drawing.Point(4, 4)
        Me.missingname.Name = "missingname"
        Me.missingname.Size = New System.Drawing.Size(368, 16)
        Me.missingname.TabIndex = 0
        '
        'tagtypex
        '
        Me.tagtypex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tagtypex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tagtypex.Location = New System.Drawing.Point(4, 24)
        Me.tagtypex.MaxDropDownItems = 100
        Me.tagtypex.Name = "tagtypex"
        Me.tagtypex.Size = New System.Drawing.Size(56, 22)
        Me.tagtypex.TabIndex = 1
        '
        'tagtypex2
        '
        Me.tagtypex2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tagtypex2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tagtypex2.Location = New System.Drawing.Point(60, 24)
        Me.tagtypex2.MaxDropDownItems = 100
        Me.tagtypex2.Name = "tagtypex2"
        Me.tagtypex2.Size = New System.Drawing.Size(312, 22)
        Me.tagtypex2.TabIndex = 2
        '
        'CheckBox1
        '
        Me.CheckBox1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(4, 52)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(184, 16)
        Me.CheckBox1.TabIndex = 3
        Me.CheckBox1.Text = "Same answer for this tag"
        '
        'CheckBox2
        '
        Me.CheckBox2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox2.Location = New System.Drawing.Point(192, 52)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(120, 16)
        Me.CheckBox2.TabIndex = 4
        Me.CheckBox2.Text = "Fix reference"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.LightGray
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(316, 50)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(56, 20)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "OK"
        '
        'Form5
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(376, 74)
        Me.Controls.Add(Me.missingname)
        Me.Controls.Add(Me.tagtypex)
        Me.Controls.Add(Me.tagtypex2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Form5"
        Me.Text = "Fix Missing"
        Me.ResumeLayout(False)

    End Sub
End Class
