Imports System.IO

Namespace Formats
''' <summary>
''' Encodes 16-bit PCM into 9-byte blocks: one header byte holding shift, filter, loop and end bits,
''' then 16 four-bit deltas. For each block, every filter and shift is tried and the one with the
''' smallest mean squared error is kept.
''' </summary>
Public Class BrrEncoder
    ''' <summary>
    ''' Raw PCM samples to convert to BRR format. May not be null.
    ''' The length must be a multiple of 16.
    ''' </summary>
    Private WaveData() As Short

    Private IsLooped As Boolean

    Private BRR(8) As Byte
    Private p1, p2 As Short
    Private filter_at_loop As Byte = 0
    Private p1_at_loop, p2_at_loop As Integer
    Private FIRen() As Boolean = {True, True, True, True}
    Private FIRstats() As UInteger = {0, 0, 0, 0}
    Private wrap_en As Boolean = True
    Private resample_type As Char = "l"c

    ''' <summary>
    ''' BRR Loop Flag, 0000000lb. l = looped, b = Which end
    ''' </summary>
    Private ReadOnly Property LoopFlag() As Byte
        Get
            ' Bit 1 of the header byte is the loop flag. Bit 0 is the end flag, which is set
            ' separately on the last block.
            If IsLooped Then
                Return &H2
            Else
                Return &H0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Creates a new BrrEncoder object to process BRR data encoding.
    ''' </summary>
    ''' <param name="WaveData">PCM samples of any length.</param>
    Public Sub New(WaveData() As Short)
        Me.WaveData = WaveData
    End Sub

    ''' <summary>
    ''' Passing True for Resample always throws. A null wave throws in PadWave. An empty wave throws
    ''' at the first-block check, because a zero length gets no padding.
    ''' </summary>
    Public Function Convert(Resample As Boolean, IsLooped As Boolean) As Byte()
        Me.IsLooped = IsLooped

        If Resample Then
            Throw New NotImplementedException()
        End If

        ' Padding must come first, because the block loop reads 16 samples at a time and would
        ' index past the end otherwise.
        PadWave()

        Dim ret() As Byte
        Dim HasContent As Boolean = False

        ' The leading zero block is written only when one of the first 16 samples is nonzero. With
        ' filter 0 and all-zero nibbles it decodes to 16 silent samples, so the first real block
        ' is decoded from zero history.
        For i As Integer = 0 To 15
            If WaveData(i) <> 0 Then
                HasContent = True
                Exit For
            End If
        Next

        Using ms As New MemoryStream()
            Using bw As New BinaryWriter(ms)
                If HasContent Then
                    Dim FirstArr() As Byte = {Me.LoopFlag, 0, 0, 0, 0, 0, 0, 0, 0}
                    bw.Write(FirstArr)
                End If
                ' Reset the history so each call encodes from silence, matching the decoder's zero
                ' starting history.
                p1 = 0 : p2 = 0

                For i As Integer = 0 To Me.WaveData.Length - 1 Step 16
                    ' Fill the working block with 0's
                    MemSet(BRR, 0, 0, 9)

                    Dim p(0 To 15) As Integer

                    For x As Integer = 0 To 15
                        p(x) = Me.WaveData(i + x)
                    Next

                    ' Only the final block is marked as an end block. AdpcmMash sets bit 0 from
                    ' this.
                    Dim AtEnd As Boolean = (i = Me.WaveData.Length - 16)

                    Me.AdpcmBlockMash(p, False, AtEnd)

                    ' The loop flag goes on every block, not just the last.
                    BRR(0) = BRR(0) Or Me.LoopFlag
                    bw.Write(BRR)
                Next
                ms.Seek(0, SeekOrigin.Begin)
                Using r As New BinaryReader(ms)
                    ret = r.ReadBytes(ms.Length)
                End Using
            End Using
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Zeros are prepended, not appended, so the original samples finish exactly at the end-flagged
    ''' block. For example, 20 samples get 12 zeros in front, giving 32 samples with the originals
    ''' at 12 to 31.
    ''' </summary>
    Private Sub PadWave()
        Dim add As Integer = WaveData.Length Mod 16

        If add > 0 Then
            add = 16 - add
            Dim OldLength As Integer = Me.WaveData.Length + add
            Dim NewArr(OldLength - 1) As Short

            For i As Integer = 0 To add - 1
                NewArr(i) = 0
            Next

            For i As Integer = 0 To Me.WaveData.Length - 1
                NewArr(i + add) = Me.WaveData(i)
            Next

            WaveData = NewArr
        End If
    End Sub

    ' this function assumes that x is in units of PI radians
    Private Function sinc(x As Double) As Double
        If x = 0 Then Return 1
        Return Math.Sin(Math.PI * x) / (Math.PI * x)
    End Function

    ''' <summary>
    ''' Saturate to the signed 16-bit range instead of wrapping.
    ''' </summary>
    Private Function CLAMP_16(n As Integer) As Short
        If n < -32768 Then Return CShort(-32768)
        If n > 32767 Then Return 32767S
        Return CType(n, Short)
    End Function

    ' The "filtered" value is the brrI value which has been adjusted based on
    ' p1 and p2, and which is shifted to match the scale of the PCM data.
    ' This is in other words the potentially wrong value we had assigned for
    ' this PCM datum, which we expect will change (presumably toward the
    ' correct value) after adjusting overall filtering/shift.  But here we
    ' assume that the filtered value will survive into the final encoding.
    ' We return this predicted filtered value; this is simply the defiltered BRR
    ' data based on the p's and the filter multipliers.
    ' if we pass a nonzero pointer at write, we also write the filtered output to
    ' the location pointed to, as well as the masked & adjusted/saturated param ls
    ' into the ls output pointer, masked but not adjusted into the brrI output
    ' pointer, and the new p1 & p2, defiltered, saturated, & written to memory,
    ' back into the p1 and p2 pointers.  Returns error (not filtered & shifted
    ' but filtered BRR squared).

    Private Overloads Function AdpcmMash(shiftamount As UInt32, filter As Byte, PCM_data() As Integer, write As Boolean, is_end_point As Boolean) As Double
        Dim delta As Integer
        Dim filtered, output As Integer

        Dim RunningError As Double = 0.0R

        Dim uX As Integer

        ' Trial passes work on copies of the history. p1 and p2 change only when write is True, so
        ' every trial of a block starts from the same state.
        Dim new_p1 As Integer = p1
        Dim new_p2 As Integer = p2
        ' Shouldn't be unsigned; should wrap the sum to the correct range
        Dim shift_bit As Integer = (1 << shiftamount)
        Dim shifted_sample As Integer

        For i As Integer = 0 To 15
            ' The prediction from the BRR data
            ' Note that the prediction uses the previous values that were
            ' derived from applying the filter and then rounding/clipping.
            ' Each successive value has a separate value obtained from
            ' rounding/clipping.
            ' Shift one off so we always drop the LSb (matching original SPC
            ' source, and avoiding portability issues).
            filtered = Me.get_brr_prediction(filter, new_p1, new_p2) >> 1

            ' Desired value relative to prediction
            ' again shift one off (note that we want to shift off a bit which
            ' is always zero, so we're not discarding actual resolution).
            output = (PCM_data(i) >> 1) - filtered

            ' In C (unlike unsigned in VB), the char unsigned overflowing
            ' wraps it modulo 256 so the following is not necessary.
            ' However, handle wrapping for cases of the input PCM being
            ' out of bounds.
            delta = Math.Abs(output)
            If wrap_en And (delta > 16384) And (delta < 32768) Then
                output -= 32768 * (output >> 24)
            End If

            ' Re-add these three shifted off bits, and round; the bits were
            ' subtracted (at a lower significance) rather than dropped.
            shifted_sample = output + ((shift_bit << 2) + (shift_bit >> 2))
            uX = 0

            ' A non-positive sum leaves uX at 0, which becomes the most negative delta, -8, once
            ' rebiased.
            If shifted_sample > 0 Then
                If shift_bit > 1 Then
                    ' "/" is floating division, and the result is rounded to nearest, ties to
                    ' even, on assignment. The offset adds 8 divisors to bias the nibble into
                    ' 0..15, plus half a divisor to round. For shift 4 the offset is 64 + 4 = 68
                    ' and the divisor is 8, so an output of 0 gives 8.5, which rounds to 8 and
                    ' becomes 0 after subtracting 8.
                    uX = shifted_sample / (shift_bit >> 1)
                Else
                    uX = shifted_sample << 1
                    ' No more extra fudge if filtered > 1
                End If
                ' This caps the mask at 0d-7d if filtered > shift_bit
                If uX > 15 Then uX = 15
            End If

            ' Translate unsigned X back into two's complement
            uX -= 8

            ' De-scale to get the ACTUAL PCM domain value
            shifted_sample = (uX << shiftamount) >> 1

            ' The following idiocy is due to a bug in the original C version.
            ' As it turns out, the resulting effect is actually... useful...
            If shiftamount > 12 Then
                shifted_sample = (shifted_sample >> 14) And &HFFFFF800
            End If

            ' Mask uX
            uX = uX And &HF
            ' No more discard step here (see below).
            new_p2 = new_p1
            ' Prediction and delta are summed at half scale, saturated, then doubled and wrapped to
            ' 16 bits as the DSP does, so the error below is measured against the unhalved PCM.
            new_p1 = (CInt(CLAMP_16(filtered + shifted_sample)) * 2 << 16) >> 16

            ' Square the deviation from the sample
            output = PCM_data(i) - new_p1
            RunningError += CDbl(output) * CDbl(output)

            If write Then
                ' Even samples go in the high nibble and odd samples in the low one, two per byte
                ' after the header; sample 5 lands in the low nibble of byte 3. Bits are ORed in,
                ' so BRR must be zeroed before the write pass.
                If (i And 1) <> 0 Then
                    BRR(1 + (i >> 1)) = BRR(1 + (i >> 1)) Or uX
                Else
                    BRR(1 + (i >> 1)) = BRR(1 + (i >> 1)) Or (uX << 4)
                End If
            End If
        Next

        ' force certain filters at end of block
        ' 1. Disallow certain filters for the last two samples of the last
        '    block of a loop.
        ' 2. End blocks must have an ending flag set (disable loop if absent).
        '    We can choose whether to have a loop flag and here we add one to
        '    a non-loop end-block.  We do this at the last possible step.
        If is_end_point Then
            ' At an end block the error also counts how far the final history is from the history
            ' recorded at the loop point. There is one term per history sample the loop filter
            ' reads: none for filter 0, p1 for filter 1, and p1 and p2 for filters 2 and 3. The
            ' divisor grows with the number of terms.
            Select Case (filter_at_loop)
                Case 0
                    RunningError /= 16.0R
                Case 1
                    output = new_p1 - p1_at_loop
                    RunningError += CDbl(output) * CDbl(output)
                    RunningError /= 17.0R
                Case Else
                    output = new_p1 - p1_at_loop
                    RunningError += CDbl(output) * CDbl(output)
                    output = new_p2 - p2_at_loop
                    RunningError += CDbl(output) * CDbl(output)
                    RunningError /= 18.0R
            End Select
        Else
            RunningError /= 16.0R
        End If

        ' Only the chosen encoding updates the shared history and the header byte. The shift goes
        ' in bits 4-7 and the filter in bits 2-3; shifts here are at most 12, so the value fits in
        ' a byte.
        If write Then
            p1 = new_p1
            p2 = new_p2
            ' no more discard step here (see above)

            ' generate parameter byte: shift:4 filter:2 x x end:1
            BRR(0) = shiftamount << 4 Or filter << 2
            ' set end flag
            If is_end_point Then BRR(0) = BRR(0) Or 1
        End If

        Return RunningError
    End Function

    ''' <summary>
    ''' Tries shifts 0 to 12 with each enabled filter, at most 52 trials, then reruns the winner
    ''' with write set to emit the block.
    ''' </summary>
    Private Sub AdpcmBlockMash(PCM_data() As Integer, is_loop_point As Boolean, is_end_point As Boolean)
        Dim best_shift As Integer = 0
        Dim best_filter As Integer = 0
        Dim lasterror As Double = Double.MaxValue
        Dim thiserror As Double

        For shift_try As Integer = 0 To 12
            For filter_try As Integer = 0 To 3
                If Me.FIRen(filter_try) Then
                    thiserror = Me.AdpcmMash(shift_try, filter_try, PCM_data, False, is_end_point)
                    ' The strict comparison keeps the first of equal errors, favouring smaller
                    ' shifts, then lower filters.
                    If thiserror < lasterror Then
                        best_filter = filter_try
                        lasterror = thiserror
                        best_shift = shift_try
                    End If
                End If
            Next
        Next

        ' The loop history is captured before the write pass updates p1 and p2, so it is the
        ' history entering this block.
        If is_loop_point Then
            filter_at_loop = best_filter
            p1_at_loop = p1
            p2_at_loop = p2
        End If

        AdpcmMash(CUInt(best_shift), CByte(best_filter), PCM_data, True, is_end_point)

        ' FIRstats only counts how often each filter wins.
        Me.FIRstats(best_filter) += 1UI
    End Sub

    ''' <summary>
    ''' Returns the BRR prediction based on Filter and s1 and s2.
    ''' </summary>
    ''' <param name="filter">0 - 0
    ''' 1 - p1 + (-p1 >> 4)
    ''' 2 - (p1 << 1) + (-((p1 << 1) + p1) >> 5) - p2 + (p2 >> 4)
    ''' 3 - (p1 << 1) + (-(p1 + (p1 << 2) + (p1 << 3)) >> 6) - p2 + ((p2 + (p2 << 1)) >> 4)</param>
    ''' <param name="p1">The first previous PCM value.</param>
    ''' <param name="p2">The second previous PCM value.</param>
    Private Function get_brr_prediction(filter As Byte, p1 As Integer, p2 As Integer) As Integer
        Dim prediction As Integer

        ' These are integer forms of fixed coefficients: filter 1 is 15/16·p1, filter 2 is
        ' 61/32·p1 − 15/16·p2, and filter 3 is 115/64·p1 − 13/16·p2. Right shifts of negatives
        ' round toward minus infinity. For example, p1 = 1600 with filter 1 gives 1600 − 100 =
        ' 1500.
        Select Case filter
            Case 0
                Return 0
            Case 1
                prediction = p1
                prediction = prediction - (p1 >> 4)
            Case 2
                prediction = p1 << 1
                prediction = prediction + ((-(p1 + (p1 << 1))) >> (5))
                prediction = prediction - p2
                prediction = prediction + (p2 >> 4)
            Case 3
                prediction = p1 << 1
                ' Original line.
                prediction = prediction + ((-(p1 + (p1 << 2) + (p1 << 3))) >> (6))
                prediction = prediction - p2
                prediction = prediction + ((p2 + (p2 << 1)) >> 4)
            Case Else
                Return 0
        End Select

        Return prediction
    End Function

End Class
End Namespace
