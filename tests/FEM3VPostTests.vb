Imports System.IO

Public Class FEM3VPostTests
    ''' <summary>
    ''' 計算 > 固有値計算の実行 of analysis file f with Jacobi's method and 4 eigenvalues; returns the
    ''' result file.
    ''' </summary>
    Private Shared Function Calc(ByVal menu As FEM3VMenu, ByVal f As String) As String
        menu.MenuCal.PerformClick()
        Dim form As FEM3VCalc = Opened(Of FEM3VCalc)()
        form.TextBox1.Text = f
        form.TextBox3.Text = "4"
        Run(Sub() form.Button1.PerformClick())
        Return Path.ChangeExtension(f, ".rep")
    End Function

    ''' <summary>
    ''' 後処理 > item with input file f and result file rep, then 設定.
    ''' </summary>
    Private Shared Function Post(ByVal item As MenuItem, ByVal f As String, ByVal rep As String, ByVal ParamArray answers() As DialogResult) As List(Of String)
        item.PerformClick()
        Dim form As FEM3VPost = Opened(Of FEM3VPost)()
        form.TextBox1.Text = f
        form.TextBox2.Text = rep
        Return Run(Sub() form.Button1.PerformClick(), answers)
    End Function

    <Fact>
    Public Sub ModeDrawingOfProportionalDampingShowsTheNaturalFrequency()
        Dim menu As FEM3VMenu = StartMenu()
        Dim mckp As String = FEM3VCalcTests.MakeFiles(menu)(1)
        Dim rep As String = Calc(menu, mckp)
        Post(menu.MenuDisp, mckp, rep)
        Dim pos5 As FEM3VPos5 = Opened(Of FEM3VPos5)()
        ' 減衰のある解は対の奇数番号だけ
        pos5.TextBox1.Text = "2"
        Assert.Equal({"設定エラー|偶数番号は設定できません！"}, Run(Sub() pos5.Button1.PerformClick()))
        pos5.TextBox1.Text = "3"
        Run(Sub() pos5.Button1.PerformClick())
        Dim pos6 As FEM3VPos6 = Opened(Of FEM3VPos6)()
        ' 2 番目の固有振動数 83.6 Hz（虚数部 525 rad/s ではない）
        Assert.InRange(EigenFreq, 81.0F, 86.0F)
        Assert.Contains("固有振動数＝" & Str(EigenFreq), pos6.Label1.Text)
        menu.Close()
    End Sub

    <Fact>
    Public Sub PrintedPageKeepsItsGraphicsForThePrintController()
        Dim menu As FEM3VMenu = StartMenu()
        Dim pos6 As FEM3VPos6 = E3DPlaneCutTests.OpenDrawing(menu)
        ' Print() needs an installed printer under Mono: the page is raised as Print() raises it, on a bitmap.
        Using page As New Bitmap(850, 1100), g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            Dim e As New Printing.PrintPageEventArgs(g, New Rectangle(0, 0, 850, 1100), New Rectangle(0, 0, 850, 1100), Nothing)
            GetType(Printing.PrintDocument).GetMethod("OnPrintPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pos6.PrintDocument1, {e})
            ' The print controller ends the page through e.Graphics after the handler (a disposed one crashes Mono).
            g.ReleaseHdc(g.GetHdc())
            Dim drawn As Integer = 0
            For x As Integer = 20 To 619 Step 3
                For y As Integer = 120 To 569 Step 3
                    If page.GetPixel(x, y).ToArgb() <> Color.White.ToArgb() Then drawn += 1
                Next
            Next
            Assert.InRange(drawn, 50, 30000)
        End Using
        menu.Close()
    End Sub

    <Fact>
    Public Sub MidFileIsDeletedOnlyAfterConfirmation()
        Dim menu As FEM3VMenu = StartMenu()
        Dim fv As String = Path.Combine(NewDir(), "beamV.dat")
        Dim mid As String = Path.Combine(Path.GetDirectoryName(fv), "beamV-Mid.txt")
        File.WriteAllText(mid, "")
        Post(menu.MenuMidFile, fv, "", DialogResult.No)
        Assert.True(File.Exists(mid))
        Opened(Of FEM3VPost)().Close()
        Dim shown = Post(menu.MenuMidFile, fv, "", DialogResult.Yes, DialogResult.OK)
        Assert.Equal({"削除の確認|" & mid & Cr & "を削除してよろしいですか？", "処理終了|中間ファイルを削除しました！"}, shown)
        Assert.False(File.Exists(mid))
        Assert.Equal({"ファイルエラー|中間ファイルが出力されていません！"}, Post(menu.MenuMidFile, fv, ""))
        menu.Close()
    End Sub

    <Fact>
    Public Sub KeyValuesOfAResultFileAreShownAndCopied()
        Dim menu As FEM3VMenu = StartMenu()
        Dim mk As String = FEM3VCalcTests.MakeFiles(menu)(0)
        Dim rep As String = Calc(menu, mk)
        Dim shown = Post(menu.MenuPostKD, mk, rep, DialogResult.Yes)
        Assert.Single(shown)
        Dim rows() As String = shown(0).Split({Cr}, StringSplitOptions.None)
        Assert.Equal({"解析結果の主要値表示|Cantilever test beam", "No.、  固有値、  固有振動数、  検証誤差比"}, rows.Take(2))
        Assert.InRange(CDbl(rows(2).Split(","c)(2)), 41.2, 43.8)
        Assert.StartsWith("Cantilever test beam" & Cr & "No.", Clipboard.GetText())
        ' The analysis file chosen as the result file has no eigenvalue table.
        Assert.Equal({"データエラー|計算結果ファイルのデータが不適合です！"}, Post(menu.MenuPostKD, mk, mk))
        menu.Close()
    End Sub

    ''' <summary>
    ''' Raises a mouse event of the drawing's picture box as the mouse does.
    ''' </summary>
    Private Shared Sub Mouse(ByVal pos6 As FEM3VPos6, ByVal name As String, ByVal button As MouseButtons, ByVal x As Integer, ByVal y As Integer)
        GetType(Control).GetMethod("On" & name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pos6.PictureBox1, {New MouseEventArgs(button, 1, x, y, 0)})
    End Sub

    <Fact>
    Public Sub MouseZoomPanAndNodeValueKeepTheDrawing()
        Dim menu As FEM3VMenu = StartMenu()
        Dim pos6 As FEM3VPos6 = E3DPlaneCutTests.OpenDrawing(menu)
        Dim w As Integer = pos6.PictureBox1.Width, h As Integer = pos6.PictureBox1.Height
        ' A zoom box dragged up and left from the lower right corner keeps that corner.
        Mouse(pos6, "MouseDown", MouseButtons.Left, w - 5, h - 5)
        Mouse(pos6, "MouseMove", MouseButtons.Left, w \ 2, h \ 2)
        Mouse(pos6, "MouseMove", MouseButtons.Left, 5, 5)
        Assert.Equal({"画像の拡大|選択領域を拡大しますか？"}, Run(Sub() Mouse(pos6, "MouseUp", MouseButtons.Left, 5, 5), DialogResult.Yes))
        Assert.Equal({1, 1, 1, 1}, KdrawElem.Skip(1))
        ' A middle click after a pan of -50 leaves the pan as it is.
        Dim xmove As Reflection.FieldInfo = GetType(FEM3VPos6).GetField("Xmove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Mouse(pos6, "MouseDown", MouseButtons.Middle, 300, 300)
        Mouse(pos6, "MouseMove", MouseButtons.Middle, 250, 300)
        Mouse(pos6, "MouseUp", MouseButtons.Middle, 250, 300)
        Mouse(pos6, "MouseDown", MouseButtons.Middle, 400, 200)
        Mouse(pos6, "MouseUp", MouseButtons.Middle, 400, 200)
        Assert.Equal(-50.0F, xmove.GetValue(pos6))
        ' With a node value shown, nine redraws and 前の描画 go back to the whole beam.
        Mouse(pos6, "MouseDown", MouseButtons.Right, w \ 2, h \ 2)
        Assert.True(KmousePoint > 0)
        For i As Integer = 1 To 9
            pos6.Button4.PerformClick()
        Next
        pos6.Button6.PerformClick()
        Assert.Equal({1, 4}, {KE1, KE2})
        Assert.Equal({1, 1, 1, 1}, KdrawElem.Skip(1))
        menu.Close()
    End Sub
End Class
