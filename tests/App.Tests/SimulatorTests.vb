''' <summary>
''' xUnit tests that drive Form1 directly and check its results through its controls and the shared
''' card functions. xUnit builds a new instance for each test. The constructor makes a fresh
''' temporary folder holding a copy of Card.dat and makes it the current directory, so files the
''' form reads or writes by relative name land there. Dispose closes every open form and deletes
''' that folder. ClickCard and ClickStockRow raise the protected click handlers through reflection
''' so the form's own event code runs.
''' </summary>
Public Class SimulatorTests
    Implements IDisposable

    ''' <summary>
    ''' A random name keeps each test's folder separate from the others.
    ''' </summary>
    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    ''' <summary>
    ''' The recipe file is read back with this encoding to compare its Japanese text.
    ''' </summary>
    Private ReadOnly sjis As Text.Encoding = Text.Encoding.GetEncoding("shift_jis")

    ' Each test works in its own folder holding the shipped Card.dat, as the program does.
    Public Sub New()
        IO.Directory.CreateDirectory(dir)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Card.dat"), IO.Path.Combine(dir, "Card.dat"))
        Environment.CurrentDirectory = dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The array is a snapshot, because disposing a form removes it from OpenForms while the
        ' loop runs.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            f.Dispose()
        Next
        ' Leave the folder first so it is no longer the working directory when it is deleted.
        Environment.CurrentDirectory = IO.Path.GetTempPath()
        IO.Directory.Delete(dir, True)
    End Sub

    Private Function Start() As Form1
        Dim f As New Form1
        f.Show()
        Return f
    End Function

    Private Sub ClickCard(ByVal f As Form1, ByVal rank As Integer, ByVal group As Integer)
        ' DataGridViewCellEventArgs takes the column, then the row. Rank is the column and group
        ' plus one is the row, so ClickCard(f, 3, 0) hits column 3, row 1.
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(f.clv.dgv, New Object() {New DataGridViewCellEventArgs(rank, group + 1)})
    End Sub

    Private Sub ClickStockRow(ByVal f As Form1, ByVal row As Integer)
        ' The row is selected before Click is raised so the handler sees it as the current item.
        f.lvw.Items(row).Selected = True
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(f.lvw, New Object() {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub GridShowsAllCardsPinkWhereNoOwnSkill()
        Dim f = Start()
        Dim pink As Integer = 0
        For r As Integer = 1 To 8
            For g As Integer = 0 To 11
                Dim cell = f.clv.dgv.Item(r, g + 1)
                Assert.Equal(GetGroupName(g) & r, cell.Value)
                ' A cell is pink exactly when its card has no own skills.
                Assert.Equal(CardList(r, g).OwnSkill.Count = 0, cell.Style.BackColor = Color.Pink)
                If cell.Style.BackColor = Color.Pink Then pink += 1
            Next
        Next
        ' Twelve group rows plus one more row.
        Assert.Equal(13, f.clv.dgv.RowCount)
        ' Of the 96 cards, at least one and not all are pink.
        Assert.InRange(pink, 1, 95)
    End Sub

    <Fact>
    Public Sub ClickedCardsFillSlotsAndMix()
        Dim f = Start()
        ' The first click fills only slot 1; the second fills slot 2 and produces the mixed card.
        ClickCard(f, 3, 0)
        Assert.Equal("ゼリー3", f.cvw1.Card.Name)
        Assert.True(f.cvw2.IsEmpty)
        Assert.True(f.cvwMix.IsEmpty)
        ClickCard(f, 4, 5)
        Assert.Equal("水4", f.cvw2.Card.Name)
        Assert.Equal("Rank5", f.cvwMix.labRank.Text)
        Assert.Equal("精霊", f.cvwMix.labGroup.Text)
        Assert.Equal("精霊5", f.cvwMix.labName.Text)
        Assert.Equal(f.cvwMix.Card.OwnSkill.Select(Function(s) s.SkillText), f.cvwMix.ssl.lstOwn.Items.Cast(Of String))
        Assert.Equal(f.cvwMix.Card.GainSkill.Select(Function(s) s.SkillText), f.cvwMix.ssl.lstGain.Items.Cast(Of String))
        Assert.NotEmpty(f.cvwMix.ssl.lstOwn.Items)
        Assert.Equal("20,000", f.txtCost.Text)
    End Sub

    <Fact>
    Public Sub MixRerollsAndRankButtonsSetSkillCap()
        Dim f = Start()
        ClickCard(f, 3, 0)
        ClickCard(f, 4, 5)
        Dim first = f.cvwMix.Card
        f.btnMix.PerformClick()
        ' Mixing again builds a new card object of the same name.
        Assert.NotSame(first, f.cvwMix.Card)
        Assert.Equal("精霊5", f.cvwMix.Card.Name)
        ' The cost rises from 20,000 to 40,000, so each mix here adds the same amount.
        Assert.Equal("40,000", f.txtCost.Text)

        ' Two cards of 12 own skills each give 7 to draw into ゼリー3, which holds 2 already.
        For Each c In {Tuple.Create(f.rbtC, 4), Tuple.Create(f.rbtS, 6), Tuple.Create(f.rbtG, 8)}
            ' Each rank button sets the owned-skill cap of the result: C gives 4, S gives 6, G
            ' gives 8.
            c.Item1.Checked = True
            For slot As Integer = 1 To 2
                Dim card = GetCardData(slot, 0)
                For i As Integer = 1 To 10
                    card.AddSkill(CCardSkill("Lv1/技" & slot & "の" & i & "+1"))
                Next
                ' Slots are set directly, bypassing clicks, so each card carries the ten extra
                ' skills.
                If slot = 1 Then f.cvw1.Card = card Else f.cvw2.Card = card
            Next
            f.btnMix.PerformClick()
            Assert.Equal("ゼリー3", f.cvwMix.Card.Name)
            Assert.Equal(c.Item2, f.cvwMix.Card.OwnSkill.Count)
        Next
    End Sub

    <Fact>
    Public Sub StockAddsResultWritesRecipeAndClearsSlots()
        Dim f = Start()
        ClickCard(f, 3, 0)
        ClickCard(f, 4, 5)
        f.btnStock.PerformClick()
        Assert.Equal(1, f.lvw.Items.Count)
        Assert.Equal("精霊", f.lvw.Items(0).Text)
        Assert.Equal("精霊5", f.lvw.Items(0).SubItems(2).Text)
        ' Stocking appends exactly one recipe line in the form "slot1 + slot2 → result".
        Dim line = Assert.Single(IO.File.ReadAllLines("レシピ.txt", sjis))
        Assert.Matches("^ゼリー3\(.+\) \+ 水4\(.+\) → 精霊5\(.+\)$", line)
        Assert.True(f.cvw1.IsEmpty And f.cvw2.IsEmpty And f.cvwMix.IsEmpty)
    End Sub

    <Fact>
    Public Sub StockRowFillsSlotAndDeleteRemovesIt()
        Dim f = Start()
        ClickCard(f, 3, 0)
        ClickCard(f, 4, 5)
        f.btnStock.PerformClick()
        ' Clicking ゼリー1 twice fills both slots, giving ゼリー2 as the second stocked row.
        ClickCard(f, 1, 0)
        ClickCard(f, 1, 0)
        f.btnStock.PerformClick()
        ClickStockRow(f, 1)
        Assert.Equal("ゼリー2", f.cvw1.Card.Name)
        ' Delete removes the selected second row, leaving the first entry, 精霊5.
        f.btnDel.PerformClick()
        Assert.Equal("精霊5", Assert.Single(f.lvw.Items.Cast(Of ListViewItem)).SubItems(2).Text)
    End Sub

    <Fact>
    Public Sub ClearButtonsEmptySlotsAndResetZeroesCost()
        Dim f = Start()
        ClickCard(f, 3, 0)
        ClickCard(f, 4, 5)
        f.btnClear1.PerformClick()
        Assert.True(f.cvw1.IsEmpty)
        ' Clearing a slot also blanks its labels and skill lists, and leaves the other slot as it
        ' was.
        Assert.Equal("", f.cvw1.labName.Text)
        Assert.Empty(f.cvw1.ssl.lstOwn.Items)
        Assert.False(f.cvw2.IsEmpty)
        f.btnClear2.PerformClick()
        Assert.True(f.cvw2.IsEmpty)
        f.btnCostReset.PerformClick()
        Assert.Equal("0", f.txtCost.Text)
    End Sub

    <Fact>
    Public Sub ClosingWritesStockAndNextStartReadsIt()
        Dim f = Start()
        ' ゼリー8 plus ゼリー8 stays ゼリー8, since rank is capped at 8, and that card has no own skills.
        ClickCard(f, 8, 0)
        ClickCard(f, 8, 0)
        Assert.Empty(f.cvwMix.Card.OwnSkill)
        Dim gain = f.cvwMix.Card.GainSkill.Select(Function(s) s.SkillText).ToArray()
        f.btnStock.PerformClick()
        ' Closing the form is what writes Stock.dat, which the next Form1 reads at start.
        f.Close()
        Assert.True(IO.File.Exists("Stock.dat"))
        Dim f2 = Start()
        Assert.Equal("ゼリー8", Assert.Single(f2.lvw.Items.Cast(Of ListViewItem)).SubItems(2).Text)
        ' An empty skill list comes back empty.
        ClickStockRow(f2, 0)
        Assert.Empty(f2.cvw1.Card.OwnSkill)
        Assert.Equal(gain, f2.cvw1.Card.GainSkill.Select(Function(s) s.SkillText))
    End Sub

    <Fact>
    Public Sub MakeOpensPairsForSlot1Card()
        Dim f = Start()
        ClickCard(f, 5, 7)
        ' The make button opens frmMake for the card in slot 1.
        f.btnMake.PerformClick()
        Dim m = Assert.Single(Application.OpenForms.OfType(Of frmMake))
        Assert.Equal("精霊5", m.labName.Text)
        Dim rows = m.lvw.Items.Cast(Of ListViewItem).Select(Function(it) it.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()).ToList()
        Assert.Contains(rows, Function(r) String.Join(",", r) = "精霊,4,精霊4,死,4,死4")
        For Each r In rows
            ' Every listed pair must combine to rank 5 and group 7.
            Assert.Equal(5, GetMixRank(CInt(r(1)), CInt(r(4))))
            Assert.Equal(7, GetMixGroup(GetGroupCode(r(0)), GetGroupCode(r(3))))
        Next
    End Sub

    <Fact>
    Public Sub WindowComesBackWhereItWasClosed()
        Dim f = Start()
        f.Location = New Point(123, 45)
        f.Close()
        ' The new window opens where the last one closed.
        Assert.Equal(New Point(123, 45), Start().Location)
    End Sub

    <Theory>
    <InlineData(1, 5, 6)>
    <InlineData(9, 11, 10)>
    <InlineData(9, 4, 4)>
    <InlineData(3, 10, 10)>
    <InlineData(11, 2, 3)>
    <InlineData(8, 11, 0)>
    Public Sub MixGroup(ByVal g1 As Integer, ByVal g2 As Integer, ByVal expected As Integer)
        Assert.Equal(expected, GetMixGroup(g1, g2))
        ' Swapping the two groups must give the same result.
        Assert.Equal(expected, GetMixGroup(g2, g1))
    End Sub

    <Theory>
    <InlineData(3, 4, 5)>
    <InlineData(8, 7, 8)>
    Public Sub MixRankIsCappedAt8(ByVal r1 As Integer, ByVal r2 As Integer, ByVal expected As Integer)
        ' Ranks 3 and 4 give 5; ranks 8 and 7 stay at 8.
        Assert.Equal(expected, GetMixRank(r1, r2))
    End Sub

    <Theory>
    <InlineData(1, 0, 1)>
    <InlineData(3, 5, 4)>
    Public Sub MixSkillCount(ByVal s1 As Integer, ByVal s2 As Integer, ByVal expected As Integer)
        ' Counts 1 and 0 give 1; counts 3 and 5 give 4.
        Assert.Equal(expected, GetMixSkillCount(s1, s2))
    End Sub

    <Theory>
    <InlineData("Lv2/X+3", "2", "X", 3)>
    <InlineData("Lv10/攻撃-4", "10", "攻撃", -4)>
    Public Sub SkillTextParses(ByVal text As String, ByVal lv As String, ByVal name As String, ByVal num As Integer)
        ' The text splits into level, name and signed number, and SkillText rebuilds the exact
        ' input.
        Dim s = CCardSkill(text)
        Assert.Equal(lv, s.Lv)
        Assert.Equal(name, s.Name)
        Assert.Equal(num, s.Num)
        Assert.Equal(text, s.SkillText)
    End Sub

    <Fact>
    Public Sub ReadCardDataReadsShippedTable()
        ' Fills CardList from the Card.dat copied into the test folder.
        ReadCardData()
        For r As Integer = 1 To 8
            For g As Integer = 0 To 11
                Dim c = CardList(r, g)
                Assert.Equal(r, c.Rank)
                Assert.Equal(g, c.GroupCode)
                Assert.True(c.OwnSkill.Count + c.GainSkill.Count >= 2)
                ' The first seven statuses each carry a rank code from 0 to 7.
                Assert.All(c.Status.Take(7), Sub(s) Assert.InRange(s.RankCode, 0, 7))
            Next
        Next
        Dim z = CardList(8, 0)
        Assert.Equal("ゼリー8", z.Name)
        ' ゼリー8 is checked value by value against the shipped table.
        Assert.Equal({80, 81, 82, 83, 84, 85, 86}, z.Status.Take(7).Select(Function(s) s.Num))
        Assert.Equal("SS", z.Status(0).Rank)
        Assert.Empty(z.OwnSkill)
        Assert.Equal({"Lv2/魔力+8", "Lv3/回復+9"}, z.GainSkill.Select(Function(s) s.SkillText))
    End Sub
End Class
