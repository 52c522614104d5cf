' Stand-in for the maker's library MyCoreTools, which can't be had: only what the controls use.
Namespace MyCoreTools

    ''' <summary> 共用參數物件: the controls only hold one for their host </summary>
    Public Class ParamsBox
    End Class

    Public Class EnumFun

        ''' <summary> 頁面控制元件動作方式 </summary>
        Public Enum PageAction
            Add
            Edit
            View
            Detail
            Cancel
        End Enum

    End Class

End Namespace
