Namespace Book
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CardView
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
        Me.labGroup = New System.Windows.Forms.Label
        Me.labRank = New System.Windows.Forms.Label
        Me.labName = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.ssl = New Book.SkillSelect
        Me.SuspendLayout()
        '
        'labGroup
        '
        Me.labGroup.BackColor = System.Drawing.Color.Azure
        Me.labGroup.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.labGroup.Location = New System.Drawing.Point(3, 3)
        Me.labGroup.Margin = New System.Windows.Forms.Padding(3)
        Me.labGroup.Name = "labGroup"
        Me.labGroup.Size = New System.Drawing.Size(49, 20)
        Me.labGroup.TabIndex = 0
        Me.labGroup.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labRank
        '
        Me.labRank.BackColor = System.Drawing.Color.Azure
        Me.labRank.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.labRank.Location = New System.Drawing.Point(55, 3)
        Me.labRank.Margin = New System.Windows.Forms.Padding(3)
        Me.labRank.Name = "labRank"
        Me.labRank.Size = New System.Drawing.Size(51, 20)
        Me.labRank.TabIndex = 1
        Me.labRank.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labName
        '
        Me.labName.BackColor = System.Drawing.Color.Azure
        Me.labName.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.labName.Location = New System.Drawing.Point(109, 3)
        Me.labName.Margin = New System.Windows.Forms.Padding(3)
        Me.labName.Name = "labName"
        Me.labName.Size = New System.Drawing.Size(171, 20)
        Me.labName.TabIndex = 2
        Me.labName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 26)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 20)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "習得可"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(151, 26)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(63, 20)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "習得済"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ssl
        '
        Me.ssl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ssl.BackColor = System.Drawing.Color.Transparent
        Me.ssl.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ssl.Location = New System.Drawing.Point(3, 49)
        Me.ssl.Name = "ssl"
        Me.ssl.Size = New System.Drawing.Size(277, 100)
        Me.ssl.TabIndex = 5
        '
        'CardView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.SteelBlue
        Me.Controls.Add(Me.ssl)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.labName)
        Me.Controls.Add(Me.labRank)
        Me.Controls.Add(Me.labGroup)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "CardView"
        Me.Size = New System.Drawing.Size(283, 152)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents labGroup As System.Windows.Forms.Label
    Friend WithEvents labRank As System.Windows.Forms.Label
    Friend WithEvents labName As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ssl As Book.SkillSelect

End Class
End Namespace
