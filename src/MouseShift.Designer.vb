<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MouseShift
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(176, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 24)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "マウス操作の説明"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(456, 192)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "左ドラッグ：囲んだ範囲の要素を拡大して作画（確認あり）" & vbCrLf & vbCrLf & _
            "Shift＋左ドラッグ（50ピクセルを超える移動）：回転（50ピクセルで3度）" & vbCrLf & _
            "　・上下端の帯（高さの20%）の中で横に：Z軸回り" & vbCrLf & _
            "　・左右端の帯（幅の20%）の中で縦に：X軸回り" & vbCrLf & _
            "　・その他：画面中心の周りを回る向きに、視線方向の軸回り" & vbCrLf & _
            "　　（中心へ向かう向き・離れる向きのドラッグは無効）" & vbCrLf & vbCrLf & _
            "中ボタンドラッグ：図の移動" & vbCrLf & _
            "ホイール：マウス位置を中心に拡大・縮小" & vbCrLf & vbCrLf & _
            "右クリック：最も近い節点の変位を表示（隠面処理 有りのとき）" & vbCrLf & _
            "Escキー：節点の変位表示を消去"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button1.Location = New System.Drawing.Point(204, 256)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 24)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "閉じる"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'MouseShift
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(488, 296)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "MouseShift"
        Me.Text = "MouseShift"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
