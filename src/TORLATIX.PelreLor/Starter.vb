''' <summary>
''' A Windows form drives an external clsInterFace object with string commands: a command name plus
''' a pipe-joined parameter string sent through MsgFromClient. Loading closes any open instance,
''' creates the interface object once and sends LOAD; closing sends CLOSE. Replies arrive through
''' the MsgFromPelreLor event, and IsJoinExplorerClosed tracks the open or closed state across these
''' paths. Errors are shown in message boxes, not raised to callers.
''' </summary>
Friend Class Starter
    Inherits System.Windows.Forms.Form

#Region " Global Objects and Structures "
#End Region


#Region " Windows Form Properties and Events "
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        LoadJointExplorer("D:\JointExplorer", "1", "1", "4", "333")
    End Sub

#End Region


#Region " Windows Form Methods "

    Friend Sub CloseJointExplorer()
        On Error GoTo error_handler
        If Not objJointExplorer Is Nothing Then
            'Application Quit
            objJointExplorer.MsgFromClient("CLOSE", "")
            IsJoinExplorerClosed = True
        End If
        Exit Sub
error_handler:
        MsgBox("Error when closing PelreLor " & Err.Description, MsgBoxStyle.Critical, "PelreLor")
    End Sub


    Friend Sub LoadJointExplorer(ByVal sPathToJointExFolder As String, ByVal sSection As String, ByVal sInspection As String, _
                            ByVal sObservation As String, ByVal sObservationCounter As String)

        'Load Joint Explorer into VacWorX
        On Error GoTo error_handler

        ' Closing first keeps a new LOAD from going to an instance that is still open; the
        ' interface object itself is kept and reused.
        CloseJointExplorer()

        'creat Interfaceclass to Joint Explorer
        If objJointExplorer Is Nothing Then objJointExplorer = New clsInterFace

        ' Fields go out in the order path|section|inspection|observation|counter, so no value may
        ' contain a pipe itself.
        objJointExplorer.MsgFromClient("LOAD", sPathToJointExFolder & "|" & sSection & "|" & sInspection & "|" & sObservation & "|" & sObservationCounter)

        IsJoinExplorerClosed = False

        Exit Sub
error_handler:
        MsgBox("PelreLor can not be initiliazed ", MsgBoxStyle.Critical, "PelreLor")
    End Sub

#End Region

#Region " Global Constants and Declarations "
    'declare
    Public WithEvents objJointExplorer As clsInterFace
    Dim IsJoinExplorerClosed As Boolean

    Private Declare Function CloseHandle Lib "Kernel32" (ByVal handle As IntPtr) As Boolean
#End Region

    Private Sub MsgFromPelreLor(ByVal msg As String, ByVal parms As String) _
            Handles objJointExplorer.MsgFromPelreLor


        Dim Parms_Splitted() As String
        On Error GoTo error_handler

        Select Case msg
            Case "MOVEON"
                Parms_Splitted = Split(parms, "|")
                ' UBound of 2 means exactly three fields, as in "5|1|0"; any other count leaves
                ' the flag unchanged.
                If UBound(Parms_Splitted) = 2 Then
                    IsJoinExplorerClosed = False
                End If
                'intID|IsJointExInit|FirstMoveon
            Case "CLOSE"
                objJointExplorer.MsgFromClient("CLOSE", "")
                IsJoinExplorerClosed = True
        End Select

error_handler:
        ' Normal flow also reaches this label after the Select, so an empty Err.Description means
        ' no error occurred and the method exits quietly.
        If Err.Description = "" Then Exit Sub
        MsgBox("Communication error server - client ", MsgBoxStyle.Critical, "PelreLor")

    End Sub

End Class
