Namespace Global.ToolsFun

    Public Class WebMsgFun

        '在目前頁面以 alert 顯示訊息
        Public Shared Sub Show(ByVal parMessage As String)
            ' The fixed key "WebMsgFun" means later calls in the same request are ignored, so only
            ' the first message appears.
            Dim objPage As Page = CType(HttpContext.Current.Handler, Page)
            objPage.ClientScript.RegisterStartupScript(objPage.GetType(), "WebMsgFun", _
                "alert(" & HttpUtility.JavaScriptStringEncode(parMessage, True) & ");", True)
        End Sub

    End Class

End Namespace
