' Stand-in for the maker's library MyAutoUpdateDBData, which can't be had: only what the controls use.
Namespace MyAutoUpdateDBData

    Public Class EnumClass

        ''' <summary> How AutoUpdateDataToDBSrv writes the rows </summary>
        Public Enum SqlDMLType
            Insert
            Update
        End Enum

    End Class

End Namespace
