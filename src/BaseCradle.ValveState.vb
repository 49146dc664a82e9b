Partial Public MustInherit Class BaseCradle

    ''' <summary>
    ''' Valve and pump state for BalvePompWrite (BP,W) and ElectromagneticValveControlWrite
    ''' (BC,W): 1 opens, 0 closes (BC,W,0 leaves only air).
    ''' </summary>
    Public Enum EnumValve
        CLOSE = 0
        OPEN = 1
    End Enum

End Class
