Partial Public Class UsrMediaPlayerDirectShow
    Inherits AbstractVideoUserControl

    'overrides dispose so it can clean up the component list 
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the ide
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnFilterGraph As System.Windows.Forms.Button
    Friend WithEvents btnFullSize As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents pnlCommands As System.Windows.Forms.Panel
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents scrlbarPosition As System.Windows.Forms.HScrollBar
    Friend WithEvents btnGrabPicture As System.Windows.Forms.Button
    Friend WithEvents lbSpeed As System.Windows.Forms.Label
    Friend WithEvents lbCurrentTime As System.Windows.Forms.Label
    Friend WithEvents lbDurationTime As System.Windows.Forms.Label
    Friend WithEvents statusBar As System.Windows.Forms.StatusBar
    Friend WithEvents btnPlayPause As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
    Friend WithEvents btnSpeedDecrease As System.Windows.Forms.Button
    Friend WithEvents btnSpeedIncrease As System.Windows.Forms.Button
    Friend WithEvents bntSpeaker As System.Windows.Forms.Button
    Friend WithEvents PicBackgroungVideoArea As System.Windows.Forms.PictureBox

    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList

    ' May be modified using ide 
    ' Do not modify using code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UsrMediaPlayerDirectShow))
        Me.pnlCommands = New System.Windows.Forms.Panel
        Me.btnFullSize = New System.Windows.Forms.Button
        Me.btnFilterGraph = New System.Windows.Forms.Button
        Me.bntSpeaker = New System.Windows.Forms.Button
        Me.btnSpeedDecrease = New System.Windows.Forms.Button
        Me.btnSpeedIncrease = New System.Windows.Forms.Button
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnPlayPause = New System.Windows.Forms.Button
        Me.lbDurationTime = New System.Windows.Forms.Label
        Me.lbCurrentTime = New System.Windows.Forms.Label
        Me.lbSpeed = New System.Windows.Forms.Label
        Me.scrlbarPosition = New System.Windows.Forms.HScrollBar
        Me.btnGrabPicture = New System.Windows.Forms.Button
        Me.btnOpenFile = New System.Windows.Forms.Button
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.statusBar = New System.Windows.Forms.StatusBar
        Me.PicBackgroungVideoArea = New System.Windows.Forms.PictureBox
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlCommands.SuspendLayout()
        CType(Me.PicBackgroungVideoArea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlCommands
        '
        Me.pnlCommands.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCommands.BackColor = System.Drawing.SystemColors.Control
        Me.pnlCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCommands.Controls.Add(Me.btnFullSize)
        Me.pnlCommands.Controls.Add(Me.btnFilterGraph)
        Me.pnlCommands.Controls.Add(Me.bntSpeaker)
        Me.pnlCommands.Controls.Add(Me.btnSpeedDecrease)
        Me.pnlCommands.Controls.Add(Me.btnSpeedIncrease)
        Me.pnlCommands.Controls.Add(Me.btnStop)
        Me.pnlCommands.Controls.Add(Me.btnPlayPause)
        Me.pnlCommands.Controls.Add(Me.lbDurationTime)
        Me.pnlCommands.Controls.Add(Me.lbCurrentTime)
        Me.pnlCommands.Controls.Add(Me.lbSpeed)
        Me.pnlCommands.Controls.Add(Me.scrlbarPosition)
        Me.pnlCommands.Controls.Add(Me.btnGrabPicture)
        Me.pnlCommands.Controls.Add(Me.btnOpenFile)
        Me.pnlCommands.Location = New System.Drawing.Point(0, 226)
        Me.pnlCommands.Name = "pnlCommands"
        Me.pnlCommands.Size = New System.Drawing.Size(350, 48)
        Me.pnlCommands.TabIndex = 0
        '
        'btnFullSize
        '
        Me.btnFullSize.BackgroundImage = CType(resources.GetObject("btnFullSize.BackgroundImage"), System.Drawing.Image)
        Me.btnFullSize.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnFullSize.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnFullSize.Image = CType(resources.GetObject("btnFullSize.Image"), System.Drawing.Image)
        Me.btnFullSize.Location = New System.Drawing.Point(80, 18)
        Me.btnFullSize.Name = "btnFullSize"
        Me.btnFullSize.Size = New System.Drawing.Size(26, 26)
        Me.btnFullSize.TabIndex = 12
        Me.btnFullSize.UseVisualStyleBackColor = True
        '
        'btnFilterGraph
        '
        Me.btnFilterGraph.BackgroundImage = CType(resources.GetObject("btnFilterGraph.BackgroundImage"), System.Drawing.Image)
        Me.btnFilterGraph.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnFilterGraph.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnFilterGraph.Image = CType(resources.GetObject("btnFilterGraph.Image"), System.Drawing.Image)
        Me.btnFilterGraph.Location = New System.Drawing.Point(132, 18)
        Me.btnFilterGraph.Name = "btnFilterGraph"
        Me.btnFilterGraph.Size = New System.Drawing.Size(26, 26)
        Me.btnFilterGraph.TabIndex = 10
        Me.btnFilterGraph.UseVisualStyleBackColor = True
        '
        'bntSpeaker
        '
        Me.bntSpeaker.BackColor = System.Drawing.SystemColors.Control
        Me.bntSpeaker.BackgroundImage = CType(resources.GetObject("bntSpeaker.BackgroundImage"), System.Drawing.Image)
        Me.bntSpeaker.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.bntSpeaker.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.bntSpeaker.Image = CType(resources.GetObject("bntSpeaker.Image"), System.Drawing.Image)
        Me.bntSpeaker.Location = New System.Drawing.Point(106, 18)
        Me.bntSpeaker.Name = "bntSpeaker"
        Me.bntSpeaker.Size = New System.Drawing.Size(26, 26)
        Me.bntSpeaker.TabIndex = 9
        Me.bntSpeaker.TabStop = False
        Me.bntSpeaker.UseVisualStyleBackColor = False
        Me.bntSpeaker.Visible = False
        '
        'btnSpeedDecrease
        '
        Me.btnSpeedDecrease.BackColor = System.Drawing.SystemColors.Control
        Me.btnSpeedDecrease.BackgroundImage = CType(resources.GetObject("btnSpeedDecrease.BackgroundImage"), System.Drawing.Image)
        Me.btnSpeedDecrease.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSpeedDecrease.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSpeedDecrease.Image = CType(resources.GetObject("btnSpeedDecrease.Image"), System.Drawing.Image)
        Me.btnSpeedDecrease.Location = New System.Drawing.Point(191, 18)
        Me.btnSpeedDecrease.Name = "btnSpeedDecrease"
        Me.btnSpeedDecrease.Size = New System.Drawing.Size(26, 26)
        Me.btnSpeedDecrease.TabIndex = 5
        Me.btnSpeedDecrease.TabStop = False
        Me.btnSpeedDecrease.UseVisualStyleBackColor = False
        '
        'btnSpeedIncrease
        '
        Me.btnSpeedIncrease.BackColor = System.Drawing.SystemColors.Control
        Me.btnSpeedIncrease.BackgroundImage = CType(resources.GetObject("btnSpeedIncrease.BackgroundImage"), System.Drawing.Image)
        Me.btnSpeedIncrease.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSpeedIncrease.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSpeedIncrease.Image = CType(resources.GetObject("btnSpeedIncrease.Image"), System.Drawing.Image)
        Me.btnSpeedIncrease.Location = New System.Drawing.Point(217, 18)
        Me.btnSpeedIncrease.Name = "btnSpeedIncrease"
        Me.btnSpeedIncrease.Size = New System.Drawing.Size(26, 26)
        Me.btnSpeedIncrease.TabIndex = 6
        Me.btnSpeedIncrease.TabStop = False
        Me.btnSpeedIncrease.UseVisualStyleBackColor = False
        '
        'btnStop
        '
        Me.btnStop.BackColor = System.Drawing.SystemColors.Control
        Me.btnStop.BackgroundImage = CType(resources.GetObject("btnStop.BackgroundImage"), System.Drawing.Image)
        Me.btnStop.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnStop.Image = CType(resources.GetObject("btnStop.Image"), System.Drawing.Image)
        Me.btnStop.Location = New System.Drawing.Point(28, 18)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(26, 26)
        Me.btnStop.TabIndex = 3
        Me.btnStop.TabStop = False
        Me.btnStop.UseVisualStyleBackColor = False
        '
        'btnPlayPause
        '
        Me.btnPlayPause.BackColor = System.Drawing.SystemColors.Control
        Me.btnPlayPause.BackgroundImage = CType(resources.GetObject("btnPlayPause.BackgroundImage"), System.Drawing.Image)
        Me.btnPlayPause.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnPlayPause.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPlayPause.Image = CType(resources.GetObject("btnPlayPause.Image"), System.Drawing.Image)
        Me.btnPlayPause.Location = New System.Drawing.Point(2, 18)
        Me.btnPlayPause.Name = "btnPlayPause"
        Me.btnPlayPause.Size = New System.Drawing.Size(26, 26)
        Me.btnPlayPause.TabIndex = 2
        Me.btnPlayPause.TabStop = False
        Me.btnPlayPause.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnPlayPause.UseVisualStyleBackColor = False
        '
        'lbDurationTime
        '
        Me.lbDurationTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbDurationTime.BackColor = System.Drawing.SystemColors.Control
        Me.lbDurationTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbDurationTime.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbDurationTime.Location = New System.Drawing.Point(288, 30)
        Me.lbDurationTime.Name = "lbDurationTime"
        Me.lbDurationTime.Size = New System.Drawing.Size(60, 16)
        Me.lbDurationTime.TabIndex = 0
        Me.lbDurationTime.Text = "00:00:00"
        '
        'lbCurrentTime
        '
        Me.lbCurrentTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbCurrentTime.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lbCurrentTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbCurrentTime.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCurrentTime.ForeColor = System.Drawing.Color.Blue
        Me.lbCurrentTime.Location = New System.Drawing.Point(288, 15)
        Me.lbCurrentTime.Name = "lbCurrentTime"
        Me.lbCurrentTime.Size = New System.Drawing.Size(60, 16)
        Me.lbCurrentTime.TabIndex = 0
        Me.lbCurrentTime.Text = "00:00:00"
        '
        'lbSpeed
        '
        Me.lbSpeed.BackColor = System.Drawing.SystemColors.Control
        Me.lbSpeed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbSpeed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbSpeed.Location = New System.Drawing.Point(245, 23)
        Me.lbSpeed.Name = "lbSpeed"
        Me.lbSpeed.Size = New System.Drawing.Size(40, 20)
        Me.lbSpeed.TabIndex = 0
        Me.lbSpeed.Text = "x 1.0"
        Me.lbSpeed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'scrlbarPosition
        '
        Me.scrlbarPosition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scrlbarPosition.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.scrlbarPosition.Location = New System.Drawing.Point(0, 0)
        Me.scrlbarPosition.Maximum = 109
        Me.scrlbarPosition.Name = "scrlbarPosition"
        Me.scrlbarPosition.Size = New System.Drawing.Size(348, 14)
        Me.scrlbarPosition.TabIndex = 0
        Me.scrlbarPosition.TabStop = True
        '
        'btnGrabPicture
        '
        Me.btnGrabPicture.BackColor = System.Drawing.SystemColors.Control
        Me.btnGrabPicture.BackgroundImage = CType(resources.GetObject("btnGrabPicture.BackgroundImage"), System.Drawing.Image)
        Me.btnGrabPicture.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnGrabPicture.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnGrabPicture.Image = CType(resources.GetObject("btnGrabPicture.Image"), System.Drawing.Image)
        Me.btnGrabPicture.Location = New System.Drawing.Point(54, 18)
        Me.btnGrabPicture.Name = "btnGrabPicture"
        Me.btnGrabPicture.Size = New System.Drawing.Size(26, 26)
        Me.btnGrabPicture.TabIndex = 4
        Me.btnGrabPicture.TabStop = False
        Me.btnGrabPicture.UseVisualStyleBackColor = False
        '
        'btnOpenFile
        '
        Me.btnOpenFile.BackgroundImage = CType(resources.GetObject("btnOpenFile.BackgroundImage"), System.Drawing.Image)
        Me.btnOpenFile.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnOpenFile.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOpenFile.Location = New System.Drawing.Point(159, 28)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(32, 16)
        Me.btnOpenFile.TabIndex = 8
        Me.btnOpenFile.TabStop = False
        Me.btnOpenFile.Text = "..."
        Me.btnOpenFile.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnOpenFile.Visible = False
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Magenta
        Me.ImageList2.Images.SetKeyName(0, "")
        Me.ImageList2.Images.SetKeyName(1, "")
        '
        'Timer
        '
        Me.Timer.Interval = 200
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.Filter = "Video files  (*.*)|*.*"
        Me.OpenFileDialog.RestoreDirectory = True
        '
        'statusBar
        '
        Me.statusBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.statusBar.Location = New System.Drawing.Point(0, 274)
        Me.statusBar.Name = "statusBar"
        Me.statusBar.Size = New System.Drawing.Size(350, 16)
        Me.statusBar.SizingGrip = False
        Me.statusBar.TabIndex = 16
        Me.statusBar.Text = "Playing"
        '
        'PicBackgroungVideoArea
        '
        Me.PicBackgroungVideoArea.AllowDrop = True
        Me.PicBackgroungVideoArea.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PicBackgroungVideoArea.BackColor = System.Drawing.Color.Black
        Me.PicBackgroungVideoArea.Location = New System.Drawing.Point(0, 0)
        Me.PicBackgroungVideoArea.Name = "PicBackgroungVideoArea"
        Me.PicBackgroungVideoArea.Size = New System.Drawing.Size(350, 226)
        Me.PicBackgroungVideoArea.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PicBackgroungVideoArea.TabIndex = 0
        Me.PicBackgroungVideoArea.TabStop = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "media_pause.png")
        '
        'UsrMediaPlayerDirectShow
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.statusBar)
        Me.Controls.Add(Me.pnlCommands)
        Me.Controls.Add(Me.PicBackgroungVideoArea)
        Me.Name = "UsrMediaPlayerDirectShow"
        Me.Size = New System.Drawing.Size(350, 290)
        Me.pnlCommands.ResumeLayout(False)
        CType(Me.PicBackgroungVideoArea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
