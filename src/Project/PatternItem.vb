Imports SMME.NSPC

Namespace Project
''' <summary>
''' Abstract class indicating something in a pattern, such as an event or a note.
''' Multiple notes could be 'started' at any one time.
''' </summary>
''' <remarks></remarks>
Public Class PatternItem
#Region "Base Class: Serialization"
    Protected _Tick As Integer
    Protected _Length As Integer
    Private _Pattern As Pattern

    Public Overridable ReadOnly Property Type As PatternItemTypes
        Get
            Return PatternItemTypes.None
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the time of the event. If the type is Note, this is when the note starts.
    ''' </summary>
    Public Property Tick As Integer
        Get
            Return _Tick
        End Get
        Set(value As Integer)
            If SetWithDiff(_Tick, value) Then RaiseChanged()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the length of the pattern item. Notes are at least 1 long, events at least 0.
    ''' </summary>
    Public Property Length As Integer
        Get
            Return _Length
        End Get
        Set(value As Integer)
            ' The clamp depends on the overridden Type; with the base Type of None, any value,
            ' including a negative one, is stored.
            If Type = PatternItemTypes.Note Then
                If value < 1 Then value = 1
            ElseIf Type = PatternItemTypes.Event AndAlso value < 0 Then
                value = 0
            End If
            ' RaiseChanged runs only when SetWithDiff returns True.
            If SetWithDiff(_Length, value) Then RaiseChanged()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the parent pattern of the pattern item.
    ''' </summary>
    Public Property Pattern As Pattern
        Get
            Return _Pattern
        End Get
        Set(value As Pattern)
            _Pattern = value
        End Set
    End Property
    ''' <summary>
    ''' When overritten, returns the nspc opcode, required for NSPC saving. 255 means invalid.
    ''' </summary>
    ''' <remarks>This does not matter when serializing for the project file.</remarks>
    Public Overridable ReadOnly Property NspcOpcode As Byte
        Get
            ' &HFF is the default meaning no valid opcode; NSPC saving needs an override.
            Return &HFF
        End Get
    End Property
#End Region

    Protected Sub New()

    End Sub
    Public Sub New(Pattern As Pattern)
        Me.Pattern = Pattern
    End Sub
    ''' <summary>
    ''' Seperate classes inheriented from this class may need to call this when certain props change.
    ''' </summary>
    Public Sub RaiseChanged()
        ' Items with no parent pattern, such as those made with the protected constructor, raise
        ' nothing.
        If Pattern IsNot Nothing Then
            Pattern.RaiseContentChanged()
        End If
    End Sub
    ''' <summary>
    ''' Should only really be used when serializing the project. See NspcReader & NspcWriter for reading/writing to nspc.
    ''' </summary>
    ''' <param name="bw"></param>
    ''' <remarks>Classes inheriented from ProjectSerializer should override this instead of serialize, if they have no
    ''' Length property</remarks>
    Public Overridable Sub Serialize(bw As IO.BinaryWriter)
        ' The layout is Tick, then Length, as two Int32 values (8 bytes). Deserialize must read
        ' them in the same order.
        bw.Write(_Tick)
        bw.Write(_Length)
    End Sub
    ''' <summary>
    ''' Should only really be used when deserialize the project. See NspcReader & NspcWriter for reading/writing to nspc.
    ''' </summary>
    ''' <param name="br"></param>
    ''' <remarks>Classes inheriented from ProjectSerializer should override this instead of deserialize, if they have no
    ''' Length property</remarks>
    Public Overridable Sub Deserialize(br As IO.BinaryReader)
        ' Fields are set directly, so no Length clamp is applied and no change is raised while
        ' loading.
        _Tick = br.ReadInt32
        _Length = br.ReadInt32
    End Sub
    ''' <summary>
    ''' Returns an array with the bytes of this pattern item.
    ''' </summary>
    ''' <remarks>This function should be overrided in classes inheriting from this class.</remarks>
    Public Overridable Function ToNspcBytes() As Byte()
        Throw New NotImplementedException("TODO: THIS")
    End Function
    ''' <summary>
    ''' Copies the properties set in this class
    ''' </summary>
    ''' <param name="obj">The object to copy to. It must be of the same type as the source. In .net 4.0, this would be 'PatternItem(Of THIS CLASS TYPE IN INHERITENTS).</param>
    ''' <param name="NewPattern">The pattern the new object will be parented to.</param>
    ''' <remarks>For the child class's implementation, simply just copy this classes properties to the object's properties. Remember
    ''' to call DeepCopy on each propertie that is parented in this class (or something else that also parents the class)</remarks>
    Public Sub DeepCopyBasePropsTo2(ByRef obj As PatternItem, NewPattern As Pattern)
        With obj
            ' Fields are copied directly, skipping the Length clamp and RaiseChanged. The copy is
            ' parented to NewPattern, not to this item's pattern.
            ._Length = _Length
            ._Pattern = NewPattern
            ._Tick = _Tick
        End With
    End Sub

#Region "Comparers"
    ''' <summary>
    ''' Orders pattern items by tick
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TickComparer
        Implements IComparer(Of PatternItem)
        Public Function Compare(x As PatternItem, y As PatternItem) As Integer Implements System.Collections.Generic.IComparer(Of PatternItem).Compare
            ' Items on the same tick compare equal; use NspcOrderComparer to break such ties.
            Return x.Tick.CompareTo(y.Tick)
        End Function
    End Class
    ''' <summary>
    ''' Orders nspc commands by opcode
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NspcOrderComparer
        Implements IComparer(Of PatternItem)

        Private Const ValidateOrder = True
        Private Shared CommandOrder() As Instructions.Commands = { _
            Instructions.Commands.FastForwardOff,
            Instructions.Commands.VibratoOff,
            Instructions.Commands.TremoloOff,
            Instructions.Commands.SetPercussionBase,
            Instructions.Commands.SongVolume,
            Instructions.Commands.SongTempo,
            Instructions.Commands.SongVolumeSlide,
            Instructions.Commands.SongTempoSlide,
            Instructions.Commands.SongTranspose,
            Instructions.Commands.SetEchoSources,
            Instructions.Commands.EchoOff,
            Instructions.Commands.SetEchoParams,
            Instructions.Commands.EchoVolumeSlide,
            Instructions.Commands.SetInstrument,
            Instructions.Commands.ChannelPan,
            Instructions.Commands.ChannelPanSlide,
            Instructions.Commands.VibratoOn,
            Instructions.Commands.ChannelTranspose,
            Instructions.Commands.TremoloOn,
            Instructions.Commands.ChannelVolume,
            Instructions.Commands.ChannelVolumeSlide,
            Instructions.Commands.VibratoSlide,
            Instructions.Commands.ChannelFineTune,
            Instructions.Commands.ChannelMute,
            Instructions.Commands.SlideEnd,
            Instructions.Commands.SlideOut,
            Instructions.Commands.SlideIn,
            Instructions.Commands.NoteLength,
            Instructions.Commands.Note,
            Instructions.Commands.Tie,
            Instructions.Commands.Rest,
            Instructions.Commands.Percussion,
            Instructions.Commands.PitchSlide,
            Instructions.Commands.FastForwardOn,
            Instructions.Commands.ExecSubroutine,
            Instructions.Commands.Nop,
            Instructions.Commands.Stop,
            Instructions.Commands.Invalid
        }
        Private Shared _OpCodeOrder() As Byte = Nothing
        Private Shared _OpCodeOrderLookup() As Byte = Nothing
        Private Shared ReadOnly Property OpCodeOrder As Byte()
            Get
                ' The table is built on first access and cached for all instances.
                If _OpCodeOrder Is Nothing Then
                    _OpCodeOrder = BuildOpCodeOrder()
                End If
                Return _OpCodeOrder
            End Get
        End Property
        ''' <summary>
        ''' Lookups up the order of the command from its opcode
        ''' </summary>
        Public Shared ReadOnly Property OpCodeOrderLookup As Byte()
            Get
                ' Building this table also runs the validation below, so a bad CommandOrder throws
                ' here on first use.
                If _OpCodeOrderLookup Is Nothing Then
                    _OpCodeOrderLookup = BuildOpCodeOrderLookup()
                End If
                Return _OpCodeOrderLookup
            End Get
        End Property
        ''' <summary>
        ''' Builds an array where the opcode is the index, and the command ordering is the value in that location
        ''' </summary>
        Private Shared Function BuildOpCodeOrder() As Byte()
            ' Concatenates the opcodes of each command in CommandOrder, so the result is indexed
            ' by order rank and holds the opcode. The ranges give 72 + 127 + 22 = 221 opcodes,
            ' plus 35 single commands, making 256.
            Dim ms As New IO.MemoryStream
            Dim bw As New IO.BinaryWriter(ms)
            For Each cmd In CommandOrder
                bw.Write(BuildOpCodeOrderCommand(cmd))
            Next
            Dim r = ms.ToArray()
            bw.Close()
            ' A table that isn't exactly 256 long means some command added or lost opcodes, and
            ' indexing by rank in BuildOpCodeOrderLookup would then be wrong.
            If r.Length <> 256 Then Throw New Exception("invalid opcode order table length")
            Return r.ToArray()
        End Function
        ''' <summary>
        ''' Returns an array of opcodes for the specified command
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <remarks></remarks>
        Private Shared Function BuildOpCodeOrderCommand(ByVal cmd As Instructions.Commands) As Byte()
            Select Case cmd
                Case Instructions.Commands.Note
                    Dim r(71) As Byte
                    For i = 0 To 71
                        ' Notes take opcodes &H80 to &HC7.
                        r(i) = i + &H80
                    Next
                    Return r
                Case Instructions.Commands.NoteLength
                    Dim r(126) As Byte
                    For i = 0 To 126
                        ' Note lengths take opcodes 1 to 127; 0 is left to the single commands.
                        r(i) = i + 1
                    Next
                    Return r
                Case Instructions.Commands.Percussion
                    Dim r(21) As Byte
                    For i = 0 To 21
                        ' Percussion takes opcodes &HCA to &HDF.
                        r(i) = i + &HCA
                    Next
                    Return r
                Case Else
                    Return New Byte() {Instructions.Instruction.CommandToByte(cmd)}
            End Select
        End Function
        ''' <summary>
        ''' Builds an array where the value is the index, and the command ordering is the opcode in that location (the exact opposite of opcodeorder
        ''' </summary>
        Private Shared Function BuildOpCodeOrderLookup() As Byte()
            Dim r(255) As Byte
            For i = 0 To 255
                ' Inverts OpCodeOrder: r(opcode) = rank. If an opcode appeared twice, the later
                ' rank would overwrite the earlier, which the checks below catch.
                r(OpCodeOrder(i)) = i
            Next
            ' Validation Code
            Dim HasValue(255) As Boolean
            Dim CommandHasOrder(255) As Boolean
            For i = 0 To 255
                ' Marks every opcode that got a rank; a missing one means another opcode was
                ' listed twice.
                CommandHasOrder(OpCodeOrder(i)) = True
            Next
            For i = 0 To 255
                If Not CommandHasOrder(i) Then
                    Throw New Exception("not all opcodes have an order value")
                End If
                ' Each rank must be stored under exactly one opcode, so together the two checks
                ' require a one-to-one mapping.
                HasValue(r(i)) = True
            Next
            For i = 0 To 255
                If Not HasValue(i) Then Throw New Exception("not all order values have been used")
            Next
            Return r
        End Function

        Public Function Compare(x As PatternItem, y As PatternItem) As Integer Implements System.Collections.Generic.IComparer(Of PatternItem).Compare
            ' The base NspcOpcode of &HFF still has a rank, so items that don't override it sort
            ' by that rank. Items with the same opcode compare equal, and their relative order is
            ' not kept by an unstable sort such as List.Sort.
            Dim xind As Integer = OpCodeOrderLookup(x.NspcOpcode)
            Return xind.CompareTo(CInt(OpCodeOrderLookup(y.NspcOpcode)))
        End Function
    End Class
#End Region

End Class
End Namespace
