' Loads a tab-separated sample list into an array of entries, each with a hex address, a decimal
' length and an optional name. SampleIndex.FromTextFile skips lines starting with ';', hands every
' other line to SampleIndexEntry.FromText, and logs and drops any line that fails to parse. Both
' classes are marked obsolete.
Namespace SM
<Obsolete("Unused")> _
Public Class SampleIndex
#Region "Fields"
    Private _Entries() As SampleIndexEntry
#End Region
#Region "Properties"
    Public Property Entries() As SampleIndexEntry()
        Get
            Return _Entries
        End Get
        Set(ByVal value As SampleIndexEntry())
            _Entries = value
        End Set
    End Property
#End Region
#Region "Functions"
    Public Shared Function FromTextFile(ByVal Path As String) As SampleIndex
        Dim si As New SampleIndex
        Dim l As New List(Of SampleIndexEntry)

        ' Errors from reading the file itself come before the Try, so they reach the caller
        ' instead of being logged.
        For Each sLine As String In System.IO.File.ReadAllLines(Path)
            Try
                ' A blank line has no tab, so it yields one token, throws in FromText, and is
                ' logged and skipped.
                If sLine.StartsWith(";") Then Continue For
                l.Add(SampleIndexEntry.FromText(sLine))
            Catch ex As Exception
                DOCL(ex.Message, TraceCategories.Exceptions)
            End Try
        Next
        si._Entries = l.ToArray
        Return si
    End Function
#End Region
End Class
<Obsolete("Unused")> _
Public Class SampleIndexEntry
#Region "Fields"
    Private _Name As String
    Private _Address As UInt32
    Private _Length As UInt32
#End Region
#Region "Properties"
    Public ReadOnly Property DisplayName() As String
        Get
            ' For example "Piano - 1A2B (512)": Hex gives uppercase digits with no prefix.
            Return Name & " - " & Hex(Address) & " (" & Length.ToString & ")"
        End Get
    End Property
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Property Address() As UInt32
        Get
            Return _Address
        End Get
        Set(ByVal value As UInt32)
            _Address = value
        End Set
    End Property
    Public Property Length() As UInt32
        Get
            Return _Length
        End Get
        Set(ByVal value As UInt32)
            _Length = value
        End Set
    End Property
#End Region
#Region "Functions"
    Public Shared Function FromText(ByVal Text As String) As SampleIndexEntry
        Dim ret As New SampleIndexEntry
        ' A line such as "1A2B<tab>512<tab>Piano" gives Address &H1A2B, Length 512 and Name
        ' "Piano".
        Dim tok As String() = Text.Split(CChar(vbTab))
        If tok.Length < 2 Then Throw New Exceptions.TextParsingException("Too few tokens. {" & tok.Length.ToString & "}")
        With ret
            ' HexNumber does not accept a "0x" or "&H" prefix, so "0x1A2B" fails here.
            If Not UInt32.TryParse(tok(0), Globalization.NumberStyles.HexNumber, Nothing, .Address) Then _
                Throw New Exceptions.TextParsingException("Invalid sample address. {" & tok(0) & "}")
            ' The length is decimal, and a negative value fails because the target is UInt32.
            If Not UInt32.TryParse(tok(1), Globalization.NumberStyles.Integer, Nothing, .Length) Then _
                Throw New Exceptions.TextParsingException("Invalid sample length. {" & tok(1) & "}")
            ' Tokens after the third are ignored, and a missing name becomes "???".
            If tok.Length > 2 Then .Name = tok(2) Else .Name = "???"
        End With
        Return ret
    End Function

    Public Overrides Function ToString() As String
        ' This returns only the type name, so DisplayName is the readable form of an entry.
        Return MyBase.ToString()
    End Function
#End Region
End Class
End Namespace
