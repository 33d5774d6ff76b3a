Option Explicit On

Partial Friend Class clsVideoPlayer

    Private Function HasVideo() As Boolean
        Try
            ' The cast queries the graph for IBasicVideo2; a graph without video fails on the size.
            m_oBasicVideo = CType(m_oMediaControl, QuartzTypeLib.IBasicVideo2)
            Return m_oBasicVideo.VideoWidth > 0
        Catch ex As Exception
            m_oBasicVideo = Nothing
            Return False
        End Try
    End Function

End Class
