''' <summary>
''' Checks that Default.aspx, for mod 1 and 2, builds the MyFrame frameset whose top frame loads
''' FrmSearch.aspx with the same mod, and that a quote in mod is encoded as &amp;quot; inside src.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub DefaultShowsSearchInLowerFrame()
        Dim objWeb As New WebSession
        For Each strMod As String In {"1", "2"}
            Dim strHtml As String = objWeb.GetPage("Default.aspx?mod=" & strMod)
            Assert.Contains("id=""MyFrame""", strHtml)
            Assert.Contains("name=""topFrame""", strHtml)
            Assert.Contains("src=""FrmSearch.aspx?mod=" & strMod & """", strHtml)
        Next
        'mod 值中的引號留在 src 屬性內
        Assert.Contains("src=""FrmSearch.aspx?mod=1&quot;""", objWeb.GetPage("Default.aspx?mod=1"""))
    End Sub

End Class
