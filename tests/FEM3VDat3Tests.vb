''' <summary>
''' Checks the density form that builds the mass matrix from a loaded structure. LoadStructure types
''' a file name into the structure read form. One test removes all boundary points, sets steel
''' density, saves, and sums the x-direction masses from the analysis file. The other checks that
''' bad densities are refused without building anything, and that an accepted density is kept for
''' the next opening.
''' </summary>
Public Class FEM3VDat3Tests
    ''' <summary>
    ''' FEM3Dデータ > 構造ファイル読み込み with the file name typed in.
    ''' </summary>
    Private Sub LoadStructure(ByVal menu As FEM3VMenu, ByVal f As String)
        menu.MenuFileA0.PerformClick()
        Opened(Of FEM3VDat6a)().TextBox1.Text = f
        Run(Sub() Opened(Of FEM3VDat6a)().Button1.PerformClick())
    End Sub

    <Fact>
    Public Sub MatrixCalculationSavesMassOfDensityTimesVolume()
        Dim menu As FEM3VMenu = StartMenu()
        ' beam.dat から境界点を除いた構造（どの自由度も拘束しない）
        Dim lines() As String = IO.File.ReadAllLines(DataFile("beam.dat"))
        Dim free As String = IO.Path.Combine(NewDir(), "free.dat")
        ' Cuts the lines at the boundary section and sets the count to 0, so all 56 nodes stay
        ' free.
        IO.File.WriteAllLines(free, lines.Take(Array.IndexOf(lines, "＜境界点データ＞")).Select(Function(s) If(s.StartsWith("境界点数,"), "境界点数,0", s)))
        LoadStructure(menu, free)
        menu.MenuFileA1.PerformClick()
        Dim f As FEM3VDat3 = Opened(Of FEM3VDat3)()
        ' Row 0 is material 1, and cell 1 holds its density.
        f.DataGridView1.Rows(0).Cells(1).Value = "7850"
        ' Answering Yes hands on to the save form, whose file name is the structure name with V
        ' added.
        Assert.Equal({"ファイル保存|質量ﾏﾄﾘｯｸｽを解析用ファイルに保存しますか？"}, Run(Sub() f.Button1.PerformClick(), DialogResult.Yes))
        Assert.Null(Opened(Of FEM3VDat3)())
        Dim sv As AnalDat6 = Opened(Of AnalDat6)()
        Dim fv As String = sv.TextBox1.Text
        Assert.Equal(free.Replace("free.dat", "freeV.dat"), fv)
        Run(Sub() sv.Button1.PerformClick())
        ' 1 x 0.1 x 0.05 の鋼: x 方向の質量の和 = 7850 x 0.005
        lines = IO.File.ReadAllLines(fv)
        Dim k As Integer = Array.IndexOf(lines, "＜行列の変数番号対応＞変数番号、節点番号、変位方向")
        Dim m As Integer = Array.IndexOf(lines, "＜Ｍ行列（質量マトリックス）＞行番号、各要素")
        ' With no node fixed, the variable table has 3 × 56 = 168 rows between the two headings.
        Assert.Equal(3 * 56, m - k - 1)
        ' Pairs row i of the variable table with row i of the mass table, keeping direction 1:
        ' 7850 × 1 × 0.1 × 0.05 = 39.25.
        Dim mx As Double = Enumerable.Range(1, m - k - 1).Where(Function(i) CInt(lines(k + i).Split(","c)(2)) = 1).Sum(Function(i) CDbl(lines(m + i).Split(","c)(1)))
        Assert.Equal(39.25, mx, 2)
        menu.Close()
    End Sub

    <Fact>
    Public Sub DensitiesAreCheckedAndKept()
        Dim menu As FEM3VMenu = StartMenu()
        Assert.Equal({"操作エラー|構造デ－タファイルが読み込まれていません。"}, Run(Sub() menu.MenuFileA1.PerformClick()))
        Assert.Null(Opened(Of FEM3VDat3)())
        ' Cleared so that the refused densities can be seen to store nothing.
        RouMat = Nothing
        LoadStructure(menu, DataFile("beam.dat"))
        menu.MenuFileA1.PerformClick()
        Dim f As FEM3VDat3 = Opened(Of FEM3VDat3)()
        Assert.Equal("", f.DataGridView1.Rows(0).Cells(1).Value)
        ' 空欄・数値以外・0以下では計算しない
        For Each bad As String In {"", "abc", "0", "-1"}
            f.DataGridView1.Rows(0).Cells(1).Value = bad
            Assert.Equal({"入力エラー|材料番号 1 の密度を正の数値で入力してください！"}, Run(Sub() f.Button1.PerformClick()))
        Next
        Assert.Null(RouMat)
        ' Norder is still 0 because no matrix was built.
        Assert.Equal(0, Norder)
        f.DataGridView1.Rows(0).Cells(1).Value = "2.5e3"
        ' Declining the file save still builds the matrices.
        Run(Sub() f.Button1.PerformClick(), DialogResult.No)
        ' 固定された 8 節点の自由度は除かれる
        Assert.Equal(3 * (56 - 8), Norder)
        ' 次に開くと入力済みの密度が出る
        menu.MenuFileA1.PerformClick()
        ' The typed 2.5e3 comes back as the Single 2500.
        Assert.Equal(2500.0F, Opened(Of FEM3VDat3)().DataGridView1.Rows(0).Cells(1).Value)
        menu.Close()
    End Sub
End Class
