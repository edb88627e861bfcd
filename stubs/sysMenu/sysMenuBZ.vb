' 替代品（stand-in）：代替入口網站選單元件 DB.sysMenu 的 sysMenuBZ，只提供本程式呼叫的 Request。
Namespace Global.DB.sysMenu.DAT

    Public Class sysMenuBZ

        '取得目前要求的值（True：查詢字串；False：表單）
        Public Shared Function Request(ByVal parName As String, ByVal parQueryFlag As Boolean) As String
            With HttpContext.Current.Request
                Return If(parQueryFlag, .QueryString(parName), .Form(parName))
            End With
        End Function

    End Class

End Namespace
