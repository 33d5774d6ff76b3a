Namespace Global.TORLATIX.Tech.Multimedia

    Public Module ModGeneralsConvertion

        ''' <summary>
        ''' Reads a time written as "HH:mm:ss" (or "mm:ss", "ss", seconds may have decimals) and
        ''' returns the seconds, so "01:02:05" gives 3725.
        ''' </summary>
        Public Function ToSeconds(ByVal sTime As String) As Double
            Dim dSeconds As Double = 0
            For Each sPart As String In sTime.Split(":"c)
                dSeconds = dSeconds * 60 + Double.Parse(sPart, Globalization.CultureInfo.InvariantCulture)
            Next
            Return dSeconds
        End Function

    End Module

End Namespace
