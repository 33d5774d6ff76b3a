Imports TORLATIX.DebugUtilities

Namespace Global.TORLATIX.Core

    Public Class clsCore

        Public Enum enmClassTypes
            eClass_Tech
        End Enum

    End Class

    Public Class clsLogging

        ''' <summary>
        ''' Writes an exception to the debug output of the basics library (part 003).
        ''' </summary>
        Public Shared Sub WriteException(ByVal eClassType As clsCore.enmClassTypes, ByVal sClassName As String, ByVal sProcName As String, ByVal sMessage As String, ByVal ex As Exception)
            DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Exception, sClassName, sProcName, sMessage & ex.ToString(), 0)
        End Sub

    End Class

End Namespace
