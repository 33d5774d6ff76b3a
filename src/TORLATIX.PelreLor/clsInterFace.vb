' Exposes a COM class through which a host drives one viewer window with string commands and hears
' back through the MsgFromPelreLor event. The constructor builds the path finder and, only for the
' first instance in the process, the shared language reader. MsgFromClient splits its
' "|"-separated parameters into the path finder's folders, then probes, moves on and calls
' ShowWindow, which creates the form on first use and shows it only when the path finder reports
' no folder error. The form receives the path finder and this object through SetPaths, and
' SendMsgToClient raises the event. A CLOSE with FINIALIZE disposes the form and drops the path
' finder.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

''' <summary>
''' The three GUIDs repeat ClassId, InterfaceId and EventsId below and fix the class, its interface
''' and its event interface for COM clients.
''' </summary>
<ComClass("BA0ED7BC-0AC6-4a6b-B8E7-4AC8F2F7F377", "497F31EA-E0E1-4b25-8DCD-DAD76BAC3400", "D805C2DB-01D4-4c84-893C-24F30E0012A8")> _
Public Class clsInterFace
    Implements IDisposable

#Region "COM Class GUID"
    Public Const ClassId As String = "BA0ED7BC-0AC6-4a6b-B8E7-4AC8F2F7F377"
    Public Const InterfaceId As String = "497F31EA-E0E1-4b25-8DCD-DAD76BAC3400"
    Public Const EventsId As String = "D805C2DB-01D4-4c84-893C-24F30E0012A8"
#End Region


    Private Declare Function CloseHandle Lib "Kernel32" (ByVal handle As IntPtr) As Boolean

    Public Delegate Sub MsgEvent(ByVal path As String, ByVal parms As String)

    ''' <summary>
    ''' The member name must match the MsgFromPelreLor event so the host's dispatch sink
    ''' receives it.
    ''' </summary>
    <Guid("468E24F5-B0A5-4d69-AF9F-6A62CD22EC5A")> _
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
    Public Interface IComEvents
        Sub MsgFromPelreLor(ByVal msg As String, ByVal parms As String)
    End Interface

    Public Event MsgFromPelreLor As MsgEvent

    ''' <summary>
    ''' Nothing until the first ShowWindow and again after Dispose. Hide, isVisible and
    ''' setObservationNumber use it without a check, so they need a window created first.
    ''' </summary>
    Dim frmMain As Windows.frmMain
    Dim objPathFinder As clsPathFinder
    ' Reads the language files (<CODE>_ValvaRiaViewer.lng) once per process, from a folder beside this program.
    Private Shared objLanguageReader As clsLanguageReader

    Public Sub New()
        'Cree l'objet
        Try
            objPathFinder = New clsPathFinder
            ' The folder is found from this assembly's location, not the host's working directory.
            ' Later instances reuse the shared reader and its current language.
            If objLanguageReader Is Nothing Then objLanguageReader = New clsLanguageReader(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(clsInterFace).Assembly.Location), "PelreLorLng"))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub Hide()
        frmMain.Hide()
    End Sub

    Public Sub MsgFromClient(ByVal msg As String, ByVal parms As String)
        Dim params() As String
        Try
            ' LOAD needs five fields, MOVE four and LANGUAGE one; fewer raise
            ' IndexOutOfRangeException, which is shown and rethrown. For example,
            ' "C:\P|S1|I2|O3|7" gives ProjectFolder "C:\P" and ObservationNumber "7". A null parms
            ' throws before the command is read.
            params = parms.Split("|"c)
            ' A command not listed here does nothing.
            Select Case msg
                Case "LOAD"
                    objPathFinder.ProjectFolder = params(0)
                    objPathFinder.SectionFolder = params(1)
                    objPathFinder.InspectionFolder = params(2)
                    objPathFinder.ObservationFolder = params(3)
                    objPathFinder.ObservationNumber = params(4)
                    ' MOVE keeps the project folder from the last LOAD.
                    objPathFinder.ProbeFolders()

                    ' MoveOn must follow ProbeFolders and precede ShowWindow, so the form is
                    ' handed a path finder already positioned on the requested observation.
                    objPathFinder.MoveOn()
                    ShowWindow()
                Case "MOVE"
                    objPathFinder.SectionFolder = params(0)
                    objPathFinder.InspectionFolder = params(1)
                    objPathFinder.ObservationFolder = params(2)
                    objPathFinder.ObservationNumber = params(3)
                    ' Lists the observations of the inspection moved to, which may be another one.
                    objPathFinder.ProbeFolders()
                    objPathFinder.MoveOn()
                    ShowWindow()
                Case "HIDE"
                    frmMain.Hide()
                Case "CLOSE"
                    ' CLOSE before any window exists returns at once.
                    If frmMain Is Nothing Then Exit Sub
                    ' Only the exact text "FINIALIZE" disposes. Any other parms just hides the
                    ' form, which is kept for the next LOAD or MOVE.
                    If parms.Equals("FINIALIZE") Then
                        frmMain.NotSendMessageback = True

                        Dispose()
                    Else
                        frmMain.Hide()
                    End If
                Case "LANGUAGE"
                    ' Changes the shared current language for every instance. An unknown name
                    ' shows a warning and keeps the previous language.
                    clsLanguageReader.setLanguage(params(0))
            End Select
        Catch ex As Exception
            ' Errors are shown to the user and also rethrown to the COM caller.
            MessageBox.Show(ex.Message, "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw ex
        End Try
    End Sub

    Public Function isVisible() As Boolean
        Return frmMain.Visible
    End Function

    Public Function Version() As String
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    End Function

    Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private disposed As Boolean = False
    ''' <summary>
    ''' Works the same whatever the flag is. Without a form, nothing is released and disposed stays
    ''' False. A second call finds frmMain Nothing and does nothing.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)

        If Not frmMain Is Nothing Then
            frmMain.Dispose()
            objPathFinder = Nothing
            frmMain = Nothing
            disposed = True
        End If
    End Sub

    Friend Sub SendMsgToClient(ByVal msg As String, ByVal params As String)
        Try
            ' With no subscriber this does nothing. A handler's exception is shown, then rethrown
            ' to the caller.
            RaiseEvent MsgFromPelreLor(msg, params)
        Catch ex As Exception
            MessageBox.Show("SendMsgToClient " + ex.Message, "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Throw ex
        End Try
    End Sub

    Friend Sub ShowWindow()
        Dim error1 As String
        Try
            If frmMain Is Nothing Then
                frmMain = New Windows.frmMain
            End If

            ' Only an empty result shows the window. Any other text is shown as an error, and a
            ' form just created stays hidden.
            error1 = objPathFinder.IsValidFolder
            If error1.Equals("") Then
                ' Setting TopMost around Show raises the window above others, then lets it be
                ' covered again normally.
                frmMain.TopMost = True
                frmMain.Show()
                frmMain.TopMost = False
                ' Set after the show: the form's first show scales all its controls by its
                ' AutoScaleBaseSize against the font's, the photo box too.
                frmMain.SetPaths(objPathFinder, Me)
            Else
                MessageBox.Show(error1 + " Therefore no data will be displayed. ", "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw ex
        End Try
    End Sub

    Public Sub setObservationNumber(ByVal sObservationNumber As String)
        frmMain.txtObservationNo.Text = sObservationNumber
    End Sub
End Class
