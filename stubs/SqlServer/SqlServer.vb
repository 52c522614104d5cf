' Stand-in for SQL Server, which can't be had here. It speaks the part of SQL Server's TDS protocol
' that Mono's SqlClient uses (pre-login without encryption, login, begin/commit/rollback, SQL batches,
' sp_executesql, result sets, row counts and errors) and hands every statement, as given, on to
' PostgreSQL: one PostgreSQL connection and transaction per client connection. The one thing it adds
' is T-SQL's IsNull(a, b). Settings: TDS_PORT (14330) and PG_CONNECTION.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Threading
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' Serves a loopback TDS listener and runs each accepted client on its own background thread, after
''' first making sure that PostgreSQL has an isnull function. Each TdsSession joins request packets
''' into one message and dispatches it by packet type. Answer tokens go into a memory buffer, and
''' Send flushes that buffer as reply packets after every message; on a failure, an error token
''' replaces whatever was partly written. A transaction opened by a transaction request is used by
''' later statements until commit, rollback or a reset.
''' </summary>
Module SqlServerStandIn

    Sub Main()
        Dim intPort As Integer = CInt(If(Environment.GetEnvironmentVariable("TDS_PORT"), "14330"))
        Dim strPg As String = If(Environment.GetEnvironmentVariable("PG_CONNECTION"), "Host=/var/run/postgresql;Database=trlmixpay;Username=root")
        Using objPg As New NpgsqlConnection(strPg)
            objPg.Open()
            Using objCmd As New NpgsqlCommand("CREATE OR REPLACE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible AS 'SELECT coalesce($1, $2)' LANGUAGE sql IMMUTABLE", objPg)
                objCmd.ExecuteNonQuery()
            End Using
        End Using
        Dim objListener As New TcpListener(IPAddress.Loopback, intPort)
        objListener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & intPort)
        Do
            Dim objSession As New TdsSession(objListener.AcceptTcpClient(), strPg)
            Call New Thread(AddressOf objSession.Run) With {.IsBackground = True}.Start()
        Loop
    End Sub

End Module

''' <summary> One client connection </summary>
Class TdsSession

    Private Shared ReadOnly bytCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly objClient As TcpClient
    Private ReadOnly objStream As NetworkStream
    Private ReadOnly objPg As NpgsqlConnection
    Private objTrans As NpgsqlTransaction
    Private lngTransNo As Long
    Private ReadOnly objOut As New MemoryStream()
    Private ReadOnly objW As New BinaryWriter(objOut)

    Sub New(ByVal parClient As TcpClient, ByVal parPg As String)
        objClient = parClient
        objStream = parClient.GetStream()
        objPg = New NpgsqlConnection(parPg)
    End Sub

    Sub Run()
        Try
            objPg.Open()
            Do
                Dim objBody As New MemoryStream(), bytHeader(7) As Byte, bytType As Byte = 0, blnReset As Boolean = False
                Do
                    If Not ReadFull(bytHeader) Then Return
                    If objBody.Length = 0 Then bytType = bytHeader(0) : blnReset = (bytHeader(1) And &H18) <> 0
                    Dim bytPart((CInt(bytHeader(2)) << 8 Or bytHeader(3)) - 9) As Byte
                    If Not ReadFull(bytPart) Then Return
                    objBody.Write(bytPart, 0, bytPart.Length)
                Loop Until (bytHeader(1) And 1) = 1
                ' SQL Server resets the whole session on these flags and keeps the transaction
                ' when only the skip-transaction bit is set. This stub instead rolls back any open
                ' transaction on either bit and resets nothing else.
                If blnReset AndAlso objTrans IsNot Nothing Then EndTransaction(False)
                objBody.Position = 0
                Dim objR As New BinaryReader(objBody)
                Try
                    Select Case bytType
                        Case 18 : Prelogin()
                        Case 16 : Login()
                        Case 14 : TransactionRequest(objR)
                        Case 1
                            SkipHeaders(objR)
                            Execute(Encoding.Unicode.GetString(objR.ReadBytes(CInt(objBody.Length - objBody.Position))), Nothing, False)
                        Case 3 : Rpc(objR)
                        Case 6 : Done(&HFD, &H20, 0, 0)
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    Console.Error.WriteLine(ex.Message)
                    objOut.SetLength(0)
                    WriteError(If(TryCast(ex, PostgresException)?.MessageText, ex.Message))
                End Try
                Send()
            Loop
        Catch ex As IOException
        Finally
            objTrans?.Dispose()
            objPg.Dispose()
            objClient.Close()
        End Try
    End Sub

    Private Function ReadFull(ByVal parBuffer As Byte()) As Boolean
        Dim intDone As Integer = 0
        While intDone < parBuffer.Length
            Dim intRead As Integer = objStream.Read(parBuffer, intDone, parBuffer.Length - intDone)
            If intRead = 0 Then Return False
            intDone += intRead
        End While
        Return True
    End Function

    ''' <summary> Sends what was written as answer packets of at most 4096 bytes </summary>
    Private Sub Send()
        Dim bytAll As Byte() = objOut.ToArray(), intPos As Integer = 0, bytPacketNo As Byte = 1
        objOut.SetLength(0)
        Do
            Dim intLen As Integer = Math.Min(4088, bytAll.Length - intPos)
            Dim bytLast As Byte = If(intPos + intLen >= bytAll.Length, CByte(1), CByte(0))
            objStream.Write({4, bytLast, CByte((intLen + 8) >> 8), CByte((intLen + 8) And &HFF), 0, 0, bytPacketNo, 0}, 0, 8)
            objStream.Write(bytAll, intPos, intLen)
            intPos += intLen
            bytPacketNo = CByte((bytPacketNo + 1) Mod 256)
        Loop Until intPos >= bytAll.Length
    End Sub

    Private Shared Function BVarChar(ByVal parText As String) As Byte()
        Return {CByte(parText.Length)}.Concat(Encoding.Unicode.GetBytes(parText)).ToArray()
    End Function

    ''' <summary> A token whose body follows its u16 length </summary>
    Private Sub LengthToken(ByVal parToken As Byte, ParamArray parParts As Byte()())
        Dim bytBody As Byte() = parParts.SelectMany(Function(bytPart) bytPart).ToArray()
        objW.Write(parToken)
        objW.Write(CUShort(bytBody.Length))
        objW.Write(bytBody)
    End Sub

    Private Sub Done(ByVal parToken As Byte, ByVal parStatus As UShort, ByVal parCurCmd As UShort, ByVal parCount As Long)
        objW.Write(parToken)
        objW.Write(parStatus)
        objW.Write(parCurCmd)
        objW.Write(parCount)
    End Sub

    Private Sub WriteError(ByVal parMessage As String)
        LengthToken(&HAA, BitConverter.GetBytes(50000), {1, 16}, BitConverter.GetBytes(CUShort(parMessage.Length)), Encoding.Unicode.GetBytes(parMessage),
                    BVarChar("stand-in"), BVarChar(""), BitConverter.GetBytes(1))
        Done(&HFD, 2, 0, 0)
    End Sub

    Private Sub Prelogin()
        ' VERSION, ENCRYPTION (2: not supported), INSTOPT, THREADID, MARS
        Dim bytData As Byte()() = {New Byte() {15, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim intOffset As Integer = bytData.Length * 5 + 1
        For intOption As Integer = 0 To bytData.Length - 1
            objW.Write({CByte(intOption), CByte(intOffset >> 8), CByte(intOffset And &HFF), 0, CByte(bytData(intOption).Length)})
            intOffset += bytData(intOption).Length
        Next
        objW.Write(CByte(&HFF))
        For Each bytOption As Byte() In bytData
            objW.Write(bytOption)
        Next
    End Sub

    ''' <summary>
    ''' The login record is never read, so any user name, password and database are accepted and the
    ''' PostgreSQL database's name is reported. SQL Server checks the credentials and opens the
    ''' database that was asked for.
    ''' </summary>
    Private Sub Login()
        LengthToken(&HE3, {1}, BVarChar(objPg.Database), BVarChar("master"))
        LengthToken(&HE3, {7, 5}, bytCollation, {0})
        LengthToken(&HE3, {4}, BVarChar("4096"), BVarChar("4096"))
        LengthToken(&HAD, {1, &H74, 0, 0, 4}, BVarChar("SQL Server stand-in"), {11, 0, 0, 0})
        Done(&HFD, 0, 0, 0)
    End Sub

    Private Shared Sub SkipHeaders(ByVal parR As BinaryReader)
        parR.ReadBytes(CInt(parR.ReadUInt32()) - 4)
    End Sub

    Private Sub TransactionRequest(ByVal parR As BinaryReader)
        SkipHeaders(parR)
        Select Case parR.ReadUInt16()
            Case 5
                objTrans = objPg.BeginTransaction()
                lngTransNo += 1
                LengthToken(&HE3, {8, 8}, BitConverter.GetBytes(lngTransNo), {0})
            Case 7 : EndTransaction(True)
            Case 8 : EndTransaction(False)
        End Select
        Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub EndTransaction(ByVal parCommit As Boolean)
        Try
            If parCommit Then objTrans.Commit() Else objTrans.Rollback()
        Finally
            objTrans.Dispose()
            objTrans = Nothing
        End Try
        LengthToken(&HE3, {CByte(If(parCommit, 9, 10)), 0, 8}, BitConverter.GetBytes(lngTransNo))
    End Sub

    ''' <summary> sp_executesql: the statement, its declarations, then the parameters </summary>
    Private Sub Rpc(ByVal parR As BinaryReader)
        SkipHeaders(parR)
        If parR.ReadUInt16() <> &HFFFF OrElse parR.ReadUInt16() <> 10 Then Throw New NotSupportedException("Only sp_executesql is served.")
        parR.ReadUInt16()
        Dim strSql As String = Nothing, lstParams As New List(Of NpgsqlParameter)
        While parR.BaseStream.Position < parR.BaseStream.Length
            Dim strName As String = Encoding.Unicode.GetString(parR.ReadBytes(parR.ReadByte() * 2))
            parR.ReadByte()
            Dim objValue As Object = ReadValue(parR)
            If strSql Is Nothing Then
                strSql = CStr(objValue)
            ElseIf strName <> "" Then
                Dim objParam As New NpgsqlParameter(strName.TrimStart("@"c), objValue)
                If TypeOf objValue Is String OrElse TypeOf objValue Is DBNull Then objParam.NpgsqlDbType = NpgsqlDbType.Unknown
                lstParams.Add(objParam)
            End If
        End While
        Execute(strSql, lstParams, True)
    End Sub

    ''' <summary> A parameter's TYPE_INFO and value </summary>
    Private Shared Function ReadValue(ByVal parR As BinaryReader) As Object
        Dim bytType As Byte = parR.ReadByte()
        Select Case bytType
            Case &H26, &H68, &H6D ' INTN, BITN, FLTN
                parR.ReadByte()
                Dim bytValue As Byte() = parR.ReadBytes(parR.ReadByte())
                If bytValue.Length = 0 Then Return DBNull.Value
                If bytType = &H68 Then Return bytValue(0) <> 0
                If bytType = &H6D Then Return If(bytValue.Length = 4, BitConverter.ToSingle(bytValue, 0), BitConverter.ToDouble(bytValue, 0))
                Select Case bytValue.Length
                    Case 1 : Return CShort(bytValue(0))
                    Case 2 : Return BitConverter.ToInt16(bytValue, 0)
                    Case 4 : Return BitConverter.ToInt32(bytValue, 0)
                    Case Else : Return BitConverter.ToInt64(bytValue, 0)
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                Dim bytScale As Byte = parR.ReadBytes(3)(2)
                Dim intLen As Integer = parR.ReadByte()
                If intLen = 0 Then Return DBNull.Value
                Dim blnNegative As Boolean = parR.ReadByte() = 0, bytMagnitude(15) As Byte
                parR.ReadBytes(intLen - 1).CopyTo(bytMagnitude, 0)
                Return New Decimal(BitConverter.ToInt32(bytMagnitude, 0), BitConverter.ToInt32(bytMagnitude, 4), BitConverter.ToInt32(bytMagnitude, 8), blnNegative, bytScale)
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, BIGVARCHAR, BIGCHAR
                Dim intMax As Integer = parR.ReadUInt16(), bytValue As Byte()
                parR.ReadBytes(5)
                If intMax = &HFFFF Then ' PLP: total length, then chunks
                    If parR.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
                    Dim objChunks As New MemoryStream()
                    Dim intChunk As Integer = parR.ReadInt32()
                    While intChunk > 0
                        objChunks.Write(parR.ReadBytes(intChunk), 0, intChunk)
                        intChunk = parR.ReadInt32()
                    End While
                    bytValue = objChunks.ToArray()
                Else
                    Dim intLen As Integer = parR.ReadUInt16()
                    If intLen = &HFFFF Then Return DBNull.Value
                    bytValue = parR.ReadBytes(intLen)
                End If
                Return If(bytType = &HE7 OrElse bytType = &HEF, Encoding.Unicode, Encoding.Latin1).GetString(bytValue)
            Case Else
                Throw New NotSupportedException("TDS type 0x" & bytType.ToString("X2") & " is not served.")
        End Select
    End Function

    ''' <summary> Runs the statement on PostgreSQL and writes its result sets and row count </summary>
    Private Sub Execute(ByVal parSql As String, ByVal parParams As List(Of NpgsqlParameter), ByVal parRpc As Boolean)
        Dim bytDone As Byte = If(parRpc, CByte(&HFF), CByte(&HFD)), blnRows As Boolean = False
        Using objCmd As New NpgsqlCommand(parSql, objPg, objTrans)
            If parParams IsNot Nothing Then objCmd.Parameters.AddRange(parParams.ToArray())
            Using objRd As NpgsqlDataReader = objCmd.ExecuteReader()
                Do
                    If objRd.FieldCount > 0 Then
                        Done(bytDone, &H11, &HC1, WriteRows(objRd))
                        blnRows = True
                    End If
                Loop While objRd.NextResult()
                If Not blnRows Then
                    Dim intCmd As Integer = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, parSql.TrimStart().Split(" "c)(0).ToUpperInvariant())
                    Done(bytDone, CUShort(If(objRd.RecordsAffected >= 0, &H11, 1)), CUShort(If(intCmd < 0, &HC1, &HC3 + intCmd)), Math.Max(0, objRd.RecordsAffected))
                End If
            End Using
        End Using
        If parRpc Then
            objW.Write(CByte(&H79))
            objW.Write(0)
            Done(&HFE, 0, 0, 0)
        Else
            Done(&HFD, 0, 0, 0)
        End If
    End Sub

    ''' <summary> COLMETADATA and a ROW per row; returns the row count </summary>
    Private Function WriteRows(ByVal parRd As NpgsqlDataReader) As Long
        Dim objColumns = parRd.GetColumnSchema()
        Dim bytTypes(parRd.FieldCount - 1) As Byte, intSizes(parRd.FieldCount - 1) As Integer
        objW.Write(CByte(&H81))
        objW.Write(CUShort(parRd.FieldCount))
        For intCol As Integer = 0 To parRd.FieldCount - 1
            objW.Write(0UI)
            objW.Write(CUShort(1))
            Select Case Type.GetTypeCode(parRd.GetFieldType(intCol))
                Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    bytTypes(intCol) = &H26
                    intSizes(intCol) = Runtime.InteropServices.Marshal.SizeOf(parRd.GetFieldType(intCol))
                    objW.Write({&H26, CByte(intSizes(intCol))})
                Case TypeCode.Boolean
                    bytTypes(intCol) = &H68
                    objW.Write(New Byte() {&H68, 1})
                ' A real column is sent as an 8-byte float, where SQL Server sends a 4-byte one.
                Case TypeCode.Double, TypeCode.Single
                    bytTypes(intCol) = &H6D
                    objW.Write(New Byte() {&H6D, 8})
                Case TypeCode.Decimal ' the scale that the column declares, else 10
                    bytTypes(intCol) = &H6A
                    intSizes(intCol) = If(objColumns(intCol).NumericScale, 10)
                    objW.Write({&H6A, 17, 38, CByte(intSizes(intCol))})
                ' Every other column, dates and binary data included, is sent as NVARCHAR(4000)
                ' text in the invariant culture, where SQL Server sends the column's own type.
                Case Else
                    bytTypes(intCol) = &HE7
                    objW.Write(New Byte() {&HE7, &H40, &H1F})
                    objW.Write(bytCollation)
            End Select
            objW.Write(BVarChar(parRd.GetName(intCol)))
        Next
        Dim lngRows As Long = 0
        While parRd.Read()
            objW.Write(CByte(&HD1))
            For intCol As Integer = 0 To parRd.FieldCount - 1
                WriteValue(bytTypes(intCol), intSizes(intCol), parRd.GetValue(intCol))
            Next
            lngRows += 1
        End While
        Return lngRows
    End Function

    Private Sub WriteValue(ByVal parType As Byte, ByVal parSize As Integer, ByVal parValue As Object)
        If TypeOf parValue Is DBNull Then
            If parType = &HE7 Then objW.Write(UShort.MaxValue) Else objW.Write(CByte(0))
            Return
        End If
        Select Case parType
            Case &H26
                objW.Write(CByte(parSize))
                If parSize = 2 Then objW.Write(CShort(parValue)) Else If parSize = 4 Then objW.Write(CInt(parValue)) Else objW.Write(CLng(parValue))
            Case &H68
                objW.Write(New Byte() {1, If(CBool(parValue), CByte(1), CByte(0))})
            Case &H6D
                objW.Write(CByte(8))
                objW.Write(CDbl(parValue))
            Case &H6A ' sign, then the magnitude at the column's scale in 16 bytes
                Dim decValue As Decimal = CDec(parValue), bytMagnitude(15) As Byte
                BigInteger.Parse(Math.Abs(decValue).ToString("F" & parSize, CultureInfo.InvariantCulture).Replace(".", "")).ToByteArray().Take(16).ToArray().CopyTo(bytMagnitude, 0)
                objW.Write(New Byte() {17, If(decValue < 0, CByte(0), CByte(1))})
                objW.Write(bytMagnitude)
            Case Else
                Dim bytText As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(parValue, CultureInfo.InvariantCulture))
                objW.Write(CUShort(bytText.Length))
                objW.Write(bytText)
        End Select
    End Sub

End Class
