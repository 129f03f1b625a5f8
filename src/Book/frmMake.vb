Namespace Book
''' <summary>
''' Lists every pair of material cards whose combined rank and group equal the given card's. It
''' tries all rank and group combinations through GetMixRank and GetMixGroup and adds a row for each
''' match with the group name, rank and CardList name of both cards. Then it shows and activates the
''' form.
''' </summary>
Public Class frmMake

    ''' <summary>
    ''' 指定カードになる素材カードの組み合わせを、カード一覧から探して表示します。
    ''' </summary>
    Public Sub Open(ByVal card As CardData)
        Dim lvwItem As ListViewItem

        labName.Text = card.Name
        lvw.Items.Clear()
        ' Each pair is listed once, with card 1 not after card 2 in rank, then group order.
        For r1 As Integer = MIN_RANK To MAX_RANK
            For g1 As Integer = MIN_GROUP To MAX_GROUP
                For r2 As Integer = r1 To MAX_RANK
                    For g2 As Integer = MIN_GROUP To MAX_GROUP
                        ' When both ranks are equal, only groups at or after g1 are taken. For
                        ' example, groups 2 and 5 at rank 4 appear once, as 2 then 5, never as 5
                        ' then 2.
                        If r2 = r1 And g2 < g1 Then Continue For
                        If GetMixRank(r1, r2) <> card.Rank Or GetMixGroup(g1, g2) <> card.GroupCode Then Continue For
                        lvwItem = New ListViewItem(GetGroupName(g1))
                        lvwItem.SubItems.Add(r1.ToString)
                        lvwItem.SubItems.Add(CardList(r1, g1).Name)
                        lvwItem.SubItems.Add(GetGroupName(g2))
                        lvwItem.SubItems.Add(r2.ToString)
                        lvwItem.SubItems.Add(CardList(r2, g2).Name)
                        lvw.Items.Add(lvwItem)
                    Next
                Next
            Next
        Next
        Me.Show()
        ' Activate brings the window to the front even when it was already shown.
        Me.Activate()
    End Sub
End Class
End Namespace
