Namespace NSPC.Compression
    ''' <summary>
    ''' Implicit values run Song 0, Sheet 1, Routine 2, Subroutine 3.
    ''' </summary>
    Public Enum PointerTypes
        Song
        Sheet
        Routine
        Subroutine
    End Enum
End Namespace
