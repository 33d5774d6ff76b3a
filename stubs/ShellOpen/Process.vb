' Stand-in for the Windows shell behind Process.Start in part 006. Linked into that part (<Compile Include>), it
' shadows System.Diagnostics.Process there so the calls stay as written. Mono 6.8 cannot hand a document to the
' desktop (its shell-execute stops with "Access denied" before it reaches xdg-open), and it splits a program's
' arguments as a POSIX shell does, dropping the quotes that Windows hands on. Here a document is handed on to
' xdg-open, which opens it with the desktop's viewer (e.g. mupdf), and a program is started by Mono with each
' token of its command line kept as written, quotes included.
Imports System.IO

Namespace Global.System.Diagnostics

    Friend NotInheritable Class Process

        Private Shared ReadOnly FrameworkStart As Reflection.MethodInfo = GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process").GetMethod("Start", New Type() {GetType(ProcessStartInfo)})

        Public Shared Function Start(ByVal fileName As String) As Process
            Return Start(New ProcessStartInfo(fileName))
        End Function

        ''' <summary>Starts the program or opens the document; like a shell start, it hands back no process.</summary>
        Public Shared Function Start(ByVal startInfo As ProcessStartInfo) As Process
            Dim info As ProcessStartInfo = startInfo
            If startInfo.UseShellExecute AndAlso File.Exists(startInfo.FileName) AndAlso Not startInfo.FileName.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
                info = New ProcessStartInfo("xdg-open", Quote(Path.GetFullPath(startInfo.FileName)))
                info.UseShellExecute = False
            Else
                info.Arguments = String.Join(" ", Array.ConvertAll(Tokens(startInfo.Arguments), AddressOf Quote))
            End If
            Try
                FrameworkStart.Invoke(Nothing, New Object() {info})
            Catch ex As Reflection.TargetInvocationException
                Throw ex.InnerException
            End Try
            Return Nothing
        End Function

        ' Splits a Windows command line at the blanks outside double quotes; each token keeps its quotes.
        Private Shared Function Tokens(ByVal commandLine As String) As String()
            Dim list As New List(Of String)
            Dim token As New Text.StringBuilder()
            Dim inQuotes As Boolean = False
            For Each c As Char In If(commandLine, "") & " "
                If c = """"c Then inQuotes = Not inQuotes
                If Char.IsWhiteSpace(c) AndAlso Not inQuotes Then
                    If token.Length > 0 Then list.Add(token.ToString())
                    token.Length = 0
                Else
                    token.Append(c)
                End If
            Next
            Return list.ToArray()
        End Function

        Private Shared Function Quote(ByVal s As String) As String
            Return "'" & s.Replace("'", "'\''") & "'"
        End Function

    End Class

End Namespace
