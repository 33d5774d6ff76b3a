' The program's settings in one INI document, <ApplicationData>/TORLATIX/<application>/<document>
' (under Mono ApplicationData is $XDG_CONFIG_HOME or ~/.config). Every read goes to the file through
' kernel32's profile functions, and every Set writes through at once.
Namespace Global.TORLATIX.Core

    Public Class clsConfiguration

        Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
            (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, _
             ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
            (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

        Private ReadOnly m_documentFullName As String

        Public Sub New(ByVal application As String, ByVal document As String)
            Dim folder As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TORLATIX", application)
            System.IO.Directory.CreateDirectory(folder)
            m_documentFullName = System.IO.Path.Combine(folder, document)
        End Sub

        Public ReadOnly Property DocumentFullName() As String
            Get
                Return m_documentFullName
            End Get
        End Property

        Public Function GetString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
            Dim buffer As New System.Text.StringBuilder(4096)
            GetPrivateProfileString(section, key, defaultValue, buffer, buffer.Capacity, m_documentFullName)
            Return buffer.ToString
        End Function

        ''' <summary>The value split at each separator, empty pieces left out.</summary>
        Public Function GetStrings(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal separator As Char) As String()
            Return GetString(section, key, defaultValue).Split(New Char() {separator}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ''' <summary>True for 1, True, Yes or On, False for 0, False, No or Off; anything else gives the default.</summary>
        Public Function GetBool(ByVal section As String, ByVal key As String, ByVal defaultValue As Boolean) As Boolean
            Select Case GetString(section, key, "").Trim.ToLowerInvariant
                Case "1", "true", "yes", "on"
                    Return True
                Case "0", "false", "no", "off"
                    Return False
                Case Else
                    Return defaultValue
            End Select
        End Function

        Public Sub [Set](ByVal section As String, ByVal key As String, ByVal value As Object)
            WritePrivateProfileString(section, key, Convert.ToString(value), m_documentFullName)
        End Sub

    End Class

End Namespace
