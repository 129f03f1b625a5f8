Namespace Book
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim CardData1 As Book.CardData = New Book.CardData
        Dim CardData2 As Book.CardData = New Book.CardData
        Dim CardData3 As Book.CardData = New Book.CardData
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnClear1 = New System.Windows.Forms.Button
        Me.btnClear2 = New System.Windows.Forms.Button
        Me.btnMix = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lvw = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader11 = New System.Windows.Forms.ColumnHeader
        Me.btnStock = New System.Windows.Forms.Button
        Me.btnDel = New System.Windows.Forms.Button
        Me.txtCost = New System.Windows.Forms.TextBox
        Me.btnCostReset = New System.Windows.Forms.Button
        Me.chbCharge = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.rbtC = New System.Windows.Forms.RadioButton
        Me.rbtS = New System.Windows.Forms.RadioButton
        Me.rbtG = New System.Windows.Forms.RadioButton
        Me.cvwMix = New Book.CardView
        Me.cvw2 = New Book.CardView
        Me.cvw1 = New Book.CardView
        Me.clv = New Book.CardListView
        Me.btnMake = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Black
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("ＭＳ ゴシック", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(301, 97)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 35)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "+"
        '
        'btnClear1
        '
        Me.btnClear1.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClear1.Location = New System.Drawing.Point(301, 35)
        Me.btnClear1.Name = "btnClear1"
        Me.btnClear1.Size = New System.Drawing.Size(34, 34)
        Me.btnClear1.TabIndex = 9
        Me.btnClear1.Text = "×"
        Me.btnClear1.UseVisualStyleBackColor = True
        '
        'btnClear2
        '
        Me.btnClear2.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClear2.Location = New System.Drawing.Point(630, 35)
        Me.btnClear2.Name = "btnClear2"
        Me.btnClear2.Size = New System.Drawing.Size(34, 34)
        Me.btnClear2.TabIndex = 10
        Me.btnClear2.Text = "×"
        Me.btnClear2.UseVisualStyleBackColor = True
        '
        'btnMix
        '
        Me.btnMix.BackColor = System.Drawing.Color.Gold
        Me.btnMix.Font = New System.Drawing.Font("MS UI Gothic", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnMix.Location = New System.Drawing.Point(630, 97)
        Me.btnMix.Name = "btnMix"
        Me.btnMix.Size = New System.Drawing.Size(34, 34)
        Me.btnMix.TabIndex = 11
        Me.btnMix.Text = "="
        Me.btnMix.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 16)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "カード１"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(338, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 16)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "カード２"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(667, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 16)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "合成結果"
        '
        'lvw
        '
        Me.lvw.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9, Me.ColumnHeader10, Me.ColumnHeader11})
        Me.lvw.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lvw.FullRowSelect = True
        Me.lvw.GridLines = True
        Me.lvw.Location = New System.Drawing.Point(12, 194)
        Me.lvw.MultiSelect = False
        Me.lvw.Name = "lvw"
        Me.lvw.Size = New System.Drawing.Size(717, 109)
        Me.lvw.TabIndex = 15
        Me.lvw.UseCompatibleStateImageBehavior = False
        Me.lvw.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "系列"
        Me.ColumnHeader1.Width = 40
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Rank"
        Me.ColumnHeader2.Width = 40
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "名前"
        Me.ColumnHeader3.Width = 130
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "習得スキル1"
        Me.ColumnHeader4.Width = 90
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "習得スキル2"
        Me.ColumnHeader5.Width = 90
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "習得スキル3"
        Me.ColumnHeader6.Width = 90
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "習得スキル4"
        Me.ColumnHeader7.Width = 90
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "習得スキル5"
        Me.ColumnHeader8.Width = 90
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "習得スキル6"
        Me.ColumnHeader9.Width = 90
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "習得スキル7"
        Me.ColumnHeader10.Width = 90
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Text = "習得スキル8"
        Me.ColumnHeader11.Width = 90
        '
        'btnStock
        '
        Me.btnStock.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnStock.Location = New System.Drawing.Point(735, 194)
        Me.btnStock.Name = "btnStock"
        Me.btnStock.Size = New System.Drawing.Size(34, 34)
        Me.btnStock.TabIndex = 16
        Me.btnStock.Text = "↲"
        Me.btnStock.UseVisualStyleBackColor = True
        '
        'btnDel
        '
        Me.btnDel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnDel.Font = New System.Drawing.Font("ＭＳ ゴシック", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnDel.ForeColor = System.Drawing.Color.Black
        Me.btnDel.Location = New System.Drawing.Point(735, 234)
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Size = New System.Drawing.Size(34, 34)
        Me.btnDel.TabIndex = 17
        Me.btnDel.Text = "×"
        Me.btnDel.UseVisualStyleBackColor = False
        '
        'txtCost
        '
        Me.txtCost.Location = New System.Drawing.Point(775, 194)
        Me.txtCost.Name = "txtCost"
        Me.txtCost.ReadOnly = True
        Me.txtCost.Size = New System.Drawing.Size(144, 23)
        Me.txtCost.TabIndex = 18
        Me.txtCost.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnCostReset
        '
        Me.btnCostReset.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCostReset.Location = New System.Drawing.Point(878, 223)
        Me.btnCostReset.Name = "btnCostReset"
        Me.btnCostReset.Size = New System.Drawing.Size(75, 23)
        Me.btnCostReset.TabIndex = 19
        Me.btnCostReset.Text = "リセット"
        Me.btnCostReset.UseVisualStyleBackColor = True
        '
        'chbCharge
        '
        Me.chbCharge.AutoSize = True
        Me.chbCharge.Enabled = False
        Me.chbCharge.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chbCharge.Location = New System.Drawing.Point(834, 287)
        Me.chbCharge.Name = "chbCharge"
        Me.chbCharge.Size = New System.Drawing.Size(119, 16)
        Me.chbCharge.TabIndex = 20
        Me.chbCharge.Text = "SEEDでチャージする"
        Me.chbCharge.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(919, 203)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(34, 12)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "SEED"
        '
        'rbtC
        '
        Me.rbtC.AutoSize = True
        Me.rbtC.BackColor = System.Drawing.Color.Peru
        Me.rbtC.Checked = True
        Me.rbtC.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rbtC.Location = New System.Drawing.Point(749, 7)
        Me.rbtC.Name = "rbtC"
        Me.rbtC.Size = New System.Drawing.Size(43, 20)
        Me.rbtC.TabIndex = 22
        Me.rbtC.TabStop = True
        Me.rbtC.Text = "銅"
        Me.rbtC.UseVisualStyleBackColor = False
        '
        'rbtS
        '
        Me.rbtS.AutoSize = True
        Me.rbtS.BackColor = System.Drawing.Color.Silver
        Me.rbtS.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rbtS.Location = New System.Drawing.Point(797, 7)
        Me.rbtS.Name = "rbtS"
        Me.rbtS.Size = New System.Drawing.Size(43, 20)
        Me.rbtS.TabIndex = 23
        Me.rbtS.Text = "銀"
        Me.rbtS.UseVisualStyleBackColor = False
        '
        'rbtG
        '
        Me.rbtG.AutoSize = True
        Me.rbtG.BackColor = System.Drawing.Color.Gold
        Me.rbtG.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rbtG.Location = New System.Drawing.Point(845, 7)
        Me.rbtG.Name = "rbtG"
        Me.rbtG.Size = New System.Drawing.Size(43, 20)
        Me.rbtG.TabIndex = 24
        Me.rbtG.Text = "金"
        Me.rbtG.UseVisualStyleBackColor = False
        '
        'cvwMix
        '
        Me.cvwMix.BackColor = System.Drawing.Color.SteelBlue
        CardData1.GroupName = "ゼリー"
        Me.cvwMix.Card = CardData1
        Me.cvwMix.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cvwMix.Location = New System.Drawing.Point(670, 35)
        Me.cvwMix.Margin = New System.Windows.Forms.Padding(4)
        Me.cvwMix.Name = "cvwMix"
        Me.cvwMix.Size = New System.Drawing.Size(283, 152)
        Me.cvwMix.TabIndex = 8
        '
        'cvw2
        '
        Me.cvw2.BackColor = System.Drawing.Color.SteelBlue
        CardData2.GroupName = "ゼリー"
        Me.cvw2.Card = CardData2
        Me.cvw2.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cvw2.Location = New System.Drawing.Point(341, 35)
        Me.cvw2.Margin = New System.Windows.Forms.Padding(4)
        Me.cvw2.Name = "cvw2"
        Me.cvw2.Size = New System.Drawing.Size(283, 152)
        Me.cvw2.TabIndex = 5
        '
        'cvw1
        '
        Me.cvw1.BackColor = System.Drawing.Color.SteelBlue
        CardData3.GroupName = "ゼリー"
        Me.cvw1.Card = CardData3
        Me.cvw1.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cvw1.Location = New System.Drawing.Point(12, 35)
        Me.cvw1.Margin = New System.Windows.Forms.Padding(4)
        Me.cvw1.Name = "cvw1"
        Me.cvw1.Size = New System.Drawing.Size(283, 152)
        Me.cvw1.TabIndex = 4
        '
        'clv
        '
        Me.clv.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.clv.BackColor = System.Drawing.Color.Black
        Me.clv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.clv.Location = New System.Drawing.Point(12, 309)
        Me.clv.Margin = New System.Windows.Forms.Padding(4)
        Me.clv.Name = "clv"
        Me.clv.Size = New System.Drawing.Size(941, 276)
        Me.clv.TabIndex = 25
        '
        'btnMake
        '
        Me.btnMake.Location = New System.Drawing.Point(197, 5)
        Me.btnMake.Name = "btnMake"
        Me.btnMake.Size = New System.Drawing.Size(98, 23)
        Me.btnMake.TabIndex = 26
        Me.btnMake.Text = "↓これ作る"
        Me.btnMake.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(965, 597)
        Me.Controls.Add(Me.btnMake)
        Me.Controls.Add(Me.rbtG)
        Me.Controls.Add(Me.rbtS)
        Me.Controls.Add(Me.rbtC)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chbCharge)
        Me.Controls.Add(Me.btnCostReset)
        Me.Controls.Add(Me.txtCost)
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.btnStock)
        Me.Controls.Add(Me.lvw)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnMix)
        Me.Controls.Add(Me.btnClear2)
        Me.Controls.Add(Me.btnClear1)
        Me.Controls.Add(Me.cvwMix)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cvw2)
        Me.Controls.Add(Me.cvw1)
        Me.Controls.Add(Me.clv)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "LOCATION", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = My.MySettings.Default.LOCATION
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.Text = "カード合成シミュレータ"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cvw1 As Book.CardView
    Friend WithEvents cvw2 As Book.CardView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cvwMix As Book.CardView
    Friend WithEvents btnClear1 As System.Windows.Forms.Button
    Friend WithEvents btnClear2 As System.Windows.Forms.Button
    Friend WithEvents btnMix As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lvw As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnStock As System.Windows.Forms.Button
    Friend WithEvents btnDel As System.Windows.Forms.Button
    Friend WithEvents txtCost As System.Windows.Forms.TextBox
    Friend WithEvents btnCostReset As System.Windows.Forms.Button
    Friend WithEvents chbCharge As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents rbtC As System.Windows.Forms.RadioButton
    Friend WithEvents rbtS As System.Windows.Forms.RadioButton
    Friend WithEvents rbtG As System.Windows.Forms.RadioButton
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents clv As Book.CardListView
    Friend WithEvents btnMake As System.Windows.Forms.Button
End Class
End Namespace
