Public Class FEM3VDat1
    ''' <summary>
    ''' Checks every entry first and stores nothing when one fails; the message names the field or
    ''' the row. For MCK type the damper rows given (without the grid's new row) become Ndamp; MK
    ''' type has none, as DfileOutU writes it.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, j, n As Integer, str As String
        Dim rw As DataGridViewRow
        '   入力チェック
        If Not IsNumeric(TextBox2.Text) Then str = "質量比例の減衰係数が数値ではありません！" : GoTo Check900
        If Not IsNumeric(TextBox3.Text) Then str = "剛性比例の減衰係数が数値ではありません！" : GoTo Check900
        For i = 1 To Norder
            If Not IsNumeric(DataGridView1.Rows(i - 1).Cells(3).Value) Then
                str = "減衰マトリックスの" & i & "行目の減衰係数が数値ではありません！" : GoTo Check900
            End If
        Next i
        n = 0
        If RadioButton2.Checked Then n = DataGridView2.Rows.Count - 1
        For j = 1 To n
            rw = DataGridView2.Rows(j - 1)
            For i = 0 To 5
                If Not IsNumeric(rw.Cells(i).Value) Then
                    str = "ダンパーデータの" & j & "行目に数値でない入力があります！" : GoTo Check900
                End If
            Next i
            If CInt(rw.Cells(0).Value) < 1 Or CInt(rw.Cells(0).Value) > Npoint Or _
               CInt(rw.Cells(1).Value) < 0 Or CInt(rw.Cells(1).Value) > Npoint Then
                str = "ダンパーデータの" & j & "行目の節点番号が範囲外です！" : GoTo Check900
            End If
        Next j
        '   格納
        Title = TextBox1.Text
        KindVEqua = If(RadioButton2.Checked, 1, 0)
        KindDamp = If(RadioButton4.Checked, 1, 0)
        CoeffM = CSng(TextBox2.Text)
        CoeffK = CSng(TextBox3.Text)
        If KindDamp = 1 Then
            ReDim Cmatrix(Norder)
            For i = 1 To Norder
                Cmatrix(i) = CSng(DataGridView1.Rows(i - 1).Cells(3).Value)
            Next i
        End If
        Ndamp = n
        ReDim KPdamp(Ndamp, 2), DataDamp(Ndamp, 4)
        For j = 1 To Ndamp
            rw = DataGridView2.Rows(j - 1)
            KPdamp(j, 1) = CInt(rw.Cells(0).Value)      '節点番号1
            KPdamp(j, 2) = CInt(rw.Cells(1).Value)      '節点番号2
            For i = 1 To 4
                DataDamp(j, i) = CSng(rw.Cells(i + 1).Value)     '外部点X,Y,Z、減衰係数
            Next i
        Next j
        KdataChange = 1
        Close()
        Exit Sub
Check900:
        MsgBox(str, MsgBoxStyle.OkOnly, "入力エラー")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Damping kind, coefficients, damping diagonal and dampers can be edited only for MCK type.
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged, RadioButton4.CheckedChanged
        GroupBox2.Enabled = RadioButton2.Checked
        TextBox2.Enabled = RadioButton2.Checked And RadioButton3.Checked
        TextBox3.Enabled = TextBox2.Enabled
        DataGridView1.Columns(3).ReadOnly = Not (RadioButton2.Checked And RadioButton4.Checked)
        DataGridView2.Enabled = RadioButton2.Checked
    End Sub

    Private Sub FEM3VDat1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, j As Integer
        If Norder = 0 Then
            MsgBox("解析データが読み込まれていません。", , "操作エラー")
            Close()
            Exit Sub
        End If
        TextBox1.Text = Title
        RadioButton1.Checked = True : RadioButton3.Checked = True
        RadioButton2.Checked = (KindVEqua = 1)
        RadioButton4.Checked = (KindDamp = 1)
        RadioButton_CheckedChanged(Nothing, Nothing)
        TextBox2.Text = CStr(CoeffM)
        TextBox3.Text = CStr(CoeffK)
        ' The old diagonal is shown only when Cmatrix holds one value per row of this matrix;
        ' otherwise the rows open with 0.
        Dim kold As Boolean = KindDamp = 1 AndAlso Not Cmatrix Is Nothing AndAlso UBound(Cmatrix) = Norder
        '   変数番号、節点番号、変位方向、減衰係数
        For i = 1 To Norder
            DataGridView1.Rows.Add(i, NodeMatR(i), KdispMatR(i), If(kold, Cmatrix(i), 0))
        Next i
        '   ダンパー
        For j = 1 To Ndamp
            DataGridView2.Rows.Add(KPdamp(j, 1), KPdamp(j, 2), DataDamp(j, 1), DataDamp(j, 2), DataDamp(j, 3), DataDamp(j, 4))
        Next j
    End Sub
End Class
