Imports System.IO

Public Class AnalDat6Tests
    ''' <summary>
    ''' Reads beam.dat (or the structure of lines) in a new folder through the menu and computes its
    ''' mass matrix with FEM3VCal3a, answering its save offer with answer.
    ''' </summary>
    Friend Shared Function LoadBeamAndMass(ByVal menu As FEM3VMenu, ByVal answer As DialogResult, Optional ByVal lines As IEnumerable(Of String) = Nothing) As String
        Dim beam As String = Path.Combine(NewDir(), "beam.dat")
        File.WriteAllLines(beam, If(lines, File.ReadAllLines(DataFile("beam.dat"))))
        menu.MenuFileA0.PerformClick()
        Opened(Of FEM3VDat6a)().TextBox1.Text = beam
        Run(Sub() Opened(Of FEM3VDat6a)().Button1.PerformClick())
        ' One density is put where FEM3VDat3 would store it, so FEM3VCal3a can be shown without
        ' that form.
        ReDim RouMat(1) : RouMat(1) = 7850
        Run(Sub() Call New FEM3VCal3a().Show(), answer)
        Return beam
    End Function

    <Fact>
    Public Sub MassMatrixIsSavedAndReadBack()
        Dim menu As FEM3VMenu = StartMenu()
        Dim beam As String = LoadBeamAndMass(menu, DialogResult.No)
        ' FEM3Dデータ > 振動解析用ファイルへ保存
        KindVEqua = 1
        menu.MenuFileA2.PerformClick()
        Dim form As AnalDat6 = Opened(Of AnalDat6)()
        Dim fv As String = Path.Combine(Path.GetDirectoryName(beam), "beamV.dat")
        Assert.Equal("解析データファイルへの保存", form.Label1.Text)
        ' The save form is expected to propose the structure file's name with V added, in the same
        ' folder.
        Assert.Equal(fv, form.TextBox1.Text)
        Dim shown = Run(Sub() form.Button1.PerformClick())
        ' Button1_Click shows no message of its own after a save, so this single message comes
        ' from the save calls it makes.
        Assert.Equal({"ファイル保存完了|データをファイルへ保存しました。"}, shown)
        Dim mass() As Single = RMmatrix.Clone()
        ' データ > ファイル読み込み
        RMmatrix = Nothing : KdataChange = 1
        ' RMmatrix is cleared so the values compared below can only come from the file.
        ' KdataChange is set to 1 so the later assert sees Button1_Click set it to 0.
        Run(Sub() menu.MenuFile0.PerformClick(), DialogResult.Yes)
        form = Opened(Of AnalDat6)()
        Assert.Equal(fv, form.TextBox1.Text)
        shown = Run(Sub() form.Button1.PerformClick())
        ' Str puts a space before 144, which gives the text after the equals sign.
        Assert.Equal({"データファイル読み込み完了|Cantilever test beam" & Cr & "行列の次数 = 144"}, shown)
        ' The file keeps seven significant digits (Str).
        For i As Integer = 1 To Norder
            Assert.Equal(mass(i), RMmatrix(i), mass(i) * 0.000001)
        Next
        Assert.Equal(beam, Fstruct)
        Assert.Equal(0, KindVEqua)
        Assert.Equal(0, KdataChange)
        ' UFileAddB is expected to move the name placed in UFileB(0) into the first recent-file
        ' slot.
        Assert.Equal(fv, UFileB(1))
        ' 最近使用したファイル 1 opens the form with the same file.
        menu.UseFileB1.PerformClick()
        Assert.Equal(fv, Opened(Of AnalDat6)().TextBox1.Text)
    End Sub

    <Fact>
    Public Sub BackupIsMadeOnlyWithTheOption()
        Dim menu As FEM3VMenu = StartMenu()
        Dim beam As String = LoadBeamAndMass(menu, DialogResult.No)
        Dim fv As String = Path.Combine(Path.GetDirectoryName(beam), "beamV.dat")
        Dim bak As String = Path.Combine(Path.GetDirectoryName(beam), "beamV.bak")
        File.WriteAllText(fv, "old")
        ' MenuItem2 toggles the backup option, so this turns it off when it is already on and the
        ' first pass runs without it.
        If KdataBackup > 0 Then menu.MenuItem2.PerformClick()
        For Each backup As Boolean In {False, True}
            menu.MenuFile2.PerformClick()
            Opened(Of AnalDat6)().TextBox1.Text = fv
            Run(Sub() Opened(Of AnalDat6)().Button1.PerformClick())
            Assert.Equal(backup, File.Exists(bak))
            menu.MenuItem2.PerformClick()
            ' The first line of FEM3VMenu.tmp is expected to hold the option after each toggle: 1
            ' after it is switched on in the first pass, 0 after it is switched off in the second.
            Assert.Equal(If(backup, "0", "1"), File.ReadAllLines(Path.Combine(DirOpen, "FEM3VMenu.tmp"))(0))
        Next
        ' The second pass copies the file the first pass saved, not the text old, since the copy
        ' comes before DfileOutU.
        Assert.Equal("プログラム名,FEM3Vib", File.ReadAllLines(bak)(0))
    End Sub

    <Fact>
    Public Sub MkFileIsReadAfterMckFileWithDamper()
        Dim menu As FEM3VMenu = StartMenu()
        Dim d As String = Path.GetDirectoryName(LoadBeamAndMass(menu, DialogResult.No))
        Run(Sub() DfileOutU(Path.Combine(d, "mk.dat")))
        KindVEqua = 1 : KindDamp = 0 : Ndamp = 1
        ReDim KPdamp(1, 2), DataDamp(1, 4)
        KPdamp(1, 1) = 9 : DataDamp(1, 4) = 100
        Run(Sub() DfileOutU(Path.Combine(d, "mck.dat")))
        ' The MCK file with one damper is read first, so the asserts show that reading the MK file
        ' afterwards clears KindVEqua and Ndamp; each successful read closes the form.
        For Each name As String In {"mck.dat", "mk.dat"}
            menu.MenuFile0.PerformClick()
            Opened(Of AnalDat6)().TextBox1.Text = Path.Combine(d, name)
            Run(Sub() Opened(Of AnalDat6)().Button1.PerformClick())
        Next
        Assert.Null(Opened(Of AnalDat6)())
        Assert.Equal(0, KindVEqua)
        Assert.Equal(0, Ndamp)
        Assert.Equal(144, Norder)
    End Sub

    <Fact>
    Public Sub EmptyNameOtherFileAndNothingToSaveGiveMessages()
        Dim menu As FEM3VMenu = StartMenu()
        Dim fv As String = Path.Combine(NewDir(), "none.dat")
        menu.MenuFile2.PerformClick()
        Dim form As AnalDat6 = Opened(Of AnalDat6)()
        For Each name As String In {"", fv}
            form.TextBox1.Text = name
            Run(Sub() form.Button1.PerformClick())
        Next
        Assert.False(File.Exists(fv))
        form.Close()
        menu.MenuFile0.PerformClick()
        form = Opened(Of AnalDat6)()
        form.TextBox1.Text = DataFile("beam.dat")
        Run(Sub() form.Button1.PerformClick())
        ' The empty name stops at the first check. The second save stops at the Norder check
        ' before DfileOutU, so none.dat is never written. beam.dat is refused by DfileInputU,
        ' which leaves the form open and the recent list empty.
        Assert.Equal({"ファイルエラー|データファイルが指定されていません！", "操作エラー|保存する解析データがありません！", "データエラー|データファイルが違います！"}, Messages)
        Assert.NotNull(Opened(Of AnalDat6)())
        Assert.Equal("", UFileB(1))
    End Sub
End Class
