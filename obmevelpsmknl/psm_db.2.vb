Partial Public Class psm_db

    ''' <summary>Positions of the catalogs in GetListGlobalCatalogs, after DictData.</summary>
    Public Enum globalDbName
        ''' <summary>"ТИПЫ ПОКРЫТИЙ", the surface coverings.</summary>
        Pov = 5
    End Enum

End Class
