Namespace NSPC
    ''' <summary>
    ''' The SPC addresses of the blocks a collection holds.
    ''' </summary>
    Public Class NspcBlockMap
        ''' <summary>
        ''' UShort holds each address in the 16-bit range 0 to 65535, and an SPCA value outside that
        ''' range stops the constant from compiling.
        ''' </summary>
        Public Const CommonEngineAddress As UShort = SPCA_CommonEngine
        Public Const CommonInstrumentAddress As UShort = SPCA_CommonInstrumentTable
        Public Const CommonSampleDataAddress As UShort = SPCA_CommonSampleData
        Public Const CommonSampleTableAddress As UShort = SPCA_CommonSampleTable
        Public Const CommonSongDataAddress As UShort = SPCA_CommonSongData
        Public Const InstrumentAddress As UShort = SPCA_InstrumentTable
        Public Const NoteLengthTableAddress As UShort = SPCA_NoteLengthTable
        ''' <summary>
        ''' Sample data alone has two addresses here, the second taken from SPCA_SampleData_Death.
        ''' </summary>
        Public Const SampleDataAddress1 As UShort = SPCA_SampleData
        Public Const SampleDataAddress2 As UShort = SPCA_SampleData_Death
        Public Const SampleTableAddress As UShort = SPCA_SampleTable
        Public Const SongDataAddress As UShort = SPCA_SongData
    End Class
End Namespace
