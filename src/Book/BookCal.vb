' Loads a rank-by-group table of cards from a tab-separated Shift-JIS file and holds the rules for
' combining two cards. ReadCardData must run first: it fills the shared CardList array, which
' GetCardData copies from and other code reads directly. Groups and states are stored as indexes
' into the comma-separated GROUPNAME and STATENAME lists, and the lookup functions convert between
' index and text. The mix functions compute the group, rank, skill count and costs of a card made
' from two others. CardSkill parses and formats skill text of the form
' Lv<level>/<name><sign><digit>.
Namespace Book
Module BookCal
    Public Const CARD_FILE As String = "Card.dat"
    Public Const STOCK_FILE As String = "Stock.dat"
    Public Const RCP_FILE As String = "レシピ.txt"
    Public Const MIN_RANK As Integer = 1
    Public Const MAX_RANK As Integer = 8
    Public Const MIN_SKILL As Integer = 0
    Public Const MAX_SKILL As Integer = 8
    Public Const MIN_GROUP As Integer = 0
    Public Const MAX_GROUP As Integer = 11
    Public Const GROUPNAME As String = "ゼリー,植物,昆虫,人形,動物,水,甲羅,精霊,猛者,死,悪魔,羽"
    Public Const MIN_STATE As Integer = 0
    Public Const MAX_STATE As Integer = 7
    Public Const STATENAME As String = "F,E,D,C,B,A,S,SS"
    Public Const STATE_COUNT As Integer = 7
    ''' <summary>
    ''' Indexed as (rank, group); row 0 is allocated but never filled, because ranks start at
    ''' MIN_RANK.
    ''' </summary>
    Public CardList(,) As CardData = Nothing

    ''' <summary>
    ''' The file has one block per rank: four skipped lines, then a record for each of the twelve
    ''' groups, then one blank line. Any layout mismatch throws out of the loop, and CardList stays
    ''' partly filled.
    ''' </summary>
    Public Sub ReadCardData()
        Dim sr As New IO.StreamReader(CARD_FILE, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim sLine As String
        Dim fields() As String
        Dim i As Integer, j As Integer
        Try
            ' Bounds are inclusive, so this is 9 by 12 with rank 0 unused.
            ReDim CardList(MAX_RANK, MAX_GROUP)
            '1行目はヘッダー行
            For i = MIN_RANK To MAX_RANK
                ' The four lines before each rank block are discarded unread.
                sr.ReadLine()
                sr.ReadLine()
                sr.ReadLine()
                sr.ReadLine()
                For j = MIN_GROUP To MAX_GROUP
                    Dim c As New CardData
                    c.Rank = i
                    ' Record line: name, group name, seven status numbers in fields 2 to 8, then
                    ' the first skill in field 9.
                    fields = sr.ReadLine().Split(ControlChars.Tab)
                    c.Name = fields(0)
                    c.GroupName = fields(1)
                    For K As Integer = 0 To STATE_COUNT - 1
                        c.Status(K).Num = CInt(fields(K + 2))
                    Next
                    c.AddSkill(CCardSkill(fields(9)))
                    ' Reads at most MAX_SKILL+1 further skill lines, and stops after the first
                    ' line that has more than one tab field.
                    For K As Integer = 0 To MAX_SKILL
                        fields = sr.ReadLine().Split(ControlChars.Tab)
                        c.AddSkill(CCardSkill(fields(0)))
                        If fields.Length > 1 Then Exit For
                    Next
                    '行揃えも兼ねてる
                    sLine = sr.ReadLine()
                    ' Skips lines until the first character is a state name such as "A" or "S", so
                    ' the status-rank line is found even if extra lines come before it; that line
                    ' then gives seven rank letters.
                    While GetStateCode(sLine.Substring(0, 1)) < 0
                        sLine = sr.ReadLine()
                    End While
                    fields = sLine.Split(ControlChars.Tab)
                    For K As Integer = 0 To STATE_COUNT - 1
                        c.Status(K).Rank = fields(K)
                    Next
                    CardList(i, j) = c
                Next
                'この空行は読み捨て
                sr.ReadLine()
            Next

        Finally
            ' Runs even when parsing throws, so the file handle is always released.
            sr.Close()
            sr.Dispose()
        End Try
    End Sub

    Public Function GetCardData(ByVal rank As Integer, ByVal group As Integer) As CardData
        ' Returns a copy so callers can edit the card without changing CardList; the skill objects
        ' are still shared.
        Return New CardData(CardList(rank, group))
    End Function
    ''' <summary>
    ''' Given two values in 0..2, returns the value if both match, otherwise the third one; for
    ''' example (0,2) gives 1.
    ''' </summary>
    Private Function GetSection(ByVal iSec1 As Integer, ByVal iSec2 As Integer) As Integer
        If iSec1 = iSec2 Then Return iSec1
        For i As Integer = 0 To 2
            If (i <> iSec1 And i <> iSec2) Then Return i
        Next
        Return 0
    End Function
    Public Function GetGroupName(ByVal iCode As Integer) As String
        Return GROUPNAME.Split(","c)(iCode)
    End Function
    Public Function GetGroupCode(ByVal sName As String) As Integer
        Return Array.IndexOf(GROUPNAME.Split(","c), sName)
    End Function
    Public Function GetStateName(ByVal iCode As Integer) As String
        Return STATENAME.Split(","c)(iCode)
    End Function
    Public Function GetStateCode(ByVal sName As String) As Integer
        Return Array.IndexOf(STATENAME.Split(","c), sName)
    End Function

    ''' <summary>
    ''' Groups fall into four sections of three by index: 0-2, 3-5, 6-8 and 9-11.
    ''' </summary>
    Public Function GetMixGroup(ByVal iG1 As Integer, ByVal iG2 As Integer) As Integer
        '戻り値のグループは、同一セクションならそこ、複数セクションなら猛者、死、悪魔、とする
        Dim section1 As Integer = Int(iG1 / 3)
        Dim section2 As Integer = Int(iG2 / 3)
        ' For example, groups 1 and 5: sections 0 and 1 give section 2, places 1 and 2 give place
        ' 0, so the result is 2*3+0 = 6.
        If section1 < 3 And section2 < 3 Then
            'セクション内での配置
            Dim place As Integer = GetSection(iG1 Mod 3, iG2 Mod 3)
            Dim section As Integer = GetSection(section1, section2)
            Return section * 3 + place
        ElseIf section1 = 3 And section2 = 3 Then
            'セクション3も同じ
            Dim place As Integer = GetSection(iG1 Mod 3, iG2 Mod 3)
            ' Both in the last section: for example, 9 and 11 give place 1, so the result is 10.
            Return section1 * 3 + place
        Else
            ' pivot1 is whichever group is in the last section, and pivot2 is the other one
            ' (0..8).
            Dim pivot1 As Integer = IIf(section1 = 3, iG1, iG2)
            Dim pivot2 As Integer = IIf(section1 = 3, iG2, iG1)
            Select Case pivot1
                Case 9 : Return pivot2      '死
                Case 10 : Return 10         '悪魔
                Case 11
                    Dim i As Integer = pivot2 + 1
                    ' pivot2 is at most 8, so the only overflow is 9, which wraps to group 0; for
                    ' example, 11 with 8 gives 0.
                    If i = 9 Then i = 0
                    Return i
            End Select
        End If

    End Function
    Public Function GetMixRank(ByVal iR1 As Integer, ByVal iR2 As Integer) As Integer
        ' Average rounded up, plus one: ranks 3 and 4 give Ceiling(3.5)+1 = 5. The result is
        ' capped at MAX_RANK.
        Dim rank As Integer = Math.Ceiling((iR1 + iR2) / 2) + 1
        If rank > MAX_RANK Then Return MAX_RANK
        Return rank
    End Function
    Public Function GetMixSkillCount(ByVal iS1 As Integer, ByVal iS2 As Integer) As Integer
        If iS1 + iS2 < 2 Then Return iS1 + iS2
        ' Sums 0 and 1 pass through; otherwise, for example, 5+6 = 11 gives Floor(2.75)+2 = 4.
        Return Math.Floor((iS1 + iS2) / 4) + 2
    End Function
    Public Function CCardSkill(ByVal str As String) As CardSkill
        Dim c As New CardSkill
        c.SkillText = str
        Return c
    End Function

    ''' <summary>
    ''' Ranks outside 1..8 cost 0, as does GetChargeCost below.
    ''' </summary>
    Public Function GetMixCost(ByVal iRank As Integer) As Integer
        Select Case iRank
            Case 1 : Return 1000
            Case 2 : Return 2000
            Case 3 : Return 5000
            Case 4 : Return 10000
            Case 5 : Return 20000
            Case 6 : Return 50000
            Case 7 : Return 100000
            Case 8 : Return 200000
        End Select
        Return 0
    End Function
    Public Function GetChargeCost(ByVal iRank As Integer) As Integer
        Select Case iRank
            Case 1 : Return 1000
            Case 2 : Return 10000
            Case 3 : Return 150000
            Case 4 : Return 400000
            Case 5 : Return 1000000
            Case 6 : Return 2400000
            Case 7 : Return 5600000
            Case 8 : Return 12800000
        End Select
        Return 0
    End Function

End Module


Public Class CardData
    Public Rank As Integer
    Public GroupCode As Integer
    Public Name As String
    Public Status() As StatusData
    Public OwnSkill As New List(Of CardSkill)
    Public GainSkill As New List(Of CardSkill)

    Public Property GroupName() As String
        Get
            Return GetGroupName(GroupCode)
        End Get
        Set(ByVal value As String)
            ' A name not in GROUPNAME gives code -1.
            GroupCode = GetGroupCode(value)
        End Set
    End Property

    Public Sub New()
        ' VB bounds are inclusive, so this holds STATE_COUNT+1 entries; ReadCardData fills only
        ' the first STATE_COUNT.
        ReDim Status(STATE_COUNT)
        For i As Integer = 0 To Status.Length - 1
            Status(i) = New StatusData
        Next
    End Sub
    Public Sub New(ByVal cInit As CardData)
        Me.New()
        Rank = cInit.Rank
        GroupCode = cInit.GroupCode
        Name = cInit.Name
        For i As Integer = 0 To Status.Length - 1
            Status(i) = New StatusData(cInit.Status(i))
        Next
        ' Adds the same CardSkill objects, so both cards share them.
        OwnSkill.AddRange(cInit.OwnSkill)
        GainSkill.AddRange(cInit.GainSkill)
    End Sub

    Public Sub AddSkill(ByVal clsSkill As CardSkill)
        ' Level "0" or "1" skills are the card's own; every other level goes to GainSkill.
        If clsSkill.Lv = "1" Or clsSkill.Lv = "0" Then
            OwnSkill.Add(clsSkill)
        Else
            GainSkill.Add(clsSkill)
        End If
    End Sub

    Public Sub Clear()
        Rank = 0
        GroupCode = 0
        Name = Nothing
        For i As Integer = 0 To Status.Length - 1
            Status(i).Clear()
        Next
        OwnSkill.Clear()
        GainSkill.Clear()
    End Sub
End Class
Public Class StatusData
    Public RankCode As Integer
    Public Num As Integer
    Public Property Rank() As String
        Get
            Return GetStateName(RankCode)
        End Get
        Set(ByVal value As String)
            ' Unknown text gives RankCode -1.
            RankCode = GetStateCode(value)
        End Set
    End Property

    Public Sub New()
        Me.Clear()
    End Sub
    Public Sub New(ByVal cStatus As StatusData)
        RankCode = cStatus.RankCode
        Num = cStatus.Num
    End Sub

    Public Sub Clear()
        RankCode = 0
        Num = 0
    End Sub
End Class
Public Class CardSkill
    Public Lv As String
    Public Name As String
    Public Num As Integer

    Public Overloads Property SkillText() As String
        Get
            ' The format forces a sign, so 2 becomes "+2" and -1 becomes "-1".
            Return "Lv" & Lv & "/" & Name & Num.ToString("+0;-0")
        End Get
        Set(ByVal value As String)
            ' Level is the text between the "Lv" prefix and the first "/". For example,
            ' "Lv3/Guard+2" gives Lv "3", Name "Guard" and Num 2.
            Dim iLvEnd As Integer = value.IndexOf("/"c)
            Lv = value.Substring(2, iLvEnd - 2)
            iLvEnd += 1
            Dim iNumStart As Integer = value.IndexOf("+"c)
            ' The minus sign is searched for only when no "+" is present.
            If iNumStart < 0 Then iNumStart = value.IndexOf("-"c)
            Name = value.Substring(iLvEnd, iNumStart - iLvEnd)
            ' Reads the sign and exactly one digit.
            Num = Integer.Parse(value.Substring(iNumStart, 2))
        End Set
    End Property

    Public ReadOnly Property SimpleSkillText() As String
        Get
            Return Name & Num.ToString("+0;-0")
        End Get
    End Property

    Public Sub New()
        Me.Clear()
    End Sub
    Public Sub New(ByVal cSkill As CardSkill)
        Lv = cSkill.Lv
        Name = cSkill.Name
        Num = cSkill.Num
    End Sub

    Public Sub Clear()
        Lv = Nothing
        Name = Nothing
        Num = 0
    End Sub
End Class
End Namespace
