' The help dialog of the search tool: how to start a search and what the INI file holds.
Public Class dlgHelp
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtHelp As New System.Windows.Forms.TextBox
    Friend WithEvents btnOK As New System.Windows.Forms.Button

    Public Sub New()
        Me.Text = "ValvaRiaViewer Search Tool - Help"
        Me.ClientSize = New System.Drawing.Size(600, 330)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        txtHelp.Multiline = True
        txtHelp.ReadOnly = True
        txtHelp.WordWrap = False
        txtHelp.TabStop = False
        txtHelp.Font = New System.Drawing.Font("Courier New", 8.25!)
        txtHelp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        txtHelp.SetBounds(8, 8, 584, 280)
        txtHelp.Text = String.Join(vbCrLf, New String() { _
            "Searches table S_T of every *.mdb in each DB folder below the project paths", _
            "(*_viewer.mdb first) and shows the first record found in ValvaRiaViewer.", _
            "", _
            "Start:  ValvaRiaViewerSearch.exe FIELD='value'", _
            "   e.g. ValvaRiaViewerSearch.exe S_SECTIONNAME='Z13270.100433'", _
            "        ValvaRiaViewerSearch.exe MANHOLE='M100'", _
            "or enter the field and value here and press Enter or the search button.", _
            "", _
            "Settings (File > Open INI file):", _
            "[Path]", _
            "ProjectPaths=<folder>;<folder>    folders holding the projects", _
            "Viewer=<path of ValvaRiaViewer.exe>", _
            "ViewerMDBOnly=False               True: search *_viewer.mdb only", _
            "[General]", _
            "dbFieldMap=MANHOLE=S_STARTNODE;SECTIONNAME=S_SECTIONNAME", _
            "                                  other names for the DB fields"})
        btnOK.Text = "OK"
        btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        btnOK.SetBounds(517, 298, 75, 23)
        Me.AcceptButton = btnOK
        Me.Controls.Add(txtHelp)
        Me.Controls.Add(btnOK)
    End Sub

End Class
