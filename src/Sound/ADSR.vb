' Holds envelope settings; SustainPoint sums Attack and Decay, so Attack 10 with Decay 5 gives 15.
Namespace Sound
    Public Class ADSR
        Public Attack As Integer = 0
        Public Decay As Integer = 0
        Public Sustain As Single = 1
        Public Release As Integer = 0

        Public ReadOnly Property SustainPoint As Integer
            Get
                Return Attack + Decay
            End Get
        End Property
    End Class
End Namespace
