' Stand-in for the PhoneBOX audio engine: level analysis of the samples a device handles.

Namespace MediaSuite.Analysis

    Public NotInheritable Class LevelMeter
        Private Sub New()
        End Sub

        ''' <summary>The sample of largest magnitude, sign kept (Short.MinValue is a full-scale negative peak).</summary>
        Public Shared Function Peak(samples As Short()) As Short
            Dim result As Short = 0
            For Each s As Short In samples
                If Math.Abs(CInt(s)) > Math.Abs(CInt(result)) Then result = s
            Next
            Return result
        End Function
    End Class

End Namespace
