Namespace Windows
    'The dialog of the Settings menu for choosing the language; frmMain creates it, and nothing shows it yet
    Friend Class DlgLanguageSelection
        Inherits System.Windows.Forms.Form
    End Class
End Namespace
