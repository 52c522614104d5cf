' Edits one detail row of the actPayTrl table, belonging to a payment picked out by the ledger and
' payment keys that the host sets as properties. The host also sets PageAction. It calls AddData
' or EditData to unlock the inputs, SaveData to write, and DeleteData or CancelData to finish. In
' any action other than Add or Edit, PreRender reloads the stored row by those keys, copies it
' into the inputs and disables them, so typed values survive postbacks only while adding or
' editing. Writes gather the inputs through GetUCDataSource by control-name rules. Commit,
' rollback and closing happen only when CheckConnection returns True.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports MyCoreTools.EnumFun
Imports ToolsFun
Imports MySessionTools
Imports MyWebTools
Imports MyAutoUpdateDBData
Imports MyAutoDataCollection
Imports MyAutoUpdateDBData.EnumClass
Imports DB.CDCTrl.DAT
Imports DB.CDCTrl.DAT.DAL
Imports DB.CDCTrl.DAT.DataModule
Imports MyCoreTools
Imports MyWebTools.ObjCtrlTool
Imports MyAutoDataCollection.CollectByAttributes
Imports MyAutoDataCollection.EnumAttDef
Imports MyDBTools
Imports MyDBTools.DBSQLTool
Imports MyDBTools.DBBaseTool
Partial Public Class UCActPayTrl

    Inherits System.Web.UI.UserControl

#Region " Params 宣告區 "
    ' 共用參數物件
    Private objCtrlParamsBox As MyCoreTools.ParamsBox
    Public Property PageParamsBox() As MyCoreTools.ParamsBox
        Get
            Return objCtrlParamsBox
        End Get
        Set(ByVal value As MyCoreTools.ParamsBox)
            objCtrlParamsBox = value
        End Set
    End Property

    ' 頁面控制元件動作方式
    Private enuCtrPageAction As MyCoreTools.EnumFun.PageAction
    Public Property PageAction() As MyCoreTools.EnumFun.PageAction
        Get
            Return enuCtrPageAction
        End Get
        Set(ByVal value As MyCoreTools.EnumFun.PageAction)
            enuCtrPageAction = value
        End Set
    End Property

    ' 當前總帳年度
    Private intCtrlAcmYear As Integer
    Public Property AcmYear() As Integer
        Get
            Return intCtrlAcmYear
        End Get
        Set(ByVal value As Integer)
            intCtrlAcmYear = value
        End Set
    End Property

    ' 當前總帳號
    Private intCtrlAcmNo As Integer
    Public Property AcmNo() As Integer
        Get
            Return intCtrlAcmNo
        End Get
        Set(ByVal value As Integer)
            intCtrlAcmNo = value
        End Set
    End Property

    ' 當前副帳號
    Private intCtrlAcmNo1 As Integer
    Public Property AcmNo1() As Integer
        Get
            Return intCtrlAcmNo1
        End Get
        Set(ByVal value As Integer)
            intCtrlAcmNo1 = value
        End Set
    End Property

    ' 當前付款單年度
    Private intCtrlAcpPayYear As Integer
    Public Property acpPayYear() As Integer
        Get
            Return intCtrlAcpPayYear
        End Get
        Set(ByVal value As Integer)
            intCtrlAcpPayYear = value
        End Set
    End Property

    ' 當前付款單號(上一版)
    Private intCtrlAcpPayNoPrv As Integer
    Public Property acpPayNoPrv() As Integer
        Get
            Return intCtrlAcpPayNoPrv
        End Get
        Set(ByVal value As Integer)
            intCtrlAcpPayNoPrv = value
        End Set
    End Property

    ' 當前付款單號(新)
    Private intCtrlAcpPayNoNew As Integer
    Public Property acpPayNoNew() As Integer
        Get
            Return intCtrlAcpPayNoNew
        End Get
        Set(ByVal value As Integer)
            intCtrlAcpPayNoNew = value
        End Set
    End Property

    ' 當前付款單詳細序
    Private intCtrlAcpTrlNo As Integer
    ''' <summary>
    ''' This property has no backing field in use: it reads from and writes to the ctl_AcpTrlNo
    ''' input, so it reflects whatever the user or TxtClear put there, converted by ToMyInteger.
    ''' </summary>
    Public Property AcpTrlNo() As Integer
        Get
            Return MyExtensionsTools.ExtenNum.ToMyInteger(ObjCtrlTool.GetCtrlVal(Me, "ctl_AcpTrlNo").ToString())
        End Get
        Set(ByVal value As Integer)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlNo", value)
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Plain instance field, so it starts empty on every request.
    ''' </summary>
    Private objDTActPayTrl As DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If objDTActPayTrl Is Nothing Then
            ' Runs whenever the field is empty and queries with every key set to 1; outside Add
            ' and Edit, PreRender replaces this result.
            objDTActPayTrl = GetActPayTrlDT(1, 1, 1, 1, 1)
        End If
        If Not IsPostBack Then
            ' Inputs start read-only on first display; AddData or EditData unlock them.
            BtnSaveStatus()
        End If
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' In Add and Edit nothing is reloaded, so the values the user posted stay in the inputs;
        ' every other action reloads the stored row by the current keys and locks the inputs
        ' again.
        Select Case PageAction()
            Case MyCoreTools.EnumFun.PageAction.Add
            Case MyCoreTools.EnumFun.PageAction.Edit
            Case Else
                objDTActPayTrl = Me.GetActPayTrlDT(Me.AcmYear, Me.AcmNo, Me.AcmNo1, Me.acpPayYear, Me.acpPayNoPrv)
                Me.SetUCDataSource(objDTActPayTrl)
                BtnSaveStatus()
        End Select
    End Sub

#Region "利用「輸入欄名稱」規則來自動匯入值到 DataTable 並匯出"

    ''' <summary> 匯出自訂控制項資料環境 DataSource </summary>
    ''' <returns>取得控制項資料環境 DataSource 值</returns>
    ''' <remarks>系統會自動規則匯入</remarks>
    Public Function GetUCDataSource(Optional ByRef parEmptyDT As DataTable = Nothing)
        ' --- 1.取得輸入欄位資料格式 ---
        If parEmptyDT Is Nothing Then parEmptyDT = GetEmptyDT()
        ' Clear drops any rows passed in and keeps the columns, so the result holds only what
        ' CollectData gathers from the inputs.
        parEmptyDT.Clear()

        ' --- 2.將控制項資料填入 DataTable ---
        SingleData.CollectData(Me, parEmptyDT)

        ' --- 3.將「非輸入欄名稱」但有資料欄位項目的值填入
        For Each objRow As DataRow In parEmptyDT.Rows
            ' acmTrlNo has no input, so every collected row gets 0.
            objRow.Item("acmTrlNo") = 0
        Next

        Return parEmptyDT
    End Function
    ''' <summary> 匯入自訂控制項資料環境 DataSource </summary>
    ''' <remarks></remarks>
    Public Sub SetUCDataSource(ByRef parDT As DataTable)
        Dim objNRow As DataRow

        ' Because parDT is ByRef, a Nothing argument is replaced by an empty actPayTrl table in
        ' the caller too; an empty table then gets one blank row so that Rows(0) exists for
        ' SetDataToCtrl.
        If parDT Is Nothing Then parDT = GetEmptyDT()
        ' --- 1.資料匯入 ---
        If parDT.Rows.Count = 0 Then

            ' 取得一個的空的資料列
            objNRow = parDT.NewRow
            ' 將將資料列加入 DataTable 中
            parDT.Rows.Add(objNRow)
        End If
        ' === 2.將 第一筆資料 自訂元件值 ====
        SingleData.SetDataToCtrl(Me, parDT.Rows(0))
    End Sub

#End Region

#Region "利用「外部副程式」來自動匯入值到 DataTable"

    Private Function GetEmptyDT() As DataTable
        ' 取得該資料表結構
        Return DAL.ActPayTrl.GetEmptyDT()
    End Function

    Private Function GetActPayTrlDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer _
                               , ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer) As DataTable
        ' The clause starts with And, so it only forms valid SQL after an existing condition.
        ' IsNull(acmNo1,0) lets a row whose acmNo1 is NULL match when parAcmNo1 is 0. The year is
        ' not in this clause; it goes to GetSelectDT as its first argument.
        Dim strWhere = " And acmNo=@parAcmNo And IsNull(acmNo1,0)=@parAcmNo1 And acpPayYear=@parAcpPayYear And acpPayNoPrv=@parAcpPayNoPrv"
        Dim objParams As New ParameterCollection
        objParams.Add(DataModule.actPayTrl.TableDBParameter.acmNo(parAcmNo))
        ' acmNo1 is built directly as a SmallInt parameter named to match @parAcmNo1; the other
        ' three come from the table's parameter helpers, whose names must match those in strWhere.
        objParams.Add(GetSqlParameter("@parAcmNo1", parAcmNo1, SqlDbType.SmallInt))
        objParams.Add(DataModule.actPayTrl.TableDBParameter.acpPayYear(parAcpPayYear))
        objParams.Add(DataModule.actPayTrl.TableDBParameter.acpPayNoPrv(parAcpPayNoPrv))
        Return DAL.ActPayTrl.GetSelectDT(parAcmYear, 0, 0, Nothing, strWhere, Nothing, objParams)
    End Function

#End Region

    ''' <summary> 增加自訂控制項資料 </summary>
    ''' <remarks></remarks>
    Public Sub AddData()
        ' True makes TxtClear prefill the key inputs and a new detail number instead of blanking
        ' them.
        Me.TxtClear(True)
        Me.BtnAddStatus()
    End Sub

    ''' <summary> 編輯自訂控制項資料 </summary>
    ''' <remarks></remarks>
    Public Sub EditData()
        Me.BtnAddStatus()
    End Sub

    ''' <summary> 刪除自訂控制項資料 </summary>
    ''' <remarks></remarks>
    Public Sub DeleteData(Optional ByVal parTrans As SqlTransaction = Nothing)

        ' Deletion is keyed by the host's properties, not by the inputs.
        UpdateDeleteData(parTrans)
    End Sub

    ''' <summary> 存檔自訂控制項資料 </summary>
    ''' <remarks></remarks>
    Public Sub SaveData(Optional ByVal parTrans As SqlTransaction = Nothing)
        Dim strChk As String = CheckAllInputData()
        ' Any text other than "OK" is thrown as the exception message, so nothing is written.
        If strChk = "OK" Then
            ' Only Add and Edit write; in any other PageAction SaveData returns without touching
            ' the database. The "Y" results are tested but nothing follows them.
            If Me.enuCtrPageAction = MyCoreTools.EnumFun.PageAction.Add Then
                If UpdateAddData(parTrans) = "Y" Then

                End If
            ElseIf Me.enuCtrPageAction = MyCoreTools.EnumFun.PageAction.Edit Then
                If UpdateEditData(parTrans) = "Y" Then
                End If
            End If
        Else
            Throw New Exception(strChk)
        End If
    End Sub

    ''' <summary> 取消自訂控制項資料 </summary>
    ''' <remarks></remarks>
    Public Sub CancelData()
        BtnSaveStatus()
        ' Switching to view makes the next PreRender reload the stored row over the unsaved
        ' inputs.
        enuCtrPageAction = MyCoreTools.EnumFun.PageAction.view
    End Sub

    ''' <summary> 自動判斷元件是否可用 </summary>
    ''' <returns>取得自動計算後的控制項是否可用</returns>
    ''' <remarks></remarks>
    Private Function GetCtrlEnable() As Boolean
        ' True only in Add or Edit mode.
        If Me.PageAction = MyCoreTools.EnumFun.PageAction.Add OrElse Me.PageAction = MyCoreTools.EnumFun.PageAction.Edit Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 按下新增鈕後，設定相關 HTML 項目為可輸入或可以按下的狀態 ■■■■■
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BtnAddStatus()
        ' Only the direct children in Me.Controls are passed to SetCtrlEnabled.
        For Each objCtrl As System.Web.UI.Control In Me.Controls
            ObjCtrlTool.SetCtrlEnabled(objCtrl, True)
        Next
    End Sub

    ''' <summary>
    ''' 按下存檔、刪除或取消鈕後，設定成不可編輯狀態 ■■■■■
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BtnSaveStatus()
        For Each objCtrl As System.Web.UI.Control In Me.Controls
            ObjCtrlTool.SetCtrlEnabled(objCtrl, False)
        Next
    End Sub

    ''' <summary> 清除顯示控制項 </summary>
    ''' <remarks></remarks>
    Public Sub TxtClear(Optional ByVal parReSetFlag As Boolean = False)
        ' 控制項清空

        If parReSetFlag Then

            ' Key inputs take the session default year and the host's AcmNo and AcmNo1.
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmYear", MySessionTools.SessionManager.Default_Year)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmNo", Me.AcmNo)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmNo1", Me.AcmNo1)
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpPayYear", MySessionTools.SessionManager.Default_Year)
            ' The detail number is whatever GetDbTableYearInc returns for column acpTrlNo of
            ' actPayTrl within the default year; the AcpTrlNo property later reads this input, so
            ' UpdateAddData inserts this number.
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlNo", ToolsFun.MsDbFun.GetDbTableYearInc("actPayTrl", "acmYear", CInt(MySessionTools.SessionManager.Default_Year), "acpTrlNo", 1, False))

        Else

            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmYear", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmNo", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcmNo1", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpPayYear", "")
            ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlNo", "")
        End If

        ' These inputs are reset in both modes; the day and bill counts get "0" rather than an
        ' empty string.
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpPayNo", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpPayNoPrv", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlDepName", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlEmpName", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlEmpCode", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlRankLevelName", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlRankName", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlDateCount", "0")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlBillCnt", "0")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlMemo", "")
        ObjCtrlTool.SetCtrlVal(Me, "ctl_AcpTrlSubMemo", "")

    End Sub

    ''' <summary> 檢查自訂控制項資料不得為空白的地方 </summary>
    ''' <returns>檢查資料是否為空，是空的話回傳說明字串</returns>
    ''' <remarks></remarks>
    Private Function CheckAllInputData(Optional ByVal parTrans As SqlTransaction = Nothing)
        ' Nothing is appended to strCheck, so the function returns "OK" for any input.
        Dim strCheck = "" ' 存放要檢查的資訊

        Return If(strCheck <> "", strCheck, "OK")
    End Function

#Region "集合架構實現"
    ''' <summary> FDP 資料新增 </summary>
    Private Function UpdateAddData(Optional ByVal parTrans As SqlTransaction = Nothing) As String
        Dim cnApp As SqlConnection = Nothing, cmdApp As SqlCommand = Nothing
        ' When CheckConnection returns False, this method neither commits, rolls back nor closes
        ' anything.
        Dim blnHasTrans = CheckConnection(cmdApp, parTrans, cnApp)
        Try
            Dim objDT As DataTable = Nothing
            ' Passing Nothing makes GetUCDataSource build a fresh empty table.
            objDT = GetUCDataSource(objDT)
            For Each objRow As DataRow In objDT.Rows
                ' The key columns are overwritten from the host's properties: acpPayNo takes the
                ' new payment number, acpPayNoPrv keeps the previous one, and acpTrlNo comes from
                ' the ctl_AcpTrlNo input. Example: acpPayNoPrv 5 and acpPayNoNew 6 insert a row
                ' with acpPayNoPrv=5 and acpPayNo=6.
                objRow.Item("acpPayYear") = Me.acpPayYear
                objRow.Item("acpPayNoPrv") = Me.acpPayNoPrv
                objRow.Item("acpPayNo") = Me.acpPayNoNew
                objRow.Item("acpTrlNo") = Me.AcpTrlNo
            Next
            DAL.ActPayTrl.AutoUpdateDataToDBSrv(objDT, EnumClass.SqlDMLType.insert, cmdApp, cnApp, parTrans)
            If blnHasTrans Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If blnHasTrans Then parTrans.Rollback()
            ' Rethrown after the rollback, so SaveData's caller sees the failure.
            Throw ex
        Finally
            If blnHasTrans Then Call CloseCn(cnApp, cmdApp, parTrans)
        End Try
    End Function

    Private Function UpdateDeleteData(Optional ByVal parTrans As SqlTransaction = Nothing) As String
        Dim cnApp As SqlConnection, cmdApp As SqlCommand
        Dim blnHasTrans = CheckConnection(cmdApp, parTrans, cnApp)
        Try
            ' The deletion time is passed as text in year/month/day 24-hour form, together with
            ' the login user name.
            Dim strDate = Format(Now(), "yyyy/MM/dd HH:mm:ss")
            ' Only parTrans is passed on; cmdApp and cnApp serve only the CheckConnection, commit
            ' and close steps.
            DAL.ActPayTrl.DeleteData(Me.AcmYear, Me.AcmNo, Me.AcmNo1, Me.acpPayYear, Me.acpPayNoPrv, strDate, MySessionTools.SessionManager.Login_UserName, , , parTrans)
            If blnHasTrans Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If blnHasTrans Then parTrans.Rollback()
            Throw ex
        Finally
            If blnHasTrans Then Call CloseCn(cnApp, cmdApp, parTrans)
        End Try
    End Function

    Private Function UpdateEditData(Optional ByVal parTrans As SqlTransaction = Nothing) As String
        Dim cnApp As SqlConnection, cmdApp As SqlCommand
        Dim blnHasTrans = CheckConnection(cmdApp, parTrans, cnApp)
        Try
            Dim objDT As DataTable = Nothing
            objDT = GetUCDataSource(objDT)
            ' Unlike UpdateAddData, no key columns are overwritten, so the update uses the key
            ' values held in the inputs; acmTrlNo is still 0 from GetUCDataSource.
            DAL.ActPayTrl.AutoUpdateDataToDBSrv(objDT, EnumClass.SqlDMLType.update, cmdApp, cnApp, parTrans)
            If blnHasTrans Then parTrans.Commit()
            Return "Y"
        Catch ex As Exception
            If blnHasTrans Then parTrans.Rollback()
            Throw ex
        Finally
            If blnHasTrans Then Call CloseCn(cnApp, cmdApp, parTrans)
        End Try
    End Function

#End Region


End Class
