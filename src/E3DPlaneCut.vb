''' <summary>
''' Dialog that cuts the model by a plane normal to the X, Y or Z axis. Load and the axis radio
''' buttons call RangeDisp, which sets Kdir and shows the nodes' range on that axis through
''' AxisRange. Load also proposes a tolerance from the model's largest extent. Button1_Click passes
''' the axis, the side choice, the coordinate and the tolerance to PlaneCutElem through KE3DCut and
''' VE3DCut. Button2_Click clears KE3DCut(1) instead.
''' </summary>
Public Class E3DPlaneCut
    Dim Kdir As Integer    '切断する座標軸（1:X 2:Y 3:Z）

    ''' <summary>
    ''' Smallest and largest coordinate of all nodes on axis k (1 x, 2 y, 3 z), the data
    ''' PlaneCutElem compares with.
    ''' </summary>
    Private Sub AxisRange(ByVal k As Integer, ByRef vmin As Single, ByRef vmax As Single)
        Dim i As Integer
        Dim v As Single
        For i = 1 To Npoint
            Select Case k
                Case 1 : v = Xdata(i)
                Case 2 : v = Ydata(i)
                Case 3 : v = Zdata(i)
            End Select
            ' The i = 1 test seeds both bounds from the first node, so the values passed in are
            ' never compared; with Npoint 0 they come back unchanged.
            If i = 1 Or v < vmin Then vmin = v
            If i = 1 Or v > vmax Then vmax = v
        Next i
    End Sub

    Private Sub RangeDisp()
        Dim vmin, vmax As Single
        If RadioButton2.Checked Then
            Kdir = 2
        ElseIf RadioButton3.Checked Then
            Kdir = 3
        Else
            Kdir = 1
        End If
        AxisRange(Kdir, vmin, vmax)
        Label2.Text = "モデルの範囲  " & Str(vmin) & " ～" & Str(vmax)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' IsNumeric is False for empty text too.
        If Not IsNumeric(TextBox1.Text) Or Not IsNumeric(TextBox2.Text) Then
            MsgBox("断面座標と許容誤差に数値を入力してください！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        KE3DCut(1) = Kdir
        If RadioButton4.Checked Then KE3DCut(2) = 1 Else KE3DCut(2) = 0
        VE3DCut(1) = CSng(TextBox1.Text)
        VE3DCut(2) = CSng(TextBox2.Text)
        PlaneCutElem()
        ' FEM3VPos6_Activated sees KE3DCut(1) <> 0 and draws the cut model afresh.
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        KE3DCut(1) = 0
        Me.Close()
    End Sub

    Private Sub E3DPlaneCut_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim k As Integer
        Dim vmin, vmax, size As Single
        '許容誤差の初期値はモデルの最大長さの1/1000
        For k = 1 To 3
            AxisRange(k, vmin, vmax)
            If vmax - vmin > size Then size = vmax - vmin
        Next k
        ' For the test beam (x from 0 to 1, y from 0 to 0.1) size is 1 and the box shows .001,
        ' with LTrim removing the space that Str puts before a positive number.
        TextBox2.Text = LTrim(Str(0.001 * size))
        RangeDisp()
    End Sub

    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click, RadioButton2.Click, RadioButton3.Click
        RangeDisp()
    End Sub
End Class
