' Stand-in for Windows' notepad.exe (not here): "notepad.exe <file>" opens the file in the editor that
' $VISUAL or $EDITOR names (a command line, run by /bin/sh with the file appended) and returns when the
' editor ends. With no editor set it returns at once and leaves the file as it was.
Module Notepad
    Sub Main(ByVal args() As String)
        Dim editor As String = Environment.GetEnvironmentVariable("VISUAL")
        If String.IsNullOrEmpty(editor) Then editor = Environment.GetEnvironmentVariable("EDITOR")
        If String.IsNullOrEmpty(editor) Then Return
        Dim psi As New Diagnostics.ProcessStartInfo("/bin/sh", "-c """ & editor & " \""$NOTEPAD_FILE\""""") With {.UseShellExecute = False}
        psi.EnvironmentVariables("NOTEPAD_FILE") = String.Join(" ", args)
        Diagnostics.Process.Start(psi).WaitForExit()
    End Sub
End Module
