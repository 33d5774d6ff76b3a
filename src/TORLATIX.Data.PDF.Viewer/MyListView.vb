''' <summary>
''' The list of PDF files on FrmPDFSelection; the form uses only the members of ListView.
''' </summary>
Public Class MyListView
    Inherits ListView

End Class
