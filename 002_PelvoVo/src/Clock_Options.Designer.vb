<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Clock_Options
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Clock_Options))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Red = New System.Windows.Forms.PictureBox()
        Me.LightPurple = New System.Windows.Forms.PictureBox()
        Me.LightAqua = New System.Windows.Forms.PictureBox()
        Me.Orange = New System.Windows.Forms.PictureBox()
        Me.Silver = New System.Windows.Forms.PictureBox()
        Me.Pink = New System.Windows.Forms.PictureBox()
        Me.Blue = New System.Windows.Forms.PictureBox()
        Me.DarkRed = New System.Windows.Forms.PictureBox()
        Me.Purple = New System.Windows.Forms.PictureBox()
        Me.LightGreen = New System.Windows.Forms.PictureBox()
        Me.Green = New System.Windows.Forms.PictureBox()
        Me.Violet = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.Red, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LightPurple, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LightAqua, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Orange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Silver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pink, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Blue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DarkRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Purple, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LightGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Green, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Violet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(487, 241)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(68, 35)
        Me.Button2.TabIndex = 68
        Me.Button2.Text = "Apply"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(395, 241)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(68, 35)
        Me.Button1.TabIndex = 69
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Red
        '
        Me.Red.Image = CType(resources.GetObject("Red.Image"), System.Drawing.Image)
        Me.Red.Location = New System.Drawing.Point(395, 38)
        Me.Red.Name = "Red"
        Me.Red.Size = New System.Drawing.Size(68, 77)
        Me.Red.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Red.TabIndex = 64
        Me.Red.TabStop = False
        '
        'LightPurple
        '
        Me.LightPurple.Image = CType(resources.GetObject("LightPurple.Image"), System.Drawing.Image)
        Me.LightPurple.Location = New System.Drawing.Point(395, 134)
        Me.LightPurple.Name = "LightPurple"
        Me.LightPurple.Size = New System.Drawing.Size(68, 77)
        Me.LightPurple.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.LightPurple.TabIndex = 66
        Me.LightPurple.TabStop = False
        '
        'LightAqua
        '
        Me.LightAqua.Image = CType(resources.GetObject("LightAqua.Image"), System.Drawing.Image)
        Me.LightAqua.Location = New System.Drawing.Point(487, 38)
        Me.LightAqua.Name = "LightAqua"
        Me.LightAqua.Size = New System.Drawing.Size(68, 77)
        Me.LightAqua.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.LightAqua.TabIndex = 56
        Me.LightAqua.TabStop = False
        '
        'Orange
        '
        Me.Orange.Image = CType(resources.GetObject("Orange.Image"), System.Drawing.Image)
        Me.Orange.Location = New System.Drawing.Point(205, 134)
        Me.Orange.Name = "Orange"
        Me.Orange.Size = New System.Drawing.Size(68, 77)
        Me.Orange.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Orange.TabIndex = 58
        Me.Orange.TabStop = False
        '
        'Silver
        '
        Me.Silver.Image = CType(resources.GetObject("Silver.Image"), System.Drawing.Image)
        Me.Silver.Location = New System.Drawing.Point(300, 38)
        Me.Silver.Name = "Silver"
        Me.Silver.Size = New System.Drawing.Size(68, 77)
        Me.Silver.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Silver.TabIndex = 63
        Me.Silver.TabStop = False
        '
        'Pink
        '
        Me.Pink.Image = CType(resources.GetObject("Pink.Image"), System.Drawing.Image)
        Me.Pink.Location = New System.Drawing.Point(300, 134)
        Me.Pink.Name = "Pink"
        Me.Pink.Size = New System.Drawing.Size(68, 77)
        Me.Pink.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pink.TabIndex = 65
        Me.Pink.TabStop = False
        '
        'Blue
        '
        Me.Blue.Image = CType(resources.GetObject("Blue.Image"), System.Drawing.Image)
        Me.Blue.Location = New System.Drawing.Point(15, 38)
        Me.Blue.Name = "Blue"
        Me.Blue.Size = New System.Drawing.Size(68, 77)
        Me.Blue.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Blue.TabIndex = 59
        Me.Blue.TabStop = False
        '
        'DarkRed
        '
        Me.DarkRed.Image = CType(resources.GetObject("DarkRed.Image"), System.Drawing.Image)
        Me.DarkRed.Location = New System.Drawing.Point(110, 134)
        Me.DarkRed.Name = "DarkRed"
        Me.DarkRed.Size = New System.Drawing.Size(68, 77)
        Me.DarkRed.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.DarkRed.TabIndex = 57
        Me.DarkRed.TabStop = False
        '
        'Purple
        '
        Me.Purple.Image = CType(resources.GetObject("Purple.Image"), System.Drawing.Image)
        Me.Purple.Location = New System.Drawing.Point(205, 38)
        Me.Purple.Name = "Purple"
        Me.Purple.Size = New System.Drawing.Size(68, 77)
        Me.Purple.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Purple.TabIndex = 62
        Me.Purple.TabStop = False
        '
        'LightGreen
        '
        Me.LightGreen.Image = CType(resources.GetObject("LightGreen.Image"), System.Drawing.Image)
        Me.LightGreen.Location = New System.Drawing.Point(487, 134)
        Me.LightGreen.Name = "LightGreen"
        Me.LightGreen.Size = New System.Drawing.Size(68, 77)
        Me.LightGreen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.LightGreen.TabIndex = 61
        Me.LightGreen.TabStop = False
        '
        'Green
        '
        Me.Green.Image = CType(resources.GetObject("Green.Image"), System.Drawing.Image)
        Me.Green.Location = New System.Drawing.Point(15, 134)
        Me.Green.Name = "Green"
        Me.Green.Size = New System.Drawing.Size(68, 77)
        Me.Green.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Green.TabIndex = 60
        Me.Green.TabStop = False
        '
        'Violet
        '
        Me.Violet.Image = CType(resources.GetObject("Violet.Image"), System.Drawing.Image)
        Me.Violet.Location = New System.Drawing.Point(110, 38)
        Me.Violet.Name = "Violet"
        Me.Violet.Size = New System.Drawing.Size(68, 77)
        Me.Violet.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Violet.TabIndex = 67
        Me.Violet.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(335, 17)
        Me.Label1.TabIndex = 55
        Me.Label1.Text = "Customize the look of the gradient of widget ""Calender"""
        '
        'Clock_Options
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(583, 291)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Red)
        Me.Controls.Add(Me.LightPurple)
        Me.Controls.Add(Me.LightAqua)
        Me.Controls.Add(Me.Orange)
        Me.Controls.Add(Me.Silver)
        Me.Controls.Add(Me.Pink)
        Me.Controls.Add(Me.Blue)
        Me.Controls.Add(Me.DarkRed)
        Me.Controls.Add(Me.Purple)
        Me.Controls.Add(Me.LightGreen)
        Me.Controls.Add(Me.Green)
        Me.Controls.Add(Me.Violet)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "Clock_Options"
        Me.ShowIcon = False
        Me.Text = "Clock Options"
        CType(Me.Red, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LightPurple, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LightAqua, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Orange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Silver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pink, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Blue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DarkRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Purple, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LightGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Green, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Violet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Red As System.Windows.Forms.PictureBox
    Friend WithEvents LightPurple As System.Windows.Forms.PictureBox
    Friend WithEvents LightAqua As System.Windows.Forms.PictureBox
    Friend WithEvents Orange As System.Windows.Forms.PictureBox
    Friend WithEvents Silver As System.Windows.Forms.PictureBox
    Friend WithEvents Pink As System.Windows.Forms.PictureBox
    Friend WithEvents Blue As System.Windows.Forms.PictureBox
    Friend WithEvents DarkRed As System.Windows.Forms.PictureBox
    Friend WithEvents Purple As System.Windows.Forms.PictureBox
    Friend WithEvents LightGreen As System.Windows.Forms.PictureBox
    Friend WithEvents Green As System.Windows.Forms.PictureBox
    Friend WithEvents Violet As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
