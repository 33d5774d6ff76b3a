Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Global.TORLATIX.Tech.Multimedia

    ''' <summary>
    ''' Pixel aspect of clips and reshaping of the frames grabbed from them. A ratio is the factor
    ''' that turns a stored width into the displayed width (1 for square pixels, 4:3-shown 720x576
    ''' PAL gives 16/15).
    ''' </summary>
    Public Class clsAspectRatio

        ''' <summary>
        ''' The sample aspect ratio of the clip's first video stream, as ffprobe reads it from the
        ''' file; 0 when it is unknown.
        ''' </summary>
        Public Shared Function GetClipAspectRatio(ByVal sFileName As String) As Single
            Try
                Dim oInfo As New ProcessStartInfo("ffprobe", "-v error -select_streams v:0 -show_entries stream=sample_aspect_ratio -of default=nw=1:nk=1 """ & sFileName & """")
                oInfo.UseShellExecute = False
                oInfo.RedirectStandardOutput = True
                Using oProc As Process = Process.Start(oInfo)
                    Dim sRatio() As String = oProc.StandardOutput.ReadToEnd().Trim().Split(":"c)
                    oProc.WaitForExit()
                    If sRatio.Length = 2 AndAlso Val(sRatio(0)) > 0 AndAlso Val(sRatio(1)) > 0 Then
                        Return CSng(Val(sRatio(0)) / Val(sRatio(1)))
                    End If
                End Using
            Catch ex As Exception
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' The ratio that reshapes a frame grabbed from the clip; 1 when the clip's is unknown.
        ''' </summary>
        Public Shared Function GetPictureAspectRatio(ByVal sFileName As String) As Single
            Dim sRatio As Single = GetClipAspectRatio(sFileName)
            If sRatio = 0 Then Return 1
            Return sRatio
        End Function

        ''' <summary>
        ''' Loads a grabbed picture, reshapes it by sRatio and saves it as JPEG.
        ''' </summary>
        Public Shared Function ResizeFile(ByVal sSourceFile As String, ByVal sDestFile As String, ByVal sRatio As Single) As Boolean
            Try
                Using oSource As New Bitmap(sSourceFile)
                    Using oImage As Image = ResizeImage(oSource, sRatio, New Size(-1, -1), False, Color.Black, New Rectangle(0, 0, 0, 0))
                        oImage.Save(sDestFile, ImageFormat.Jpeg)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Draws the part rcSource of oImage (the whole image when empty) with its width scaled by
        ''' sRatio. The result has the size oSize, or the scaled size when a side is -1; with
        ''' bKeepRatio the picture is centred in oSize on oBackColor instead of stretched.
        ''' </summary>
        Public Shared Function ResizeImage(ByVal oImage As Bitmap, ByVal sRatio As Single, ByVal oSize As Size, ByVal bKeepRatio As Boolean, ByVal oBackColor As Color, ByVal rcSource As Rectangle) As Image
            If rcSource.IsEmpty Then rcSource = New Rectangle(0, 0, oImage.Width, oImage.Height)
            Dim oScaled As New Size(CInt(rcSource.Width * sRatio), rcSource.Height)
            If oSize.Width < 0 Then oSize.Width = oScaled.Width
            If oSize.Height < 0 Then oSize.Height = oScaled.Height
            Dim rcDest As New Rectangle(0, 0, oSize.Width, oSize.Height)
            If bKeepRatio Then
                Dim dScale As Double = Math.Min(oSize.Width / oScaled.Width, oSize.Height / oScaled.Height)
                rcDest.Size = New Size(CInt(oScaled.Width * dScale), CInt(oScaled.Height * dScale))
                rcDest.Location = New Point((oSize.Width - rcDest.Width) \ 2, (oSize.Height - rcDest.Height) \ 2)
            End If
            Dim oResult As New Bitmap(oSize.Width, oSize.Height)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oResult)
                g.Clear(oBackColor)
                ' The part is cut out and drawn into rcDest: libgdiplus 6.1 draws a source rectangle
                ' unscaled when one side keeps its size (a width-only reshape).
                Using oPart As Bitmap = oImage.Clone(rcSource, oImage.PixelFormat)
                    g.DrawImage(oPart, rcDest)
                End Using
            End Using
            Return oResult
        End Function

    End Class

End Namespace
