' Shows one card's group, rank, name and skills, and refreshes the display whenever a card is
' assigned. A card that is Nothing or has no name counts as empty, and an empty card blanks the
' display instead of filling it. Clear empties the held card object itself and then blanks the
' display.
Namespace Book
Public Class CardView

    ''' <summary>
    ''' データを取得・設定します
    ''' </summary>
    Public Property Card() As CardData
        Get
            Return _CurCard
        End Get
        Set(ByVal value As CardData)
            _CurCard = value
            ' Assigning re-renders at once, so callers only need ViewUpdate after changing the
            ' held card in place.
            Me.ViewUpdate()
        End Set
    End Property
    Private _CurCard As New CardData

    ''' <summary>
    ''' スキルの有効/無効を設定します。
    ''' </summary>
    Public Property SkillEnabled() As Boolean
        Get
            Return ssl.SkillEnabled
        End Get
        Set(ByVal value As Boolean)
            ssl.SkillEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' データが設定されているか調べます
    ''' </summary>
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            If _CurCard Is Nothing Then Return True
            ' A Name of Nothing or "" makes the card empty even when its other fields are set.
            Return String.IsNullOrEmpty(_CurCard.Name)
        End Get
    End Property

    ''' <summary>
    ''' データを更新します。
    ''' </summary>
    Public Sub ViewUpdate()
        If Me.IsEmpty Then
            Me.ViewClear()
            Exit Sub
        End If
        Me.labGroup.Text = Me._CurCard.GroupName
        ' Rank 3 shows as "Rank3", with no space.
        Me.labRank.Text = "Rank" & Me._CurCard.Rank.ToString
        Me.labName.Text = Me._CurCard.Name
        Me.ssl.ViewSkill(Me._CurCard.GainSkill, Me._CurCard.OwnSkill)
    End Sub

    ''' <summary>
    ''' データを空にします。
    ''' </summary>
    Public Sub Clear()
        ' Empties the held object rather than replacing it, so anyone holding the same card sees
        ' it cleared.
        If _CurCard IsNot Nothing Then _CurCard.Clear()
        Me.ViewClear()
    End Sub

    ''' <summary>
    ''' 表示を消去します。
    ''' </summary>
    Public Sub ViewClear()
        Me.labGroup.Text = Nothing
        Me.labRank.Text = Nothing
        Me.labName.Text = Nothing
        Me.ssl.ViewClear()
    End Sub
End Class
End Namespace
