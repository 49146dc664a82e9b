''' <summary>
''' Holds three public Long marker constants that are visible throughout the project.
''' </summary>
Public Module mdlBinaryDump
    Public Const NODATA As Long = &HDDDD&
    Public Const SUSPEND As Long = &HFEFE&
    Public Const NONE As Long = &HFFFF&

End Module
