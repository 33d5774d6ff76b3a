Imports System.IO
Imports TORLATIX.Data.PDF.Viewer

''' <summary>One test a job, each started where the program or its host starts it.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class JobTests

    Private Shared Function Rows(ByVal form As FrmPDFSelection) As String()
        ' Returns the first-column texts, the file names, in the order the list now shows them.
        Return form.objListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    ' Once the modal loop runs, hands each open form of type T to handle until it says it handled one.
    Private Shared Sub WhenShown(Of T As Form)(ByVal handle As Func(Of T, Boolean))
        ' A WinForms timer ticks on the UI thread, so it keeps firing while a modal dialog's loop
        ' holds the test inside PerformClick or ShowWindow.
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   ' The open forms are copied with ToList before handle runs,
                                   ' since handle may close a form. Any stops at the first form
                                   ' handled; if none is handled, the timer tries again on the
                                   ' next tick.
                                   If Application.OpenForms.OfType(Of T)().ToList().Any(handle) Then timer.Stop()
                               End Sub
        timer.Start()
    End Sub

    <Test>
    Public Sub PdfViewerOpensThePdfOnTheDesktop()
        Dim pdf As String = Path.Combine(Desk.Folder, "a.pdf")
        ' The private ExecuteCommandLine gets the |PDFVIEWER| token with the quoted PATH, as the
        ' program's own start would pass it.
        Desk.CallPrivate(New clsInterFace(), "ExecuteCommandLine", "viewer.exe |PDFVIEWER| PATH=""" & pdf & """")
        ' The desktop opener must have been asked for exactly this one path.
        Assert.That(Desk.OpenedFiles(), [Is].EqualTo({pdf}))
    End Sub

    <Test>
    Public Sub MultiPdfViewerListsSortsOpensAndRemoves()
        ' A folder of its own, so that removing a file here leaves the Desk.Folder files used by
        ' other tests in place.
        Dim folder As String = Path.Combine(Desk.Root, "multi")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        File.Copy(Path.Combine(Desk.Folder, "a.pdf"), Path.Combine(folder, "a.pdf"))
        File.Copy(Path.Combine(Desk.Folder, "sub", "B.PDF"), Path.Combine(folder, "sub", "B.PDF"))
        Dim host As New clsInterFace With {.PDFPath = folder}
        host.CurrentApplicationType = clsInterFace.ApplicationType.MultiPdfViewer
        Using form As New FrmPDFSelection(host)
            form.Show()
            ' Activation is raised by reflection, and the checks on title, columns and tooltip
            ' that follow expect the state after it.
            form.GetType().GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form, {EventArgs.Empty})
            Assert.That(form.Text, [Does].StartWith("PDF documents - "))
            Assert.That(form.objListView.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text), [Is].EqualTo({"Name", "Size", "Type", "Modified", "Path"}))
            Assert.That(form.ToolTip1.GetToolTip(form.btnRemovePDF), [Is].EqualTo("Remove PDF files"))
            ' Before any sort the order is not fixed, so only the set of names is compared.
            Assert.That(Rows(form), [Is].EquivalentTo({"a.pdf", "B.PDF"}))
            Assert.That(form.objListView.Items(0).SubItems(4).Text, [Does].StartWith(folder))

            ' The first click on the name column sorts ascending, giving a.pdf before B.PDF.
            Desk.CallPrivate(form.objListView, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.That(Rows(form), [Is].EqualTo({"a.pdf", "B.PDF"}))
            ' A second click on the same column reverses the order.
            Desk.CallPrivate(form.objListView, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.That(Rows(form), [Is].EqualTo({"B.PDF", "a.pdf"}))

            ' The first row is now B.PDF, and viewing it must pass its full path under sub to the
            ' opener.
            form.objListView.Items(0).Selected = True
            form.bntViewPDF.PerformClick()
            Assert.That(Desk.OpenedFiles(), [Is].EqualTo({Path.Combine(folder, "sub", "B.PDF")}))

            ' Removing asks for confirmation in another form. The handler skips the list form
            ' itself and answers Yes to the first other form.
            WhenShown(Of Form)(Function(box)
                                   If box Is form Then Return False
                                   box.DialogResult = DialogResult.Yes
                                   Return True
                               End Function)
            form.btnRemovePDF.PerformClick()
            Assert.That(Rows(form), [Is].EqualTo({"a.pdf"}))
            ' The file goes to Trash/files under XDG_DATA_HOME, which Desk sets to Root/data.
            Assert.That(File.Exists(Path.Combine(Desk.Root, "data", "Trash", "files", "B.PDF")), [Is].True)

            ' A listed file removed meanwhile cannot be opened: a message says so.
            File.Delete(Path.Combine(folder, "a.pdf"))
            ' a.pdf is still listed although the file was deleted from disk.
            form.objListView.Items(0).Selected = True
            Dim told As Boolean = False
            ' Any form other than the list is taken to be the message. It is noted and closed so
            ' that PerformClick can return.
            WhenShown(Of Form)(Function(box)
                                   If box Is form Then Return False
                                   told = True
                                   box.Close()
                                   Return True
                               End Function)
            form.bntViewPDF.PerformClick()
            Assert.That(told, [Is].True)
        End Using
    End Sub

    <Test>
    Public Sub ReadOnlyViewerHidesAddAndRemoveAndIgnoresDelete()
        ' Read-only mode is set both on the host and through the application type.
        Dim host As New clsInterFace With {.PDFPath = Desk.Folder, .ReadOnlyMode = True}
        host.CurrentApplicationType = clsInterFace.ApplicationType.MultiPdfViewerReadonly
        Using form As New FrmPDFSelection(host)
            form.Show()
            Assert.That({form.bntViewPDF.Visible, form.btnAddPDF.Visible, form.btnRemovePDF.Visible}, [Is].EqualTo({True, False, False}))
            form.objListView.Items(0).Selected = True
            Desk.CallPrivate(form.objListView, "OnKeyDown", New KeyEventArgs(Keys.Delete))
            ' Delete on the selected item leaves all three PDFs of Desk.Folder listed (a.pdf,
            ' sub/B.PDF and the one in deep dir).
            Assert.That(Rows(form).Length, [Is].EqualTo(3))
        End Using
    End Sub

    <Test>
    Public Sub ComHostShowsTheFolderReadOnly()
        Dim host As New clsInterFace With {.PDFPath = Desk.Folder, .ReadOnlyMode = True}
        ' The folder holds PDFs at several depths, so HasPDF is True.
        Assert.That(host.HasPDF(), [Is].True)
        Dim buttons As Boolean() = Nothing
        ' ShowWindow does not return until the selection form is closed, so the timer reads the
        ' button states and closes the form.
        WhenShown(Of FrmPDFSelection)(Function(form)
                                           buttons = {form.btnAddPDF.Visible, form.btnRemovePDF.Visible}
                                           form.Close()
                                           Return True
                                       End Function)
        Assert.That(host.ShowWindow(), [Is].True)
        Assert.That(buttons, [Is].EqualTo({False, False}))
    End Sub

    <Test>
    Public Sub ZaltaVikStartsTheViewerWithItsCommandLineForAPathWithABlank()
        ' The viewer is installed as ZaltaVik/ZaltaVik.exe below the caller's folder, with its language files.
        Dim zaltaVik As String = Path.Combine(Application.StartupPath, "ZaltaVik")
        Directory.CreateDirectory(Path.Combine(zaltaVik, "ValvaRiaPDFViewerLng"))
        Try
            ' The library's assembly is copied in as the viewer executable, together with the UK
            ' language file, into the ZaltaVik folder below the caller's folder.
            File.Copy(GetType(clsInterFace).Assembly.Location, Path.Combine(zaltaVik, "ZaltaVik.exe"), True)
            File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "ValvaRiaPDFViewerLng", "UK_ValvaRiaPDFViewer.lng"), Path.Combine(zaltaVik, "ValvaRiaPDFViewerLng", "UK_ValvaRiaPDFViewer.lng"), True)
            ' "deep dir" puts a blank into the path, and the opener must still receive it as one
            ' argument.
            Dim pdf As String = Path.Combine(Desk.Folder, "sub", "deep dir", "c.pdf")
            Call New ClsZaltaVik().ShowPDFVIEWER("UK", pdf)
            Assert.That(Desk.OpenedFiles(), [Is].EqualTo({pdf}))
        Finally
            ' Removed in Finally even when an assertion fails, so later runs do not find a
            ' leftover install.
            Directory.Delete(zaltaVik, True)
        End Try
    End Sub

End Class
