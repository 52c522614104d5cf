Option Strict On
Option Explicit On


Partial Public Class UCActPayTrl

    '''<summary>
    '''ctl_AcpTrlDepName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlDepName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlEmpName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlEmpName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlEmpCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlEmpCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlRankLevelName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlRankLevelName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlRankName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlRankName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlDateCount 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlDateCount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlDateMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlDateMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlBillCnt 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlBillCnt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlSubMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlSubMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlMoney 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlDepCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlDepCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlRankCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlRankCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlRankLevelCode 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlRankLevelCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcmYear 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmYear As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcmNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcmNo1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmNo1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcmTrlNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmTrlNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpTrlNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpTrlNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpPayYear 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpPayYear As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpPayNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpPayNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpPayNoPrv 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改為將欄位宣告從設計檔
    '''移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcpPayNoPrv As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
