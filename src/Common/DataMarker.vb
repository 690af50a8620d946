Imports PjMarkerTypes = SMME.NSPC.NspcBlock.PjDumpSongMarkers.PjMarkerTypes

Namespace Common
    ''' <summary>
    ''' A run of bytes in SPC memory: Length bytes from Address, through LastAddress.
    ''' </summary>
    Public Class DataMarker
        ''' <summary>
        ''' Address and Length are both UShort, so a marker can span at most 65535 bytes of the 64K
        ''' SPC address space.
        ''' </summary>
        Public Property Address As UShort
        Public Property Length As UShort
        Public Property MarkerType As PjMarkerTypes

        ''' <summary>
        ''' Inclusive end of the run. Example: Address &amp;H1000 with Length 16 gives &amp;H100F.
        ''' Length 0 gives Address - 1, one before the start.
        ''' </summary>
        Public ReadOnly Property LastAddress As UShort
            Get
                Return CUShort(Address + Length - 1)
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Length defaults to 0 and MarkerType to Unknown, so a marker can be built from an address
        ''' alone.
        ''' </summary>
        Public Sub New(ByVal Address As UShort, Optional ByVal Length As UShort = 0, Optional ByVal MarkerType As PjMarkerTypes = PjMarkerTypes.Unknown)
            Me.Address = Address
            Me.Length = Length
            Me.MarkerType = MarkerType
        End Sub

        Public Class Sorter
            Implements IComparer(Of DataMarker)
            ''' <summary>
            ''' Orders by Address only, so markers at the same address compare equal whatever their
            ''' Length or MarkerType.
            ''' </summary>
            Public Function Compare(x As DataMarker, y As DataMarker) As Integer Implements IComparer(Of DataMarker).Compare
                Return x.Address.CompareTo(y.Address)
            End Function
        End Class
    End Class
End Namespace
