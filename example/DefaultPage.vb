' The example host page: it does the host's part for the two controls and no more.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports MyCoreTools.EnumFun
Imports MyDBTools.DBBaseTool
Imports MyExtensionsTools.ExtenNum
Imports MySessionTools
Imports MyWebTools
Imports UI.TrlMixPay.UC

Public Class DefaultPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The keys typed here are read again on every request in Page_Load and handed to both
    ''' controls.
    ''' </summary>
    Protected WithEvents TxtAcmYear, TxtAcmNo, TxtAcmNo1, TxtAcpPayYear, TxtAcpPayNoPrv, TxtAcpPayNoNew As TextBox
    Protected WithEvents BtnView, BtnAdd, BtnEdit, BtnSave, BtnDelete, BtnCancel As Button
    ''' <summary>
    ''' UCTrl holds the travel line and UCDtl its expense lines; the page saves and deletes them
    ''' together and passes UCTrl's AcpTrlNo on to UCDtl.
    ''' </summary>
    Protected WithEvents UCTrl As UCActPayTrl
    Protected WithEvents UCDtl As UCActPayTrlDtl

    ''' <summary> The controls keep their keys and action in plain fields: they are set on every request, before the controls' Load </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' A blank year box is filled with the current year, so the first request already has a
        ' year for the session and the controls.
        If TxtAcmYear.Text = "" Then TxtAcmYear.Text = CStr(Today.Year)
        SessionManager.Default_Year = TxtAcmYear.Text
        UCTrl.acpPayNoNew = ToMyInteger(TxtAcpPayNoNew.Text)
        ' The loop works on Object, so the five key properties are found by name at run time, and
        ' both controls must have them.
        For Each objUC As Object In New Object() {UCTrl, UCDtl}
            objUC.AcmYear = ToMyInteger(TxtAcmYear.Text)
            objUC.AcmNo = ToMyInteger(TxtAcmNo.Text)
            objUC.AcmNo1 = ToMyInteger(TxtAcmNo1.Text)
            objUC.acpPayYear = ToMyInteger(TxtAcpPayYear.Text)
            objUC.acpPayNoPrv = ToMyInteger(TxtAcpPayNoPrv.Text)
        Next
        ' ViewState is empty on the first request, so the page starts in View; later requests
        ' restore the action the last button stored.
        SetAction(If(ViewState("Action"), PageAction.View))
    End Sub

    ''' <summary> The action of both controls, kept between requests </summary>
    Private Sub SetAction(ByVal parAction As PageAction)
        ViewState("Action") = parAction
        UCTrl.PageAction = parAction
        UCDtl.PageAction = parAction
    End Sub

    Private Sub BtnView_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnView.Click
        SetAction(PageAction.View)
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAdd.Click
        ' Click handlers run after Page_Load, so this replaces the action restored there, and it
        ' is set before AddData so the controls already see Add.
        SetAction(PageAction.Add)
        UCTrl.AddData()
        UCDtl.AddData()
    End Sub

    Private Sub BtnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnEdit.Click
        SetAction(PageAction.Edit)
        UCTrl.EditData()
        UCDtl.EditData()
    End Sub

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSave.Click
        InTransaction(Sub(objTrans)
                          UCTrl.SaveData(objTrans)
                          ' UCDtl's rows need the travel line's number, which UCTrl holds once its
                          ' SaveData has run, so the copy must sit between the two calls.
                          UCDtl.AcpTrlNo = UCTrl.AcpTrlNo
                          UCDtl.SaveData(objTrans)
                      End Sub)
    End Sub

    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDelete.Click
        InTransaction(Sub(objTrans)
                          UCTrl.DeleteData(objTrans)
                          UCDtl.AcpTrlNo = UCTrl.AcpTrlNo
                          UCDtl.DeleteData(objTrans)
                      End Sub)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancel.Click
        UCTrl.CancelData()
        UCDtl.CancelData()
        ' Only ViewState is set here, so the controls get View from the next request's Page_Load.
        ViewState("Action") = PageAction.View
    End Sub

    ''' <summary> Runs the work in one transaction and then shows what is stored; on an error rolls back and shows the message </summary>
    Private Sub InTransaction(ByVal parWork As Action(Of SqlTransaction))
        ' objTrans starts as Nothing, so CheckConnection is handed no transaction of a caller's.
        Dim objCmd As SqlCommand = Nothing, objCn As SqlConnection = Nothing, objTrans As SqlTransaction = Nothing
        CheckConnection(objCmd, objTrans, objCn)
        Try
            parWork(objTrans)
            objTrans.Commit()
            ' The page returns to View only after a commit; on an error the action stays, so the
            ' same data can be saved again.
            SetAction(PageAction.View)
        Catch ex As Exception
            objTrans.Rollback()
            WebMsgBox.Show(ex.Message)
        Finally
            CloseCn(objCn, objCmd, objTrans)
        End Try
    End Sub

    ''' <summary>
    ''' Only parAcpTrlNo is written; the other keys stay as the detail control sent them.
    ''' </summary>
    Private Sub UCDtl_GetAcpTrlNo(ByRef parAcmYear As Integer, ByRef parAcmNo As Integer, ByRef parAcmNo1 As Integer, ByRef parAcpPayYear As Integer, ByRef parAcpTrlNo As Integer) Handles UCDtl.GetAcpTrlNo
        parAcpTrlNo = UCTrl.AcpTrlNo
    End Sub

End Class
