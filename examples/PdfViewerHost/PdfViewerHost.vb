' Example host of part 006 (TORLATIX.Data.PDF.Viewer): does a COM host's part with clsInterFace (job 4) and a
' caller's part with ClsZaltaVik (job 5), which starts ZaltaVik/ZaltaVik.exe below this program's folder.
' Usage:  PdfViewerHost.exe com <folder> [readonly]
'         PdfViewerHost.exe zaltavik PDFVIEWER|MULTIPDFVIEWER|MULTIPDFVIEWERREADONLY <language> <path>
Imports TORLATIX.Data.PDF.Viewer

Module PdfViewerHost

    Sub Main(ByVal args As String())
        If args.Length >= 2 AndAlso args(0) = "com" Then
            Dim viewer As New clsInterFace()
            viewer.PDFPath = args(1)
            viewer.ReadOnlyMode = args.Length > 2 AndAlso args(2) = "readonly"
            Console.WriteLine("HasPDF: " & viewer.HasPDF())
            Console.WriteLine("ShowWindow: " & viewer.ShowWindow())
        ElseIf args.Length = 4 AndAlso args(0) = "zaltavik" Then
            Dim launcher As New ClsZaltaVik()
            Select Case args(1)
                Case "PDFVIEWER" : launcher.ShowPDFVIEWER(args(2), args(3))
                Case "MULTIPDFVIEWER" : launcher.ShowMULTIPDFVIEWER(args(2), args(3))
                Case "MULTIPDFVIEWERREADONLY" : launcher.ShowMULTIPDFVIEWERREADONLY(args(2), args(3))
            End Select
        Else
            Console.WriteLine("Usage: PdfViewerHost.exe com <folder> [readonly] | zaltavik PDFVIEWER|MULTIPDFVIEWER|MULTIPDFVIEWERREADONLY <language> <path>")
        End If
    End Sub

End Module
