' Stand-in for the maker's data library DB.CDCTrl.DAT, which can't be had: the tables actPayTrl and
' actPayDtlTrl (db/schema.sql), with only what the controls use. SQL is written for SQL Server.
Imports System.Data.SqlClient
Imports MyAutoUpdateDBData.EnumClass
Imports MyDBTools
Imports MyDBTools.DBBaseTool

Namespace DB.CDCTrl.DAT

    Public Class DataModule

        Public Class actPayTrl

            ''' <summary> Filter parameters, named "@par" + the column </summary>
            Public Class TableDBParameter
                Public Shared Function acmNo(ByVal parValue As Integer) As SqlParameter
                    Return DBSQLTool.GetSqlParameter("@parAcmNo", parValue, SqlDbType.Int)
                End Function

                Public Shared Function acpPayYear(ByVal parValue As Integer) As SqlParameter
                    Return DBSQLTool.GetSqlParameter("@parAcpPayYear", parValue, SqlDbType.Int)
                End Function

                Public Shared Function acpPayNoPrv(ByVal parValue As Integer) As SqlParameter
                    Return DBSQLTool.GetSqlParameter("@parAcpPayNoPrv", parValue, SqlDbType.Int)
                End Function
            End Class

        End Class

        Public Class actPayDtlTrl

            Public Class TableColName
                Public Const acdTrlTAir As String = "acdTrlTAir"
                Public Const acdTrlThsrc As String = "acdTrlThsrc"
                Public Const acdTrlTCar As String = "acdTrlTCar"
                Public Const acdTrlTRail As String = "acdTrlTRail"
                Public Const acdTrlTBoats As String = "acdTrlTBoats"
                Public Const acdTrlStay As String = "acdTrlStay"
                Public Const acdTrlFMisce As String = "acdTrlFMisce"
                Public Const acdTrlFAgency As String = "acdTrlFAgency"
                Public Const acdTrlFInsurance As String = "acdTrlFInsurance"
                Public Const acdTrlFAssign As String = "acdTrlFAssign"
                Public Const acdTrlFEntertain As String = "acdTrlFEntertain"
                Public Const acdTrlFOther As String = "acdTrlFOther"
            End Class

        End Class

    End Class

    ''' <summary> What both tables of a voucher's travel line share </summary>
    Friend Module TableTool

        ''' <summary> Filter of one voucher's rows, with the parameters of VoucherParams </summary>
        Friend Const VoucherFilter As String = " acmYear=@parAcmYear And acmNo=@parAcmNo And IsNull(acmNo1,0)=@parAcmNo1 And acpPayYear=@parAcpPayYear And acpPayNoPrv=@parAcpPayNoPrv"

        Friend Function VoucherParams(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer) As List(Of SqlParameter)
            Return New List(Of SqlParameter) From {
                DBSQLTool.GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.Int),
                DataModule.actPayTrl.TableDBParameter.acmNo(parAcmNo),
                DBSQLTool.GetSqlParameter("@parAcmNo1", parAcmNo1, SqlDbType.SmallInt),
                DataModule.actPayTrl.TableDBParameter.acpPayYear(parAcpPayYear),
                DataModule.actPayTrl.TableDBParameter.acpPayNoPrv(parAcpPayNoPrv)}
        End Function

        ''' <summary> The table's rows of that year plus the filter (" And ...") with its parameters </summary>
        Friend Function SelectDT(ByVal parTable As String, ByVal parAcmYear As Integer, ByVal parFilter As String, ByVal parSort As String,
                                 ByVal parParams As ParameterCollection, ByVal parTrans As SqlTransaction) As DataTable
            Dim lstParams As New List(Of SqlParameter) From {DBSQLTool.GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.Int)}
            If parParams IsNot Nothing Then lstParams.AddRange(parParams.SqlParameters)
            Dim strSql As String = "Select * From " & parTable & " Where acmYear=@parAcmYear" & parFilter
            If Not String.IsNullOrEmpty(parSort) Then strSql &= " Order By " & parSort
            Return DBRun.Fill(strSql, lstParams, parTrans)
        End Function

        ''' <summary> Inserts each row, or updates each row by its key columns </summary>
        Friend Sub SaveRows(ByVal parTable As String, ByVal parDT As DataTable, ByVal parType As SqlDMLType, ByVal parKeys As String(), ByVal parTrans As SqlTransaction)
            Dim lstCols As List(Of String) = (From objCol As DataColumn In parDT.Columns Select objCol.ColumnName).ToList()
            Dim strSql As String
            If parType = SqlDMLType.Insert Then
                strSql = "Insert Into " & parTable & " (" & String.Join(",", lstCols) & ") Values (@" & String.Join(",@", lstCols) & ")"
            Else
                strSql = "Update " & parTable & " Set " & String.Join(",", From strCol In lstCols Select strCol & "=@" & strCol) &
                         " Where " & String.Join(" And ", From strKey In parKeys Select strKey & "=@" & strKey)
            End If
            For Each objRow As DataRow In parDT.Rows
                DBRun.Execute(strSql, (From strCol In lstCols Select New SqlParameter("@" & strCol, objRow(strCol))), parTrans)
            Next
        End Sub

    End Module

End Namespace

Namespace DB.CDCTrl.DAT.DAL

    ''' <summary> 差旅費資料 actPayTrl: a voucher's travel line </summary>
    Public Class ActPayTrl

        Public Shared Function GetEmptyDT() As DataTable
            Return DBRun.Fill("Select * From actPayTrl Where 1=0", Nothing, Nothing)
        End Function

        ''' <summary> The rows of that year plus sqlFilter; docNo, noStart and noEnd are not used here </summary>
        Public Shared Function GetSelectDT(ByVal acmYear As Integer, Optional ByVal docNo As Integer = 0, Optional ByVal noStart As Integer = 0,
                                           Optional ByVal noEnd As Integer = 0, Optional ByVal sqlFilter As String = "", Optional ByVal sort As String = Nothing,
                                           Optional ByVal parameters As ParameterCollection = Nothing, Optional ByVal cmd As SqlCommand = Nothing,
                                           Optional ByVal cn As SqlConnection = Nothing, Optional ByVal trans As SqlTransaction = Nothing) As DataTable
            Return TableTool.SelectDT("actPayTrl", acmYear, sqlFilter, sort, parameters, trans)
        End Function

        Public Shared Sub AutoUpdateDataToDBSrv(ByVal dt As DataTable, ByVal dmlType As SqlDMLType, Optional ByVal cmd As SqlCommand = Nothing,
                                                Optional ByVal cn As SqlConnection = Nothing, Optional ByVal trans As SqlTransaction = Nothing)
            TableTool.SaveRows("actPayTrl", dt, dmlType, {"acmYear", "acpTrlNo"}, trans)
        End Sub

        ''' <summary> Deletes that voucher's travel line; the date and user of the deletion are not kept here </summary>
        Public Shared Sub DeleteData(ByVal acmYear As Integer, ByVal acmNo As Integer, ByVal acmNo1 As Integer, ByVal acpPayYear As Integer,
                                     ByVal acpPayNoPrv As Integer, ByVal updDate As String, ByVal updUser As String, Optional ByVal cmd As SqlCommand = Nothing,
                                     Optional ByVal cn As SqlConnection = Nothing, Optional ByVal trans As SqlTransaction = Nothing)
            DBRun.Execute("Delete From actPayTrl Where" & TableTool.VoucherFilter,
                          TableTool.VoucherParams(acmYear, acmNo, acmNo1, acpPayYear, acpPayNoPrv), trans)
        End Sub

    End Class

    ''' <summary> 差旅費明細 actPayDtlTrl: the expense lines of a travel line </summary>
    Public Class ActPayDtlTrl

        ''' <summary> The rows of that year plus sqlFilter; docNo, noStart and noEnd are not used here </summary>
        Public Shared Function GetSelectDT(ByVal acmYear As Integer, Optional ByVal docNo As Integer = 0, Optional ByVal noStart As Integer = 0,
                                           Optional ByVal noEnd As Integer = 0, Optional ByVal sqlFilter As String = "", Optional ByVal sort As String = Nothing,
                                           Optional ByVal parameters As ParameterCollection = Nothing, Optional ByVal cmd As SqlCommand = Nothing,
                                           Optional ByVal cn As SqlConnection = Nothing, Optional ByVal trans As SqlTransaction = Nothing) As DataTable
            Return TableTool.SelectDT("actPayDtlTrl", acmYear, sqlFilter, sort, parameters, trans)
        End Function

        Public Shared Sub AutoUpdateDataToDBSrv(ByVal dt As DataTable, ByVal dmlType As SqlDMLType, Optional ByVal cmd As SqlCommand = Nothing,
                                                Optional ByVal cn As SqlConnection = Nothing, Optional ByVal trans As SqlTransaction = Nothing)
            TableTool.SaveRows("actPayDtlTrl", dt, dmlType, {"acmYear", "acpTrlNo", "acdNo"}, trans)
        End Sub

        ''' <summary> Deletes that voucher's expense lines </summary>
        Public Shared Sub DeleteMixPayData(ByVal acmYear As Integer, ByVal acmNo As Integer, ByVal acmNo1 As Integer, ByVal acpPayYear As Integer,
                                           ByVal acpPayNoPrv As Integer, Optional ByVal cmd As SqlCommand = Nothing,
                                           Optional ByVal cn As SqlConnection = Nothing, Optional ByVal trans As SqlTransaction = Nothing)
            DBRun.Execute("Delete From actPayDtlTrl Where" & TableTool.VoucherFilter,
                          TableTool.VoucherParams(acmYear, acmNo, acmNo1, acpPayYear, acpPayNoPrv), trans)
        End Sub

    End Class

End Namespace
