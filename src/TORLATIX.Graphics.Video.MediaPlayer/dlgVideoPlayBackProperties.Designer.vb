<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgVideoPlayBackProperties
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgVideoPlayBackProperties))
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.cmdSetDefaultValues = New System.Windows.Forms.Button
        Me.lblVolume = New System.Windows.Forms.Label
        Me.lblAspectRatio = New System.Windows.Forms.Label
        Me.lblPlaybackRate = New System.Windows.Forms.Label
        Me.lblGamma = New System.Windows.Forms.Label
        Me.lblHue = New System.Windows.Forms.Label
        Me.lblSaturation = New System.Windows.Forms.Label
        Me.lblContrast = New System.Windows.Forms.Label
        Me.lblBrightness = New System.Windows.Forms.Label
        Me.label13 = New System.Windows.Forms.Label
        Me.sliVolume = New System.Windows.Forms.TrackBar
        Me.sliAspectRatio = New System.Windows.Forms.TrackBar
        Me.sliPlaybackRate = New System.Windows.Forms.TrackBar
        Me.sliGamma = New System.Windows.Forms.TrackBar
        Me.sliHue = New System.Windows.Forms.TrackBar
        Me.sliSaturation = New System.Windows.Forms.TrackBar
        Me.sliContrast = New System.Windows.Forms.TrackBar
        Me.sliBrightness = New System.Windows.Forms.TrackBar
        Me.label12 = New System.Windows.Forms.Label
        Me.label11 = New System.Windows.Forms.Label
        Me.label10 = New System.Windows.Forms.Label
        Me.label9 = New System.Windows.Forms.Label
        Me.label8 = New System.Windows.Forms.Label
        Me.label7 = New System.Windows.Forms.Label
        Me.label6 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lblFrameSize = New System.Windows.Forms.Label
        Me.lblDuration = New System.Windows.Forms.Label
        Me.lblAudioDecoder = New System.Windows.Forms.Label
        Me.lblVideoDecoder = New System.Windows.Forms.Label
        Me.lblVideoFile = New System.Windows.Forms.Label
        Me.label5 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.label1 = New System.Windows.Forms.Label
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.TabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.sliVolume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sliAspectRatio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sliPlaybackRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sliGamma, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sliHue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sliSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sliContrast, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sliBrightness, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPage2)
        Me.TabControl.Location = New System.Drawing.Point(0, 2)
        Me.TabControl.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(699, 339)
        Me.TabControl.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmdSetDefaultValues)
        Me.TabPage1.Controls.Add(Me.lblVolume)
        Me.TabPage1.Controls.Add(Me.lblAspectRatio)
        Me.TabPage1.Controls.Add(Me.lblPlaybackRate)
        Me.TabPage1.Controls.Add(Me.lblGamma)
        Me.TabPage1.Controls.Add(Me.lblHue)
        Me.TabPage1.Controls.Add(Me.lblSaturation)
        Me.TabPage1.Controls.Add(Me.lblContrast)
        Me.TabPage1.Controls.Add(Me.lblBrightness)
        Me.TabPage1.Controls.Add(Me.label13)
        Me.TabPage1.Controls.Add(Me.sliVolume)
        Me.TabPage1.Controls.Add(Me.sliAspectRatio)
        Me.TabPage1.Controls.Add(Me.sliPlaybackRate)
        Me.TabPage1.Controls.Add(Me.sliGamma)
        Me.TabPage1.Controls.Add(Me.sliHue)
        Me.TabPage1.Controls.Add(Me.sliSaturation)
        Me.TabPage1.Controls.Add(Me.sliContrast)
        Me.TabPage1.Controls.Add(Me.sliBrightness)
        Me.TabPage1.Controls.Add(Me.label12)
        Me.TabPage1.Controls.Add(Me.label11)
        Me.TabPage1.Controls.Add(Me.label10)
        Me.TabPage1.Controls.Add(Me.label9)
        Me.TabPage1.Controls.Add(Me.label8)
        Me.TabPage1.Controls.Add(Me.label7)
        Me.TabPage1.Controls.Add(Me.label6)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(691, 313)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Settings"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'cmdSetDefaultValues
        '
        Me.cmdSetDefaultValues.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetDefaultValues.BackgroundImage = CType(resources.GetObject("cmdSetDefaultValues.BackgroundImage"), System.Drawing.Image)
        Me.cmdSetDefaultValues.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmdSetDefaultValues.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSetDefaultValues.Location = New System.Drawing.Point(518, 273)
        Me.cmdSetDefaultValues.Name = "cmdSetDefaultValues"
        Me.cmdSetDefaultValues.Size = New System.Drawing.Size(162, 24)
        Me.cmdSetDefaultValues.TabIndex = 10
        Me.cmdSetDefaultValues.Text = "Set default values"
        Me.cmdSetDefaultValues.UseVisualStyleBackColor = True
        '
        'lblVolume
        '
        Me.lblVolume.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblVolume.Location = New System.Drawing.Point(329, 267)
        Me.lblVolume.Name = "lblVolume"
        Me.lblVolume.Size = New System.Drawing.Size(56, 23)
        Me.lblVolume.TabIndex = 106
        Me.lblVolume.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAspectRatio
        '
        Me.lblAspectRatio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAspectRatio.Location = New System.Drawing.Point(329, 231)
        Me.lblAspectRatio.Name = "lblAspectRatio"
        Me.lblAspectRatio.Size = New System.Drawing.Size(56, 23)
        Me.lblAspectRatio.TabIndex = 105
        Me.lblAspectRatio.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPlaybackRate
        '
        Me.lblPlaybackRate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPlaybackRate.Location = New System.Drawing.Point(329, 195)
        Me.lblPlaybackRate.Name = "lblPlaybackRate"
        Me.lblPlaybackRate.Size = New System.Drawing.Size(56, 23)
        Me.lblPlaybackRate.TabIndex = 104
        Me.lblPlaybackRate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGamma
        '
        Me.lblGamma.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGamma.Location = New System.Drawing.Point(329, 159)
        Me.lblGamma.Name = "lblGamma"
        Me.lblGamma.Size = New System.Drawing.Size(56, 23)
        Me.lblGamma.TabIndex = 103
        Me.lblGamma.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHue
        '
        Me.lblHue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHue.Location = New System.Drawing.Point(329, 123)
        Me.lblHue.Name = "lblHue"
        Me.lblHue.Size = New System.Drawing.Size(56, 23)
        Me.lblHue.TabIndex = 102
        Me.lblHue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSaturation
        '
        Me.lblSaturation.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSaturation.Location = New System.Drawing.Point(329, 87)
        Me.lblSaturation.Name = "lblSaturation"
        Me.lblSaturation.Size = New System.Drawing.Size(56, 23)
        Me.lblSaturation.TabIndex = 101
        Me.lblSaturation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblContrast
        '
        Me.lblContrast.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblContrast.Location = New System.Drawing.Point(329, 51)
        Me.lblContrast.Name = "lblContrast"
        Me.lblContrast.Size = New System.Drawing.Size(56, 23)
        Me.lblContrast.TabIndex = 100
        Me.lblContrast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBrightness
        '
        Me.lblBrightness.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBrightness.Location = New System.Drawing.Point(329, 15)
        Me.lblBrightness.Name = "lblBrightness"
        Me.lblBrightness.Size = New System.Drawing.Size(56, 23)
        Me.lblBrightness.TabIndex = 99
        Me.lblBrightness.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label13
        '
        Me.label13.Location = New System.Drawing.Point(9, 267)
        Me.label13.Name = "label13"
        Me.label13.Size = New System.Drawing.Size(120, 23)
        Me.label13.TabIndex = 98
        Me.label13.Text = "Volume:"
        Me.label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'sliVolume
        '
        Me.sliVolume.AutoSize = False
        Me.sliVolume.Location = New System.Drawing.Point(131, 267)
        Me.sliVolume.Maximum = 0
        Me.sliVolume.Minimum = -10000
        Me.sliVolume.Name = "sliVolume"
        Me.sliVolume.Size = New System.Drawing.Size(192, 30)
        Me.sliVolume.TabIndex = 8
        Me.sliVolume.TickFrequency = 1000
        '
        'sliAspectRatio
        '
        Me.sliAspectRatio.AutoSize = False
        Me.sliAspectRatio.Location = New System.Drawing.Point(131, 231)
        Me.sliAspectRatio.Maximum = 200
        Me.sliAspectRatio.Minimum = 50
        Me.sliAspectRatio.Name = "sliAspectRatio"
        Me.sliAspectRatio.Size = New System.Drawing.Size(192, 30)
        Me.sliAspectRatio.TabIndex = 7
        Me.sliAspectRatio.TickFrequency = 10
        Me.sliAspectRatio.Value = 50
        '
        'sliPlaybackRate
        '
        Me.sliPlaybackRate.AutoSize = False
        Me.sliPlaybackRate.LargeChange = 1
        Me.sliPlaybackRate.Location = New System.Drawing.Point(131, 195)
        Me.sliPlaybackRate.Name = "sliPlaybackRate"
        Me.sliPlaybackRate.Size = New System.Drawing.Size(192, 30)
        Me.sliPlaybackRate.TabIndex = 6
        '
        'sliGamma
        '
        Me.sliGamma.AutoSize = False
        Me.sliGamma.LargeChange = 50
        Me.sliGamma.Location = New System.Drawing.Point(131, 159)
        Me.sliGamma.Maximum = 1000
        Me.sliGamma.Minimum = 5
        Me.sliGamma.Name = "sliGamma"
        Me.sliGamma.Size = New System.Drawing.Size(192, 30)
        Me.sliGamma.TabIndex = 5
        Me.sliGamma.TickFrequency = 100
        Me.sliGamma.Value = 5
        '
        'sliHue
        '
        Me.sliHue.AutoSize = False
        Me.sliHue.Location = New System.Drawing.Point(131, 123)
        Me.sliHue.Maximum = 100
        Me.sliHue.Minimum = -100
        Me.sliHue.Name = "sliHue"
        Me.sliHue.Size = New System.Drawing.Size(192, 30)
        Me.sliHue.TabIndex = 4
        Me.sliHue.TickFrequency = 10
        '
        'sliSaturation
        '
        Me.sliSaturation.AutoSize = False
        Me.sliSaturation.Location = New System.Drawing.Point(131, 87)
        Me.sliSaturation.Maximum = 100
        Me.sliSaturation.Minimum = -100
        Me.sliSaturation.Name = "sliSaturation"
        Me.sliSaturation.Size = New System.Drawing.Size(192, 30)
        Me.sliSaturation.TabIndex = 3
        Me.sliSaturation.TickFrequency = 10
        '
        'sliContrast
        '
        Me.sliContrast.AutoSize = False
        Me.sliContrast.Location = New System.Drawing.Point(131, 51)
        Me.sliContrast.Maximum = 100
        Me.sliContrast.Minimum = -100
        Me.sliContrast.Name = "sliContrast"
        Me.sliContrast.Size = New System.Drawing.Size(192, 30)
        Me.sliContrast.TabIndex = 2
        Me.sliContrast.TickFrequency = 10
        '
        'sliBrightness
        '
        Me.sliBrightness.AutoSize = False
        Me.sliBrightness.Location = New System.Drawing.Point(131, 15)
        Me.sliBrightness.Maximum = 100
        Me.sliBrightness.Minimum = -100
        Me.sliBrightness.Name = "sliBrightness"
        Me.sliBrightness.Size = New System.Drawing.Size(192, 30)
        Me.sliBrightness.TabIndex = 1
        Me.sliBrightness.TickFrequency = 10
        '
        'label12
        '
        Me.label12.Location = New System.Drawing.Point(9, 231)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(120, 23)
        Me.label12.TabIndex = 89
        Me.label12.Text = "Aspect ratio:"
        Me.label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label11
        '
        Me.label11.Location = New System.Drawing.Point(9, 195)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(120, 23)
        Me.label11.TabIndex = 88
        Me.label11.Text = "Playback rate:"
        Me.label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label10
        '
        Me.label10.Location = New System.Drawing.Point(9, 159)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(120, 23)
        Me.label10.TabIndex = 87
        Me.label10.Text = "Gamma:"
        Me.label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label9
        '
        Me.label9.Location = New System.Drawing.Point(9, 123)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(120, 23)
        Me.label9.TabIndex = 86
        Me.label9.Text = "Hue:"
        Me.label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label8
        '
        Me.label8.Location = New System.Drawing.Point(9, 87)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(120, 23)
        Me.label8.TabIndex = 85
        Me.label8.Text = "Saturation:"
        Me.label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label7
        '
        Me.label7.Location = New System.Drawing.Point(9, 51)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(120, 23)
        Me.label7.TabIndex = 84
        Me.label7.Text = "Contrast:"
        Me.label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label6
        '
        Me.label6.Location = New System.Drawing.Point(9, 15)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(120, 23)
        Me.label6.TabIndex = 83
        Me.label6.Text = "Brightness:"
        Me.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lblFrameSize)
        Me.TabPage2.Controls.Add(Me.lblDuration)
        Me.TabPage2.Controls.Add(Me.lblAudioDecoder)
        Me.TabPage2.Controls.Add(Me.lblVideoDecoder)
        Me.TabPage2.Controls.Add(Me.lblVideoFile)
        Me.TabPage2.Controls.Add(Me.label5)
        Me.TabPage2.Controls.Add(Me.label4)
        Me.TabPage2.Controls.Add(Me.label3)
        Me.TabPage2.Controls.Add(Me.label2)
        Me.TabPage2.Controls.Add(Me.label1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(691, 313)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = " Informations"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblFrameSize
        '
        Me.lblFrameSize.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFrameSize.Location = New System.Drawing.Point(132, 122)
        Me.lblFrameSize.Name = "lblFrameSize"
        Me.lblFrameSize.Size = New System.Drawing.Size(144, 23)
        Me.lblFrameSize.TabIndex = 74
        Me.lblFrameSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDuration
        '
        Me.lblDuration.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDuration.Location = New System.Drawing.Point(132, 98)
        Me.lblDuration.Name = "lblDuration"
        Me.lblDuration.Size = New System.Drawing.Size(144, 23)
        Me.lblDuration.TabIndex = 73
        Me.lblDuration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAudioDecoder
        '
        Me.lblAudioDecoder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAudioDecoder.Location = New System.Drawing.Point(132, 74)
        Me.lblAudioDecoder.Name = "lblAudioDecoder"
        Me.lblAudioDecoder.Size = New System.Drawing.Size(542, 23)
        Me.lblAudioDecoder.TabIndex = 72
        Me.lblAudioDecoder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVideoDecoder
        '
        Me.lblVideoDecoder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblVideoDecoder.Location = New System.Drawing.Point(132, 50)
        Me.lblVideoDecoder.Name = "lblVideoDecoder"
        Me.lblVideoDecoder.Size = New System.Drawing.Size(542, 23)
        Me.lblVideoDecoder.TabIndex = 71
        Me.lblVideoDecoder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVideoFile
        '
        Me.lblVideoFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblVideoFile.Location = New System.Drawing.Point(132, 26)
        Me.lblVideoFile.Name = "lblVideoFile"
        Me.lblVideoFile.Size = New System.Drawing.Size(542, 23)
        Me.lblVideoFile.TabIndex = 70
        Me.lblVideoFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(4, 122)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(120, 23)
        Me.label5.TabIndex = 69
        Me.label5.Text = "Frame size:"
        Me.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(4, 98)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(120, 23)
        Me.label4.TabIndex = 68
        Me.label4.Text = "Duration:"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(4, 74)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(120, 23)
        Me.label3.TabIndex = 67
        Me.label3.Text = "Audio decoder:"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(4, 50)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(120, 23)
        Me.label2.TabIndex = 66
        Me.label2.Text = "Video decoder:"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(4, 26)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(120, 23)
        Me.label1.TabIndex = 65
        Me.label1.Text = "Video file:"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.BackgroundImage = CType(resources.GetObject("OK_Button.BackgroundImage"), System.Drawing.Image)
        Me.OK_Button.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OK_Button.Image = CType(resources.GetObject("OK_Button.Image"), System.Drawing.Image)
        Me.OK_Button.Location = New System.Drawing.Point(606, 351)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(78, 36)
        Me.OK_Button.TabIndex = 12
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.BackgroundImage = CType(resources.GetObject("Cancel_Button.BackgroundImage"), System.Drawing.Image)
        Me.Cancel_Button.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cancel_Button.Image = CType(resources.GetObject("Cancel_Button.Image"), System.Drawing.Image)
        Me.Cancel_Button.Location = New System.Drawing.Point(522, 351)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(78, 36)
        Me.Cancel_Button.TabIndex = 11
        '
        'dlgVideoPlayBackProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(696, 399)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.TabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgVideoPlayBackProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Video Play Back Properties"
        Me.TabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.sliVolume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sliAspectRatio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sliPlaybackRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sliGamma, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sliHue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sliSaturation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sliContrast, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sliBrightness, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Private WithEvents cmdSetDefaultValues As System.Windows.Forms.Button
    Private WithEvents lblVolume As System.Windows.Forms.Label
    Private WithEvents lblAspectRatio As System.Windows.Forms.Label
    Private WithEvents lblPlaybackRate As System.Windows.Forms.Label
    Private WithEvents lblGamma As System.Windows.Forms.Label
    Private WithEvents lblHue As System.Windows.Forms.Label
    Private WithEvents lblSaturation As System.Windows.Forms.Label
    Private WithEvents lblContrast As System.Windows.Forms.Label
    Private WithEvents lblBrightness As System.Windows.Forms.Label
    Private WithEvents label13 As System.Windows.Forms.Label
    Private WithEvents sliVolume As System.Windows.Forms.TrackBar
    Private WithEvents sliAspectRatio As System.Windows.Forms.TrackBar
    Private WithEvents sliPlaybackRate As System.Windows.Forms.TrackBar
    Private WithEvents sliGamma As System.Windows.Forms.TrackBar
    Private WithEvents sliHue As System.Windows.Forms.TrackBar
    Private WithEvents sliSaturation As System.Windows.Forms.TrackBar
    Private WithEvents sliContrast As System.Windows.Forms.TrackBar
    Private WithEvents sliBrightness As System.Windows.Forms.TrackBar
    Private WithEvents label12 As System.Windows.Forms.Label
    Private WithEvents label11 As System.Windows.Forms.Label
    Private WithEvents label10 As System.Windows.Forms.Label
    Private WithEvents label9 As System.Windows.Forms.Label
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents lblFrameSize As System.Windows.Forms.Label
    Private WithEvents lblDuration As System.Windows.Forms.Label
    Private WithEvents lblAudioDecoder As System.Windows.Forms.Label
    Private WithEvents lblVideoDecoder As System.Windows.Forms.Label
    Private WithEvents lblVideoFile As System.Windows.Forms.Label
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
