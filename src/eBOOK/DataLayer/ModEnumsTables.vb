Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Internal books named by their member's name (NameOf).
    ''' </summary>
    Public Enum ModEnumsTables
        eSchedulesConfig
    End Enum

End Namespace
