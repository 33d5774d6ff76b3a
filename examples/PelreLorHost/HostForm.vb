' Example: a host of the joint-photo viewer PelreLor (part 007) on any path, doing what a host does and
' Starter doesn't. It sends the component's messages (LOAD, MOVE, HIDE, CLOSE, LANGUAGE) through
' clsInterFace.MsgFromClient and lists what comes back through its MsgFromPelreLor event (MOVEON, CLOSE).
' Start: mono PelreLorHost.exe "<project folder>|<section>|<inspection>|<observation folder>|<number>"
' (the LOAD values, sent at once); then pick or type a message, type its values and press Send. Closing the host
' sends CLOSE with FINIALIZE, which disposes the viewer.
Imports TORLATIX.PelreLor

Public Class HostForm
    Inherits Form

    Private WithEvents objPelreLor As New clsInterFace
    Private ReadOnly cboMsg As New ComboBox With {.Left = 8, .Top = 8, .Width = 100}
    Private ReadOnly txtParms As New TextBox With {.Left = 116, .Top = 8, .Width = 380}
    Private WithEvents btnSend As New Button With {.Text = "Send", .Left = 504, .Top = 6, .Width = 70}
    Private ReadOnly lstLog As New ListBox With {.Left = 8, .Top = 40, .Width = 566, .Height = 160}

    Public Sub New(ByVal sLoadParms As String)
        Text = "PelreLor host"
        ClientSize = New Drawing.Size(582, 208)
        cboMsg.Items.AddRange(New Object() {"LOAD", "MOVE", "HIDE", "CLOSE", "LANGUAGE"})
        cboMsg.SelectedIndex = 0
        txtParms.Text = sLoadParms
        Controls.AddRange(New Control() {cboMsg, txtParms, btnSend, lstLog})
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If txtParms.Text <> "" Then Send("LOAD", txtParms.Text)
    End Sub

    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click
        Send(cboMsg.Text, txtParms.Text)
    End Sub

    Private Sub Send(ByVal msg As String, ByVal parms As String)
        Log("to PelreLor:   " & msg & " " & parms)
        Try
            objPelreLor.MsgFromClient(msg, parms)
        Catch ex As Exception
            ' The component has shown the error already and hands it on.
            Log("error:         " & ex.Message)
        End Try
    End Sub

    ' MOVEON "<section>|<inspection>|<observation folder>" after a toolbar move; CLOSE when File/Exit or
    ' the window's close asks the host to close the viewer, which the host answers by hiding it.
    Private Sub objPelreLor_MsgFromPelreLor(ByVal msg As String, ByVal parms As String) Handles objPelreLor.MsgFromPelreLor
        Log("from PelreLor: " & msg & " " & parms)
        If msg = "CLOSE" Then objPelreLor.MsgFromClient("CLOSE", "")
    End Sub

    Private Sub Log(ByVal sLine As String)
        lstLog.TopIndex = lstLog.Items.Add(sLine)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        objPelreLor.MsgFromClient("CLOSE", "FINIALIZE")
        MyBase.OnFormClosed(e)
    End Sub

    <STAThread()> _
    Public Shared Sub Main(ByVal args As String())
        Application.Run(New HostForm(If(args.Length > 0, args(0), "")))
    End Sub
End Class
