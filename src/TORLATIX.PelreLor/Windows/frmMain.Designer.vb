Namespace Windows
    Partial Friend Class frmMain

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
        Friend WithEvents grbStatistics As System.Windows.Forms.GroupBox
        Friend WithEvents mnMain As System.Windows.Forms.MainMenu
        Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
        Friend WithEvents toolBtnFirst As System.Windows.Forms.ToolBarButton
        Friend WithEvents toolBtnPrevious As System.Windows.Forms.ToolBarButton
        Friend WithEvents toolBtnNext As System.Windows.Forms.ToolBarButton
        Friend WithEvents toolBtnLast As System.Windows.Forms.ToolBarButton
        Friend WithEvents toolBtnSeparator As System.Windows.Forms.ToolBarButton
        Friend WithEvents toolBtnSeparator2 As System.Windows.Forms.ToolBarButton
        Friend WithEvents toolBtnSeparator1 As System.Windows.Forms.ToolBarButton
        Friend WithEvents toolBtnSeparator3 As System.Windows.Forms.ToolBarButton
        Friend WithEvents grbVideo As System.Windows.Forms.GroupBox
        Friend WithEvents grbPhotos As System.Windows.Forms.GroupBox
        Friend WithEvents mnFile As System.Windows.Forms.MenuItem
        Friend WithEvents mnExit As System.Windows.Forms.MenuItem
        Friend WithEvents mnHelp As System.Windows.Forms.MenuItem
        Friend WithEvents mnAbout As System.Windows.Forms.MenuItem
        Private WithEvents ToolBar As System.Windows.Forms.ToolBar
        Friend WithEvents StatusBar As System.Windows.Forms.StatusBar
        Friend WithEvents lbPhotoNo As System.Windows.Forms.Label
        Friend WithEvents ptrBoxJointPhotos As System.Windows.Forms.PictureBox
        Friend WithEvents Panel As System.Windows.Forms.Panel
        Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
        Friend WithEvents lbAverageWidth As System.Windows.Forms.Label
        Friend WithEvents lbMinimumWidth As System.Windows.Forms.Label
        Friend WithEvents lbMaximumWidth As System.Windows.Forms.Label
        Friend WithEvents lbStandardDeviation As System.Windows.Forms.Label
        Friend WithEvents txtMinimumWidth As System.Windows.Forms.TextBox
        Friend WithEvents txtMaximumWidth As System.Windows.Forms.TextBox
        Friend WithEvents txtStandardDeviation As System.Windows.Forms.TextBox
        Friend WithEvents lbGaps As System.Windows.Forms.Label
        Friend WithEvents txtGaps As System.Windows.Forms.TextBox
        Friend WithEvents txtAverageWidth As System.Windows.Forms.TextBox
        Friend WithEvents txtObservationNo As System.Windows.Forms.TextBox
        Friend WithEvents AxWindowsMediaPlayer1 As AxWMPLib.AxWindowsMediaPlayer
        Friend WithEvents btnRotateLeft As System.Windows.Forms.Button
        Friend WithEvents btnRoateRight As System.Windows.Forms.Button
        Friend WithEvents btnZoomOut As System.Windows.Forms.Button
        Friend WithEvents btnZoomIn As System.Windows.Forms.Button
        Friend WithEvents btnFit As System.Windows.Forms.Button
        Friend WithEvents txtZoomDisplay As System.Windows.Forms.TextBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
            Me.grbStatistics = New System.Windows.Forms.GroupBox
            Me.txtGaps = New System.Windows.Forms.TextBox
            Me.lbGaps = New System.Windows.Forms.Label
            Me.txtStandardDeviation = New System.Windows.Forms.TextBox
            Me.txtMaximumWidth = New System.Windows.Forms.TextBox
            Me.txtMinimumWidth = New System.Windows.Forms.TextBox
            Me.txtAverageWidth = New System.Windows.Forms.TextBox
            Me.lbStandardDeviation = New System.Windows.Forms.Label
            Me.lbMaximumWidth = New System.Windows.Forms.Label
            Me.lbMinimumWidth = New System.Windows.Forms.Label
            Me.lbAverageWidth = New System.Windows.Forms.Label
            Me.mnMain = New System.Windows.Forms.MainMenu(Me.components)
            Me.mnFile = New System.Windows.Forms.MenuItem
            Me.mnExit = New System.Windows.Forms.MenuItem
            Me.MenuItem1 = New System.Windows.Forms.MenuItem
            Me.mnHelp = New System.Windows.Forms.MenuItem
            Me.mnAbout = New System.Windows.Forms.MenuItem
            Me.MenuItem2 = New System.Windows.Forms.MenuItem
            Me.ToolBar = New System.Windows.Forms.ToolBar
            Me.toolBtnFirst = New System.Windows.Forms.ToolBarButton
            Me.toolBtnSeparator = New System.Windows.Forms.ToolBarButton
            Me.toolBtnPrevious = New System.Windows.Forms.ToolBarButton
            Me.toolBtnSeparator1 = New System.Windows.Forms.ToolBarButton
            Me.toolBtnNext = New System.Windows.Forms.ToolBarButton
            Me.toolBtnSeparator2 = New System.Windows.Forms.ToolBarButton
            Me.toolBtnLast = New System.Windows.Forms.ToolBarButton
            Me.toolBtnSeparator3 = New System.Windows.Forms.ToolBarButton
            Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
            Me.StatusBar = New System.Windows.Forms.StatusBar
            Me.txtObservationNo = New System.Windows.Forms.TextBox
            Me.grbVideo = New System.Windows.Forms.GroupBox
            Me.AxWindowsMediaPlayer1 = New AxWMPLib.AxWindowsMediaPlayer
            Me.grbPhotos = New System.Windows.Forms.GroupBox
            Me.Label1 = New System.Windows.Forms.Label
            Me.txtZoomDisplay = New System.Windows.Forms.TextBox
            Me.btnFit = New System.Windows.Forms.Button
            Me.btnRotateLeft = New System.Windows.Forms.Button
            Me.btnRoateRight = New System.Windows.Forms.Button
            Me.btnZoomOut = New System.Windows.Forms.Button
            Me.btnZoomIn = New System.Windows.Forms.Button
            Me.Panel = New System.Windows.Forms.Panel
            Me.ptrBoxJointPhotos = New System.Windows.Forms.PictureBox
            Me.lbPhotoNo = New System.Windows.Forms.Label
            Me.grbStatistics.SuspendLayout()
            Me.grbVideo.SuspendLayout()
            CType(Me.AxWindowsMediaPlayer1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.grbPhotos.SuspendLayout()
            Me.Panel.SuspendLayout()
            CType(Me.ptrBoxJointPhotos, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'grbStatistics
            '
            Me.grbStatistics.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.grbStatistics.Controls.Add(Me.txtGaps)
            Me.grbStatistics.Controls.Add(Me.lbGaps)
            Me.grbStatistics.Controls.Add(Me.txtStandardDeviation)
            Me.grbStatistics.Controls.Add(Me.txtMaximumWidth)
            Me.grbStatistics.Controls.Add(Me.txtMinimumWidth)
            Me.grbStatistics.Controls.Add(Me.txtAverageWidth)
            Me.grbStatistics.Controls.Add(Me.lbStandardDeviation)
            Me.grbStatistics.Controls.Add(Me.lbMaximumWidth)
            Me.grbStatistics.Controls.Add(Me.lbMinimumWidth)
            Me.grbStatistics.Controls.Add(Me.lbAverageWidth)
            Me.grbStatistics.Location = New System.Drawing.Point(0, 453)
            Me.grbStatistics.Name = "grbStatistics"
            Me.grbStatistics.Size = New System.Drawing.Size(384, 203)
            Me.grbStatistics.TabIndex = 1
            Me.grbStatistics.TabStop = False
            Me.grbStatistics.Text = "Statistics"
            '
            'txtGaps
            '
            Me.txtGaps.Location = New System.Drawing.Point(152, 176)
            Me.txtGaps.Name = "txtGaps"
            Me.txtGaps.ReadOnly = True
            Me.txtGaps.Size = New System.Drawing.Size(216, 20)
            Me.txtGaps.TabIndex = 9
            '
            'lbGaps
            '
            Me.lbGaps.Location = New System.Drawing.Point(16, 176)
            Me.lbGaps.Name = "lbGaps"
            Me.lbGaps.Size = New System.Drawing.Size(128, 16)
            Me.lbGaps.TabIndex = 8
            Me.lbGaps.Text = "Gaps:"
            '
            'txtStandardDeviation
            '
            Me.txtStandardDeviation.Location = New System.Drawing.Point(152, 140)
            Me.txtStandardDeviation.Name = "txtStandardDeviation"
            Me.txtStandardDeviation.ReadOnly = True
            Me.txtStandardDeviation.Size = New System.Drawing.Size(216, 20)
            Me.txtStandardDeviation.TabIndex = 7
            '
            'txtMaximumWidth
            '
            Me.txtMaximumWidth.Location = New System.Drawing.Point(152, 104)
            Me.txtMaximumWidth.Name = "txtMaximumWidth"
            Me.txtMaximumWidth.ReadOnly = True
            Me.txtMaximumWidth.Size = New System.Drawing.Size(216, 20)
            Me.txtMaximumWidth.TabIndex = 6
            '
            'txtMinimumWidth
            '
            Me.txtMinimumWidth.Location = New System.Drawing.Point(152, 68)
            Me.txtMinimumWidth.Name = "txtMinimumWidth"
            Me.txtMinimumWidth.ReadOnly = True
            Me.txtMinimumWidth.Size = New System.Drawing.Size(216, 20)
            Me.txtMinimumWidth.TabIndex = 5
            '
            'txtAverageWidth
            '
            Me.txtAverageWidth.Location = New System.Drawing.Point(152, 32)
            Me.txtAverageWidth.Name = "txtAverageWidth"
            Me.txtAverageWidth.ReadOnly = True
            Me.txtAverageWidth.Size = New System.Drawing.Size(216, 20)
            Me.txtAverageWidth.TabIndex = 4
            '
            'lbStandardDeviation
            '
            Me.lbStandardDeviation.Location = New System.Drawing.Point(16, 140)
            Me.lbStandardDeviation.Name = "lbStandardDeviation"
            Me.lbStandardDeviation.Size = New System.Drawing.Size(128, 24)
            Me.lbStandardDeviation.TabIndex = 3
            Me.lbStandardDeviation.Text = "Standard Deviation: "
            '
            'lbMaximumWidth
            '
            Me.lbMaximumWidth.Location = New System.Drawing.Point(16, 104)
            Me.lbMaximumWidth.Name = "lbMaximumWidth"
            Me.lbMaximumWidth.Size = New System.Drawing.Size(128, 24)
            Me.lbMaximumWidth.TabIndex = 2
            Me.lbMaximumWidth.Text = "Maximum width:"
            '
            'lbMinimumWidth
            '
            Me.lbMinimumWidth.Location = New System.Drawing.Point(16, 68)
            Me.lbMinimumWidth.Name = "lbMinimumWidth"
            Me.lbMinimumWidth.Size = New System.Drawing.Size(128, 24)
            Me.lbMinimumWidth.TabIndex = 1
            Me.lbMinimumWidth.Text = "Minimum width:"
            '
            'lbAverageWidth
            '
            Me.lbAverageWidth.Location = New System.Drawing.Point(16, 32)
            Me.lbAverageWidth.Name = "lbAverageWidth"
            Me.lbAverageWidth.Size = New System.Drawing.Size(120, 24)
            Me.lbAverageWidth.TabIndex = 0
            Me.lbAverageWidth.Text = "Average width:"
            '
            'mnMain
            '
            Me.mnMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnFile, Me.MenuItem1, Me.mnHelp})
            '
            'mnFile
            '
            Me.mnFile.Index = 0
            Me.mnFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnExit})
            Me.mnFile.Text = "File"
            '
            'mnExit
            '
            Me.mnExit.Index = 0
            Me.mnExit.Text = "Exit"
            '
            'MenuItem1
            '
            Me.MenuItem1.Index = 1
            Me.MenuItem1.Text = "Settings"
            '
            'mnHelp
            '
            Me.mnHelp.Index = 2
            Me.mnHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnAbout, Me.MenuItem2})
            Me.mnHelp.Text = "Help"
            '
            'mnAbout
            '
            Me.mnAbout.Index = 0
            Me.mnAbout.Text = "About PelreLor"
            '
            'MenuItem2
            '
            Me.MenuItem2.Index = 1
            Me.MenuItem2.Text = "FrameWork Informations"
            '
            'ToolBar
            '
            Me.ToolBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.ToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.toolBtnFirst, Me.toolBtnSeparator, Me.toolBtnPrevious, Me.toolBtnSeparator1, Me.toolBtnNext, Me.toolBtnSeparator2, Me.toolBtnLast, Me.toolBtnSeparator3})
            Me.ToolBar.ButtonSize = New System.Drawing.Size(42, 42)
            Me.ToolBar.Divider = False
            Me.ToolBar.Dock = System.Windows.Forms.DockStyle.None
            Me.ToolBar.DropDownArrows = True
            Me.ToolBar.ImageList = Me.ImageList1
            Me.ToolBar.Location = New System.Drawing.Point(72, 396)
            Me.ToolBar.Name = "ToolBar"
            Me.ToolBar.ShowToolTips = True
            Me.ToolBar.Size = New System.Drawing.Size(196, 44)
            Me.ToolBar.TabIndex = 3
            '
            'toolBtnFirst
            '
            Me.toolBtnFirst.ImageIndex = 0
            Me.toolBtnFirst.Name = "toolBtnFirst"
            Me.toolBtnFirst.Tag = "First"
            '
            'toolBtnSeparator
            '
            Me.toolBtnSeparator.Name = "toolBtnSeparator"
            Me.toolBtnSeparator.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
            '
            'toolBtnPrevious
            '
            Me.toolBtnPrevious.ImageIndex = 1
            Me.toolBtnPrevious.Name = "toolBtnPrevious"
            Me.toolBtnPrevious.Tag = "Previous"
            '
            'toolBtnSeparator1
            '
            Me.toolBtnSeparator1.Name = "toolBtnSeparator1"
            Me.toolBtnSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
            '
            'toolBtnNext
            '
            Me.toolBtnNext.ImageIndex = 2
            Me.toolBtnNext.Name = "toolBtnNext"
            Me.toolBtnNext.Tag = "Next"
            '
            'toolBtnSeparator2
            '
            Me.toolBtnSeparator2.Name = "toolBtnSeparator2"
            Me.toolBtnSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
            '
            'toolBtnLast
            '
            Me.toolBtnLast.ImageIndex = 3
            Me.toolBtnLast.Name = "toolBtnLast"
            Me.toolBtnLast.Tag = "Last"
            '
            'toolBtnSeparator3
            '
            Me.toolBtnSeparator3.Name = "toolBtnSeparator3"
            Me.toolBtnSeparator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
            '
            'ImageList1
            '
            Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
            Me.ImageList1.Images.SetKeyName(0, "")
            Me.ImageList1.Images.SetKeyName(1, "")
            Me.ImageList1.Images.SetKeyName(2, "")
            Me.ImageList1.Images.SetKeyName(3, "")
            '
            'StatusBar
            '
            Me.StatusBar.AccessibleRole = System.Windows.Forms.AccessibleRole.None
            Me.StatusBar.Location = New System.Drawing.Point(0, 651)
            Me.StatusBar.Name = "StatusBar"
            Me.StatusBar.ShowPanels = True
            Me.StatusBar.Size = New System.Drawing.Size(792, 22)
            Me.StatusBar.TabIndex = 4
            Me.StatusBar.TabStop = True
            '
            'txtObservationNo
            '
            Me.txtObservationNo.BackColor = System.Drawing.SystemColors.Control
            Me.txtObservationNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.txtObservationNo.Location = New System.Drawing.Point(152, 70)
            Me.txtObservationNo.Name = "txtObservationNo"
            Me.txtObservationNo.ReadOnly = True
            Me.txtObservationNo.Size = New System.Drawing.Size(64, 26)
            Me.txtObservationNo.TabIndex = 5
            '
            'grbVideo
            '
            Me.grbVideo.Controls.Add(Me.AxWindowsMediaPlayer1)
            Me.grbVideo.Location = New System.Drawing.Point(0, 8)
            Me.grbVideo.Name = "grbVideo"
            Me.grbVideo.Size = New System.Drawing.Size(384, 376)
            Me.grbVideo.TabIndex = 6
            Me.grbVideo.TabStop = False
            Me.grbVideo.Text = "Video"
            '
            'AxWindowsMediaPlayer1
            '
            Me.AxWindowsMediaPlayer1.Enabled = True
            Me.AxWindowsMediaPlayer1.Location = New System.Drawing.Point(11, 16)
            Me.AxWindowsMediaPlayer1.Name = "AxWindowsMediaPlayer1"
            Me.AxWindowsMediaPlayer1.OcxState = CType(resources.GetObject("AxWindowsMediaPlayer1.OcxState"), System.Windows.Forms.AxHost.State)
            Me.AxWindowsMediaPlayer1.Size = New System.Drawing.Size(362, 344)
            Me.AxWindowsMediaPlayer1.TabIndex = 0
            '
            'grbPhotos
            '
            Me.grbPhotos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.grbPhotos.BackColor = System.Drawing.SystemColors.Control
            Me.grbPhotos.Controls.Add(Me.txtObservationNo)
            Me.grbPhotos.Controls.Add(Me.Label1)
            Me.grbPhotos.Controls.Add(Me.txtZoomDisplay)
            Me.grbPhotos.Controls.Add(Me.btnFit)
            Me.grbPhotos.Controls.Add(Me.btnRotateLeft)
            Me.grbPhotos.Controls.Add(Me.btnRoateRight)
            Me.grbPhotos.Controls.Add(Me.btnZoomOut)
            Me.grbPhotos.Controls.Add(Me.btnZoomIn)
            Me.grbPhotos.Controls.Add(Me.Panel)
            Me.grbPhotos.Controls.Add(Me.lbPhotoNo)
            Me.grbPhotos.Location = New System.Drawing.Point(386, 8)
            Me.grbPhotos.Name = "grbPhotos"
            Me.grbPhotos.Size = New System.Drawing.Size(406, 648)
            Me.grbPhotos.TabIndex = 7
            Me.grbPhotos.TabStop = False
            Me.grbPhotos.Text = "Photo"
            '
            'Label1
            '
            Me.Label1.Location = New System.Drawing.Point(224, 32)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(96, 16)
            Me.Label1.TabIndex = 14
            Me.Label1.Text = "Zoom factor:"
            '
            'txtZoomDisplay
            '
            Me.txtZoomDisplay.BackColor = System.Drawing.SystemColors.Control
            Me.txtZoomDisplay.Location = New System.Drawing.Point(320, 28)
            Me.txtZoomDisplay.Name = "txtZoomDisplay"
            Me.txtZoomDisplay.ReadOnly = True
            Me.txtZoomDisplay.Size = New System.Drawing.Size(40, 20)
            Me.txtZoomDisplay.TabIndex = 13
            '
            'btnFit
            '
            Me.btnFit.Image = CType(resources.GetObject("btnFit.Image"), System.Drawing.Image)
            Me.btnFit.Location = New System.Drawing.Point(8, 16)
            Me.btnFit.Name = "btnFit"
            Me.btnFit.Size = New System.Drawing.Size(40, 40)
            Me.btnFit.TabIndex = 12
            '
            'btnRotateLeft
            '
            Me.btnRotateLeft.Image = CType(resources.GetObject("btnRotateLeft.Image"), System.Drawing.Image)
            Me.btnRotateLeft.Location = New System.Drawing.Point(128, 16)
            Me.btnRotateLeft.Name = "btnRotateLeft"
            Me.btnRotateLeft.Size = New System.Drawing.Size(40, 40)
            Me.btnRotateLeft.TabIndex = 11
            '
            'btnRoateRight
            '
            Me.btnRoateRight.Image = CType(resources.GetObject("btnRoateRight.Image"), System.Drawing.Image)
            Me.btnRoateRight.Location = New System.Drawing.Point(168, 16)
            Me.btnRoateRight.Name = "btnRoateRight"
            Me.btnRoateRight.Size = New System.Drawing.Size(40, 40)
            Me.btnRoateRight.TabIndex = 10
            '
            'btnZoomOut
            '
            Me.btnZoomOut.Image = CType(resources.GetObject("btnZoomOut.Image"), System.Drawing.Image)
            Me.btnZoomOut.Location = New System.Drawing.Point(88, 16)
            Me.btnZoomOut.Name = "btnZoomOut"
            Me.btnZoomOut.Size = New System.Drawing.Size(40, 40)
            Me.btnZoomOut.TabIndex = 9
            '
            'btnZoomIn
            '
            Me.btnZoomIn.Image = CType(resources.GetObject("btnZoomIn.Image"), System.Drawing.Image)
            Me.btnZoomIn.Location = New System.Drawing.Point(48, 16)
            Me.btnZoomIn.Name = "btnZoomIn"
            Me.btnZoomIn.Size = New System.Drawing.Size(40, 40)
            Me.btnZoomIn.TabIndex = 8
            '
            'Panel
            '
            Me.Panel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Panel.AutoScroll = True
            Me.Panel.Controls.Add(Me.ptrBoxJointPhotos)
            Me.Panel.Location = New System.Drawing.Point(12, 104)
            Me.Panel.Name = "Panel"
            Me.Panel.Size = New System.Drawing.Size(382, 509)
            Me.Panel.TabIndex = 7
            '
            'ptrBoxJointPhotos
            '
            Me.ptrBoxJointPhotos.BackColor = System.Drawing.SystemColors.Control
            Me.ptrBoxJointPhotos.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.ptrBoxJointPhotos.Cursor = System.Windows.Forms.Cursors.Arrow
            Me.ptrBoxJointPhotos.Location = New System.Drawing.Point(0, 0)
            Me.ptrBoxJointPhotos.Name = "ptrBoxJointPhotos"
            Me.ptrBoxJointPhotos.Size = New System.Drawing.Size(768, 3036)
            Me.ptrBoxJointPhotos.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Me.ptrBoxJointPhotos.TabIndex = 2
            Me.ptrBoxJointPhotos.TabStop = False
            '
            'lbPhotoNo
            '
            Me.lbPhotoNo.Location = New System.Drawing.Point(8, 72)
            Me.lbPhotoNo.Name = "lbPhotoNo"
            Me.lbPhotoNo.Size = New System.Drawing.Size(160, 24)
            Me.lbPhotoNo.TabIndex = 6
            Me.lbPhotoNo.Text = "Joint observation No:"
            '
            'frmMain
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(792, 673)
            Me.Controls.Add(Me.grbStatistics)
            Me.Controls.Add(Me.grbPhotos)
            Me.Controls.Add(Me.StatusBar)
            Me.Controls.Add(Me.ToolBar)
            Me.Controls.Add(Me.grbVideo)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Menu = Me.mnMain
            Me.MinimumSize = New System.Drawing.Size(800, 700)
            Me.Name = "frmMain"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "PelreLor"
            Me.TopMost = True
            Me.grbStatistics.ResumeLayout(False)
            Me.grbStatistics.PerformLayout()
            Me.grbVideo.ResumeLayout(False)
            CType(Me.AxWindowsMediaPlayer1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.grbPhotos.ResumeLayout(False)
            Me.grbPhotos.PerformLayout()
            Me.Panel.ResumeLayout(False)
            CType(Me.ptrBoxJointPhotos, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class
End Namespace
