Namespace Global.DB.Base.BIZ

    Public Class BaseBiz

        '西元日期轉民國日期 yyy/MM/dd；不是日期時原樣傳回
        Public Shared Function WDateToCDate(ByVal parDate As String) As String
            If Not IsDate(parDate) Then Return parDate
            Dim dtDate As Date = CDate(parDate)
            ' For a year of 2000, 2000 - 1911 = 89, which is padded to "089". InvariantCulture
            ' keeps "/" as the separator.
            Return Format(dtDate.Year - 1911, "000") & dtDate.ToString("/MM/dd", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
