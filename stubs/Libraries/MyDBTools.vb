' Stand-in for the maker's library MyDBTools, which can't be had: only what the controls and the
' DAL stand-ins use. The connection string is the host's, in its config under ConnectionName.
Imports System.Configuration
Imports System.Data.SqlClient

Namespace MyDBTools

    Public Class DBBaseTool

        ''' <summary> Name of the host's connection string </summary>
        Private Const ConnectionName As String = "CDCTrl"

        ''' <summary> Parameters of a filter, handed to a DAL query </summary>
        Public Class ParameterCollection
            Public ReadOnly Property SqlParameters As New List(Of SqlParameter)

            Public Sub Add(ByVal parParam As SqlParameter)
                SqlParameters.Add(parParam)
            End Sub
        End Class

        ''' <summary>
        ''' With no transaction handed in: opens a connection, begins a transaction, makes a command on it
        ''' and returns True, so the caller commits or rolls back and closes. With a transaction: makes the
        ''' command on its connection and returns False.
        ''' </summary>
        Public Shared Function CheckConnection(ByRef parCmd As SqlCommand, ByRef parTrans As SqlTransaction, ByRef parCn As SqlConnection) As Boolean
            Dim blnOwnTrans As Boolean = parTrans Is Nothing
            If blnOwnTrans Then
                parCn = New SqlConnection(ConfigurationManager.ConnectionStrings(ConnectionName).ConnectionString)
                parCn.Open()
                parTrans = parCn.BeginTransaction()
            Else
                parCn = parTrans.Connection
            End If
            parCmd = parCn.CreateCommand()
            parCmd.Transaction = parTrans
            Return blnOwnTrans
        End Function

        ''' <summary> Lets the command and transaction go and closes the connection </summary>
        Public Shared Sub CloseCn(ByRef parCn As SqlConnection, ByRef parCmd As SqlCommand, ByRef parTrans As SqlTransaction)
            If parTrans IsNot Nothing Then parTrans.Dispose()
            If parCmd IsNot Nothing Then parCmd.Dispose()
            If parCn IsNot Nothing Then parCn.Close()
            parTrans = Nothing
            parCmd = Nothing
            parCn = Nothing
        End Sub

    End Class

    Public Class DBSQLTool

        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parValue As Object, ByVal parType As SqlDbType) As SqlParameter
            Return New SqlParameter(parName, parType) With {.Value = If(parValue, DBNull.Value)}
        End Function

    End Class

    ''' <summary> Runs one statement on the caller's transaction, or on one of its own that it commits </summary>
    Friend Module DBRun

        Friend Function Run(Of T)(ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter), ByVal parTrans As SqlTransaction, ByVal parWork As Func(Of SqlCommand, T)) As T
            Dim objCmd As SqlCommand = Nothing, objCn As SqlConnection = Nothing
            Dim blnOwnTrans As Boolean = DBBaseTool.CheckConnection(objCmd, parTrans, objCn)
            Try
                objCmd.CommandText = parSql
                If parParams IsNot Nothing Then objCmd.Parameters.AddRange(parParams.ToArray())
                Dim objResult As T = parWork(objCmd)
                If blnOwnTrans Then parTrans.Commit()
                Return objResult
            Catch
                If blnOwnTrans Then parTrans.Rollback()
                Throw
            Finally
                If blnOwnTrans Then DBBaseTool.CloseCn(objCn, objCmd, parTrans)
            End Try
        End Function

        Friend Function Fill(ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter), ByVal parTrans As SqlTransaction) As DataTable
            Return Run(parSql, parParams, parTrans,
                Function(objCmd)
                    Dim objDT As New DataTable()
                    Using objAdapter As New SqlDataAdapter(objCmd)
                        objAdapter.Fill(objDT)
                    End Using
                    Return objDT
                End Function)
        End Function

        Friend Function Execute(ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter), ByVal parTrans As SqlTransaction) As Integer
            Return Run(parSql, parParams, parTrans, Function(objCmd) objCmd.ExecuteNonQuery())
        End Function

    End Module

End Namespace
