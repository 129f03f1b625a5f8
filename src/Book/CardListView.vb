' Shows the card table in a grid with one column per rank and one row per group, and reports which
' card the user clicks. GridSet reads the shared CardList, so card data must be loaded before it
' runs.
Imports System.Windows.Forms

Namespace Book
Public Class CardListView
    Public Sub GridSet()
        Dim arrH(MAX_RANK) As String

        dgv.Columns.Add("ColumnH", "Type")
        dgv.Columns(0).Width = 42
        arrH(0) = "系列"
        For i As Integer = 1 To MAX_RANK
            dgv.Columns.Add("Column" & i.ToString(), i.ToString())
            dgv.Columns(i).Width = 112
            arrH(i) = i.ToString()
        Next
        dgv.Rows.Add(arrH)
        For i As Integer = MIN_GROUP To MAX_GROUP
            dgv.Rows.Add(GetGroupName(i))
        Next
        dgv.Columns(0).DefaultCellStyle.BackColor = Color.Gainsboro
        dgv.Rows(0).DefaultCellStyle.BackColor = Color.Gainsboro

        For i As Integer = MIN_RANK To MAX_RANK
            For j As Integer = MIN_GROUP To MAX_GROUP
                ' Column index equals the rank. The row is the group plus one because row 0 holds
                ' header labels. Cards with no own skill are marked pink.
                dgv.Item(i, j + 1).Value = CardList(i, j).Name
                If CardList(i, j).OwnSkill.Count = 0 Then
                    dgv.Item(i, j + 1).Style.BackColor = Color.Pink
                End If
            Next
        Next
    End Sub

    Public Event SelectedCard(ByVal sender As Object, ByVal card As CardData)
    Private Sub dgv_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellClick
        ' Row 0, column 0 and the grid's own -1 header indexes are labels, so only card cells
        ' raise the event. Listeners get a copy of the card.
        If e.ColumnIndex > 0 And e.RowIndex > 0 Then
            RaiseEvent SelectedCard(sender, GetCardData(e.ColumnIndex, e.RowIndex - 1))
        End If
    End Sub

End Class
End Namespace
