' Stand-in for the maker's data library DB.ExchangeRate.DAT, which can't be had: the table
' actPayTrlExchangeRate (db/schema.sql), with only what the controls use. SQL is written for SQL Server.
Imports System.Data.SqlClient
Imports MyDBTools
Imports DB.CDCTrl.DAT

Namespace DB.ExchangeRate.DAT

    Public Class actPayTrlExchangeRateFun

        ''' <summary> The rate rows of that voucher's travel line, found through actPayTrl </summary>
        Public Shared Function GetSelectDT(ByVal acmYear As Integer, ByVal acmNo As Integer, ByVal acmNo1 As Integer, ByVal acpPayYear As Integer, ByVal acpPayNoPrv As Integer) As DataTable
            Return DBRun.Fill("Select * From actPayTrlExchangeRate Where acmYear=@parAcmYear And acpTrlNo In (Select acpTrlNo From actPayTrl Where" &
                              TableTool.VoucherFilter & ")", TableTool.VoucherParams(acmYear, acmNo, acmNo1, acpPayYear, acpPayNoPrv), Nothing)
        End Function

    End Class

End Namespace

Namespace DB.ExchangeRate.DAT.DAL

    ''' <summary> 差旅費匯率 actPayTrlExchangeRate </summary>
    Public Class ActPayTrlExchangeRate

        Private Const KeyFilter As String = " Where acmYear=@acmYear And acmTrlNo=@acmTrlNo And acpTrlNo=@acpTrlNo And aceNo=@aceNo"

        Private Shared Function KeyParams(ByVal acmYear As Integer, ByVal acmTrlNo As Integer, ByVal acpTrlNo As Integer, ByVal aceNo As Integer) As List(Of SqlParameter)
            Return New List(Of SqlParameter) From {
                DBSQLTool.GetSqlParameter("@acmYear", acmYear, SqlDbType.Int), DBSQLTool.GetSqlParameter("@acmTrlNo", acmTrlNo, SqlDbType.Int),
                DBSQLTool.GetSqlParameter("@acpTrlNo", acpTrlNo, SqlDbType.Int), DBSQLTool.GetSqlParameter("@aceNo", aceNo, SqlDbType.Int)}
        End Function

        ''' <summary> Stores one rate row; the three values the controls leave Nothing are not kept here </summary>
        Public Shared Sub InsertData(ByVal acmYear As Integer, ByVal acmTrlNo As Integer, ByVal acpTrlNo As Integer, ByVal aceNo As Integer,
                                     ByVal aceCrnCode As String, ByVal aceCrnName As String, ByVal parUnused1 As Object, ByVal parUnused2 As Object,
                                     ByVal aceMoney As Double, ByVal parUnused3 As Object, Optional ByVal cmd As SqlCommand = Nothing,
                                     Optional ByVal cn As SqlConnection = Nothing, Optional ByVal trans As SqlTransaction = Nothing)
            Dim lstParams As List(Of SqlParameter) = KeyParams(acmYear, acmTrlNo, acpTrlNo, aceNo)
            lstParams.Add(DBSQLTool.GetSqlParameter("@aceCrnCode", aceCrnCode, SqlDbType.VarChar))
            lstParams.Add(DBSQLTool.GetSqlParameter("@aceCrnName", aceCrnName, SqlDbType.NVarChar))
            lstParams.Add(DBSQLTool.GetSqlParameter("@aceMoney", aceMoney, SqlDbType.Float))
            DBRun.Execute("Insert Into actPayTrlExchangeRate (acmYear,acmTrlNo,acpTrlNo,aceNo,aceCrnCode,aceCrnName,aceMoney)" &
                          " Values (@acmYear,@acmTrlNo,@acpTrlNo,@aceNo,@aceCrnCode,@aceCrnName,@aceMoney)", lstParams, trans)
        End Sub

        Public Shared Sub DeleteData(ByVal acmYear As Integer, ByVal acmTrlNo As Integer, ByVal acpTrlNo As Integer, ByVal aceNo As Integer,
                                     Optional ByVal cmd As SqlCommand = Nothing, Optional ByVal cn As SqlConnection = Nothing,
                                     Optional ByVal trans As SqlTransaction = Nothing)
            DBRun.Execute("Delete From actPayTrlExchangeRate" & KeyFilter, KeyParams(acmYear, acmTrlNo, acpTrlNo, aceNo), trans)
        End Sub

    End Class

End Namespace
