Namespace Global.TORLATIX.Tech

    Public Class clsTech

        ''' <summary>
        ''' Return codes of the engine calls; retcWork is the engine's success code.
        ''' </summary>
        Public Enum enmRetCodes
            retcWork = Global.TORLATIX.Multimedia.Video.eMMRetCode.NoError
        End Enum

    End Class

End Namespace
