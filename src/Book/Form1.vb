' Runs a card-fusion calculator window that keeps a stock of owned cards in a text file and
' combines two chosen cards into a predicted result. On load it reads the master card data and the
' saved stock. Cards from the grid or the stock list fill two input slots through CardSet, and
' each complete pair runs CardMix, which builds the result card and adds its cost to a running
' total. Storing a result appends it to the stock and logs a recipe line. The stock file is
' rewritten when the form closes.
Namespace Book
Public Class Form1

    '合成相手を保存するリスト
    Private CardStock As New List(Of CardData)

    'コスト
    Private iCost As Integer = 0

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The card table is allocated with bounds 8 and 11, so 9 by 12 entries, before
        ' ReadCardData fills it and before the grid and stock list are built from it.
        BookCal.CardList = New CardData(8, 11) {}
        BookCal.ReadCardData()
        clv.GridSet()
        ReadStockData()
        ViewStock()

    End Sub
    '■ストックデータの読み込み
    Private Sub ReadStockData()
        ' With no stock file yet, the stock starts empty and the first save on close creates the
        ' file.
        If System.IO.File.Exists(STOCK_FILE) = False Then
            Exit Sub
        End If
        Dim i As Integer, j As Integer, k As Integer
        Dim sr As New System.IO.StreamReader(STOCK_FILE, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim strLine As String
        Dim fields() As String
        Dim card As CardData
        ' Each card takes five lines: rank,group,name; the status ranks; the status numbers; the
        ' gain skills; the own skills. The file must hold whole five-line records.
        Do Until sr.EndOfStream = True
            card = New CardData

            strLine = sr.ReadLine
            fields = strLine.Split(","c)
            card.Rank = CInt(fields(0))
            card.GroupName = fields(1)
            card.Name = fields(2)

            strLine = sr.ReadLine
            fields = strLine.Split(","c)
            ' The status lines need at least Status.Length comma fields. Integer.Parse throws on a
            ' non-numeric number field.
            For i = 0 To card.Status.Length - 1
                card.Status(i).Rank = fields(i)
            Next

            strLine = sr.ReadLine
            fields = strLine.Split(","c)
            For j = 0 To card.Status.Length - 1
                card.Status(j).Num = Integer.Parse(fields(j))
            Next

            strLine = sr.ReadLine
            ' RemoveEmptyEntries turns the blank line written for a card with no skills into an
            ' empty list.
            fields = strLine.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            For k = 0 To fields.Length - 1
                card.GainSkill.Add(BookCal.CCardSkill(fields(k)))
            Next k

            strLine = sr.ReadLine
            fields = strLine.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            For k = 0 To fields.Length - 1
                card.OwnSkill.Add(BookCal.CCardSkill(fields(k)))
            Next k

            CardStock.Add(card)
        Loop

        sr.Close()
        sr.Dispose()

    End Sub
    '■ストックデータの書き込み
    Private Sub WriteStockData()
        Dim strLine As String
        ' Append is False, so the file is overwritten in the same five-line layout that
        ' ReadStockData parses.
        Dim sw As New System.IO.StreamWriter(STOCK_FILE, False, System.Text.Encoding.GetEncoding("shift_jis"))

        For Each card As CardData In CardStock
            strLine = card.Rank.ToString()
            strLine &= "," & card.GroupName
            strLine &= "," & card.Name
            sw.WriteLine(strLine)

            strLine = card.Status(0).Rank
            For i = 1 To card.Status.Length - 1
                strLine &= "," & card.Status(i).Rank
            Next
            sw.WriteLine(strLine)

            strLine = card.Status(0).Num.ToString
            For j = 1 To card.Status.Length - 1
                strLine &= "," & card.Status(j).Num.ToString
            Next
            sw.WriteLine(strLine)

            ' Starting from Nothing, no comma goes before the first skill, and an empty skill list
            ' writes a blank line. A comma inside SkillText would split into extra skills when
            ' read back.
            strLine = Nothing
            For Each sk As CardSkill In card.GainSkill
                If Not String.IsNullOrEmpty(strLine) Then strLine &= ","
                strLine &= sk.SkillText
            Next
            sw.WriteLine(strLine)

            strLine = Nothing
            For Each sk As CardSkill In card.OwnSkill
                If Not String.IsNullOrEmpty(strLine) Then strLine &= ","
                strLine &= sk.SkillText
            Next
            sw.WriteLine(strLine)

        Next

        sw.Close()
        sw.Dispose()

    End Sub
    '■カードセット
    Private Sub CardSet(ByVal clsCard As CardData)
        ' Fills slot 1 first. After that, every new card replaces slot 2 while slot 1 stays.
        If cvw1.IsEmpty = True Then
            cvw1.Card = clsCard
        Else
            cvw2.Card = clsCard
        End If
        CardMix()
    End Sub
    '■カードの合成
    Private Sub CardMix()
        '未設定ならクリアして終了
        If cvw1.IsEmpty = True Or cvw2.IsEmpty = True Then
            cvwMix.Clear()
            Exit Sub
        End If

        Dim cmb As CardData
        Dim soulSkill As CardSkill
        Dim iCount As Integer = 0
        ' iMixNum is the cap on the result's own skills: 4 by default, raised to 6 or 8 by the
        ' radio buttons below.
        Dim i As Integer, id As Integer, iMixNum As Integer = 4, iRank As Integer, iGroup As Integer, iSkillCount As Integer
        Dim soulSkillStock As New List(Of CardSkill)
        Dim rd As New Random

        '合成ステータスの計算----------------------------------------------------------------------------------------
        ''合成後ランクの計算
        iRank = BookCal.GetMixRank(cvw1.Card.Rank, cvw2.Card.Rank)
        ''合成後系列コードの取得
        iGroup = BookCal.GetMixGroup(cvw1.Card.GroupCode, cvw2.Card.GroupCode)
        ''合成後カードデータの取得
        cmb = BookCal.GetCardData(iRank, iGroup)

        iSkillCount = BookCal.GetMixSkillCount(cvw1.Card.OwnSkill.Count, cvw2.Card.OwnSkill.Count)

        '合成結果ステータスの計算-------------------------------------------------------------------------------

        soulSkillStock.AddRange(cvw1.Card.OwnSkill)
        soulSkillStock.AddRange(cvw2.Card.OwnSkill)

        ' Pooled skills get level "0" before they move into the result or into its gain list.
        For i = 0 To soulSkillStock.Count - 1
            'スキルレベルをゼロリセット
            soulSkillStock(i).Lv = "0"
        Next
        '部門と見習のスキルマックス数はスキル引継ぎ前に更新
        Select Case True
            Case rbtS.Checked   '部門
                iMixNum = 6
            Case rbtG.Checked   '見習
                iMixNum = 8
            Case Else
                '兵士の場合、引継ぎスキルマックスは４個で計算済
        End Select

        ' Ends when iSkillCount new skills are added, the pool runs dry, or the result reaches
        ' iMixNum. If the base card already has iMixNum skills, nothing moves over and the whole
        ' pool becomes gain skills.
        Do While iCount < iSkillCount
            '新しい素材からスキルをランダムにひとつ取得する
            If soulSkillStock.Count <= 0 Or cmb.OwnSkill.Count >= iMixNum Then
                Exit Do
            End If
            ' Each pick is random and removed from the pool, so a skill is tried at most once.
            id = rd.Next(soulSkillStock.Count)
            soulSkill = soulSkillStock(id)
            soulSkillStock.RemoveAt(id)

            '新しいスキルをすでに持っている場合、強い方の能力で上書き
            For i = 0 To cmb.OwnSkill.Count - 1
                ' A skill whose name the result already has replaces it only when its Num is
                ' higher. It does not count toward iSkillCount, and it leaves the pool either way.
                If cmb.OwnSkill(i).Name = soulSkill.Name Then
                    If cmb.OwnSkill(i).Num < soulSkill.Num Then
                        cmb.OwnSkill(i) = soulSkill
                    End If
                    GoTo MixSkipJump
                End If
            Next i
            'カードスペースに余裕がある時
            cmb.AddSkill(soulSkill)
            ' Example: inputs with 3 and 2 own skills give a pool of 5. With iSkillCount 2 and no
            ' name clashes, two picks are added and the other 3 become gain skills.
            iCount += 1

MixSkipJump:
        Loop

        'ギャインスキルリストを設定
        cmb.GainSkill.AddRange(soulSkillStock)

        cvwMix.Card = cmb

        'コスト追加
        AddCost(BookCal.GetMixCost(cmb.Rank))

    End Sub
    '■在庫一覧の表示
    Private Sub ViewStock()
        lvw.Items.Clear()
        Dim lvwItem As ListViewItem

        ' List rows follow CardStock order, so a selected row index is also the stock index used
        ' by lvw_Click and btnDel_Click. Each own skill adds one more column.
        For Each card As CardData In CardStock
            lvwItem = New ListViewItem
            lvwItem.Text = card.GroupName
            lvwItem.SubItems.Add(card.Rank.ToString)
            lvwItem.SubItems.Add(card.Name)
            For Each skill As CardSkill In card.OwnSkill
                lvwItem.SubItems.Add(skill.SimpleSkillText)
            Next
            lvw.Items.Add(lvwItem)
        Next

    End Sub
    '■在庫データの追加
    Private Sub AddStock(ByVal cCard As CardData)
        CardStock.Add(cCard)
        ViewStock()
    End Sub
    '■在庫の削除
    Private Sub DelStock(ByVal iIndex As Integer)
        ' Callers pass SelectedIndices values, which are never negative, so only the upper bound
        ' is checked.
        If iIndex >= CardStock.Count Then Exit Sub
        CardStock.RemoveAt(iIndex)
        ViewStock()
    End Sub
    '■コスト表示
    Private Sub ViewCost()
        ' The "#,0" format groups thousands with no decimals, so 12345 shows as "12,345".
        txtCost.Text = iCost.ToString("#,0")
    End Sub
    '■コスト追加
    Private Sub AddCost(ByVal iAdd As Integer)
        iCost += iAdd
        ViewCost()
    End Sub
    '■コストクリア
    Private Sub ClearCost()
        iCost = 0
        ViewCost()
    End Sub
    '■レシピの記録
    Private Sub AddRcp()

        ' Appends one line per recipe, shaped like "A(card/s2) + B(card) → C(card/s2)".
        Dim sw As New System.IO.StreamWriter(RCP_FILE, True, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim strLine As String, skills As String

        strLine = Nothing
        skills = Nothing

        strLine &= cvw1.Card.Name & "("
        skills = Nothing
        For Each skill As CardSkill In cvw1.Card.OwnSkill
            If Not String.IsNullOrEmpty(skills) Then skills &= "/"
            skills &= skill.SimpleSkillText
        Next
        strLine &= skills & ")"

        strLine &= " + "

        strLine &= cvw2.Card.Name & "("
        skills = Nothing
        For Each skill As CardSkill In cvw2.Card.OwnSkill
            If Not String.IsNullOrEmpty(skills) Then skills &= "/"
            skills &= skill.SimpleSkillText
        Next
        strLine &= skills & ")"

        strLine &= " → "

        strLine &= cvwMix.Card.Name & "("
        skills = Nothing
        For Each skill As CardSkill In cvwMix.Card.OwnSkill
            If Not String.IsNullOrEmpty(skills) Then skills &= "/"
            skills &= skill.SimpleSkillText
        Next
        strLine &= skills & ")"

        sw.WriteLine(strLine)

        sw.Close()
        sw.Dispose()


    End Sub

    Private Sub btnClear1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear1.Click
        cvw1.Clear()
    End Sub

    Private Sub btnClear2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear2.Click
        cvw2.Clear()
    End Sub

    Private Sub btnMix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMix.Click
        cvwMix.Clear()
        ' Refresh repaints the cleared result before CardMix rolls a new random skill transfer.
        Refresh()
        CardMix()
    End Sub

    Private Sub btnStock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStock.Click

        If cvwMix.IsEmpty = True Then
            Exit Sub
        End If
        ' The stock gets a new CardData built from the result. AddRcp must run before the slots
        ' are cleared, because it reads all three slots.
        AddStock(New CardData(cvwMix.Card))
        AddRcp()
        cvw1.Clear()
        cvw2.Clear()
        cvwMix.Clear()
    End Sub

    Private Sub lvw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lvw.Click
        If lvw.SelectedIndices.Count = 0 Then Exit Sub
        ' The chosen stock card stays in the stock, and a new CardData built from it goes into a
        ' slot.
        CardSet(New CardData(CardStock(lvw.SelectedIndices(0))))
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        If lvw.SelectedIndices.Count = 0 Then Exit Sub
        DelStock(lvw.SelectedIndices(0))
    End Sub

    Private Sub btnCostReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCostReset.Click
        ClearCost()
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        '書き込み
        WriteStockData()
    End Sub

    Private Sub clv_SelectedCard(ByVal sender As System.Object, ByVal card As Book.CardData) Handles clv.SelectedCard
        ' Grid picks take the same slot-filling path as stock picks.
        CardSet(card)
    End Sub
    Private Sub btnMake_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMake.Click

        ' Passes slot 1's card even when that slot has been cleared.
        frmMake.Open(cvw1.Card)

    End Sub
End Class

End Namespace
