Namespace Global.AppCtrlSearch

    '左右兩個清單的選取控制項
    Public Class UCSelect
        Inherits System.Web.UI.UserControl

        Protected WithEvents LBTitle As Global.System.Web.UI.WebControls.Label
        Protected WithEvents LBUnSelect As Global.System.Web.UI.WebControls.ListBox
        Protected WithEvents LBSelect As Global.System.Web.UI.WebControls.ListBox
        Protected WithEvents BtnAdd As Global.System.Web.UI.WebControls.Button
        Protected WithEvents BtnRemove As Global.System.Web.UI.WebControls.Button

#Region "屬性"

        '標題
        Public WriteOnly Property SetLBTitle() As String
            Set(ByVal value As String)
                LBTitle.Text = value
            End Set
        End Property

        '移到已選取的值（逗號分隔）
        Public WriteOnly Property SelectFieldVal() As String
            Set(ByVal value As String)
                ' Appending an empty string turns Nothing into an empty string before the split.
                ' Values not found in the unselected list are skipped: unknown values, empty
                ' pieces and repeats of a value already moved. For example, "B,,A,B" moves B, then
                ' A. Items are appended in the order given, so that order becomes their order in
                ' the selected list.
                For Each strVal As String In Split(value & "", ",")
                    Dim objItem As ListItem = LBUnSelect.Items.FindByValue(strVal)
                    If objItem IsNot Nothing Then MoveItem(objItem, LBUnSelect, LBSelect)
                Next
            End Set
        End Property

        '1：唯讀；2：可異動
        Public WriteOnly Property UCReadFlag() As String
            Set(ByVal value As String)
                ' Only "1" disables the lists and buttons. Any other value enables all four,
                ' including Nothing, an empty string and "2".
                Dim bolEnabled As Boolean = value <> "1"
                LBUnSelect.Enabled = bolEnabled
                LBSelect.Enabled = bolEnabled
                BtnAdd.Enabled = bolEnabled
                BtnRemove.Enabled = bolEnabled
            End Set
        End Property

#End Region

#Region "方法"

        '未選取清單的資料（第一欄為值、第二欄為文字）
        Public Sub SetUnSelectDataSource(ByVal parDV As DataView)
            ' Both lists are cleared, so any earlier selection is lost. Set SelectFieldVal after
            ' this call, not before, to restore the selection.
            LBUnSelect.Items.Clear()
            LBSelect.Items.Clear()
            For Each drv As DataRowView In parDV
                ' Column 0 becomes the item value and column 1 its text. Concatenating with an
                ' empty string turns DBNull into an empty string.
                LBUnSelect.Items.Add(New ListItem(drv(1) & "", drv(0) & ""))
            Next
        End Sub

        '已選取的項目，依清單順序（第一欄為值）
        Public Function GetSelectDataSource() As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("FieldVal")
            dt.Columns.Add("FieldName")
            For Each objItem As ListItem In LBSelect.Items
                ' Rows follow the selected list's current order. An empty selection gives a table
                ' with both columns and no rows.
                dt.Rows.Add(objItem.Value, objItem.Text)
            Next
            Return dt
        End Function

#End Region

#Region "事件"

        Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
            MoveSelected(LBUnSelect, LBSelect)
        End Sub

        Private Sub BtnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnRemove.Click
            MoveSelected(LBSelect, LBUnSelect)
        End Sub

        Private Sub MoveSelected(ByVal parFrom As ListBox, ByVal parTo As ListBox)
            ' ToList takes a copy of the selected items first, because MoveItem removes items from
            ' parFrom.Items while the loop runs.
            For Each objItem As ListItem In parFrom.Items.Cast(Of ListItem).Where(Function(x) x.Selected).ToList()
                MoveItem(objItem, parFrom, parTo)
            Next
        End Sub

        Private Sub MoveItem(ByVal parItem As ListItem, ByVal parFrom As ListBox, ByVal parTo As ListBox)
            parFrom.Items.Remove(parItem)
            ' The item arrives in the other list unselected. Without this, the next click on the
            ' opposite button would move it straight back.
            parItem.Selected = False
            parTo.Items.Add(parItem)
        End Sub

#End Region

    End Class

End Namespace
