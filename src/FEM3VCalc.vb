Public Class FEM3VCalc
    ''' <summary>
    ''' Reads analysis file f (DfileInputU) and sets KindEigen from it: 0 for MK, 1 for MCK with
    ''' proportional damping and no damper, 2 for any other MCK. Returns -1 when the file cannot be
    ''' read; DfileInputU refuses a file of another program before Norder is read.
    ''' </summary>
    Friend Shared Function EigenKind(ByVal f As String) As Integer
        Norder = 0
        Try
            DfileInputU(f, 1)
        Catch e1 As Exception
            Norder = 0
        End Try
        If Norder = 0 Then Return -1
        If KindVEqua = 0 Then
            KindEigen = 0
        ElseIf KindDamp = 0 And Ndamp = 0 Then
            KindEigen = 1
        Else
            KindEigen = 2
        End If
        Return KindEigen
    End Function

    ''' <summary>
    ''' Reads analysis file f and its structure file as FEM3VPost.Button1_Click does, keeping the
    ''' analysis file's title. Returns "" or the message naming the file that cannot be read.
    ''' </summary>
    Friend Shared Function FilesIn(ByVal f As String) As String
        Dim str As String
        If EigenKind(f) < 0 Then Return "入力データファイルを読み込めません！"
        str = Title
        Npoint = 0
        Try
            Dfile2InputU(Fstruct)
        Catch e1 As Exception
            Npoint = 0
        End Try
        Title = str
        If Npoint = 0 Then Return "構造データファイルを読み込めません！"
        Return ""
    End Function

    ''' <summary>
    ''' Automatic parameters (KindAuto 1) for KindCalc, seen to converge with each method on the
    ''' cantilever. The small matrix order NumLmax is 30 (34 and 48 for Arnoldi below), or 4 x Mset
    ''' when larger, at most Norder.
    ''' Arnoldi: FEM3VCal3's double QR forms B = A^2 - s*A + p*I explicitly, so where B is nearly
    ''' singular Q*A*Q^T leaves entries below the sub-diagonal that the deflation never looks at,
    ''' and a block that does not converge in Kmax steps is taken as it is. Every Givens rotation
    ''' is therefore applied (RateExe 0), with RateEps 1E-14, Kmax 1000 and order 34, the values
    ''' that gave the dense eigenvalues on cantilevers damped at one node, everywhere or by a
    ''' damper. The balancing (KindBalance, KaddBalance) draws on Rnd and its results vary from
    ''' run to run, so it stays off, but for the largest first (KindOrder 1): that matrix is not
    ''' inverted and holds entries of 1 beside entries of 1E10, which only the initial balancing
    ''' brings within reach of the QR. Order 48 then gave the dense eigenvalues to 1E-5 whatever
    ''' the Rnd state; 34 left the fourth pair up to 3E-3 off.
    ''' </summary>
    Friend Shared Sub AutoSet()
        KindAuto = 1
        Dim order As Integer = 30
        NBalance = 10 : KindBalance = 0 : Kmax = 100000
        RateEps = 0.0000000001 : RateExe = 1 : KaddBalance = 0 : EpsT = 0.000001
        If KindCalc = 3 Then
            Kmax = 1000 : RateEps = 1.0E-14 : RateExe = 0 : order = 34
            If KindOrder > 0 Then KindBalance = 1 : order = 48
        End If
        NumLmax = Math.Min(Math.Max(order, 4 * Mset), Norder)
    End Sub

    ''' <summary>
    ''' The largest Mset the method can give: Jacobi Norder, Lanczos and Arnoldi 2 x Mset &lt;= NumLmax
    ''' &lt;= Norder.
    ''' </summary>
    Friend Shared Function MsetMax() As Integer
        If KindCalc = 0 Then Return Norder
        If NumLmax > Norder Then Return 0
        Return NumLmax \ 2
    End Function

    ''' <summary>
    ''' Shows the automatic values for the current Norder, method, order and number of eigenvalues;
    ''' the boxes are read only while 自動設定 is chosen.
    ''' </summary>
    Private Sub ParamShow()
        For Each t As TextBox In New TextBox() {TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9, TextBox10, TextBox11}
            t.ReadOnly = RadioButton6.Checked
        Next
        If RadioButton6.Checked = False Then Exit Sub
        KindCalc = KindCalcOf()
        KindOrder = KindOrderOf()
        Mset = Val(TextBox3.Text)
        AutoSet()
        TextBox4.Text = NBalance : TextBox5.Text = KindBalance : TextBox6.Text = Kmax
        TextBox7.Text = RateEps : TextBox8.Text = RateExe : TextBox9.Text = NumLmax
        TextBox10.Text = KaddBalance : TextBox11.Text = EpsT
    End Sub

    Private Function KindCalcOf() As Integer
        If RadioButton1.Checked Then Return 0
        If RadioButton2.Checked Then Return 1
        Return 3
    End Function

    Private Function KindOrderOf() As Integer
        If RadioButton4.Checked Then Return -1
        Return 1
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim str As String = ""
        Fm = TextBox1.Text
        Fy = TextBox2.Text
        If Fm = "" Or Fy = "" Then
            MsgBox("ファイル名が指定されていません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If
        str = FilesIn(Fm)
        If str <> "" Then
            MsgBox(str, MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If
        For Each t As TextBox In New TextBox() {TextBox3, TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9, TextBox10, TextBox11}
            If Not IsNumeric(t.Text) Then
                MsgBox("数値でない入力があります！", MsgBoxStyle.OkOnly, "入力エラー")
                Exit Sub
            End If
        Next
        KindCalc = KindCalcOf()
        KindOrder = KindOrderOf()
        Mset = TextBox3.Text
        If RadioButton6.Checked Then
            AutoSet()
        Else
            KindAuto = 0
            NBalance = TextBox4.Text : KindBalance = TextBox5.Text : Kmax = TextBox6.Text
            RateEps = TextBox7.Text : RateExe = TextBox8.Text : NumLmax = TextBox9.Text
            KaddBalance = TextBox10.Text : EpsT = TextBox11.Text
        End If
        If Mset < 1 Or Mset > MsetMax() Then
            str = "固有値の数が範囲外です！" & Cr & "（1 ≦ 固有値の数"
            If KindCalc > 0 Then str = str & "、2 × 固有値の数 ≦ 小行列の最大次数"
            MsgBox(str & " ≦ 行列の次数 " & Norder & "）", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        '中間ファイル
        FileName(Fm, str)
        FMid = str & "-Mid.txt"
        If RadioButton8.Checked Then
            KMidFile = 0
        ElseIf RadioButton9.Checked Then
            KMidFile = 2
        Else
            KMidFile = 1
            If Not System.IO.File.Exists(FMid) Then
                MsgBox("中間ファイルが出力されていません！", MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End If
        End If
        TmpFileOut()
        ' FEM3VCal3_Load runs the whole calculation and writes the result file. The form is hidden
        ' meanwhile: its boxes would change Mset and the parameters that the calculation reads.
        Hide()
        Dim fem3vcal31 As New FEM3VCal3()
        fem3vcal31.Show()
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = TextBox1.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then TextBox1.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|" & "計算結果ファイル(*.rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = TextBox2.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then TextBox2.Text = OpenFileDialog1.FileName
    End Sub

    ''' <summary>
    ''' A new input file name sets the result file to &lt;input&gt;.rep; an input file that can be
    ''' read leaves only the methods that fit its type: Jacobi and Lanczos for KindEigen 0 and 1,
    ''' Arnoldi for 2.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        Dim str As String = ""
        FileName(TextBox1.Text, str)
        If str <> "" Then TextBox2.Text = str & ".rep"
        If Not System.IO.File.Exists(TextBox1.Text) Then Exit Sub
        If EigenKind(TextBox1.Text) < 0 Then Exit Sub
        RadioButton1.Enabled = KindEigen < 2
        RadioButton2.Enabled = KindEigen < 2
        RadioButton3.Enabled = KindEigen = 2
        If KindEigen = 2 Then
            RadioButton3.Checked = True
        ElseIf RadioButton3.Checked Then
            RadioButton1.Checked = True
        End If
        ParamShow()
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged, RadioButton6.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged
        ParamShow()
    End Sub

    Private Sub FEM3VCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The saved file names are read only when no input file is set yet.
        If Fm = "" Then TmpFileIn()
        TextBox1.Text = Fm
        ParamShow()
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
