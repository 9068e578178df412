Imports System.IO

Public Class FEM3VCalcTests
    Private Shared ReadOnly Expected() As Double = {42.5, 83.6, 263.8, 436.3}

    ''' <summary>
    ''' Analysis files of beam.dat (density 7850) made by the program in one new folder: MK, MCK
    ''' with proportional damping, MCK with individual damping 50 on variables 1-3 (node 2) only.
    ''' </summary>
    Friend Shared Function MakeFiles(ByVal menu As FEM3VMenu) As String()
        Dim dir As String = Path.GetDirectoryName(AnalDat6Tests.LoadBeamAndMass(menu, DialogResult.No))
        Dim files() As String = {Path.Combine(dir, "mk.dat"), Path.Combine(dir, "mckp.dat"), Path.Combine(dir, "mckn.dat")}
        KindVEqua = 0
        Run(Sub() DfileOutU(files(0)))
        KindVEqua = 1 : KindDamp = 0 : Ndamp = 0 : CoeffM = 2 : CoeffK = 0.00001
        Run(Sub() DfileOutU(files(1)))
        KindDamp = 1
        ReDim Cmatrix(Norder)
        Cmatrix(1) = 50 : Cmatrix(2) = 50 : Cmatrix(3) = 50
        Run(Sub() DfileOutU(files(2)))
        Return files
    End Function

    ''' <summary>
    ''' The frequencies of the eigenvalue table of a result file (last field of each row).
    ''' </summary>
    Friend Shared Function RepFreq(ByVal rep As String) As Double()
        Dim lines As List(Of String) = File.ReadAllLines(rep).ToList()
        Dim i As Integer = lines.IndexOf("＜固有値＞") + 2
        Return lines.Skip(i).TakeWhile(Function(s) Not s.StartsWith("---")).Select(Function(s) CDbl(s.Split(","c).Last())).ToArray()
    End Function

    ''' <summary>
    ''' Opens 計算 > 固有値計算の実行, sets the input file, method (RadioButton1-3) and the number of
    ''' eigenvalues, runs it and returns the messages. The form stays hidden while FEM3VCal3 runs,
    ''' as its boxes would change Mset and the parameters in use.
    ''' </summary>
    Private Shared Function Calc(ByVal menu As FEM3VMenu, ByVal f As String, ByVal method As Func(Of FEM3VCalc, RadioButton), ByVal count As String) As List(Of String)
        menu.MenuCal.PerformClick()
        Dim form As FEM3VCalc = Opened(Of FEM3VCalc)()
        form.TextBox1.Text = f
        form.TextBox3.Text = count
        method(form).Checked = True
        Dim seen As Boolean = False
        Dim watch As New Timer With {.Interval = 20}
        AddHandler watch.Tick, Sub() seen = seen Or form.Visible
        watch.Start()
        Dim shown = Run(Sub() form.Button1.PerformClick())
        watch.Stop()
        Assert.False(seen)
        Return shown
    End Function

    Friend Shared Sub AssertNear(ByVal want() As Double, ByVal got() As Double)
        Assert.Equal(want.Length, got.Length)
        For i As Integer = 0 To want.Length - 1
            Assert.InRange(got(i), want(i) * 0.97, want(i) * 1.03)
        Next
    End Sub

    <Fact>
    Public Sub EachMethodGivesTheCantileverFrequencies()
        Dim menu As FEM3VMenu = StartMenu()
        Dim files() As String = MakeFiles(menu)
        Dim pairs() As Double = Expected.SelectMany(Function(v) {v, v}).ToArray()
        ' MK: Jacobi and Lanczos; MCK proportional: Jacobi gives the damped pairs; MCK damped at
        ' one node: Arnoldi, the only method offered, gives the pairs of the dense eigenvalues of
        ' its matrix (42.533, 83.590, 263.797 Hz).
        Dim jacobi As Func(Of FEM3VCalc, RadioButton) = Function(c) c.RadioButton1
        Dim lanczos As Func(Of FEM3VCalc, RadioButton) = Function(c) c.RadioButton2
        Dim arnoldi As Func(Of FEM3VCalc, RadioButton) = Function(c) c.RadioButton3
        Dim dense() As Double = {42.533, 42.533, 83.59, 83.59, 263.797, 263.797}
        ' 大きい順: the top pairs of the same matrix, not inverted (127432.3, 115183.1, 95216.94 Hz).
        Dim largest As Func(Of FEM3VCalc, RadioButton) = Function(c)
                                                             c.RadioButton5.Checked = True
                                                             Return c.RadioButton3
                                                         End Function
        Dim top() As Double = {127432.3, 127432.3, 115183.1, 115183.1, 95216.94, 95216.94}
        For Each c In {Tuple.Create(0, jacobi, Expected, "4"), Tuple.Create(0, lanczos, Expected, "4"), Tuple.Create(1, jacobi, pairs, "4"), Tuple.Create(2, largest, top, "3"), Tuple.Create(2, arnoldi, dense, "3")}
            Dim shown = Calc(menu, files(c.Item1), c.Item2, c.Item4)
            Assert.Single(shown)
            Dim rows() As String = shown(0).Split({vbCrLf}, StringSplitOptions.None)
            Assert.Equal("計算確認|計算が終了しました。", rows(0))
            AssertNear(c.Item3, rows.Skip(2).Select(Function(s) CDbl(s.Split(","c)(1))).ToArray())
            AssertNear(c.Item3, RepFreq(Path.ChangeExtension(files(c.Item1), ".rep")))
            Assert.Null(Opened(Of FEM3VCalc)())
        Next
        Dim lines() As String = File.ReadAllLines(Path.ChangeExtension(files(2), ".rep"))
        Assert.Equal("計算方法：アーノルディ法", lines(3))
        ' Each damped pair decays: its real part is negative.
        Assert.All(lines.SkipWhile(Function(s) s <> "＜固有値＞").Skip(2).Take(6), Sub(s) Assert.True(CDbl(s.Split(","c)(1)) < 0, s))
        ' The methods offered follow the input file's type.
        menu.MenuCal.PerformClick()
        Dim form As FEM3VCalc = Opened(Of FEM3VCalc)()
        Assert.Equal(files(2), form.TextBox1.Text)
        Assert.False(form.RadioButton1.Enabled Or form.RadioButton2.Enabled)
        ' The automatic values shown follow the order: 大きい順 balances first, with order 48.
        form.RadioButton5.Checked = True
        Assert.Equal({"1", "48"}, {form.TextBox5.Text, form.TextBox9.Text})
        form.TextBox1.Text = files(1)
        Assert.True(form.RadioButton1.Checked And form.RadioButton2.Enabled)
        Assert.False(form.RadioButton3.Enabled)
        Assert.Equal(Path.ChangeExtension(files(1), ".rep"), form.TextBox2.Text)
        form.Close()
    End Sub

    ''' <summary>
    ''' The analysis file an.dat beside the structure of lines (density 7850): MK, or MCK with a
    ''' damper of 1000 between nodes n1 and n2 (0: toward the point (1, 0, 1)), no other damping.
    ''' </summary>
    Private Shared Function Analysis(ByVal menu As FEM3VMenu, ByVal lines As IEnumerable(Of String), ByVal n1 As Integer, ByVal n2 As Integer) As String
        Dim f As String = Path.Combine(Path.GetDirectoryName(AnalDat6Tests.LoadBeamAndMass(menu, DialogResult.No, lines)), "an.dat")
        KindVEqua = If(n1 > 0, 1, 0) : KindDamp = 0 : CoeffM = 0 : CoeffK = 0 : Ndamp = KindVEqua
        ReDim KPdamp(1, 2), DataDamp(1, 4)
        KPdamp(1, 1) = n1 : KPdamp(1, 2) = n2 : DataDamp(1, 1) = 1 : DataDamp(1, 3) = 1 : DataDamp(1, 4) = 1000
        Run(Sub() DfileOutU(f))
        Return f
    End Function

    <Fact>
    Public Sub SpringOrDamperAcrossTheTipSectionLeavesTheBendingModes()
        ' Nodes 9 (1, 0, 0) and 47 (1, 0.05, 0.05) lie in the tip section, which the bending modes
        ' move without stretching what joins the two.
        Dim menu As FEM3VMenu = StartMenu()
        Dim lines As List(Of String) = File.ReadAllLines(DataFile("beam.dat")).Select(Function(s) If(s = "ばね数,0", "ばね数,1", s)).ToList()
        lines.AddRange({"＜ばねデータ＞", "No.、節点番号1、節点番号2、ばね定数、初期値", "1,9,47,1E9,0,0,0,0,0"})
        Dim f As String = Analysis(menu, lines, 0, 0)
        Assert.Single(Calc(menu, f, Function(c) c.RadioButton1, "4"))
        AssertNear(Expected, RepFreq(Path.ChangeExtension(f, ".rep")))
        ' The damper leaves these modes undamped: real parts near 0.
        f = Analysis(menu, Nothing, 9, 47)
        Assert.Single(Calc(menu, f, Function(c) c.RadioButton3, "3"))
        AssertNear(Expected.Take(3).SelectMany(Function(v) {v, v}).ToArray(), RepFreq(Path.ChangeExtension(f, ".rep")))
        Dim rows = File.ReadAllLines(Path.ChangeExtension(f, ".rep")).SkipWhile(Function(s) s <> "＜固有値＞").Skip(2).Take(6)
        Assert.All(rows, Sub(s) Assert.InRange(CDbl(s.Split(","c)(1)), -0.001, 0.001))
    End Sub

    <Fact>
    Public Sub JacobiGivesEveryEigenvalueAndArnoldiRunsOnOneElement()
        Dim menu As FEM3VMenu = StartMenu()
        Dim f As String = MakeFiles(menu)(0)
        Dim shown = Calc(menu, f, Function(c) c.RadioButton1, "144")
        Assert.Equal(12, shown(0).Split({vbCrLf}, StringSplitOptions.None).Length)
        Dim freq() As Double = RepFreq(Path.ChangeExtension(f, ".rep"))
        Assert.Equal(144, freq.Length)
        AssertNear(Expected, freq.Take(4).ToArray())
        ' One element: its band is the whole matrix. A damper at the tip node 3 toward (1, 0, 1)
        ' damps the first pair.
        f = Analysis(menu, File.ReadAllLines(DataFile("beam1.dat")), 3, 0)
        Assert.Single(Calc(menu, f, Function(c) c.RadioButton3, "2"))
        AssertNear({38.26, 38.26, 76.61, 76.61}, RepFreq(Path.ChangeExtension(f, ".rep")))
    End Sub

    <Fact>
    Public Sub IntermediateFileRoundTripGivesTheSameEigenvaluesWithUserParameters()
        Dim menu As FEM3VMenu = StartMenu()
        Dim f As String = MakeFiles(menu)(0)
        Dim rep As String = Path.ChangeExtension(f, ".rep")
        Dim eigen As New List(Of String)
        ' 書き出し with automatic parameters, then 読み込み with user parameters.
        For Each user As Boolean In {False, True}
            menu.MenuCal.PerformClick()
            Dim form As FEM3VCalc = Opened(Of FEM3VCalc)()
            form.TextBox1.Text = f
            form.TextBox3.Text = "4"
            form.RadioButton2.Checked = True
            form.RadioButton7.Checked = user
            form.RadioButton9.Checked = Not user
            form.RadioButton10.Checked = user
            Assert.Equal(Not user, form.TextBox4.ReadOnly)
            If user Then form.TextBox4.Text = "7"
            Assert.Single(Run(Sub() form.Button1.PerformClick()))
            Dim lines() As String = File.ReadAllLines(rep)
            Assert.Contains(If(user, "＜パラメーター条件＞ユーザー指定", "＜パラメーター条件＞自動設定"), lines)
            Assert.Contains("バランス処理１回当りのループ回数," & Str(If(user, 7, 10)), lines)
            eigen.Add(String.Join("|", lines.SkipWhile(Function(s) s <> "＜固有値＞").Take(6)))
        Next
        Assert.Equal(1, KMidFile)
        Assert.Equal(Path.ChangeExtension(f, Nothing) & "-Mid.txt", FMid)
        Assert.True(File.Exists(FMid))
        Assert.Equal(eigen(0), eigen(1))
        AssertNear(Expected, RepFreq(rep))
    End Sub

    <Fact>
    Public Sub BadEntriesGiveAMessageAndNothingRuns()
        Dim menu As FEM3VMenu = StartMenu()
        Dim f As String = MakeFiles(menu)(0)
        Dim lines() As String = File.ReadAllLines(f)
        Dim beam As String = Fstruct
        Dim nostruct As String = Path.Combine(NewDir(), "nostruct.dat")
        lines(1) = "［FEM3D構造ﾌｧｲﾙ］," & Path.Combine(NewDir(), "beam.dat")
        File.WriteAllLines(nostruct, lines)
        menu.MenuCal.PerformClick()
        Dim form As FEM3VCalc = Opened(Of FEM3VCalc)()
        ' input file, number of eigenvalues, method (1 Jacobi, 2 Lanczos), NumLmax, intermediate file (8 none, 10 read)
        Dim cases = {Tuple.Create("", "4", 1, "20", 8), Tuple.Create(f & "x", "4", 1, "20", 8), Tuple.Create(beam, "4", 1, "20", 8),
                     Tuple.Create(nostruct, "4", 1, "20", 8), Tuple.Create(f, "x", 1, "20", 8), Tuple.Create(f, "0", 1, "20", 8),
                     Tuple.Create(f, "145", 1, "20", 8), Tuple.Create(f, "11", 2, "20", 8), Tuple.Create(f, "4", 2, "145", 8), Tuple.Create(f, "4", 1, "20", 10)}
        Dim shown As New List(Of String)
        For Each c In cases
            shown.AddRange(Run(Sub()
                                   form.TextBox1.Text = c.Item1
                                   form.TextBox3.Text = c.Item2
                                   CType(form.GroupBox1.Controls("RadioButton" & c.Item3), RadioButton).Checked = True
                                   form.RadioButton7.Checked = True
                                   form.TextBox9.Text = c.Item4
                                   CType(form.GroupBox4.Controls("RadioButton" & c.Item5), RadioButton).Checked = True
                                   form.Button1.PerformClick()
                               End Sub))
        Next
        Dim range As String = "入力エラー|固有値の数が範囲外です！" & Cr & "（1 ≦ 固有値の数"
        Assert.Equal({"ファイルエラー|ファイル名が指定されていません！", "ファイルエラー|入力データファイルを読み込めません！",
                      "データエラー|データファイルが違います！", "データエラー|データファイルが違います！", "ファイルエラー|入力データファイルを読み込めません！",
                      "ファイルエラー|構造データファイルを読み込めません！", "入力エラー|数値でない入力があります！",
                      range & " ≦ 行列の次数 144）", range & " ≦ 行列の次数 144）", range & "、2 × 固有値の数 ≦ 小行列の最大次数 ≦ 行列の次数 144）",
                      range & "、2 × 固有値の数 ≦ 小行列の最大次数 ≦ 行列の次数 144）", "ファイルエラー|中間ファイルが出力されていません！"}, shown)
        Assert.Same(form, Opened(Of FEM3VCalc)())
        Assert.False(File.Exists(Path.ChangeExtension(f, ".rep")))
        form.Close()
    End Sub
End Class
