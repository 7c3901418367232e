Namespace KalkulatorV1
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TxtBox1 = New System.Windows.Forms.TextBox()
        Me.LblRez = New System.Windows.Forms.Label()
        Me.TxtBox2 = New System.Windows.Forms.TextBox()
        Me.Lbl = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BtnPodijeli = New System.Windows.Forms.Button()
        Me.BtnPomnozi = New System.Windows.Forms.Button()
        Me.BtnOduzmi = New System.Windows.Forms.Button()
        Me.BtnZbroji = New System.Windows.Forms.Button()
        Me.LblJednako = New System.Windows.Forms.Label()
        Me.BtnIzlaz = New System.Windows.Forms.Button()
        Me.BtnAbout = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtBox1
        '
        Me.TxtBox1.Location = New System.Drawing.Point(16, 19)
        Me.TxtBox1.Name = "TxtBox1"
        Me.TxtBox1.Size = New System.Drawing.Size(74, 20)
        Me.TxtBox1.TabIndex = 0
        '
        'LblRez
        '
        Me.LblRez.AutoSize = True
        Me.LblRez.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LblRez.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblRez.Location = New System.Drawing.Point(265, 19)
        Me.LblRez.Name = "LblRez"
        Me.LblRez.Size = New System.Drawing.Size(77, 20)
        Me.LblRez.TabIndex = 1
        Me.LblRez.Text = "Rezultat"
        '
        'TxtBox2
        '
        Me.TxtBox2.Location = New System.Drawing.Point(154, 19)
        Me.TxtBox2.Name = "TxtBox2"
        Me.TxtBox2.Size = New System.Drawing.Size(77, 20)
        Me.TxtBox2.TabIndex = 2
        '
        'Lbl
        '
        Me.Lbl.AutoSize = True
        Me.Lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Lbl.Location = New System.Drawing.Point(96, 19)
        Me.Lbl.Name = "Lbl"
        Me.Lbl.Size = New System.Drawing.Size(52, 20)
        Me.Lbl.TabIndex = 3
        Me.Lbl.Text = "+ - * /"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.LblJednako)
        Me.GroupBox1.Controls.Add(Me.BtnPodijeli)
        Me.GroupBox1.Controls.Add(Me.BtnPomnozi)
        Me.GroupBox1.Controls.Add(Me.BtnOduzmi)
        Me.GroupBox1.Controls.Add(Me.BtnZbroji)
        Me.GroupBox1.Controls.Add(Me.Lbl)
        Me.GroupBox1.Controls.Add(Me.TxtBox2)
        Me.GroupBox1.Controls.Add(Me.LblRez)
        Me.GroupBox1.Controls.Add(Me.TxtBox1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 34)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(365, 96)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        '
        'BtnPodijeli
        '
        Me.BtnPodijeli.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BtnPodijeli.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnPodijeli.Location = New System.Drawing.Point(259, 55)
        Me.BtnPodijeli.Name = "BtnPodijeli"
        Me.BtnPodijeli.Size = New System.Drawing.Size(70, 25)
        Me.BtnPodijeli.TabIndex = 8
        Me.BtnPodijeli.Text = "PODIJELI"
        Me.BtnPodijeli.UseVisualStyleBackColor = False
        '
        'BtnPomnozi
        '
        Me.BtnPomnozi.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BtnPomnozi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnPomnozi.Location = New System.Drawing.Point(180, 55)
        Me.BtnPomnozi.Name = "BtnPomnozi"
        Me.BtnPomnozi.Size = New System.Drawing.Size(73, 25)
        Me.BtnPomnozi.TabIndex = 7
        Me.BtnPomnozi.Text = "POMNOŽI"
        Me.BtnPomnozi.UseVisualStyleBackColor = False
        '
        'BtnOduzmi
        '
        Me.BtnOduzmi.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BtnOduzmi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnOduzmi.Location = New System.Drawing.Point(104, 55)
        Me.BtnOduzmi.Name = "BtnOduzmi"
        Me.BtnOduzmi.Size = New System.Drawing.Size(70, 25)
        Me.BtnOduzmi.TabIndex = 6
        Me.BtnOduzmi.Text = "ODUZMI"
        Me.BtnOduzmi.UseVisualStyleBackColor = False
        '
        'BtnZbroji
        '
        Me.BtnZbroji.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BtnZbroji.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnZbroji.Location = New System.Drawing.Point(27, 55)
        Me.BtnZbroji.Name = "BtnZbroji"
        Me.BtnZbroji.Size = New System.Drawing.Size(70, 25)
        Me.BtnZbroji.TabIndex = 5
        Me.BtnZbroji.Text = "ZBROJI"
        Me.BtnZbroji.UseVisualStyleBackColor = False
        '
        'LblJednako
        '
        Me.LblJednako.AutoSize = True
        Me.LblJednako.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblJednako.Location = New System.Drawing.Point(228, 19)
        Me.LblJednako.Name = "LblJednako"
        Me.LblJednako.Size = New System.Drawing.Size(29, 20)
        Me.LblJednako.TabIndex = 9
        Me.LblJednako.Text = "  ="
        '
        'BtnIzlaz
        '
        Me.BtnIzlaz.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.BtnIzlaz.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnIzlaz.Location = New System.Drawing.Point(309, 4)
        Me.BtnIzlaz.Name = "BtnIzlaz"
        Me.BtnIzlaz.Size = New System.Drawing.Size(65, 24)
        Me.BtnIzlaz.TabIndex = 10
        Me.BtnIzlaz.Text = "IZLAZ"
        Me.BtnIzlaz.UseVisualStyleBackColor = False
        '
        'BtnAbout
        '
        Me.BtnAbout.BackColor = System.Drawing.Color.MediumTurquoise
        Me.BtnAbout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BtnAbout.Location = New System.Drawing.Point(14, 4)
        Me.BtnAbout.Name = "BtnAbout"
        Me.BtnAbout.Size = New System.Drawing.Size(98, 24)
        Me.BtnAbout.TabIndex = 11
        Me.BtnAbout.Text = "O programu..."
        Me.BtnAbout.UseVisualStyleBackColor = False
        '
        'Frm1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(386, 139)
        Me.Controls.Add(Me.BtnIzlaz)
        Me.Controls.Add(Me.BtnAbout)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "Frm1"
        Me.Text = "Kalkulator v1.0"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TxtBox1 As System.Windows.Forms.TextBox
    Friend WithEvents LblRez As System.Windows.Forms.Label
    Friend WithEvents TxtBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Lbl As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnZbroji As System.Windows.Forms.Button
    Friend WithEvents BtnOduzmi As System.Windows.Forms.Button
    Friend WithEvents BtnPomnozi As System.Windows.Forms.Button
    Friend WithEvents BtnPodijeli As System.Windows.Forms.Button
    Friend WithEvents BtnIzlaz As System.Windows.Forms.Button
    Friend WithEvents LblJednako As System.Windows.Forms.Label
    Friend WithEvents BtnAbout As System.Windows.Forms.Button

End Class
End Namespace
