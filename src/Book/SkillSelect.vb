Namespace Book
''' <summary>
''' Shows skills as two lists of skill texts, one for skills that can be gained and one for skills
''' already owned. ViewSkill clears both lists and then refills each in the given order.
''' SkillEnabled switches both lists together but reads back only the gain list's state.
''' </summary>
Public Class SkillSelect

    ''' <summary>
    ''' スキルの有効/無効を設定します。
    ''' </summary>
    Public Property SkillEnabled() As Boolean
        Get
            Return lstGain.Enabled
        End Get
        Set(ByVal value As Boolean)
            lstGain.Enabled = value
            lstOwn.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' 習得可スキルと習得済スキルを表示します。
    ''' </summary>
    Public Sub ViewSkill(ByVal gainSkills As List(Of CardSkill), ByVal ownSkills As List(Of CardSkill))
        Me.ViewClear()
        For Each sk As CardSkill In gainSkills
            lstGain.Items.Add(sk.SkillText)
        Next
        For Each sk As CardSkill In ownSkills
            lstOwn.Items.Add(sk.SkillText)
        Next
    End Sub

    ''' <summary>
    ''' 表示を消去します。
    ''' </summary>
    Public Sub ViewClear()
        lstGain.Items.Clear()
        lstOwn.Items.Clear()
    End Sub
End Class
End Namespace
