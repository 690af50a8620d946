Namespace Sound
    ''' <summary>
    ''' Pitch helpers for the preview instruments. Inside namespace Sound, Globals means this module;
    ''' the root module is SMME.Globals.
    ''' </summary>
    Public Module Globals
        ''' <summary>
        ''' The envelope looped instruments get when none is given: no attack, decay or release, full
        ''' sustain.
        ''' </summary>
        Public DefaultADSR As New ADSR

        ''' <summary>
        ''' The frequency ratio of a shift by Semitones: 12 gives 2, -12 gives 0.5, 7 about 1.498.
        ''' </summary>
        Public Function GetFreqFactor(ByVal Semitones As Integer) As Double
            Return 2 ^ (Semitones / 12)
        End Function

        ''' <summary>
        ''' Resamples Data by linear interpolation so that it plays Factor times higher: the result
        ''' has Floor(Data.Length / Factor) samples, so 1000 samples at factor 2 give 500.
        ''' </summary>
        Public Function Resample2(ByVal Data As Short(), ByVal Factor As Double) As Short()
            Dim Result(CInt(Math.Floor(Data.Length / Factor)) - 1) As Short
            For i As Integer = 0 To Result.Length - 1
                Dim Position As Double = i * Factor
                Dim Index As Integer = CInt(Math.Floor(Position))
                ' The last sample has no successor and is taken as it is. Integer keeps the difference
                ' between two samples from overflowing Short.
                Dim NextSample As Integer = Data(Math.Min(Index + 1, Data.Length - 1))
                Result(i) = CShort(Math.Round(Data(Index) + (NextSample - Data(Index)) * (Position - Index)))
            Next
            Return Result
        End Function
    End Module
End Namespace
