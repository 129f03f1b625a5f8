Namespace Book
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SkillSelect
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstGain = New System.Windows.Forms.ListBox
        Me.lstOwn = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'lstGain
        '
        Me.lstGain.IntegralHeight = False
        Me.lstGain.Location = New System.Drawing.Point(0, 0)
        Me.lstGain.Name = "lstGain"
        Me.lstGain.Size = New System.Drawing.Size(135, 100)
        Me.lstGain.TabIndex = 0
        '
        'lstOwn
        '
        Me.lstOwn.IntegralHeight = False
        Me.lstOwn.Location = New System.Drawing.Point(148, 0)
        Me.lstOwn.Name = "lstOwn"
        Me.lstOwn.Size = New System.Drawing.Size(129, 100)
        Me.lstOwn.TabIndex = 1
        '
        'SkillSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstOwn)
        Me.Controls.Add(Me.lstGain)
        Me.Name = "SkillSelect"
        Me.Size = New System.Drawing.Size(277, 100)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstGain As System.Windows.Forms.ListBox
    Friend WithEvents lstOwn As System.Windows.Forms.ListBox

End Class
End Namespace
