Imports SMME.Project
Namespace NSPC.Music.Utilities
    ''' <summary>
    ''' Holds two music data sets at indices 0 and 1. Each is stored as an ARAM in Collection1 or
    ''' Collection2, and optionally as NspcData in Data1 or Data2.
    ''' </summary>
    Public Class CollectionComparer
        Public Property Collection1 As ARAM
        Public Property Collection2 As ARAM
        Public Property Data1 As NspcData
        Public Property Data2 As NspcData

        Public Sub New()

        End Sub

        Public Sub New(ByVal Col1 As Object, ByVal Col2 As Object)
            SetUnknownType(0, Col1)
            SetUnknownType(1, Col2)
        End Sub

        ''' <summary>
        ''' Matches on the exact runtime type, so subclasses of the listed types throw. A Nothing
        ''' Arg fails at GetType. Collection and NspcData set both data and ARAM, while ARAM and
        ''' NspcState set only the ARAM and leave Data unchanged.
        ''' </summary>
        Public Sub SetUnknownType(ByVal WhichCollection As Integer, ByVal Arg As Object)
            Select Case Arg.GetType
                Case GetType(Collection), GetType(SMME.Project.Collection), GetType(NspcData)
                    ' Arg is typed Object, so the SetData and SetCollection overloads are chosen
                    ' at run time from its actual type. A project collection is converted once
                    ' here and again in SetCollection.
                    SetData(WhichCollection, Arg)
                    SetCollection(WhichCollection, Arg)
                Case GetType(ARAM), GetType(NspcState)
                    SetCollection(WhichCollection, Arg)
                Case Else
                    Throw New ArgumentException("invalid type")
            End Select
        End Sub

        ''' <summary>
        ''' Calls SetCollection for a replacement collection object in the
        ''' form of a Collection, NspcData, Aram, or NspcState
        ''' </summary>
        Private Sub SetCollectionUnknownType(ByVal WhichCollection As Integer, ByVal Collection As Object)
            Select Case Collection.GetType
                Case GetType(Collection), GetType(SMME.Project.Collection), GetType(ARAM), GetType(NspcState), GetType(NspcData)
                    SetCollection(WhichCollection, Collection)
                Case Else
                    Throw New ArgumentException("invalid type")
            End Select
        End Sub

        ''' <summary>
        ''' Sets the ARAM at index 'WhichCollection' to the copy of ARAM 'Aram'
        ''' </summary>
        ''' <param name="WhichCollection">must be 0 or 1</param>
        ''' <param name="Aram">ARAM object to replace collection with</param>
        Public Sub SetCollection(ByVal WhichCollection As Integer, ByVal Aram As ARAM)
            ' Stores the result of MakeCopy, not the passed ARAM. Any index other than 0 or 1
            ' throws.
            Select Case WhichCollection
                Case 0
                    Collection1 = Aram.MakeCopy
                Case 1
                    Collection2 = Aram.MakeCopy
                Case Else
                    Throw New ArgumentException("invalid collection index. Must be 0 or 1.")
            End Select
        End Sub

        ''' <summary>
        ''' Gets the SPC represntation of Collection, parses it, and replaces the entire collection
        ''' </summary>
        Public Sub SetCollection(ByVal WhichCollection As Integer, ByVal Collection As SMME.Project.Collection)
            ' A conversion error is shown in a message box and swallowed. The collection at this
            ' index then keeps its previous value.
            Try
                SetCollection(WhichCollection, Collection.ToNspcData(0UI, -1, False, Nothing))
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ERROR")
            End Try
        End Sub

        ''' <summary>
        ''' Sets the collection from the ARAM of the given state
        ''' </summary>
        Public Sub SetCollection(ByVal WhichCollection As Integer, ByVal State As NspcState)
            SetCollection(WhichCollection, State.RAM)
        End Sub

        ''' <summary>
        ''' Converts NspcData to SPC and uses the resulting ARAM as the collection
        ''' </summary>
        Public Sub SetCollection(ByVal WhichCollection As Integer, ByVal Data As NspcData)
            ' A fresh state is initialised before the data is written into its RAM.
            Dim s As New NspcState
            s.Init(True, Data.IsCommon)

            SMME.Formats.Converter.WriteAram(Data, s.RAM)

            ' Only a copy of the RAM is kept, and the temporary state is dropped.
            SetCollection(WhichCollection, s.RAM)
        End Sub

        Private Sub SetDataUnknownType(ByVal WhichCollection As Integer, ByVal Collection As Object)
            Select Case Collection.GetType
                Case GetType(Collection), GetType(SMME.Project.Collection), GetType(NspcData)
                    SetCollection(WhichCollection, Collection)
                Case Else
                    Throw New ArgumentException("invalid type")
            End Select
        End Sub

        ''' <summary>
        ''' SetData replaces the data objects in the comparer. SetCollection replaces the state
        ''' objects that feed the data objects. By setting the collections and allowing the
        ''' ARAM objects to be parsed, you get UNPARSED data objects. By setting the data
        ''' objects, you're putting PARSED data objects in, while maintaining the way
        ''' that the ARAM objects give you UNPARSED data objects. If you want to
        ''' replace an ARAM without regarding the state, use SetCollection.
        ''' </summary>
        Public Sub SetData(ByVal WhichCollection As Integer, ByVal Collection As SMME.Project.Collection)
            ' Errors are shown and swallowed, and the data at this index keeps its previous value.
            Try
                SetData(WhichCollection, Collection.ToNspcData(0UI, -1, False, Nothing))
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ERROR")
            End Try
        End Sub

        ''' <summary>
        ''' For details about difference between set data and set collection, see
        ''' comment for <see cref="SetData(Integer, SMME.Project.Collection)"/>
        ''' </summary>
        Public Sub SetData(ByVal WhichCollection As Integer, ByVal Data As NspcData)
            ' Stores the reference itself, unlike SetCollection, which stores a copy. The ARAM at
            ' this index is left as it was.
            Select Case WhichCollection
                Case 0
                    Me.Data1 = Data
                Case 1
                    Me.Data2 = Data
                Case Else
                    Throw New ArgumentException("invalid collection index. Must be 0 or 1.")
            End Select
        End Sub

        Public Function DoByteComparison() As String
            Dim log As New Text.StringBuilder
            Return log.ToString
        End Function

        Public Function DoDasmComparison() As String
            Dim log As New Text.StringBuilder
            Return log.ToString
        End Function

        ''' <summary>
        ''' Relative file names, so the files land in the current working directory. Only the data
        ''' sets that have been set are dumped.
        ''' </summary>
        Public Sub DumpDisasmFiles()
            If Data1 IsNot Nothing Then
                Data1.DumpToPjTextFile("dasm1.txt")
            End If
            If Data2 IsNot Nothing Then
                Data2.DumpToPjTextFile("dasm2.txt")
            End If
        End Sub
    End Class
End Namespace
