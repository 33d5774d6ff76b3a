''' <summary>
''' A Windows Forms dialog lists the PDF files found under the interface object's PDF folder and
''' lets the user open, add or delete them. The constructor that takes the interface object hides
''' the add and remove buttons in read-only mode and fills the list. PopulateListView rebuilds the
''' five-column list from a search of PDFPath, and it runs again after each add or delete. Adding
''' copies the chosen files into a "PDF" subfolder, redirecting PDFPath there first, and deleting
''' sends the paths in column 4 to the recycle bin. Clicking a column header flips the sort order
''' through the nested comparer, and labels come from the current language when one is loaded.
''' </summary>
Public Class FrmPDFSelection
    ''' <summary>
    ''' Supplies PDFPath, ReadOnlyMode and the application type that every file operation here
    ''' reads; only the parameterized constructor sets it.
    ''' </summary>
    Private objInterface As clsInterFace
    Private FrmValvariaPDFViewer As Object
    Dim m_RenameFile As String = "", m_RenameFilePath As String = ""
    Public Sub New(ByVal objInterface As clsInterFace)
        ' Runs the designer setup first, so the buttons and list exist before they are hidden or
        ' filled.
        Me.New()
        Me.objInterface = objInterface
        ' The buttons are hidden only when the application type is the read-only multi viewer and
        ' ReadOnlyMode is also set; the MultiPdfViewer branch changes nothing.
        If Me.objInterface.CurrentApplicationType = clsInterFace.ApplicationType.MultiPdfViewerReadonly Then
            If Me.objInterface.ReadOnlyMode = True Then
                Me.btnAddPDF.Hide()
                Me.btnRemovePDF.Hide()
            End If
        ElseIf Me.objInterface.CurrentApplicationType = clsInterFace.ApplicationType.MultiPdfViewer Then

        End If
        ' Filled only after objInterface is assigned, because PopulateListView reads its PDFPath.
        Call PopulateListView()
    End Sub
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The order of these columns fixes indexes 0 to 4, which the Activated handler relabels
        ' and the open and delete code rely on to read the full path at index 4; a width of -2
        ' sizes each column to its header text.
        objListView.View = View.Details
        objListView.SmallImageList = ImageList1
        objListView.Columns.Add("Name", -2, HorizontalAlignment.Left)
        objListView.Columns.Add("Size", -2, HorizontalAlignment.Right)
        objListView.Columns.Add("Type", -2, HorizontalAlignment.Left)
        objListView.Columns.Add("Modified", -2, HorizontalAlignment.Left)
        objListView.Columns.Add("Path", -2, HorizontalAlignment.Left)

    End Sub

    Private Sub btnAddPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPDF.Click
        ' With no language loaded, the null-conditional call yields Nothing instead of throwing,
        ' which is why the catch block below checks the language again before choosing a message.
        Dim sMsBxFileAlreadyPresentOverwrite1 As String = ClsLanguageReader.getCurrentLanguage?.getField("FrmPDFSelection", "MsboxFileAlreadyPresentOverwrite1")
        Dim sMsBxFileAlreadyPresentOverwrite2 As String = ClsLanguageReader.getCurrentLanguage?.getField("FrmPDFSelection", "MsboxFileAlreadyPresentOverwrite2")
        Dim sMsBxFileAlreadyPresentOverwrite3 As String = ClsLanguageReader.getCurrentLanguage?.getField("FrmPDFSelection", "MsboxFileAlreadyPresentOverwrite3")
        Dim sMsBxFileCopyEx As String = ClsLanguageReader.getCurrentLanguage?.getField("FrmPDFSelection", "MsBxFileCopyEx")

        If OpenFileDialogPDF.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' If the target folder is not named PDF (compared case-insensitively), a PDF subfolder
            ' is created when missing and PDFPath is redirected to it for good. For example,
            ' C:\Data\Job1 becomes C:\Data\Job1\PDF, while C:\Data\pdf stays as it is.
            Dim objDirectory As New System.IO.DirectoryInfo(objInterface.PDFPath)
            If Not objDirectory.Name.ToUpper.Equals("PDF") Then
                Dim dir As String = System.IO.Path.Combine(objDirectory.FullName, "PDF")
                If Not System.IO.Directory.Exists(dir) Then
                    System.IO.Directory.CreateDirectory(dir)
                End If
                objInterface.PDFPath = dir
            End If
            Dim arPDFSelected() As String = OpenFileDialogPDF.FileNames

            For Each sFileName As String In arPDFSelected
                Dim objFile As System.IO.FileInfo
                Dim sDestFilename As String
                ' Each file is copied in its own Try, so one failure is reported and the loop goes
                ' on to the next file.
                Try

                    objFile = New System.IO.FileInfo(sFileName)

                    sDestFilename = System.IO.Path.Combine(objInterface.PDFPath, objFile.Name)
                    ' The destination keeps the source file name, so a name clash shows the
                    ' shell's overwrite prompt; with DoNothing, a cancel in that dialog raises no
                    ' exception.
                    My.Computer.FileSystem.CopyFile(sFileName, sDestFilename, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)

                Catch objE As Exception
                    If ClsLanguageReader.getCurrentLanguage Is Nothing Then
                        MessageBox.Show("This file cannot be copied-> " & sFileName & "  " & objE.Message, "ValvaRia PDF Reader", MessageBoxButtons.OK)
                    Else
                        MessageBox.Show(sMsBxFileCopyEx & "-> " & sFileName & "  " & objE.Message, "ValvaRia PDF Reader", MessageBoxButtons.OK)
                    End If
                End Try
            Next
            ' Rebuilt once after all copies, so the new files appear together with any that were
            ' already there.
            PopulateListView()
        End If
    End Sub

    Private Sub listView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles objListView.SelectedIndexChanged
        Dim objSelectedItems As ListView.SelectedListViewItemCollection = objListView.SelectedItems
        Dim objSbList As New System.Text.StringBuilder(1024)

        objSbList.Append("You selected the following item(s).")
        Dim count As Integer = objSelectedItems.Count
        Dim lvItemNdx As Integer
        For lvItemNdx = 0 To count - 1
            objSbList.Append("").Append(objSelectedItems(lvItemNdx).Text).Append("")
        Next
    End Sub

    ''' <summary>
    ''' BeginUpdate and the EndUpdate in Finally suspend redrawing and always resume it. Errors are
    ''' only written to debug output, so a failing search leaves the list empty or partly filled.
    ''' </summary>
    Private Sub PopulateListView()
        Try
            objListView.BeginUpdate()
            objListView.Items.Clear()

            ' Instantiate the class, and pass it your directory and '.pdf' as file extension

            Dim objSearch As ClsFileSearch = New ClsFileSearch()

            ' Call the Search method to kick off the search. 

            ' Assign it to a StringCollection object.

            Dim objPDFList As System.Collections.Specialized.StringCollection = objSearch.Search(objInterface.PDFPath, ".pdf")


            ' Loop through your results and do what needs to be done.

            For Each sPDFFile As String In objPDFList
                ' Each row holds the file name (image 0), the size in bytes as text, the literal
                ' "PDF", the last write time in local format, and the full path.
                Dim objViewItem As New System.Windows.Forms.ListViewItem(System.IO.Path.GetFileName(sPDFFile), 0)
                Dim FileInf As New System.IO.FileInfo(sPDFFile)
                Dim listViewItem As System.Windows.Forms.ListViewItem = objViewItem
                listViewItem.SubItems.Add(Convert.ToString(FileInf.Length))
                listViewItem.SubItems.Add("PDF")
                listViewItem.SubItems.Add(System.IO.File.GetLastWriteTime(sPDFFile).ToString)
                ' The full path in column 4 is the value that opening and deleting later read.
                listViewItem.SubItems.Add(sPDFFile).BackColor = Color.WhiteSmoke
                ' Add the above created ListViewItem to the ListView.
                objListView.Items.Add(objViewItem)
            Next
        Catch objE As Exception
            Debug.WriteLine(objE.ToString)
        Finally
            objListView.EndUpdate()
        End Try

    End Sub

    ' The ColumnClickEventArgs (named e) contains the Column value, which represents the index of the clicked column.

    Private Sub ListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles objListView.ColumnClick
        ' Every click flips the order whatever column is clicked, so after an ascending sort,
        ' clicking a new column sorts it descending. Assigning a new comparer makes the list sort
        ' again.
        If objListView.Sorting = SortOrder.Ascending Then
            objListView.Sorting = SortOrder.Descending
        Else
            objListView.Sorting = SortOrder.Ascending
        End If
        objListView.ListViewItemSorter = New ListViewItemComparer(e.Column, objListView.Sorting)
    End Sub 'ListView_ColumnClick

    Private Sub ShowPDFView()
        If objListView.SelectedItems.Count > 0 Then
            Dim slistView As ListViewItem = objListView.SelectedItems(0)
            Debug.WriteLine(objListView.SelectedItems(0).SubItems(4))
            ' Only the first selected item is opened, by its column-4 path, in whatever program is
            ' registered for the file type. A file that cannot be opened is reported.
            Try
                System.Diagnostics.Process.Start(objListView.SelectedItems(0).SubItems(4).Text)
            Catch ex As Exception
                MessageBox.Show(slistView.SubItems(4).Text & "  " & ex.Message, "ValvaRia PDF Reader", MessageBoxButtons.OK)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Double-click, the view button and the Enter key all go through ShowPDFView.
    ''' </summary>
    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles objListView.DoubleClick
        ShowPDFView()
    End Sub

    Private Sub bntViewPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntViewPDF.Click
        ShowPDFView()
    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Asks for one confirmation, worded for one file or several, and a No answer cancels the whole
    ''' deletion. The list is refreshed even when nothing was selected.
    ''' </summary>
    Private Sub DeletePDFDocument()
        If objListView.SelectedItems.Count > 0 Then
            If objListView.SelectedItems.Count = 1 Then
                If ClsLanguageReader.getCurrentLanguage Is Nothing Then
                    If MessageBox.Show("Are you sure that you want to delete this file?", "Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                Else
                    Dim sMsBxDeleteFileConfirmation As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "MsBxDeleteFileConfirmation")
                    Dim sbtnRemovePDF_text As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "btnRemovePDF")

                    If Windows.Forms.MessageBox.Show(sMsBxDeleteFileConfirmation, sbtnRemovePDF_text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If
            Else
                ' When no language is loaded, the English text is used instead.
                If ClsLanguageReader.getCurrentLanguage Is Nothing Then
                    If MessageBox.Show("Are you sure that you want to delete those files?", "Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                Else
                    Dim sMsBxDeleteFilesConfirmation As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "MsBxDeleteFilesConfirmation")
                    Dim sbtnRemovePDF As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "btnRemovePDF")

                    If Windows.Forms.MessageBox.Show(sMsBxDeleteFilesConfirmation, "Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If


            End If

            ' Items are not removed while looping, because the list is only rebuilt afterwards, so
            ' the selected collection stays intact. The Boolean result is ignored, so a file that
            ' could not be deleted simply reappears in the refreshed list.
            For Each lvItem As ListViewItem In objListView.SelectedItems
                DeleteToRecycleBin(lvItem.SubItems(4).Text)
            Next
        End If
        PopulateListView()
    End Sub
    Private Sub btnRemovePDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemovePDF.Click
        DeletePDFDocument()
    End Sub
    ''' <summary>
    ''' On Error Resume Next turns any exception from DeleteFile into a non-zero Err.Number, which
    ''' is mapped to False; a dialog is shown only when the shell reports an error. The path is not
    ''' modified, despite being ByRef.
    ''' </summary>
    Public Function DeleteToRecycleBin(ByRef sPath As String) As Boolean
        On Error Resume Next
        Err.Clear()
        My.Computer.FileSystem.DeleteFile(sPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
        If Err.Number = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The Delete key checks ReadOnlyMode alone, while the remove button is hidden only when the
    ''' read-only application type is also set.
    ''' </summary>
    Private Sub ListView_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles objListView.KeyDown
        Select Case e.KeyCode
            Case Keys.Delete
                If Not objInterface.ReadOnlyMode Then
                    DeletePDFDocument()
                End If
            Case Keys.Enter
                ShowPDFView()
        End Select
    End Sub

    ''' <summary>
    ''' Runs on every activation. With no language loaded, the designer caption and the English
    ''' column headers from the constructor remain.
    ''' </summary>
    Private Sub FrmPDFSelection_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If ClsLanguageReader.getCurrentLanguage Is Nothing Then Exit Sub
        Dim sMeText As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "MeText")
        ' The caption is reset before the product name and version are appended, so repeated
        ' activations do not stack the suffix.
        Me.Text = sMeText
        Me.Text += " - " + My.Application.Info.ProductName + " (" + My.Application.Info.Version.ToString + ")"
        Dim sbtnClose As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "btnClose")
        ToolTip1.SetToolTip(Me.btnClose, sbtnClose)

        Dim sbntViewPDF As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "bntViewPDF")
        ToolTip1.SetToolTip(Me.bntViewPDF, sbntViewPDF)

        Dim sbtnAddPDF As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "btnAddPDF")
        ToolTip1.SetToolTip(Me.btnAddPDF, sbtnAddPDF)

        Dim sbtnRemovePDF As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "btnRemovePDF")
        ToolTip1.SetToolTip(Me.btnRemovePDF, sbtnRemovePDF)

        Dim sListViewColName As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "ListViewColName")
        objListView.Columns(0).Text = sListViewColName

        Dim sListViewColSize As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "ListViewColSize")
        objListView.Columns(1).Text = sListViewColSize

        Dim sListViewColType As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "ListViewColType")
        objListView.Columns(2).Text = sListViewColType

        Dim sListViewColModified As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "ListViewColModified")
        objListView.Columns(3).Text = sListViewColModified

        Dim sListViewColPath As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "ListViewColPath")
        objListView.Columns(4).Text = sListViewColPath
    End Sub

    ''' <summary>
    ''' Orders list rows by the text of one sub-item column, and a descending order swaps the
    ''' arguments. The column index must exist in every row, which holds for the five-column rows
    ''' built here.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        Private col As Integer
        Private m_SortOrder As System.Windows.Forms.SortOrder
        Public Sub New()
            col = 0
            m_SortOrder = SortOrder.Ascending
        End Sub 'New
        Public Sub New(ByVal column As Integer)
            col = column
            m_SortOrder = SortOrder.Ascending
        End Sub 'New
        Public Sub New(ByVal column As Integer, ByVal s As SortOrder)
            col = column
            m_SortOrder = s
        End Sub 'New

        ''' <summary>
        ''' Compares the column text as strings, so numbers and dates sort as text. For example, the
        ''' sizes "1000" and "200" sort ascending as "1000" before "200", because '1' comes before
        ''' '2'.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            If m_SortOrder = SortOrder.Ascending Then
                Return [String].Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)
            Else
                Return [String].Compare(DirectCast(y, ListViewItem).SubItems(col).Text, DirectCast(x, ListViewItem).SubItems(col).Text)
            End If
        End Function 'Compare
    End Class 'ListViewItemComparer
End Class
