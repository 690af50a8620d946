' Models one instrument entry as raw values and decodes them on demand. ADSR and gain fields are
' unpacked by bit masks, and the ADSR parts become milliseconds or sustain fractions through
' shared lookup tables. Sample and SampleData resolve the instrument's sample through the root
' Collection, so Root must be set to a Collection before they are read. ToBytes packs the raw
' fields back into a six-byte entry.
Namespace NSPC.Music
<System.Diagnostics.DebuggerDisplay("Index:{Index} Sample:{SampleIndex} Gain:{GainRaw} ADSR:{AdsrRaw} Pitch:{PitchMultiplierRaw}")> _
Public Class Instrument
    Inherits MusicObject

    Public Property Index As Byte

    Public Property SampleIndex As Byte
    Public Property AdsrRaw As UInt16
    Public Property GainRaw As Byte
    Public Property PitchMultiplierRaw As UInt16

    Public ReadOnly Property PitchMultiplier As Double
        Get
            ' The raw value has eight fractional bits, so &H0180 gives 1.5.
            Dim m As Double = Me.PitchMultiplierRaw
            m /= &H100
            Return m
        End Get
    End Property

    Public ReadOnly Property UseADSR As Boolean
        Get
            ' True when bit 15 of AdsrRaw is set.
            Return (Me.AdsrRaw And &H8000) > 0
        End Get
    End Property
    Public ReadOnly Property AttackRate As Integer
        Get
            ' Attack is bits 8 to 11 (16 table entries), decay bits 12 to 14, sustain bits 5 to 7
            ' and release bits 0 to 4 (32 entries). For AdsrRaw = &H9AE3, attack &HA gives 40 ms,
            ' decay 1 gives 740 ms, sustain 7 gives 8/8 and release 3 gives 24000 ms.
            Return AttackRateToMilliseconds((Me.AdsrRaw And &HF00) >> &H8)
        End Get
    End Property
    Public ReadOnly Property DecayRate As Integer
        Get
            Return DecayRateToMilliseconds((Me.AdsrRaw And &H7000) >> &HC)
        End Get
    End Property
    Public ReadOnly Property SustainLevel As Double
        Get
            Return SustainLevelToPercent((Me.AdsrRaw And &HE0) >> &H5)
        End Get
    End Property
    Public ReadOnly Property ReleaseRate As Integer
        Get
            Return ReleaseRateToMilliseconds(Me.AdsrRaw And &H1F)
        End Get
    End Property

    ''' <summary>
    ''' Reads bit 4 as a mode flag, and ReleaseRate_SMART reads only bits 0 to 3, so both overlap
    ''' the five-bit release field used by ReleaseRate.
    ''' </summary>
    <Obsolete()> _
    Public ReadOnly Property SustainMode_SMART As SustainModes
        Get
            If (Me.AdsrRaw And &H10) >> &H4 = 1 Then
                Return SustainModes.ExponentiallyDecreasing
            Else
                Return SustainModes.LinearDecreasing
            End If
        End Get
    End Property
    <Obsolete()> _
    Public ReadOnly Property ReleaseRate_SMART As Integer
        Get
            Return ReleaseRateToMilliseconds(Me.AdsrRaw And &HF)
        End Get
    End Property

    Public ReadOnly Property GainMode As GainModes
        Get
            ' With bit 7 set, bits 5 and 6 pick one of four modes, so Case Else cannot occur;
            ' otherwise the mode is Direct. For &HC5, bits 5 and 6 are 2, giving LinearIncrease.
            If Me.GainRaw And &H80 Then
                Select Case (Me.GainRaw And &H60) >> 5
                    Case 0
                        Return GainModes.LinearDecrease
                    Case 1
                        Return GainModes.ExponentialDecrease
                    Case 2
                        Return GainModes.LinearIncrease
                    Case 3
                        Return GainModes.BentIncrease
                    Case Else
                        Throw New NotSupportedException
                End Select
            Else
                Return GainModes.Direct
            End If
        End Get
    End Property
    Public ReadOnly Property GainParameter As Byte
        Get
            ' The parameter is five bits in the mode form and seven bits in Direct form: &HC5
            ' gives 5, while &H45 gives &H45.
            If Me.GainRaw And &H80 Then Return Me.GainRaw And &H1F Else Return Me.GainRaw And &H7F
        End Get
    End Property

    Public ReadOnly Property Sample As Sample
        Get
            ' Root must be a Collection, and SampleIndex must fall inside its Samples array.
            Dim RootC As Collection = Root
            Return RootC.Samples(Me.SampleIndex)
        End Get
    End Property
    Public ReadOnly Property SampleData As SampleData
        Get
            Dim RootC As Collection = Root
            ' Throws if the sample slot is empty or if the sample's data address has no entry in
            ' SampleDict.
            Return RootC.SampleDict(Me.Sample.SampleDataSpcAddress)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same bit fields as the decoded rates but returns raw table indices instead of
    ''' converted values.
    ''' </summary>
    Public ReadOnly Property RawAttackRate As Byte
        Get
            Return (Me.AdsrRaw And &HF00) >> &H8
        End Get
    End Property
    Public ReadOnly Property RawDecayRate As Byte
        Get
            Return (Me.AdsrRaw And &H7000) >> &HC
        End Get
    End Property
    Public ReadOnly Property RawSustainLevel As Byte
        Get
            Return (Me.AdsrRaw And &HE0) >> &H5
        End Get
    End Property
    Public ReadOnly Property RawReleaseRate As Byte
        Get
            Return Me.AdsrRaw And &H1F
        End Get
    End Property

    Public Property NspcIndex As Int32

    Public Sub New()
        MyBase.New
    End Sub

#Region "Tables"
    Private Shared _AttackRateToMilliseconds As Integer() = New Integer() {4100, 2500, 1500, 1000, 640, 380, 260, 160, 96, 64, 40, 24, 16, 10, 6, 0}
    Private Shared _DecayRateToMilliseconds As Integer() = New Integer() {1200, 740, 440, 290, 180, 110, 74, 37}
    Private Shared _SustainLevelToPercent As Double() = New Double() {1 / 8, 2 / 8, 3 / 8, 4 / 8, 5 / 8, 6 / 8, 7 / 8, 8 / 8}
    ''' <summary>
    ''' Index 0 yields -1, and the remaining entries fall from the longest time to the shortest.
    ''' </summary>
    Private Shared _ReleaseRateToMilliseconds As Integer() = New Integer() {-1, 38000, 28000, 24000, 19000, 14000, 12000, 9400, 7100, 5900, 4700, 3500, 2900, 2400, 1800, 1500, 1200, 880, 740, 590, 440, 370, 290, 220, 180, 150, 110, 92, 74, 55, 37, 18}

    Public Shared ReadOnly Property AttackRateToMilliseconds As Integer()
        Get
            Return _AttackRateToMilliseconds
        End Get
    End Property
    Public Shared ReadOnly Property DecayRateToMilliseconds As Integer()
        Get
            Return _DecayRateToMilliseconds
        End Get
    End Property
    Public Shared ReadOnly Property SustainLevelToPercent As Double()
        Get
            Return _SustainLevelToPercent
        End Get
    End Property
    Public Shared ReadOnly Property ReleaseRateToMilliseconds As Integer()
        Get
            Return _ReleaseRateToMilliseconds
        End Get
    End Property
#End Region

    Public Enum SustainModes
        LinearDecreasing
        ExponentiallyDecreasing
    End Enum
    Public Enum GainModes
        Direct
        LinearIncrease
        BentIncrease
        LinearDecrease
        ExponentialDecrease
    End Enum

    ''' <summary>
    ''' Copies only the five raw fields; NspcIndex, Root, Parent and the address fields keep their
    ''' defaults.
    ''' </summary>
    Public Function MakeCopy() As Instrument
        Dim l As New Instrument

        With l
            .Index = Me.Index
            .SampleIndex = Me.SampleIndex
            .AdsrRaw = Me.AdsrRaw
            .GainRaw = Me.GainRaw
            .PitchMultiplierRaw = Me.PitchMultiplierRaw
        End With

        Return l
    End Function

    Public Overrides Function ToBytes(ByVal ParamArray Params() As Object) As Byte()
        Dim s As New IO.MemoryStream
        Dim w As New IO.BinaryWriter(s)
        ' BinaryWriter writes the UInt16 fields little-endian: SampleIndex, ADSR low then high
        ' byte, gain, then pitch low then high byte. Index and NspcIndex are not part of these six
        ' bytes.
        w.Write(Me.SampleIndex)
        w.Write(Me.AdsrRaw)
        w.Write(Me.GainRaw)
        w.Write(Me.PitchMultiplierRaw)
        Dim ret = s.ToArray
        w.Close()
        Return ret
    End Function
End Class
End Namespace
