' 替代品（stand-in）：代替 Microsoft SQL Server。
' 在 127.0.0.1 聽取 Mono SqlClient 所送的 TDS（PRELOGIN、LOGIN7、SQL batch、RPC sp_executesql、交易管理），
' 每個用戶端連線對應一個 PostgreSQL 連線，把 SQL 交給 PostgreSQL 執行。不驗證登入，不支援加密。
' 用法：SqlServer <port> <PostgreSQL 連線字串>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

Module Program

    Private strPgConn As String

    '本專案 SQL 用到而 PostgreSQL 沒有的 T-SQL：STR()、字串 +、DATETIME
    Private Const strInitSQL As String =
        "CREATE OR REPLACE FUNCTION str(numeric) RETURNS text AS $$ SELECT lpad(round($1)::text, 10) $$ LANGUAGE sql IMMUTABLE;" &
        "DO $$ BEGIN CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat); EXCEPTION WHEN duplicate_function THEN NULL; END $$;" &
        "DO $$ BEGIN CREATE DOMAIN datetime AS timestamp; EXCEPTION WHEN duplicate_object THEN NULL; END $$;"

    Private ReadOnly bytCollation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(ByVal args() As String)
        strPgConn = args(1)
        Using cn As New NpgsqlConnection(strPgConn)
            cn.Open()
            Using cmd As New NpgsqlCommand(strInitSQL, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim objListener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        objListener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0))
        Do
            Dim objClient As TcpClient = objListener.AcceptTcpClient()
            Dim th As New Threading.Thread(Sub() Serve(objClient))
            th.IsBackground = True
            th.Start()
        Loop
    End Sub

#Region "連線"

    Private Sub Serve(ByVal parClient As TcpClient)
        Dim ns As NetworkStream = parClient.GetStream()
        Dim pg As NpgsqlConnection = Nothing
        Dim pgTrans As NpgsqlTransaction = Nothing
        Dim intTranID As Long = 0
        Try
            Do
                Dim intType As Integer
                Dim br As BinaryReader = ReadMessage(ns, intType)
                If br Is Nothing Then Exit Do
                Dim ms As New MemoryStream
                Dim bw As New BinaryWriter(ms)
                Select Case intType
                    Case &H12 'PRELOGIN：版本、不支援加密
                        bw.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                    Case &H10 'LOGIN7：不驗證
                        ' Unlike SQL Server, the LOGIN7 body, including the packet size the client
                        ' asks for, is never read. Replies always go out in 4096-byte packets.
                        pg = New NpgsqlConnection(strPgConn)
                        pg.Open()
                        Dim strProg As String = "SQL Server"
                        bw.Write(CByte(&HAD))
                        bw.Write(CUShort(10 + 2 * strProg.Length))
                        bw.Write(New Byte() {1, &H74, 0, 0, 4})
                        WriteBVarChar(bw, strProg)
                        bw.Write(New Byte() {15, 0, 0, 0})
                        WriteEnvChange(bw, 7, bytCollation, New Byte() {})
                        WriteDone(bw, 0, 0, -1)
                    Case &H1 'SQL batch
                        SkipHeaders(br)
                        Dim strSQL As String = Encoding.Unicode.GetString(br.ReadBytes(CInt(br.BaseStream.Length - br.BaseStream.Position)))
                        RunSQL(bw, pg, pgTrans, strSQL, New List(Of NpgsqlParameter))
                    Case &H3 'RPC：sp_executesql
                        SkipHeaders(br)
                        ' Unlike SQL Server, a procedure called by name is refused, and the
                        ' exception ends the connection. A numbered call is always treated as
                        ' sp_executesql: the SQL text comes first, then the declaration parameter
                        ' is skipped.
                        If br.ReadUInt16() <> &HFFFF Then Throw New NotSupportedException("RPC by name")
                        br.ReadUInt32() 'ProcID、OptionFlags
                        Dim strSQL As String = CStr(ReadParam(br).Value)
                        Dim lstParams As New List(Of NpgsqlParameter)
                        If br.BaseStream.Position < br.BaseStream.Length Then ReadParam(br)
                        Do While br.BaseStream.Position < br.BaseStream.Length
                            lstParams.Add(ReadParam(br))
                        Loop
                        RunSQL(bw, pg, pgTrans, strSQL, lstParams)
                    Case &HE '交易管理：開始、確認、復原
                        SkipHeaders(br)
                        Dim intReq As UShort = br.ReadUInt16()
                        If intReq = 5 Then
                            pgTrans = pg.BeginTransaction()
                            intTranID += 1
                            WriteEnvChange(bw, 8, BitConverter.GetBytes(intTranID), New Byte() {})
                        ElseIf pgTrans IsNot Nothing Then '7 確認、8 復原
                            If intReq = 7 Then pgTrans.Commit() Else pgTrans.Rollback()
                            pgTrans.Dispose()
                            pgTrans = Nothing
                            WriteEnvChange(bw, CByte(If(intReq = 7, 9, 10)), New Byte() {}, BitConverter.GetBytes(intTranID))
                        End If
                        WriteDone(bw, 0, 0, -1)
                    Case &H6 '取消
                        WriteDone(bw, &H20, 0, -1)
                End Select
                WriteMessage(ns, ms.ToArray())
            Loop
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        Finally
            If pg IsNot Nothing Then pg.Dispose()
            parClient.Close()
        End Try
    End Sub

    '讀一則訊息（可跨多個封包）
    Private Function ReadMessage(ByVal parStream As Stream, ByRef parType As Integer) As BinaryReader
        Dim ms As New MemoryStream
        Dim bytHead(7) As Byte
        Do
            If Not ReadFull(parStream, bytHead) Then Return Nothing
            parType = bytHead(0)
            Dim bytData(bytHead(2) * 256 + bytHead(3) - 9) As Byte
            If Not ReadFull(parStream, bytData) Then Return Nothing
            ms.Write(bytData, 0, bytData.Length)
        Loop Until (bytHead(1) And 1) = 1
        ms.Position = 0
        Return New BinaryReader(ms)
    End Function

    Private Function ReadFull(ByVal parStream As Stream, ByVal parBuf() As Byte) As Boolean
        Dim intPos As Integer = 0
        Do While intPos < parBuf.Length
            Dim intRead As Integer = parStream.Read(parBuf, intPos, parBuf.Length - intPos)
            If intRead = 0 Then Return False
            intPos += intRead
        Loop
        Return True
    End Function

    '以 4096 位元組的封包寫出回應
    Private Sub WriteMessage(ByVal parStream As Stream, ByVal parData() As Byte)
        Dim intPos As Integer = 0, intNo As Integer = 1
        Do
            Dim intLen As Integer = Math.Min(4088, parData.Length - intPos)
            Dim bolLast As Boolean = intPos + intLen >= parData.Length
            Dim bytHead() As Byte = {4, CByte(If(bolLast, 1, 0)), CByte((intLen + 8) \ 256), CByte((intLen + 8) Mod 256), 0, 0, CByte(intNo Mod 256), 0}
            parStream.Write(bytHead, 0, 8)
            parStream.Write(parData, intPos, intLen)
            intPos += intLen : intNo += 1
            If bolLast Then Exit Do
        Loop
        parStream.Flush()
    End Sub

    Private Sub SkipHeaders(ByVal br As BinaryReader)
        Dim intLen As UInteger = br.ReadUInt32()
        br.BaseStream.Position += intLen - 4
    End Sub

#End Region

#Region "參數"

    '讀一個 RPC 參數：名稱、狀態、TYPE_INFO、值
    Private Function ReadParam(ByVal br As BinaryReader) As NpgsqlParameter
        Dim strName As String = Encoding.Unicode.GetString(br.ReadBytes(2 * br.ReadByte())).TrimStart("@"c)
        br.ReadByte()
        Dim objVal As Object = Nothing
        Dim intType As Byte = br.ReadByte()
        Select Case intType
            Case &HE7 'NVARCHAR
                Dim intMax As Integer = br.ReadUInt16()
                br.ReadBytes(5)
                Dim bytVal() As Byte = Nothing
                If intMax = &HFFFF Then 'PLP
                    If br.ReadUInt64() <> ULong.MaxValue Then
                        Dim ms As New MemoryStream
                        Dim intChunk As Integer = br.ReadInt32()
                        Do While intChunk > 0
                            ms.Write(br.ReadBytes(intChunk), 0, intChunk)
                            intChunk = br.ReadInt32()
                        Loop
                        bytVal = ms.ToArray()
                    End If
                Else
                    Dim intLen As Integer = br.ReadUInt16()
                    If intLen <> &HFFFF Then bytVal = br.ReadBytes(intLen)
                End If
                If bytVal IsNot Nothing Then objVal = Encoding.Unicode.GetString(bytVal)
            Case &H26 'INTN
                br.ReadByte()
                ' Only 4-byte integers are read. A tinyint, smallint or bigint parameter, which
                ' SQL Server would accept, becomes NULL here.
                If br.ReadByte() = 4 Then objVal = br.ReadInt32()
            Case &H6A, &H6C 'DECIMALN、NUMERICN
                br.ReadBytes(2)
                Dim intScale As Byte = br.ReadByte()
                Dim intLen As Integer = br.ReadByte()
                If intLen > 0 Then
                    Dim bolPos As Boolean = br.ReadByte() = 1
                    Dim bytNum(15) As Byte
                    br.Read(bytNum, 0, intLen - 1)
                    objVal = New Decimal(BitConverter.ToInt32(bytNum, 0), BitConverter.ToInt32(bytNum, 4), BitConverter.ToInt32(bytNum, 8), Not bolPos, intScale)
                End If
            Case &H6F 'DATETIMEN
                br.ReadByte()
                If br.ReadByte() = 8 Then
                    Dim intDays As Integer = br.ReadInt32()
                    objVal = New Date(1900, 1, 1).AddDays(intDays).AddMilliseconds(Math.Round(br.ReadUInt32() / 0.3))
                End If
            Case Else
                ' SQL Server accepts parameters of every type, but any type not handled above
                ' throws here. Serve catches the exception and closes the client connection.
                Throw New NotSupportedException("TDS type " & intType)
        End Select
        Return New NpgsqlParameter(strName, If(objVal, DBNull.Value))
    End Function

#End Region

#Region "執行與結果"

    Private Sub RunSQL(ByVal bw As BinaryWriter, ByVal pg As NpgsqlConnection, ByVal pgTrans As NpgsqlTransaction, ByVal parSQL As String, ByVal parParams As List(Of NpgsqlParameter))
        Try
            Using cmd As New NpgsqlCommand(parSQL, pg, pgTrans)
                cmd.Parameters.AddRange(parParams.ToArray())
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    Do
                        If rdr.FieldCount > 0 Then WriteResult(bw, rdr, parSQL)
                    Loop While rdr.NextResult()
                    WriteDone(bw, 0, 0, rdr.RecordsAffected)
                End Using
            End Using
        Catch ex As Exception
            ' Unlike SQL Server, which reports each error with its own number and class, every
            ' failure is sent as error 50000, state 1, class 16, carrying PostgreSQL's message
            ' text.
            Dim strMsg As String = If(TypeOf ex Is PostgresException, CType(ex, PostgresException).MessageText, ex.Message)
            Dim strServer As String = "SqlServer"
            bw.Write(CByte(&HAA))
            bw.Write(CUShort(4 + 1 + 1 + 2 + 2 * strMsg.Length + 1 + 2 * strServer.Length + 1 + 4))
            bw.Write(50000) : bw.Write(CByte(1)) : bw.Write(CByte(16))
            bw.Write(CUShort(strMsg.Length)) : bw.Write(Encoding.Unicode.GetBytes(strMsg))
            WriteBVarChar(bw, strServer) : WriteBVarChar(bw, "")
            bw.Write(1)
            WriteDone(bw, 2, 0, -1)
        End Try
    End Sub

    '一個結果集：COLMETADATA、ROW、DONE
    Private Sub WriteResult(ByVal bw As BinaryWriter, ByVal rdr As NpgsqlDataReader, ByVal parSQL As String)
        Dim intCols As Integer = rdr.FieldCount
        Dim typCols(intCols - 1) As Type
        bw.Write(CByte(&H81)) : bw.Write(CUShort(intCols))
        For i As Integer = 0 To intCols - 1
            typCols(i) = rdr.GetFieldType(i)
            If typCols(i) Is GetType(DateOnly) Then typCols(i) = GetType(Date)
            bw.Write(0) : bw.Write(CUShort(1))
            Select Case Type.GetTypeCode(typCols(i))
                Case TypeCode.Int32 : bw.Write(New Byte() {&H26, 4})
                Case TypeCode.Decimal, TypeCode.Double, TypeCode.Single : bw.Write(New Byte() {&H6D, 8})
                Case TypeCode.DateTime : bw.Write(New Byte() {&H6F, 8})
                Case Else
                    ' Every other .NET type is sent as Unicode text of its ToString value. This
                    ' includes Int64, Int16, Boolean and Guid, which SQL Server would send as
                    ' their own types.
                    typCols(i) = GetType(String)
                    bw.Write(CByte(&HE7)) : bw.Write(CUShort(8000)) : bw.Write(bytCollation)
            End Select
            '欄名依 SQL 原文的大小寫（PostgreSQL 會轉成小寫）
            Dim objMatch As Match = Regex.Match(parSQL, "\b" & Regex.Escape(rdr.GetName(i)) & "\b", RegexOptions.IgnoreCase)
            WriteBVarChar(bw, If(objMatch.Success, objMatch.Value, rdr.GetName(i)))
        Next
        Dim intRows As Long = 0
        Do While rdr.Read()
            intRows += 1
            bw.Write(CByte(&HD1))
            For i As Integer = 0 To intCols - 1
                Dim bolNull As Boolean = rdr.IsDBNull(i)
                Select Case Type.GetTypeCode(typCols(i))
                    Case TypeCode.String
                        If bolNull Then
                            bw.Write(CUShort(&HFFFF))
                        Else
                            Dim bytVal() As Byte = Encoding.Unicode.GetBytes(rdr.GetValue(i).ToString())
                            bw.Write(CUShort(bytVal.Length)) : bw.Write(bytVal)
                        End If
                    Case TypeCode.Int32
                        bw.Write(CByte(If(bolNull, 0, 4))) : If Not bolNull Then bw.Write(rdr.GetInt32(i))
                    Case TypeCode.DateTime
                        bw.Write(CByte(If(bolNull, 0, 8)))
                        If Not bolNull Then
                            Dim dtVal As Date = rdr.GetDateTime(i)
                            bw.Write(CInt((dtVal.Date - New Date(1900, 1, 1)).TotalDays))
                            bw.Write(CUInt(Math.Round((dtVal - dtVal.Date).TotalMilliseconds * 0.3)))
                        End If
                    Case Else
                        bw.Write(CByte(If(bolNull, 0, 8))) : If Not bolNull Then bw.Write(Convert.ToDouble(rdr.GetValue(i)))
                End Select
            Next
        Loop
        WriteDone(bw, 1, &HC1, intRows)
    End Sub

    Private Sub WriteDone(ByVal bw As BinaryWriter, ByVal parStatus As Integer, ByVal parCmd As Integer, ByVal parRows As Long)
        bw.Write(CByte(&HFD))
        bw.Write(CUShort(parStatus Or If(parRows >= 0, &H10, 0)))
        bw.Write(CUShort(parCmd))
        bw.Write(Math.Max(parRows, 0L))
    End Sub

    Private Sub WriteEnvChange(ByVal bw As BinaryWriter, ByVal parType As Byte, ByVal parNew() As Byte, ByVal parOld() As Byte)
        bw.Write(CByte(&HE3))
        bw.Write(CUShort(3 + parNew.Length + parOld.Length))
        bw.Write(parType)
        bw.Write(CByte(parNew.Length)) : bw.Write(parNew)
        bw.Write(CByte(parOld.Length)) : bw.Write(parOld)
    End Sub

    Private Sub WriteBVarChar(ByVal bw As BinaryWriter, ByVal parText As String)
        bw.Write(CByte(parText.Length))
        bw.Write(Encoding.Unicode.GetBytes(parText))
    End Sub

#End Region

End Module
