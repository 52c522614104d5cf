' Stand-in for the maker's library ToolsFun, which can't be had: only what the controls use.
Imports System.Data.SqlClient
Imports MyDBTools

Namespace ToolsFun

    Public Class MsDbFun

        ''' <summary>
        ''' The next number of parNoCol within the year: the highest plus parStep, or parStep when there is
        ''' none. The controls pass False for parFlag; it changes nothing here.
        ''' </summary>
        Public Shared Function GetDbTableYearInc(ByVal parTable As String, ByVal parYearCol As String, ByVal parYear As Integer,
                                                 ByVal parNoCol As String, ByVal parStep As Integer, ByVal parFlag As Boolean) As Integer
            Dim strSql As String = "Select IsNull(Max(" & parNoCol & "),0)+@parStep From " & parTable & " Where " & parYearCol & "=@parYear"
            Dim objParams As SqlParameter() = {DBSQLTool.GetSqlParameter("@parStep", parStep, SqlDbType.Int),
                                               DBSQLTool.GetSqlParameter("@parYear", parYear, SqlDbType.Int)}
            Return DBRun.Run(strSql, objParams, Nothing, Function(objCmd) CInt(objCmd.ExecuteScalar()))
        End Function

    End Class

End Namespace
