<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewerSearch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewerSearch))
        Me.txtOutput = New System.Windows.Forms.TextBox
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileOpenINI = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.grpParamValue = New System.Windows.Forms.GroupBox
        Me.cboParam = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.btnStartSearch = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.grpString = New System.Windows.Forms.GroupBox
        Me.strEnterSearchParams = New System.Windows.Forms.Label
        Me.strNothingFound = New System.Windows.Forms.Label
        Me.strSearch = New System.Windows.Forms.Label
        Me.MenuStrip1.SuspendLayout()
        Me.grpParamValue.SuspendLayout()
        Me.grpString.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtOutput
        '
        Me.txtOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOutput.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtOutput.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOutput.Location = New System.Drawing.Point(0, 87)
        Me.txtOutput.Multiline = True
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOutput.Size = New System.Drawing.Size(692, 260)
        Me.txtOutput.TabIndex = 1
        Me.txtOutput.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.mnuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(692, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileOpenINI, Me.ToolStripMenuItem1, Me.mnuFileExit})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'mnuFileOpenINI
        '
        Me.mnuFileOpenINI.Name = "mnuFileOpenINI"
        Me.mnuFileOpenINI.Size = New System.Drawing.Size(233, 22)
        Me.mnuFileOpenINI.Text = "Open INI file & reload after closing"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(230, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(233, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuHelp
        '
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(40, 20)
        Me.mnuHelp.Text = "Help"
        '
        'grpParamValue
        '
        Me.grpParamValue.Controls.Add(Me.cboParam)
        Me.grpParamValue.Controls.Add(Me.Label1)
        Me.grpParamValue.Controls.Add(Me.txtValue)
        Me.grpParamValue.Location = New System.Drawing.Point(4, 32)
        Me.grpParamValue.Name = "grpParamValue"
        Me.grpParamValue.Size = New System.Drawing.Size(318, 48)
        Me.grpParamValue.TabIndex = 0
        Me.grpParamValue.TabStop = False
        Me.grpParamValue.Text = "Search DB Field && Search Value"
        '
        'cboParam
        '
        Me.cboParam.FormattingEnabled = True
        Me.cboParam.Items.AddRange(New Object() {"S_SECTIONNAME", "S_SECTIONNUMBER", "S_STARTNODE", "S_ENDNODE", "S_STARTSTREET", "S_STRANGNAME", "S_STRANGNUMBER"})
        Me.cboParam.Location = New System.Drawing.Point(8, 19)
        Me.cboParam.Name = "cboParam"
        Me.cboParam.Size = New System.Drawing.Size(121, 21)
        Me.cboParam.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(131, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(13, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "="
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(147, 19)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(163, 20)
        Me.txtValue.TabIndex = 1
        '
        'btnStartSearch
        '
        Me.btnStartSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStartSearch.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.btnStartSearch.BackgroundImage = CType(resources.GetObject("btnStartSearch.BackgroundImage"), System.Drawing.Image)
        Me.btnStartSearch.Enabled = False
        Me.btnStartSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStartSearch.Image = CType(resources.GetObject("btnStartSearch.Image"), System.Drawing.Image)
        Me.btnStartSearch.Location = New System.Drawing.Point(329, 37)
        Me.btnStartSearch.Name = "btnStartSearch"
        Me.btnStartSearch.Size = New System.Drawing.Size(359, 43)
        Me.btnStartSearch.TabIndex = 1
        Me.btnStartSearch.UseVisualStyleBackColor = False
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.Location = New System.Drawing.Point(1, 355)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(690, 13)
        Me.lblStatus.TabIndex = 9
        '
        'grpString
        '
        Me.grpString.Controls.Add(Me.strEnterSearchParams)
        Me.grpString.Controls.Add(Me.strNothingFound)
        Me.grpString.Controls.Add(Me.strSearch)
        Me.grpString.Location = New System.Drawing.Point(12, 101)
        Me.grpString.Name = "grpString"
        Me.grpString.Size = New System.Drawing.Size(508, 129)
        Me.grpString.TabIndex = 10
        Me.grpString.TabStop = False
        Me.grpString.Text = "GroupBox1"
        Me.grpString.Visible = False
        '
        'strEnterSearchParams
        '
        Me.strEnterSearchParams.AutoSize = True
        Me.strEnterSearchParams.Location = New System.Drawing.Point(6, 42)
        Me.strEnterSearchParams.Name = "strEnterSearchParams"
        Me.strEnterSearchParams.Size = New System.Drawing.Size(156, 13)
        Me.strEnterSearchParams.TabIndex = 2
        Me.strEnterSearchParams.Text = "Please enter search parameters"
        '
        'strNothingFound
        '
        Me.strNothingFound.AutoSize = True
        Me.strNothingFound.Location = New System.Drawing.Point(6, 29)
        Me.strNothingFound.Name = "strNothingFound"
        Me.strNothingFound.Size = New System.Drawing.Size(74, 13)
        Me.strNothingFound.TabIndex = 1
        Me.strNothingFound.Text = "Nothing found"
        '
        'strSearch
        '
        Me.strSearch.AutoSize = True
        Me.strSearch.Location = New System.Drawing.Point(6, 16)
        Me.strSearch.Name = "strSearch"
        Me.strSearch.Size = New System.Drawing.Size(55, 13)
        Me.strSearch.TabIndex = 0
        Me.strSearch.Text = "Search in:"
        '
        'frmViewerSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(692, 373)
        Me.Controls.Add(Me.grpString)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnStartSearch)
        Me.Controls.Add(Me.grpParamValue)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(560, 300)
        Me.Name = "frmViewerSearch"
        Me.Text = "ValvaRiaViewer Search Tool"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.grpParamValue.ResumeLayout(False)
        Me.grpParamValue.PerformLayout()
        Me.grpString.ResumeLayout(False)
        Me.grpString.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents grpParamValue As System.Windows.Forms.GroupBox
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnStartSearch As System.Windows.Forms.Button
    Friend WithEvents mnuFileOpenINI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents grpString As System.Windows.Forms.GroupBox
    Friend WithEvents strSearch As System.Windows.Forms.Label
    Friend WithEvents strEnterSearchParams As System.Windows.Forms.Label
    Friend WithEvents strNothingFound As System.Windows.Forms.Label
    Friend WithEvents cboParam As System.Windows.Forms.ComboBox
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem

End Class
