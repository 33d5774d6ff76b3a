Imports System.IO
Imports TORLATIX.Data.PDF.Viewer

''' <summary>The rules the jobs rest on: the command line, the file search, the language files and the column sorter.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class RuleTests

    Private Shared Function PathOf(ByVal commandLine As String) As String
        Dim host As New clsInterFace()
        ' Runs the private SetPath on a fresh host and returns the PDFPath it set.
        Desk.CallPrivate(host, "SetPath", commandLine)
        Return host.PDFPath
    End Function

    <Test>
    Public Sub CommandLineTokensAreFoundInAnyCaseAndValuesRunToTheNextQuote()
        ' Tokens are matched without regard to case.
        Assert.That(clsInterFace.StrContains("v.exe |multipdfviewer| x", "|MULTIPDFVIEWER|"), [Is].True)
        ' The token includes its closing bar, so |MULTIPDFVIEWERREADONLY| does not count as
        ' |MULTIPDFVIEWER|.
        Assert.That(clsInterFace.StrContains("v.exe |MULTIPDFVIEWERREADONLY| x", "|MULTIPDFVIEWER|"), [Is].False)
        ' Extra blanks and a LANGUAGE pair before PATH do not disturb it. The value is the text
        ' between the quotes.
        Assert.That(PathOf("v.exe |MULTIPDFVIEWER|  LANGUAGE=""UK""  PATH=""/data/p"""), [Is].EqualTo("/data/p"))
        ' Key names are accepted in lower case too.
        Assert.That(PathOf("v.exe |multipdfviewer| language=""UK"" path=""/data/p"""), [Is].EqualTo("/data/p"))
        ' Without a PATH, PDFPath stays empty.
        Assert.That(PathOf("v.exe |PDFVIEWER|"), [Is].EqualTo(""))
        ' An opening quote with no closing quote makes SetPath raise IndexOutOfRangeException.
        Assert.Throws(Of IndexOutOfRangeException)(Sub() PathOf("v.exe |PDFVIEWER| PATH=""/data/p"))
    End Sub

    <Test>
    Public Sub FileSearchFindsPdfsAtAnyDepthInAnyCase()
        ' The search goes down into sub and deep dir and matches the extension in any case
        ' (B.PDF). notes.txt is left out.
        Dim found As Specialized.StringCollection = New ClsFileSearch().Search(Desk.Folder, ".pdf")
        Assert.That(found.Cast(Of String).Select(Function(f) Path.GetFileName(f)), [Is].EquivalentTo({"a.pdf", "B.PDF", "c.pdf"}))
        ' A missing folder gives an empty collection rather than an exception, so HasPDF below is
        ' False.
        Assert.That(New ClsFileSearch().Search(Path.Combine(Desk.Root, "missing"), ".pdf").Count, [Is].EqualTo(0))
        Assert.That(New clsInterFace With {.PDFPath = Path.Combine(Desk.Root, "missing")}.HasPDF(), [Is].False)
    End Sub

    <Test>
    Public Sub LanguageFilesAreReadBySectionAndKey()
        ' Language names are the file-name prefixes before the underscore: UK and TEST.
        Assert.That(ClsLanguageReader.getAllLanguageName().Cast(Of String), [Is].EquivalentTo({"UK", "TEST"}))
        ' "test" finds TEST, so the lookup ignores case.
        Dim test As ClsLanguageContainer = ClsLanguageReader.getLangauge("test")
        ' The section written [Frm PDF Selection] is read as FrmPDFSelection, so blanks in section
        ' names are dropped. The line is split at its first '=', which leaves "a=b" as the value.
        Assert.That(test.getField("FrmPDFSelection", "MeText"), [Is].EqualTo("a=b"))
        Assert.That(test.getField("FrmPDFSelection", "btnClose"), [Is].EqualTo(""))
        Assert.That(test.getField("FrmPDFSelection", "btnOpen"), [Is].EqualTo("a="))
        ' Blanks around '=' are kept, in the key ("Spaced ") and in the value (" kept").
        Assert.That(test.getField("FrmPDFSelection", "Spaced "), [Is].EqualTo(" kept"))
        ' Second keeps its first MeText value, not the repeated one.
        Assert.That(test.getField("Second", "MeText"), [Is].EqualTo("second"))
        Assert.That(test.getField("Second", "afterRepeat"), [Is].EqualTo(""), "a repeated key stops the file")
        ' An unknown section gives an empty string rather than Nothing.
        Assert.That(test.getField("Missing", "MeText"), [Is].EqualTo(""))
        ' An unknown language gives Nothing.
        Assert.That(ClsLanguageReader.getLangauge("FRANCE"), [Is].Null)
    End Sub

    <Test>
    Public Sub ShippedUkFileHoldsEveryTextTheViewerReads()
        Dim uk As ClsLanguageContainer = ClsLanguageReader.getLangauge("UK")
        For Each key As String In {"MeText", "btnClose", "bntViewPDF", "btnAddPDF", "btnRemovePDF", "ListViewColName",
                                   "ListViewColSize", "ListViewColType", "ListViewColModified", "ListViewColPath",
                                   "MsboxFileAlreadyPresentOverwrite1", "MsboxFileAlreadyPresentOverwrite2",
                                   "MsboxFileAlreadyPresentOverwrite3", "MsBxFileCopyEx", "MsBxDeleteFileConfirmation",
                                   "MsBxDeleteFilesConfirmation", "MsBxValvariaPDFViewerError", "MsBxFatalError"}
            ' Each text the viewer reads must be present and non-empty in the shipped UK file. The
            ' key is the failure message.
            Assert.That(uk.getField("FrmPDFSelection", key), [Is].Not.Empty, key)
        Next
    End Sub

    <Test>
    Public Sub ColumnSorterComparesTheColumnTextBothWays()
        Dim small As New ListViewItem({"a.pdf", "900"})
        Dim large As New ListViewItem({"b.pdf", "1000"})
        Assert.That(New FrmPDFSelection.ListViewItemComparer(0, SortOrder.Ascending).Compare(small, large), [Is].LessThan(0))
        ' The size column compares text, and '9' > '1', so 900 sorts after 1000.
        Assert.That(New FrmPDFSelection.ListViewItemComparer(1, SortOrder.Ascending).Compare(small, large), [Is].GreaterThan(0), "sizes sort as text")
        ' Descending turns the comparison around.
        Assert.That(New FrmPDFSelection.ListViewItemComparer(1, SortOrder.Descending).Compare(small, large), [Is].LessThan(0))
    End Sub

    <Test>
    Public Sub RemovingAFileThatIsGoneReportsFalse()
        Using form As New FrmPDFSelection()
            ' A form built without a host reports False for a path that does not exist, instead of
            ' throwing.
            Assert.That(form.DeleteToRecycleBin(Path.Combine(Desk.Root, "gone.pdf")), [Is].False)
        End Using
    End Sub

End Class
