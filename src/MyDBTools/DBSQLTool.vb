Imports System.Configuration
Imports System.Data.SqlClient

Namespace Global.MyDBTools

    Public Class DBSQLTool

        '未傳入連線時：開啟 Web.config 的連線、開始交易、建立命令，傳回 True（由呼叫端關閉）
        '已傳入連線時：沿用之，傳回 False
        Public Shared Function CheckConnection(ByRef parCmd As SqlCommand, ByRef parTrans As SqlTransaction, ByRef parCn As SqlConnection) As Boolean
            ' Ownership depends only on whether a connection was passed. A call that opens its own
            ' connection also creates its own transaction.
            Dim bolOpenFlag As Boolean = parCn Is Nothing
            If bolOpenFlag Then
                parCn = New SqlConnection(ConfigurationManager.ConnectionStrings("DBConn").ConnectionString)
                parCn.Open()
                parTrans = parCn.BeginTransaction()
            End If
            If parCmd Is Nothing Then
                ' A passed connection without a command gets a new command bound to the passed
                ' transaction, which may be Nothing.
                parCmd = parCn.CreateCommand()
                parCmd.Transaction = parTrans
            End If
            Return bolOpenFlag
        End Function

        '執行 SQL（參數依序為 @p0、@p1…），傳回結果；未傳入連線時自行開關
        Public Shared Function GetDataTable(ByVal parSQL As String, ByVal parValues() As Object, _
                        Optional ByVal parCmd As SqlCommand = Nothing, Optional ByVal parCn As SqlConnection = Nothing, _
                        Optional ByVal parTrans As SqlTransaction = Nothing) As DataTable
            Dim bolOpenFlag As Boolean = CheckConnection(parCmd, parTrans, parCn)
            Try
                parCmd.CommandText = parSQL
                ' Clearing drops parameters left from an earlier call on a shared command. Values
                ' are named @p0, @p1 and so on by array position, and Nothing becomes DBNull. Each
                ' SQL statement therefore numbers its placeholders to match its array, and values
                ' whose placeholder is absent are sent unused.
                parCmd.Parameters.Clear()
                For i As Integer = 0 To parValues.Length - 1
                    parCmd.Parameters.AddWithValue("@p" & i, If(parValues(i), DBNull.Value))
                Next
                Dim dt As New DataTable
                ' Fill also runs INSERT and DELETE statements. For those, the table simply stays
                ' empty.
                Call New SqlDataAdapter(parCmd).Fill(dt)
                ' Only a call that opened its own connection commits, rolls back, disposes and
                ' closes. When the caller passed a connection, the caller keeps the transaction
                ' and must finish it.
                If bolOpenFlag Then parTrans.Commit()
                Return dt
            Catch
                If bolOpenFlag Then parTrans.Rollback()
                Throw
            Finally
                If bolOpenFlag Then
                    parCmd.Dispose()
                    parTrans.Dispose()
                    parCn.Close()
                End If
            End Try
        End Function

    End Class

End Namespace
