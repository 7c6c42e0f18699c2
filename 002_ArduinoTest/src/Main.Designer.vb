<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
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
        Me.components = New System.ComponentModel.Container()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.AnalogTimer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.AnalogSlider1 = New System.Windows.Forms.TrackBar()
        Me.AnalogValue1 = New System.Windows.Forms.Label()
        Me.ServoTrackBar2 = New System.Windows.Forms.TrackBar()
        Me.ServoVal2 = New System.Windows.Forms.Label()
        Me.ServoTrackBar1 = New System.Windows.Forms.TrackBar()
        Me.ServoVal1 = New System.Windows.Forms.Label()
        CType(Me.AnalogSlider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServoTrackBar2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServoTrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(12, 61)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(363, 189)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.WordWrap = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.DarkGray
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.DarkGray
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(53, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.DarkGray
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Location = New System.Drawing.Point(94, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 20)
        Me.Label3.TabIndex = 3
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.DarkGray
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Location = New System.Drawing.Point(135, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 20)
        Me.Label4.TabIndex = 4
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.DarkGray
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Location = New System.Drawing.Point(176, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 20)
        Me.Label5.TabIndex = 5
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.DarkGray
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Location = New System.Drawing.Point(217, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(35, 20)
        Me.Label6.TabIndex = 6
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(12, 32)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(117, 23)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "GetDigitalValue(2)"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(135, 32)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(117, 23)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "GetAnalogValue(0)"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(258, 32)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(117, 23)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "SetDigitalValue(13)"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(258, 8)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(117, 23)
        Me.Button4.TabIndex = 11
        Me.Button4.Text = "Cycle PWM Value(5)"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'AnalogTimer1
        '
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(381, 8)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(117, 23)
        Me.Button5.TabIndex = 13
        Me.Button5.Text = "PollAnalogValue(1)"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(381, 32)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(117, 23)
        Me.Button6.TabIndex = 12
        Me.Button6.UseVisualStyleBackColor = True
        '
        'AnalogSlider1
        '
        Me.AnalogSlider1.AutoSize = False
        Me.AnalogSlider1.Enabled = False
        Me.AnalogSlider1.Location = New System.Drawing.Point(393, 61)
        Me.AnalogSlider1.Maximum = 80
        Me.AnalogSlider1.Name = "AnalogSlider1"
        Me.AnalogSlider1.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.AnalogSlider1.Size = New System.Drawing.Size(27, 168)
        Me.AnalogSlider1.TabIndex = 14
        Me.AnalogSlider1.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'AnalogValue1
        '
        Me.AnalogValue1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AnalogValue1.Location = New System.Drawing.Point(381, 232)
        Me.AnalogValue1.Name = "AnalogValue1"
        Me.AnalogValue1.Size = New System.Drawing.Size(40, 14)
        Me.AnalogValue1.TabIndex = 15
        Me.AnalogValue1.Text = "0 cm"
        Me.AnalogValue1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ServoTrackBar2
        '
        Me.ServoTrackBar2.AutoSize = False
        Me.ServoTrackBar2.LargeChange = 20
        Me.ServoTrackBar2.Location = New System.Drawing.Point(471, 61)
        Me.ServoTrackBar2.Maximum = 179
        Me.ServoTrackBar2.Name = "ServoTrackBar2"
        Me.ServoTrackBar2.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.ServoTrackBar2.Size = New System.Drawing.Size(27, 168)
        Me.ServoTrackBar2.TabIndex = 16
        Me.ServoTrackBar2.TickStyle = System.Windows.Forms.TickStyle.None
        Me.ServoTrackBar2.Value = 90
        '
        'ServoVal2
        '
        Me.ServoVal2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ServoVal2.Location = New System.Drawing.Point(471, 232)
        Me.ServoVal2.Name = "ServoVal2"
        Me.ServoVal2.Size = New System.Drawing.Size(27, 14)
        Me.ServoVal2.TabIndex = 17
        Me.ServoVal2.Text = "0"
        Me.ServoVal2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ServoTrackBar1
        '
        Me.ServoTrackBar1.AutoSize = False
        Me.ServoTrackBar1.LargeChange = 20
        Me.ServoTrackBar1.Location = New System.Drawing.Point(438, 61)
        Me.ServoTrackBar1.Maximum = 179
        Me.ServoTrackBar1.Name = "ServoTrackBar1"
        Me.ServoTrackBar1.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.ServoTrackBar1.Size = New System.Drawing.Size(27, 168)
        Me.ServoTrackBar1.TabIndex = 18
        Me.ServoTrackBar1.TickStyle = System.Windows.Forms.TickStyle.None
        Me.ServoTrackBar1.Value = 90
        '
        'ServoVal1
        '
        Me.ServoVal1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ServoVal1.Location = New System.Drawing.Point(435, 232)
        Me.ServoVal1.Name = "ServoVal1"
        Me.ServoVal1.Size = New System.Drawing.Size(27, 14)
        Me.ServoVal1.TabIndex = 19
        Me.ServoVal1.Text = "0"
        Me.ServoVal1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(510, 262)
        Me.Controls.Add(Me.ServoVal1)
        Me.Controls.Add(Me.ServoTrackBar1)
        Me.Controls.Add(Me.ServoVal2)
        Me.Controls.Add(Me.ServoTrackBar2)
        Me.Controls.Add(Me.AnalogValue1)
        Me.Controls.Add(Me.AnalogSlider1)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox1)
        Me.Name = "Main"
        Me.Text = "Main"
        CType(Me.AnalogSlider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServoTrackBar2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServoTrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents AnalogTimer1 As System.Windows.Forms.Timer
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents AnalogSlider1 As System.Windows.Forms.TrackBar
    Friend WithEvents AnalogValue1 As System.Windows.Forms.Label
    Friend WithEvents ServoTrackBar2 As System.Windows.Forms.TrackBar
    Friend WithEvents ServoVal2 As System.Windows.Forms.Label
    Friend WithEvents ServoTrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents ServoVal1 As System.Windows.Forms.Label

End Class
