''' <summary>
''' Trace switches are indexed by these values, so they run from 0 to count - 1.
''' </summary>
Public Enum TraceCategories
    Always
    Compression
    Cursor
    Disassembly
    Exceptions
    Export
    Import
    ObjectLifetime
    PatternControl
    Playback
    Project
    Testing
    Threads
    Uncategorized
End Enum

''' <summary>
''' Bits: Ctrl = 1, Shift = 2, Alt = 4.
''' </summary>
Public Enum ModKeyStates
    None = 0
    Ctrl = 1
    Shift = 2
    CtrlShift = 3
    Alt = 4
    CtrlAlt = 5
    ShiftAlt = 6
    CtrlShiftAlt = 7
    Invalid = 8
End Enum
