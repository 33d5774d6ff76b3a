Partial Class FrmPDFSelection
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
    Friend WithEvents btnAddPDF As System.Windows.Forms.Button
    Friend WithEvents bntViewPDF As System.Windows.Forms.Button
    Friend WithEvents objListView As MyListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents OpenFileDialogPDF As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnRemovePDF As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageListIco As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPDFSelection))
        Me.btnRemovePDF = New System.Windows.Forms.Button()
        Me.btnAddPDF = New System.Windows.Forms.Button()
        Me.bntViewPDF = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.OpenFileDialogPDF = New System.Windows.Forms.OpenFileDialog()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageListIco = New System.Windows.Forms.ImageList(Me.components)
        Me.objListView = New TORLATIX.Data.PDF.Viewer.MyListView()
        Me.SuspendLayout()
        '
        'btnRemovePDF
        '
        Me.btnRemovePDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemovePDF.Image = CType(resources.GetObject("btnRemovePDF.Image"), System.Drawing.Image)
        Me.btnRemovePDF.Location = New System.Drawing.Point(628, 470)
        Me.btnRemovePDF.Name = "btnRemovePDF"
        Me.btnRemovePDF.Size = New System.Drawing.Size(42, 40)
        Me.btnRemovePDF.TabIndex = 0
        '
        'btnAddPDF
        '
        Me.btnAddPDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPDF.Image = CType(resources.GetObject("btnAddPDF.Image"), System.Drawing.Image)
        Me.btnAddPDF.Location = New System.Drawing.Point(580, 470)
        Me.btnAddPDF.Name = "btnAddPDF"
        Me.btnAddPDF.Size = New System.Drawing.Size(42, 40)
        Me.btnAddPDF.TabIndex = 1
        '
        'bntViewPDF
        '
        Me.bntViewPDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bntViewPDF.Image = CType(resources.GetObject("bntViewPDF.Image"), System.Drawing.Image)
        Me.bntViewPDF.Location = New System.Drawing.Point(532, 470)
        Me.bntViewPDF.Name = "bntViewPDF"
        Me.bntViewPDF.Size = New System.Drawing.Size(42, 40)
        Me.bntViewPDF.TabIndex = 3
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        '
        'OpenFileDialogPDF
        '
        Me.OpenFileDialogPDF.Filter = "*.pdf | *.pdf"
        Me.OpenFileDialogPDF.Multiselect = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.Location = New System.Drawing.Point(484, 470)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(42, 40)
        Me.btnClose.TabIndex = 5
        '
        'ImageListIco
        '
        Me.ImageListIco.ImageStream = CType(resources.GetObject("ImageListIco.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListIco.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListIco.Images.SetKeyName(0, "")
        '
        'objListView
        '
        Me.objListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.objListView.FullRowSelect = True
        Me.objListView.GridLines = True
        Me.objListView.Location = New System.Drawing.Point(0, 0)
        Me.objListView.Name = "objListView"
        Me.objListView.Size = New System.Drawing.Size(692, 462)
        Me.objListView.TabIndex = 4
        Me.objListView.UseCompatibleStateImageBehavior = False
        '
        'FrmPDFSelection
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(692, 516)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.objListView)
        Me.Controls.Add(Me.bntViewPDF)
        Me.Controls.Add(Me.btnAddPDF)
        Me.Controls.Add(Me.btnRemovePDF)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(700, 550)
        Me.Name = "FrmPDFSelection"
        Me.Text = "PDF"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
End Class
