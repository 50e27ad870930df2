''' <summary>
''' Holds the enum passed to SQL.LogTbjSnlIfo_Anx; its one member, NtfStl, is 0.
''' </summary>
Public Module Glb
    Public Enum wenTipTbjSnl_Enum
        NtfStl
    End Enum
End Module
