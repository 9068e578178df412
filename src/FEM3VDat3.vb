Public Class FEM3VDat3
    Private Sub FEM3VDat3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        ' The old densities are shown only when RouMat holds one per material of this structure
        ' (read with an analysis file or set here before); otherwise the rows open empty.
        Dim kold As Boolean = Not RouMat Is Nothing AndAlso UBound(RouMat) = Nmat
        For i = 1 To Nmat
            If kold Then
                DataGridView1.Rows.Add(i, RouMat(i))
            Else
                DataGridView1.Rows.Add(i, "")
            End If
        Next
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i As Integer
        Dim v As Object
        '密度のチェック（空欄・数値以外・0以下は不可）
        For i = 1 To Nmat
            v = DataGridView1.Rows(i - 1).Cells(1).Value
            If Not IsNumeric(v) OrElse CSng(v) <= 0 Then
                MsgBox("材料番号" & Str(i) & " の密度を正の数値で入力してください！", , "入力エラー")
                Exit Sub
            End If
        Next
        ReDim RouMat(Nmat)
        For i = 1 To Nmat
            RouMat(i) = CSng(DataGridView1.Rows(i - 1).Cells(1).Value)
        Next
        '質量マトリックスの計算
        Dim CalForm As New FEM3VCal3a
        CalForm.Show()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
