Partial Public Class UCActPayTrlDtl

    '''<summary>
    '''ctl_aceMoney control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_aceMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_TrlTotalMoney control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_TrlTotalMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''savescrollpos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents savescrollpos As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''GV_actPayDtlTrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GV_actPayDtlTrl As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''BtnAddRow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnAddRow As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TBRowQty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TBRowQty As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CBCopyLastData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBCopyLastData As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''HideDel_DG_actPayDtlTrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HideDel_DG_actPayDtlTrl As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''ctl_HideDelDataTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_HideDelDataTxt As Global.System.Web.UI.WebControls.Label
End Class
