' Edits the travel-expense detail rows of one payment in a GridView, together with one exchange
' rate kept in the ctl_aceMoney control. The payment is identified by AcmYear, AcmNo, AcmNo1,
' acpPayYear and acpPayNoPrv. The host sets those key properties and PageAction, then calls
' AddData, EditData, SaveData, DeleteData or CancelData. While the action is Add or Edit, each
' postback's Page_Load copies the grid back into objGridDT and recomputes each row's total, and
' PreRender binds that same table again. For any other action, PreRender reloads the rows and the
' rate from the database. Saving inserts the rows and the rate, or in Edit deletes and reinserts
' them, and each write step commits, rolls back and closes only when CheckConnection returns True.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MyCoreTools
Imports MyCoreTools.EnumFun
Imports MyDBTools.DBBaseTool
Imports MyDBTools.DBSQLTool
Imports MyWebTools
Imports MyWebTools.ObjCtrlTool
Imports ToolsFun
Imports MyExtensionsTools.ExtenNum
Imports DB.CDCTrl.DAT
Imports DB.CDCTrl.DAT.DataModule
Imports MySessionTools.SessionManager
Imports DB.ExchangeRate.DAT
Imports MyAutoDataCollection.CollectByAttributes
Imports MyAutoUpdateDBData.EnumClass

Partial Public Class UCActPayTrlDtl
    Inherits UserControl

    '內容頁活動動作用變數
    Private objCtrlParamsBox As ParamsBox
    ''' <summary>
    ''' Backing field for PageAction. It decides whether Page_Load collects grid input and whether
    ''' PreRender reloads from the database, and SaveData and CancelData change it during a request.
    ''' </summary>
    Private enuCtrPageAction As PageAction
    ''' <summary>
    ''' Working table shared by every method here. Instance fields start over with each request, so
    ''' it is filled again each time: through DataSource, by Page_Load, or by the reloads in
    ''' PreRender, AddData and EditData.
    ''' </summary>
    Private objGridDT As DataTable
    ''' <summary>
    ''' Key fields behind the public properties. The first five pick the detail rows to load and
    ''' delete and the rate to show. intCtrlAcpTrlNo is written into rows on insert and keys the
    ''' exchange-rate record that is inserted and deleted.
    ''' </summary>
    Private intCtrlAcmYear As Integer
    Private intCtrlAcmNo As Integer
    Private intCtrlAcmNo1 As Integer
    Private intCtrlAcpPayYear As Integer
    Private intCtrlAcpPayNoPrv As Integer
    Private intCtrlAcpTrlNo As Integer

    '定義事件
    Public Event GetAcpTrlNo(ByRef parAcmYear As Integer, ByRef parAcmNo As Integer, ByRef parAcmNo1 As Integer, ByRef parAcpPayYear As Integer, ByRef parAcpTrlNo As Integer)

#Region "頁面參數屬性設定、讀取定義(頁面動作開始)"

    '頁面動作開始-頁面參數屬性設定、讀取定義
    Public Property PageParamsBox() As ParamsBox
        Set(ByVal value As ParamsBox)
            objCtrlParamsBox = value
        End Set
        Get
            Return objCtrlParamsBox
        End Get
    End Property

    '內容頁活動動作設定、讀取
    Public Property PageAction() As PageAction
        Set(ByVal value As PageAction)
            enuCtrPageAction = value
        End Set
        Get
            Return enuCtrPageAction
        End Get
    End Property

    Public Property AcmYear() As Integer
        Set(ByVal value As Integer)
            intCtrlAcmYear = value
        End Set
        Get
            Return intCtrlAcmYear
        End Get
    End Property

    Public Property AcmNo() As Integer
        Set(ByVal value As Integer)
            intCtrlAcmNo = value
        End Set
        Get
            Return intCtrlAcmNo
        End Get
    End Property

    Public Property AcmNo1() As Integer
        Set(ByVal value As Integer)
            intCtrlAcmNo1 = value
        End Set
        Get
            Return intCtrlAcmNo1
        End Get
    End Property

    Public Property acpPayYear() As Integer
        Set(ByVal value As Integer)
            intCtrlAcpPayYear = value
        End Set
        Get
            Return intCtrlAcpPayYear
        End Get
    End Property

    Public Property acpPayNoPrv() As Integer
        Set(ByVal value As Integer)
            intCtrlAcpPayNoPrv = value
        End Set
        Get
            Return intCtrlAcpPayNoPrv
        End Get
    End Property

    Public Property AcpTrlNo() As Integer
        Set(ByVal value As Integer)
            intCtrlAcpTrlNo = value
        End Set
        Get
            Return intCtrlAcpTrlNo
        End Get
    End Property

    '設定存取 GridView DataTable (使用屬性存取)
    Public Property DataSource() As DataTable
        Set(ByVal value As DataTable)
            ' Lets the host hand in a table before Load. When one is set, Page_Load skips its own
            ' initial load, but PreRender still replaces it for any action other than Add or Edit.
            objGridDT = value
        End Set
        Get
            Return objGridDT
        End Get
    End Property

#End Region


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '要編輯新增的資料庫 DataTable 資料 (使用屬性存取)
        If objGridDT Is Nothing Then
            ' Loads with every key value set to 1 only to give objGridDT its column layout;
            ' SaveGridData clears the rows before refilling them from the grid.
            objGridDT = GetActPayTrlDtlDT(1, 1, 1, 1, 1)
        End If

        '選擇動作
        Select Case PageAction
            ' In Add or Edit, every load first pulls the posted grid values into objGridDT. That
            ' way BtnAddRow_Click and SaveData work on what the user typed, and PreRender can bind
            ' it without reading the database.
            Case PageAction.Add, PageAction.Edit
                '新增,修改時的資料處理
                SaveGridData()
        End Select

        ' Row-adding controls and the rate field start locked on the first request; AddData and
        ' EditData unlock them through BtnAddStatus.
        If IsPostBack = False Then


            '按鈕狀態設定
            BtnSaveStatus()
        End If

    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        '選擇動作
        Select Case PageAction
            ' Add and Edit keep the table built during this request, including rows added by
            ' AddGridRow, so unsaved input survives the bind.
            Case PageAction.Add
                '新增的情況
                '處理不需要從資料庫取回的資料欄位
            Case PageAction.Edit
                '編輯的情況
                '處理不需要從資料庫取回的資料欄位
            Case Else

                '取得資料庫所要編輯的資料
                objGridDT = GetActPayTrlDtlDT(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, intCtrlAcpPayYear, intCtrlAcpPayNoPrv)

                '顯示匯率資料
                ShowExchangeRateData()
        End Select

        ' Binding runs after the action switch. After SaveData sets Detail or CancelData sets
        ' Cancel earlier in the request, what gets shown is the fresh database reload.
        BindGridData()
    End Sub

    ''' <summary>
    ''' 取得資料庫原始資料
    ''' </summary>
    ''' <param name="parAcmYear"></param>
    ''' <param name="parAcmNo"></param>
    ''' <returns></returns>
    Private Function GetActPayTrlDtlDT(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer) As DataTable
        Dim objSqlCmd As SqlCommand = Nothing
        Dim objSqlCn As SqlConnection = Nothing
        Dim objSqlTrans As SqlTransaction = Nothing
        ' The filter text is passed to GetSelectDT as sqlFilter and begins with And, so it narrows
        ' a condition built there. It matches the four keys other than the year, and the year
        ' given to GetSelectDT is Default_Year.
        Dim strFilter As String = " And acmNo=@parAcmNo And acmNo1=@parAcmNo1 And acpPayYear=@parAcpPayYear And acpPayNoPrv=@parAcpPayNoPrv"
        Dim objCtrlParams As New MyDBTools.DBBaseTool.ParameterCollection
        Dim intSystemYear As Integer = CInt(Default_Year)
        Dim intAcmDocNo As Integer = 0
        Dim intAcmNoStar As Integer = 0
        Dim intAcmNoEnd As Integer = 0

        '設定參數化查詢條件敘述
        objCtrlParams.Add(actPayTrl.TableDBParameter.acmNo(parAcmNo))
        ' Each @ name in strFilter needs a parameter in this collection. @parAcmNo1 is built
        ' directly as a SmallInt, while the other three come from actPayTrl.TableDBParameter.
        objCtrlParams.Add(GetSqlParameter("@parAcmNo1", parAcmNo1, SmallInt))
        objCtrlParams.Add(actPayTrl.TableDBParameter.acpPayYear(parAcpPayYear))
        objCtrlParams.Add(actPayTrl.TableDBParameter.acpPayNoPrv(parAcpPayNoPrv))

        '取得資料庫所要編輯的資料
        Return DAL.ActPayDtlTrl.GetSelectDT(intSystemYear, intAcmDocNo, intAcmNoStar, intAcmNoEnd, sqlFilter:=strFilter, parameters:=objCtrlParams, cmd:=objSqlCmd, cn:=objSqlCn, trans:=objSqlTrans)
    End Function

    ''' <summary>
    ''' 分割字串
    ''' </summary>
    ''' <param name="parVal1"></param>
    ''' <param name="parVal2"></param>
    ''' <param name="parTextForSplit"></param>
    ''' <param name="parSplitSymbol"></param>
    Private Sub SplitString(ByRef parVal1 As Object, ByRef parVal2 As Object, ByVal parTextForSplit As String, ByVal parSplitSymbol As String)
        ' Splits on the first character of parSplitSymbol and keeps only the first two pieces. For
        ' example, "3-5-9" with "-" gives "3" and "5", and "7" gives "0" and "7". An empty or null
        ' text sets both outputs to Nothing.
        If Not String.IsNullOrEmpty(parTextForSplit) Then
            Dim strSplit() As String = parTextForSplit.Split(CChar(parSplitSymbol))
            If Not UBound(strSplit) < 1 Then
                parVal1 = strSplit(0)
                parVal2 = strSplit(1)
            Else
                parVal1 = "0"
                parVal2 = strSplit(0)
            End If
        Else
            parVal1 = Nothing
            parVal2 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' 顯示匯率資料
    ''' </summary>
    Private Sub ShowExchangeRateData()
        ' Only the first row's aceMoney is shown, formatted by ToMyNumberFormat. When no rate is
        ' stored the field is blanked, and SaveGridData later replaces a rate that reads as 0 with
        ' 1.
        Dim ActPayTrlExchangeRateDT As DataTable = actPayTrlExchangeRateFun.GetSelectDT(AcmYear, AcmNo, AcmNo1, acpPayYear, acpPayNoPrv)

        If ActPayTrlExchangeRateDT.Rows.Count > 0 Then
            SetCtrlVal(Me, "ctl_aceMoney", ToMyNumberFormat(ActPayTrlExchangeRateDT.Rows(0)("aceMoney").ToString))
        Else
            SetCtrlVal(Me, "ctl_aceMoney", "")
        End If
    End Sub

#Region "資料新增、修改、刪除、取消用 Public Sub"

    ''' <summary>
    ''' 新增資料
    ''' </summary>
    Public Sub AddData()
        ' Starts from the stored rows of the current key, so new rows are numbered after the
        ' highest existing acdNo. One row is then added, copied from the last row when there is
        ' one and built from the keys otherwise.
        objGridDT = GetActPayTrlDtlDT(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, intCtrlAcpPayYear, intCtrlAcpPayNoPrv)

        '文字欄清除
        TxtClear()

        '按鈕狀態設定
        BtnAddStatus()

        '自動新增功能
        AddGridRow(1, True)
    End Sub

    ''' <summary>
    ''' 編輯資料
    ''' </summary>
    Public Sub EditData()
        '按鈕狀態設定
        BtnAddStatus()

        '資料重取
        objGridDT = GetActPayTrlDtlDT(intCtrlAcmYear, intCtrlAcmNo, intCtrlAcmNo1, intCtrlAcpPayYear, intCtrlAcpPayNoPrv)
    End Sub

    ''' <summary>
    ''' 刪除資料
    ''' </summary>
    ''' <param name="parTrans"></param>
    Public Sub DeleteData(Optional ByVal parTrans As SqlTransaction = Nothing)
        '更新--刪除資料-依曆次資料清空重新新增
        UpdateDeleteData(parTrans)
        '更新--刪除資料 匯率檔
        UpdateDeleteExchangeRate(parTrans)

    End Sub

    ''' <summary>
    ''' 儲存資料
    ''' </summary>
    ''' <param name="parTrans"></param>
    Public Sub SaveData(Optional ByVal parTrans As SqlTransaction = Nothing)

        '收集輸入資料
        SaveGridData()

        '輸入資料檢查與彙整
        Dim objResult As Object = CheckAllInputData(parTrans)
        ' CheckAllInputData returns "OK" or the collected message text. Any other text is raised
        ' as an exception, so the caller sees the reason and nothing is written.
        If CStr(objResult) = "OK" Then

            '新增時的資料檢查與彙整
            If PageAction = PageAction.Add Then
                ' Rows are inserted before the rate, and both get the same parTrans. Switching to
                ' Detail afterwards makes PreRender reload and show what was just saved.
                UpdateAddData(parTrans)
                UpdateAddExchangeRate(parTrans)

                '按鈕狀態設定
                BtnSaveStatus()

                '設定為 查詢動作
                PageAction = PageAction.Detail

            ElseIf PageAction = PageAction.Edit Then
                '編輯時的資料檢查與彙整
                UpdateEditData(parTrans)
                ' Edit replaces rather than updates: UpdateEditData and UpdateEditExchangeRate
                ' each delete the stored records for the key and then insert the current ones.
                UpdateEditExchangeRate(parTrans)

                '按鈕狀態設定
                BtnSaveStatus()

                '設定為 查詢動作
                PageAction = PageAction.Detail
            End If

        Else

            Throw New Exception(CStr(objResult))
        End If
    End Sub

    ''' <summary>
    ''' 取消資料
    ''' </summary>
    Public Sub CancelData()

        '按鈕狀態設定
        BtnSaveStatus()

        ' Writes the field directly. With Cancel, the PreRender switch falls to its reload branch,
        ' which discards unsaved grid input.
        enuCtrPageAction = PageAction.Cancel
    End Sub

    ''' <summary>
    ''' 新增狀態用按鈕啟動
    ''' </summary>
    Public Sub BtnAddStatus()
        '行數新增按鈕
        BtnAddRow.Enabled = True
        ' The row-adding controls and the rate field are unlocked together. Grid cells do not
        ' follow these calls; they follow PageAction through GetCtrlEnabled.
        TBRowQty.Enabled = True
        CBCopyLastData.Enabled = True

        SetCtrlEnabled(Me, "ctl_aceMoney", True)
    End Sub

    ''' <summary>
    ''' 儲存狀態用按鈕鎖定
    ''' </summary>
    Public Sub BtnSaveStatus()
        '行數新增按鈕
        BtnAddRow.Enabled = False
        ' Mirrors BtnAddStatus, so the same controls are locked after saving, after cancelling and
        ' on the first request.
        TBRowQty.Enabled = False
        CBCopyLastData.Enabled = False

        SetCtrlEnabled(Me, "ctl_aceMoney", False)
    End Sub

    ''' <summary>
    ''' 文字欄清除
    ''' </summary>
    Public Sub TxtClear()
        ' Only the rate field is cleared; the grid rows are left to AddData.
        SetCtrlVal(Me, "ctl_aceMoney", "")
    End Sub

#End Region

#Region "資料讀取與狀態控制用 Public Function"

    ''' <summary>
    ''' 取得欄位內容鎖定條件
    ''' </summary>
    ''' <returns></returns>
    Private Function GetCtrlEnabled() As Boolean

        '只有在編輯與新增作業中才開放輸入
        If PageAction = PageAction.Edit OrElse PageAction = PageAction.Add Then
            ' Read for each TextBox and CheckBox in RowDataBound, so Detail, Cancel and any other
            ' action bind the grid cells locked.
            Return True
        Else
            Return False
        End If

    End Function


#End Region

#Region "工具按鈕與檔案上傳、刪除、下載..等程式(資料收集)--begin"

    ''' <summary>
    ''' 資料收集(設定資料來源並資料連結)
    ''' </summary>
    Public Sub BindGridData()

        '設定資料來源
        GV_actPayDtlTrl.DataSource = objGridDT

        '資料連結
        DataBind()
        '單筆資料顯示設定
        '依資料屬性綁定grid--顯單筆資料
        MultipleData.SetDataToGridCtrl(GV_actPayDtlTrl, objGridDT, "ctl_")
        '顯示標題列
        GridViewTool.EmptyGridShowHeader(GV_actPayDtlTrl)

        '更新實支數額計算
        Dim dblSumMoney As Double = 0

        ' The displayed total sums acdMoney as SaveGridData computed it or as it was loaded. Val
        ' on the value joined with "" turns a DBNull into 0.
        For Each objRow As Object In objGridDT.Rows
            dblSumMoney += Val(objRow("acdMoney") & "")
        Next

        ' Formats with thousands separators and no decimals, so 12345.6 shows as 12,346.
        SetCtrlVal(Me, "ctl_TrlTotalMoney", Global.Microsoft.VisualBasic.Strings.Format(dblSumMoney, "#,0"))

    End Sub

    ''' <summary>
    ''' 資料收集(僅單向連結檢查用的資料)
    ''' </summary>
    Public Sub SaveGridData()

        '假如資料已被清空，則重新引入資料庫資料
        If objGridDT Is Nothing Then
            '要編輯新增的資料庫 DataTable 資料
            objGridDT = GetActPayTrlDtlDT(1, 1, 1, 1, 1)
        End If

        '將 GridView 資料匯入 DataTable, 由於已使用 DataTable 傳值不會造成資料遺失
        '所以自動新增的資料列不會在重新連結時消失
        objGridDT.Clear()

        ' The table was just cleared, so the grid's posted values become the whole content of
        ' objGridDT.
        MultipleData.CollectData(GV_actPayDtlTrl, objGridDT, "ctl_Del")

        Dim tmpmatExRate As Double = 0
        ' A rate that reads as 0 becomes 1 and is written back to the field. The foreign allowance
        ' then counts at face value, and the rate UpdateAddExchangeRate saves afterwards is 1
        ' rather than 0.
        tmpmatExRate = ToMyDouble((GetCtrlVal(Me, "ctl_aceMoney")).ToString)
        If tmpmatExRate = 0 Then
            tmpmatExRate = 1
            SetCtrlVal(Me, "ctl_aceMoney", "1")
        End If
        ' Column totals across all rows, held as Double despite the int prefix. They serve only to
        ' work out the rounding adjustment below.
        Dim intAcdTrlTAir As Double = 0
        Dim intAcdTrlThsrc As Double = 0
        Dim intAcdTrlTCar As Double = 0
        Dim intAcdTrlMetro As Double = 0
        Dim intAcdTrlTRail As Double = 0
        Dim intAcdTrlTBoats As Double = 0
        Dim intAcdTrlStay As Double = 0
        Dim intAcdTrlFMisce As Double = 0
        Dim intAcdTrlAllowanceCrnMoney As Double = 0
        Dim intAcdTrlFAgency As Double = 0
        Dim intAcdTrlFInsurance As Double = 0
        Dim intAcdTrlFAssign As Double = 0
        Dim intAcdTrlFEntertain As Double = 0
        Dim intAcdTrlFOther As Double = 0
        Dim intacdMoney As Double = 0

        '更新交通費計算
        For Each ObjRow As DataRow In objGridDT.Rows
            intAcdTrlTAir += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlTAir).ToString)
            intAcdTrlThsrc += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlThsrc).ToString)
            intAcdTrlTCar += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlTCar).ToString)
            intAcdTrlMetro += ToMyDouble(ObjRow("acdTrlMetro").ToString)
            intAcdTrlTRail += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlTRail).ToString)
            intAcdTrlTBoats += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlTBoats).ToString)
            intAcdTrlStay += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlStay).ToString)
            intAcdTrlFMisce += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFMisce).ToString)
            intAcdTrlAllowanceCrnMoney += ToMyDouble(ObjRow("acdTrlAllowanceCrnMoney").ToString)
            intAcdTrlFAgency += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFAgency).ToString)
            intAcdTrlFInsurance += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFInsurance).ToString)
            intAcdTrlFAssign += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFAssign).ToString)
            intAcdTrlFEntertain += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFEntertain).ToString)
            intAcdTrlFOther += ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFOther).ToString)
            ' Each row's acdMoney is the sum of its fourteen cost columns, with the foreign
            ' allowance converted by the rate and rounded on its own. For example, fares of 100
            ' and an allowance of 30 at rate 1.5 give 100 + Round(45) = 145.
            ObjRow("acdMoney") = ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlTAir).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlThsrc).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlTCar).ToString) + ToMyDouble(ObjRow("acdTrlMetro").ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlTRail).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlTBoats).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlStay).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFMisce).ToString) + Round(ToMyDouble(ObjRow("acdTrlAllowanceCrnMoney").ToString) * tmpmatExRate) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFAgency).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFInsurance).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFAssign).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFEntertain).ToString) + ToMyDouble(ObjRow(actPayDtlTrl.TableColName.acdTrlFOther).ToString)
            ' Sums the per-row results, in which each allowance was rounded separately.
            intacdMoney += ObjRow("acdMoney")
        Next
        '合
        Dim intSubTotal As Double = 0
        ' Here the allowance is converted and rounded once over the whole column. All other parts
        ' equal the per-row sums, so any difference from intacdMoney comes only from rounding.
        intSubTotal += intAcdTrlTAir + intAcdTrlThsrc + intAcdTrlTCar + intAcdTrlMetro + intAcdTrlTRail + intAcdTrlTBoats + intAcdTrlStay + intAcdTrlFMisce + Round(intAcdTrlAllowanceCrnMoney * tmpmatExRate) + intAcdTrlFAgency + intAcdTrlFInsurance + intAcdTrlFAssign + intAcdTrlFEntertain + intAcdTrlFOther
        '加權最後一筆調整重購金額
        Dim intAdjustment As Double = intSubTotal - intacdMoney
        ' The rounding difference goes to the last row, so the rows add up to the once-rounded
        ' total. Two rows with an allowance of 1 at rate 1.5 give Round(1.5) = 2 each, 4 in all,
        ' while Round(3) = 3, so the last row loses 1. Math.Round sends halves to the even number.
        If objGridDT.Rows.Count > 0 Then
            objGridDT.Rows(objGridDT.Rows.Count - 1)("acdMoney") += intAdjustment
        End If

        ' Marks all collected rows as unchanged. ImportRow copies in AddGridRow keep that state,
        ' and UpdateAddData accepts changes again before its insert.
        objGridDT.AcceptChanges()

    End Sub

#Region "資料新增自動化功能--begin"

    ''' <summary>
    ''' 資料新增數量輸入欄基礎檢查
    ''' </summary>
    Protected Sub BtnAddRow_Click(sender As Object, e As System.EventArgs) Handles BtnAddRow.Click

        ' Clamps the requested count to the range 1 to 10: 0 or less gives 1 and 25 gives 10. The
        ' clamped value is written back to the box so the user sees it.
        Dim intQty As Integer = ToMyInteger(TBRowQty.Text)

        '資料新增數量輸入欄基礎檢查
        If intQty < 1 Then
            intQty = 1
        ElseIf intQty > 10 Then
            intQty = 10
        End If

        TBRowQty.Text = CStr(intQty)

        '自動新增功能
        AddGridRow(intQty, CBCopyLastData.Checked)

    End Sub

    ''' <summary>
    ''' 自動新增功能
    ''' </summary>
    ''' <param name="parQty">欲新增的數量</param>
    ''' <param name="parCopyLastData">新增資料來源(false(預設)--使用預設值/true--從(畫面上)最後一行資料複製)</param>
    Private Sub AddGridRow(Optional ByVal parQty As Integer = 1, Optional ByVal parCopyLastData As Boolean = False)

        '請求引發檢查曆次與備註代碼
        Dim objAcpTrlNo As Integer
        ' The host's handler may fill the last argument with the acpTrlNo for new rows; if the
        ' event is not handled it stays 0. VB writes properties passed ByRef back after the call,
        ' so a handler can also change the key properties.
        RaiseEvent GetAcpTrlNo(AcmYear, AcmNo, AcmNo1, acpPayYear, objAcpTrlNo)

        Dim intMaxNo As Integer = 0

        ' acdNo continues from the current highest on every pass. With acdNo 1, 2 and 5 present,
        ' three new rows get 6, 7 and 8; an empty table starts at 1.
        For i = 1 To parQty

            If objGridDT.DefaultView.Count > 0 Then
                ' A descending sort puts the highest acdNo first so it can be read, and the view
                ' is then set back to ascending order for display.
                objGridDT.DefaultView.Sort = " acdNo Desc "
                intMaxNo = ToMyInteger(objGridDT.DefaultView(0)("acdNo").ToString)
                objGridDT.DefaultView.Sort = " acdNo "
            End If

            '複製前一行內容 
            If parCopyLastData AndAlso objGridDT.DefaultView.Count > 0 Then

                ' Copies the last row in the table, which after the first pass is the row just
                ' added, with all its amounts and keys. Only acdNo is renumbered.
                objGridDT.ImportRow(objGridDT.Rows(objGridDT.Rows.Count - 1))

                '自動累加序號
                objGridDT.Rows(objGridDT.Rows.Count - 1)("acdNo") = intMaxNo + 1

            Else

                '自訂行數
                Dim objNewRow As DataRow

                '取得 DataTable 欄位架構
                objNewRow = objGridDT.NewRow()

                ' New rows take the key from the properties and acpTrlNo from the event, while the
                ' cost columns are left unset.
                objNewRow("acmYear") = AcmYear
                objNewRow("acmNo") = AcmNo
                objNewRow("acmNo1") = AcmNo1
                objNewRow("acpPayYear") = acpPayYear
                objNewRow("acpPayNoPrv") = acpPayNoPrv
                objNewRow("acpTrlNo") = objAcpTrlNo
                objNewRow("acmTrlNo") = 0
                '自動累加序號
                objNewRow("acdNo") = intMaxNo + 1

                objGridDT.Rows.Add(objNewRow)
            End If

        Next

    End Sub

#End Region

    ''' <summary>
    ''' 自動新增欄位屬性後，自動帶出來的控制元件無法得到頁面的屬性內容
    ''' 所以從 GridView 的 RowDataBound 事件進行再設定控制項的屬性內容
    ''' </summary>
    Private Sub GV_actPayDtlTrl_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GV_actPayDtlTrl.RowDataBound

        ' Only data rows are adjusted, and only the controls directly inside each cell are
        ' checked, so controls nested deeper keep their markup setting.
        If e.Row.RowType = DataControlRowType.DataRow Then

            '逐欄--grid columns begin
            For Each objC As Control In e.Row.Controls
                '判斷為欄位內控制正--GridView所定義之控制元件
                '逐項--控制項begin
                For Each objSubC As Control In objC.Controls

                    '設定TextBox屬性
                    If TypeOf objSubC Is TextBox Then
                        Dim objCtrl As TextBox = objSubC
                        objCtrl.Enabled = GetCtrlEnabled()
                    End If

                    '設定CheckBox屬性
                    If TypeOf objSubC Is CheckBox Then
                        Dim objCtrl As CheckBox = objSubC
                        objCtrl.Enabled = GetCtrlEnabled()
                    End If

                Next '逐項--控制項end
            Next '逐欄--grid columns end

        End If
    End Sub

#End Region

#Region "輸入資料檢查與彙整"

    ''' <summary>
    ''' 輸入資料檢查與彙整
    ''' </summary>
    Private Function CheckAllInputData(Optional ByVal parTrans As SqlTransaction = Nothing) As Object

        Dim strCkMsg As String = ""
        Dim intFailCount As Integer = 0

        '檢查Grid資料數
        If objGridDT.Rows.Count <= 0 Then
            intFailCount += 1
            strCkMsg += "資料收集器並沒有收集到資料。"
        End If

        ' An empty message means the check passed, and it becomes the "OK" that SaveData tests
        ' for. The only check is that the grid yielded at least one row.
        If strCkMsg = "" Then strCkMsg = "OK"

        Return strCkMsg

    End Function

#End Region

#Region "資料行為處理--(更新資料、更新金額)--begin"

    ''' <summary>
    ''' 更新新增資料
    ''' </summary>
    ''' <param name="parTrans"></param>
    Private Sub UpdateAddData(Optional ByVal parTrans As SqlTransaction = Nothing)
        Dim objSqlCn As SqlConnection = Nothing
        Dim objSqlCmd As SqlCommand = Nothing
        ' CheckConnection sets blnRollBack. When it is True, this method commits, rolls back and
        ' closes; otherwise the caller's transaction is left open and errors are raised again.
        Dim blnRollBack As Boolean = CheckConnection(objSqlCmd, parTrans, objSqlCn)
        Try

            '補上主鍵欄位數值
            For Each ObjRow As DataRow In objGridDT.Rows
                ' Every row gets the current key and AcpTrlNo, overwriting the values AddGridRow
                ' or a copied row held, so all rows are saved under one key.
                ObjRow("acmYear") = AcmYear
                ObjRow("acmNo") = AcmNo
                ObjRow("acmNo1") = AcmNo1
                ObjRow("acpPayYear") = acpPayYear
                ObjRow("acpPayNoPrv") = acpPayNoPrv
                ObjRow("acpTrlNo") = AcpTrlNo
            Next
            '更新資料用 Table Data Adapter 匯入資料
            objGridDT.AcceptChanges()
            '更新資料用 Table Data Adapter 自動更新資料庫內容
            DAL.ActPayDtlTrl.AutoUpdateDataToDBSrv(objGridDT, SqlDMLType.Insert, objSqlCmd, objSqlCn, trans:=parTrans)

            If blnRollBack Then
                parTrans.Commit()
            End If

        Catch ex As Exception
            If blnRollBack Then
                parTrans.Rollback()
                ' When this method owns the transaction, the error is shown and raised again, so
                ' SaveData stops before the rate and the switch to Detail.
                WebMsgBox.Show(ex.Message)
                Throw
            Else
                Throw ex
            End If
        Finally
            If blnRollBack Then
                CloseCn(objSqlCn, objSqlCmd, parTrans)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' 更新刪除資料
    ''' </summary>
    ''' <param name="parTrans"></param>
    Private Sub UpdateDeleteData(Optional ByVal parTrans As SqlTransaction = Nothing)
        Dim objSqlCn As SqlConnection
        Dim objSqlCmd As SqlCommand
        Dim blnRollBack As Boolean = CheckConnection(objSqlCmd, parTrans, objSqlCn)
        Try
            '刪除資料狀態
            Dim parCmd As SqlCommand = Nothing
            ' DeleteMixPayData removes the stored detail rows for the five-part key, which lets an
            ' edit reinsert the whole grid afterwards.
            Dim parCn As SqlConnection = Nothing

            '刪掉原來資料，新增資料進資料庫
            DAL.ActPayDtlTrl.DeleteMixPayData(AcmYear, AcmNo, AcmNo1, acpPayYear, acpPayNoPrv,
                                              cmd:=parCmd, cn:=parCn, trans:=parTrans)

            '認可異動
            If blnRollBack Then
                parTrans.Commit()
            End If

        Catch ex As Exception

            ' When this method handles the transaction, a failure is shown but not raised again,
            ' so DeleteData goes on to the rate deletion.
            If blnRollBack Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If

        Finally
            '啟始傳入的連結狀態
            If blnRollBack Then
                CloseCn(objSqlCn, objSqlCmd, parTrans)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' 更新編輯資料
    ''' </summary>
    ''' <param name="parTrans"></param>
    Private Sub UpdateEditData(Optional ByVal parTrans As SqlTransaction = Nothing)
        Dim objSqlCn As SqlConnection
        Dim objSqlCmd As SqlCommand
        Dim blnRollBack As Boolean = CheckConnection(objSqlCmd, parTrans, objSqlCn)

        Try
            ' Both steps get this method's parTrans. Deleting first means rows removed from the
            ' grid stay gone, and the grid's rows are inserted fresh.
            UpdateDeleteData(parTrans)
            UpdateAddData(parTrans)
            '認可異動
            If blnRollBack Then
                parTrans.Commit()
            End If

        Catch ex As Exception
            If blnRollBack Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
                Throw
            Else
                Throw ex
            End If

        Finally
            '啟始傳入的連結狀態
            If blnRollBack Then
                CloseCn(objSqlCn, objSqlCmd, parTrans)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Inserts one exchange-rate record holding the rate from ctl_aceMoney, using the same
    ''' transaction handling as UpdateAddData.
    ''' </summary>
    Private Sub UpdateAddExchangeRate(Optional ByVal parTrans As SqlTransaction = Nothing)
        Dim objSqlCn As SqlConnection = Nothing
        Dim objSqlCmd As SqlCommand = Nothing
        '檢查連結狀態
        Dim blnRollBack As Boolean = CheckConnection(objSqlCmd, parTrans, objSqlCn)
        Try
            ' SaveGridData has already replaced a zero reading with 1 in this field before
            ' SaveData gets here.
            Dim matExRate = ToMyDouble((GetCtrlVal(Me, "ctl_aceMoney")).ToString)
            '新增資料狀態
            Dim parCmd As SqlCommand = Nothing
            ' The record is keyed by AcmYear, 0, AcpTrlNo and 1, with a fixed currency code and
            ' name. UpdateDeleteExchangeRate removes it by the same four values.
            Dim parCn As SqlConnection = Nothing
            '建立新增用 SQL 字串並執行新增動作
            DB.ExchangeRate.DAT.DAL.ActPayTrlExchangeRate.InsertData(AcmYear, 0, AcpTrlNo, 1, "01", "美金", Nothing, Nothing, matExRate, Nothing, cmd:=parCmd, cn:=parCn, trans:=parTrans)

            '認可異動
            If blnRollBack Then
                parTrans.Commit()
            End If

        Catch ex As Exception

            If blnRollBack Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If

        Finally
            '啟始傳入的連結狀態
            If blnRollBack Then
                CloseCn(objSqlCn, objSqlCmd, parTrans)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the exchange-rate record for AcmYear and AcpTrlNo. DeleteData calls it, and
    ''' UpdateEditExchangeRate calls it before reinserting.
    ''' </summary>
    Private Sub UpdateDeleteExchangeRate(Optional ByVal parTrans As SqlTransaction = Nothing)
        Dim objSqlCn As SqlConnection
        Dim objSqlCmd As SqlCommand
        '檢查連結狀態
        Dim blnRollBack As Boolean = CheckConnection(objSqlCmd, parTrans, objSqlCn)
        Try
            '刪除資料狀態
            Dim parCmd As SqlCommand = Nothing
            ' Uses the same four key values as UpdateAddExchangeRate, so an edit's
            ' delete-then-insert replaces that single record.
            Dim parCn As SqlConnection = Nothing
            '建立刪除用 Sql 字串並執行刪除動作
            DB.ExchangeRate.DAT.DAL.ActPayTrlExchangeRate.DeleteData(AcmYear, 0, AcpTrlNo, 1, cmd:=parCmd, cn:=parCn, trans:=parTrans)

            '認可異動
            If blnRollBack Then
                parTrans.Commit()
            End If

        Catch ex As Exception

            If blnRollBack Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If

        Finally
            '啟始傳入的連結狀態
            If blnRollBack Then
                CloseCn(objSqlCn, objSqlCmd, parTrans)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Replaces the exchange-rate record during an edit save by deleting it and then inserting the
    ''' current rate.
    ''' </summary>
    Private Sub UpdateEditExchangeRate(Optional ByVal parTrans As SqlTransaction = Nothing)
        Dim objSqlCn As SqlConnection '資料庫連結物件
        Dim objSqlCmd As SqlCommand '資料庫命令物件
        '檢查連結狀態
        Dim blnRollBack As Boolean = CheckConnection(objSqlCmd, parTrans, objSqlCn)

        Try
            UpdateDeleteExchangeRate(parTrans)
            UpdateAddExchangeRate(parTrans)

            '認可異動
            If blnRollBack Then
                parTrans.Commit()
            End If

        Catch ex As Exception
            ' When this method handles the transaction, a failure is only shown, so SaveData still
            ' locks the controls and switches to Detail.
            If blnRollBack Then
                parTrans.Rollback()
                WebMsgBox.Show(ex.Message)
            Else
                Throw ex
            End If

        Finally
            '啟始傳入的連結狀態
            If blnRollBack Then
                CloseCn(objSqlCn, objSqlCmd, parTrans)
            End If

        End Try

    End Sub

#End Region

End Class
