' 替代品（stand-in）：代替入口網站的登入。工作階段開始時，以 Web.config appSettings 的值
' 填入頁面讀取的 Session：Login_UserName、Default_UserName、default_UnitNo、Default_Year（民國年）、Default_Month。
Namespace Global.DB.sysMenu

    Public Class LoginModule
        Implements IHttpModule

        Private Shared ReadOnly strKeys() As String = {"Login_UserName", "Default_UserName", "default_UnitNo", "Default_Year", "Default_Month"}

        Public Sub Init(ByVal parApp As HttpApplication) Implements IHttpModule.Init
            AddHandler parApp.PostAcquireRequestState, AddressOf SetSession
        End Sub

        Private Sub SetSession(ByVal sender As Object, ByVal e As EventArgs)
            Dim objSession As SessionState.HttpSessionState = HttpContext.Current.Session
            If objSession Is Nothing OrElse Not objSession.IsNewSession Then Exit Sub
            For Each strKey As String In strKeys
                objSession(strKey) = Configuration.ConfigurationManager.AppSettings(strKey)
            Next
        End Sub

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub

    End Class

End Namespace
