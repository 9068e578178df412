''' <summary>
''' Drives the plane-cut dialog end to end. OpenDrawing builds the analysis and result files of the
''' test beam and opens the mode drawing. PlaneCutKeepsTheChosenSideOfTheBeam opens E3DPlaneCut from
''' there and checks the range label and the input checks. It also checks which of the four elements
''' KdrawElem keeps after each cut.
''' </summary>
Public Class E3DPlaneCutTests
    ''' <summary>
    ''' Makes the analysis file beamV.dat and its result beamV.rep of beam.dat with the program's own
    ''' code, then opens the drawing of eigenvalue 1 through 後処理 > 変位モード図の作画.
    ''' </summary>
    Friend Shared Function OpenDrawing(ByVal menu As FEM3VMenu) As FEM3VPos6
        Dim d As String = NewDir()
        Fstruct = IO.Path.Combine(d, "beam.dat")
        IO.File.Copy(DataFile("beam.dat"), Fstruct)
        Dfile2InputU(Fstruct)
        ReDim RouMat(1) : RouMat(1) = 7850
        Run(Sub() Call New FEM3VCal3a().Show(), DialogResult.No)
        Fm = IO.Path.Combine(d, "beamV.dat")
        Run(Sub() DfileOutU(Fm))
        Fy = IO.Path.Combine(d, "beamV.rep")
        KMidFile = 0 : KindEigen = 0 : KindCalc = 0 : KindOrder = -1 : Mset = 4 : KindAuto = 1
        NBalance = 10 : KindBalance = 0 : Kmax = 100000 : RateEps = 0.0000001 : RateExe = 1
        NumLmax = 20 : KaddBalance = 1 : EpsT = 0.000001 : KindBatch = 0
        ' FEM3VCalc.FilesIn reads the same two files in this order before a calculation, which
        ' puts the shared data into that state.
        DfileInputU(Fm, 1) : Dfile2InputU(Fstruct)
        Run(Sub() Call New FEM3VCal3().Show())
        menu.MenuDisp.PerformClick()
        Dim post As FEM3VPost = Opened(Of FEM3VPost)()
        post.TextBox1.Text = Fm : post.TextBox2.Text = Fy
        post.Button1.PerformClick()
        Opened(Of FEM3VPos5)().Button1.PerformClick()
        Return Opened(Of FEM3VPos6)()
    End Function

    <Fact>
    Public Sub PlaneCutKeepsTheChosenSideOfTheBeam()
        Dim menu As FEM3VMenu = StartMenu()
        Dim pos6 As FEM3VPos6 = OpenDrawing(menu)
        pos6.Button9.PerformClick()
        Dim cut As E3DPlaneCut = Opened(Of E3DPlaneCut)()
        ' Str puts a space before 0 and before 1; with the two spaces in the label text this makes
        ' three before the 0.
        Assert.Equal("モデルの範囲   0 ～ 1", cut.Label2.Text)
        cut.RadioButton2.PerformClick()
        Assert.Equal("モデルの範囲   0 ～ .1", cut.Label2.Text)
        cut.RadioButton1.PerformClick()
        ' 空欄も数値でない値もメッセージだけで切らない
        Assert.Equal({"入力エラー|断面座標と許容誤差に数値を入力してください！"}, Run(Sub() cut.Button1.PerformClick()))
        cut.TextBox1.Text = "0.5005" : cut.TextBox2.Text = "a"
        Assert.Single(Run(Sub() cut.Button1.PerformClick()))
        ' Skip(1) leaves out index 0, so the four values are elements 1 to 4; the rejected input
        ' left all of them drawn.
        Assert.Equal({1, 1, 1, 1}, KdrawElem.Skip(1))
        ' 初期値の許容誤差 0.001 で x = 0.5 の節点は残る側に入る
        cut.TextBox2.Text = ".001"
        cut.Button1.PerformClick()
        Assert.Null(Opened(Of E3DPlaneCut)())
        Assert.Equal({0, 0, 1, 1}, KdrawElem.Skip(1))
        ' 全要素描画で戻し、小さい側を残す
        pos6.Button3.PerformClick()
        Assert.Equal({1, 1, 1, 1}, KdrawElem.Skip(1))
        pos6.Button9.PerformClick()
        cut = Opened(Of E3DPlaneCut)()
        ' Load computes the tolerance again from the model size, so this is the default and not
        ' the value typed earlier.
        Assert.Equal(".001", cut.TextBox2.Text)
        cut.RadioButton5.PerformClick()
        cut.TextBox1.Text = "0.5"
        cut.Button1.PerformClick()
        Assert.Equal({1, 1, 0, 0}, KdrawElem.Skip(1))
        menu.Close()
    End Sub
End Class
