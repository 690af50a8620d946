' Holds one SPC700 RAM image together with a per-byte owner map and flags saying which collection
' it represents, and parses music routines out of that memory. Init creates the ARAM that
' AddressTable and the routine code read, and WriteCommonData creates one itself if none exists
' before copying shared data in from several source kinds. ReadRoutine decodes a routine from a
' stream addressed like SPC RAM and caches every routine by start address in a dictionary the
' caller supplies. It then relies on MeasureRoutine to total the tick lengths of subroutines
' already in that dictionary.
Imports SMME.SM
Imports SMME.NSPC.Instructions
Imports SMME.NSPC.Music

Namespace NSPC
    ''' <summary>Represents the state of SPC700 RAM and contains functions to manipulate this RAM or music data</summary>
    <System.Diagnostics.DebuggerDisplay("AllObjects={AllObjects} IsCommon={IsCommon} Empty={(RAM) Is (Nothing)}")> _
    Public Class NspcState

        ''' <summary>Gets or sets whether objects AND SHADOWS are loaded, basically allowing you to treat this object as the original state of RAM rather than a new state for when loading a new collection, and thus avoiding version and shadow checks on WriteMusicCollection</summary>
        Public Property AllObjects() As Boolean
            Get
                Return m_AllObjects
            End Get
            Set(ByVal value As Boolean)
                m_AllObjects = value
            End Set
        End Property
        Private m_AllObjects As Boolean

        Public Property RAM() As ARAM
            Get
                Return m_RAM
            End Get
            Set(ByVal value As ARAM)
                m_RAM = value
            End Set
        End Property
        Private m_RAM As ARAM

        ''' <summary>Specifies whether the open collection is a common collection or not</summary>
        Public Property IsCommon() As Boolean
            Get
                Return m_IsCommon
            End Get
            Set(ByVal value As Boolean)
                m_IsCommon = value
            End Set
        End Property
        Private m_IsCommon As Boolean

        ''' <summary>Convenience property for accessing the addresstable for this object</summary>
        Public ReadOnly Property AddressTable() As AddressMap
            Get
                ' Throws when RAM has not yet been created by Init or WriteCommonData.
                Return RAM.AddressTable
            End Get
        End Property

        ''' <summary>Maps the owners of each byte to a Nspc Object ID as specified by AddressMap</summary>
        Public Property OwnerMap() As Byte()
            Get
                Return m_OwnerMap
            End Get
            Set(ByVal value As Byte())
                m_OwnerMap = value
            End Set
        End Property
        ''' <summary>
        ''' A bound of 65535 gives 65536 entries, one for each address of the 64 KB SPC RAM space.
        ''' </summary>
        Private m_OwnerMap(65535) As Byte

        ''' <summary>Gets or sets the music index (collection number) of this state. Doesn't affect functionality, just reports trace correctly</summary>
        Public Property MusicIndex() As Integer
            Get
                Return m_MusicIndex
            End Get
            Set(ByVal value As Integer)
                m_MusicIndex = value
            End Set
        End Property
        Private m_MusicIndex As Integer

        ''' <summary>
        ''' Creates no RAM; Init or WriteCommonData must be called before members that use RAM.
        ''' </summary>
        Public Sub New()
            Globals.TraceMethodStart("NSPC.NspcState.New")
            Globals.TraceMethodEnd()
        End Sub

        Public Sub Init(ByVal AllObjects As Boolean, ByVal IsCommon As Boolean)
            ' Defaults MusicIndex to 1.
            Init(AllObjects, IsCommon, 1)
        End Sub

        Public Sub Init(ByVal AllObjects As Boolean, ByVal IsCommon As Boolean, ByVal MusicIndex As Integer)
            ' Replaces any existing RAM with a fresh ARAM, discarding its previous contents.
            RAM = New ARAM()
            Me.AllObjects = AllObjects
            Me.IsCommon = IsCommon
            Me.MusicIndex = MusicIndex
        End Sub

        ''' <summary>
        ''' Copies shared data over the start of RAM, choosing how by the exact runtime type of
        ''' CommonData, so subclasses of the listed types are not matched and throw like any other
        ''' type; a Nothing argument is ignored.
        ''' </summary>
        Public Sub WriteCommonData(ByVal CommonData As Object)
            If CommonData Is Nothing Then Exit Sub
            Dim CommonDataArray As Byte() = Nothing
            If RAM Is Nothing Then RAM = New ARAM
            Select Case CommonData.GetType
                Case GetType(ARAM)
                    CommonDataArray = DirectCast(CommonData, ARAM).Data
                Case GetType(NspcState)
                    CommonDataArray = DirectCast(CommonData, NspcState).RAM.Data
                Case GetType(NspcData)
                    ' NspcData is written into this RAM through the converter, so there is no
                    ' array to copy afterwards.
                    Formats.Converter.WriteAram(DirectCast(CommonData, NspcData), RAM)
                    Exit Sub
                Case GetType(SmRom)
                    ' A ROM is first converted into a full state for collection 0, and only that
                    ' state's RAM bytes are kept.
                    CommonDataArray = Formats.Converter.SmRomToNspcState(DirectCast(CommonData, SmRom), 0, True, True).RAM.Data
                Case Else
                    Throw New Exception("invalid type for CommonData")
            End Select
            ' The source array is copied from RAM address 0 onward, so it must be no longer than
            ' RAM.Data.
            If CommonDataArray IsNot Nothing Then CommonDataArray.CopyTo(RAM.Data, 0)
        End Sub

        ''' <summary>Reads a routine from the supplied stream at a particular address</summary>
        Public Function ReadRoutine(ByVal s As IO.Stream, ByVal Address As UInt16, ByRef dict As Dictionary(Of UInt16, Routine), ByRef InstrumentsUsed() As Boolean, ByRef TickLength As Integer, ByRef NoteLength As Integer, Optional ByRef IsSubroutine As Boolean = False, Optional ByRef SheetLength As Integer = 0) As Routine
            Globals.TraceMethodStart2("NSPC.NspcState.ReadRoutine")
            ' Routines are cached by start address; a cache hit reports only the stored tick
            ' length and leaves NoteLength and SheetLength unchanged.
            If dict.ContainsKey(Address) Then
                TickLength = dict(Address).TickLength
                Globals.TraceMethodEnd2()
                Return dict(Address)
            End If

            Dim Instructions As New List(Of Instruction)
            Dim ReturnValue As New Routine
            ' The routine is registered before parsing, so any later call to this address finds it
            ' in the dictionary instead of parsing it again.
            dict.Add(Address, ReturnValue)
            Dim br As New IO.BinaryReader(s)
            ' The caller's stream position is saved here and restored by PopPosition before
            ' returning; Address is used directly as the stream position.
            Globals.PushPosition(s)

            s.Seek(Address, IO.SeekOrigin.Begin)
            Dim T As Integer = 0
            ' A TickLength of 0 (Nothing for Integer) means there is no limit.
            If TickLength = Nothing Then TickLength = Integer.MaxValue
            Dim CurrentInstruction, SubCheck As Instruction
            Dim JumpRoutine As Routine
            Do
                ' Once the tick limit is reached, parsing stops; if at least 4 bytes remain and
                ' the next byte is &HF9, that one further instruction is still included.
                If T >= TickLength Then
                    If s.Length < s.Position + 4 Then Exit Do
                    If Globals.PeekByte(br) = &HF9 Then
                        SubCheck = Instruction.ReadInstruction(s)
                        Instructions.Add(SubCheck)
                    End If
                    Exit Do
                End If
                CurrentInstruction = Instruction.ReadInstruction(s)
                Instructions.Add(CurrentInstruction)

                Select Case CurrentInstruction.Command
                    Case Commands.Stop
                        If Not IsSubroutine Then
                            ' Only a top-level Stop records SheetLength, which keeps the smallest
                            ' nonzero tick count seen, with 0 meaning unset. Example: SheetLength
                            ' 192 and a Stop at T=96 give 96, while SheetLength 0 simply takes T.
                            If (SheetLength = Nothing) Or (SheetLength > T) Then SheetLength = T
                        End If
                        Exit Do
                    Case Commands.NoteLength
                        NoteLength = DirectCast(CurrentInstruction, NoteLength).Byte1
                    Case Commands.Note, Commands.Rest, Commands.Tie, Commands.Percussion
                        ' Each note, rest, tie or percussion advances time by the current note
                        ' length. Example: note length 24 and three notes give T=72, and a
                        ' subroutine of two 24-tick notes called twice then adds 96, for 168.
                        T += NoteLength
                    Case Commands.ExecSubroutine
                        Dim ThisInstruction As ExecSubroutine = CurrentInstruction
                        If Not dict.ContainsKey(ThisInstruction.Address) Then
                            ' The subroutine is parsed with copies of the tick limit and note
                            ' length so that its parse cannot change this routine's values, and
                            ' with IsSubroutine True so that its Stop leaves SheetLength alone.
                            Dim JumpTickLength As Integer = TickLength
                            Dim JumpNoteLength As Integer = NoteLength
                            JumpRoutine = ReadRoutine(s, ThisInstruction.Address, dict, InstrumentsUsed, JumpTickLength, JumpNoteLength, True)
                            If Not dict.ContainsKey(ThisInstruction.Address) Then dict.Add(ThisInstruction.Address, JumpRoutine)
                        End If
                        For i As Integer = 0 To ThisInstruction.Times - 1
                            ' The subroutine's duration is added once per repetition through
                            ' MeasureRoutine, which also carries any note length it sets back into
                            ' this routine.
                            T += MeasureRoutine(dict(ThisInstruction.Address), dict, NoteLength, InstrumentsUsed)
                        Next
                    Case Commands.SetInstrument
                        ' InstrumentsUsed must be long enough for every instrument index the music
                        ' sets.
                        InstrumentsUsed(DirectCast(CurrentInstruction, SetInstrument).Index) = True
                End Select
            Loop
            ' TickLength is handed back as the ticks actually parsed, and the routine records its
            ' start address and the number of bytes consumed.
            TickLength = T
            With ReturnValue
                .Instructions = Instructions.ToArray()
                .TickLength = T
                .SetAddresses(Address, s.Position - Address, AddressTable)
            End With
            Globals.PopPosition(s)

            Globals.TraceMethodEnd2()
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Totals the ticks of an already parsed routine by the same rules as ReadRoutine,
        ''' recursing into called subroutines, which must already be in dict; note length changes
        ''' reach the caller through the ByRef NoteLength.
        ''' </summary>
        Public Function MeasureRoutine(ByVal r As Routine, ByRef dict As Dictionary(Of UInt16, Routine), ByRef NoteLength As Byte, ByRef InstrumentsUsed() As Boolean) As Integer
            Dim TickLength As Integer = 0
            For i As Integer = 0 To r.Instructions.Length - 1
                Dim CurrentInstruction As Instruction = r.Instructions(i)

                Select Case CurrentInstruction.Command
                    Case Commands.Stop
                        Exit For
                    Case Commands.NoteLength
                        NoteLength = DirectCast(CurrentInstruction, NoteLength).Byte1
                    Case Commands.Note, Commands.Rest, Commands.Percussion, Commands.Tie
                        TickLength += NoteLength
                    Case Commands.ExecSubroutine
                        Dim ThisInstruction As ExecSubroutine = CurrentInstruction
                        For j As Integer = 0 To ThisInstruction.Times - 1
                            TickLength += MeasureRoutine(dict(ThisInstruction.Address), dict, NoteLength, InstrumentsUsed)
                        Next
                    Case Commands.SetInstrument
                        InstrumentsUsed(DirectCast(CurrentInstruction, SetInstrument).Index) = True
                End Select
            Next
            Return TickLength
        End Function
    End Class
End Namespace
