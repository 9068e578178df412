Imports System.IO

''' <summary>
''' Checks the structure file read form. A valid copy of beam.dat is read, its summary shown, the
''' form closed, Fstruct set and the file added to the recent list, which then reopens it. An empty
''' name, a missing file and a file of another program each give one message and leave the form open
''' with nothing stored.
''' </summary>
Public Class FEM3VDat6aTests
    <Fact>
    Public Sub StructureFileIsReadAndListedAsRecent()
        Dim menu As FEM3VMenu = StartMenu()
        Dim beam As String = Path.Combine(NewDir(), "beam.dat")
        File.Copy(DataFile("beam.dat"), beam)
        menu.MenuFileA0.PerformClick()
        Dim form As FEM3VDat6a = Opened(Of FEM3VDat6a)()
        form.TextBox1.Text = beam
        Dim shown = Run(Sub() form.Button1.PerformClick())
        Assert.Equal({"構造ファイル読み込み完了|Cantilever test beam" & Cr & "節点数 = 56" & Cr & "要素数 = 4" & Cr & "材料数 = 1"}, shown)
        Assert.Null(Opened(Of FEM3VDat6a)())
        Assert.Equal(beam, Fstruct)
        ' The recent list is saved in DirOpen with this file as its only line.
        Assert.Equal({beam}, File.ReadAllLines(Path.Combine(DirOpen, "FEM3VUFileA.tmp")))
        ' 最近使用したファイル 1 opens the form with the same file.
        Npoint = 0
        menu.UseFileA1.PerformClick()
        form = Opened(Of FEM3VDat6a)()
        Assert.Equal(beam, form.TextBox1.Text)
        Run(Sub() form.Button1.PerformClick())
        Assert.Equal(56, Npoint)
        ' Reading the same file again adds no second entry.
        Assert.Equal("", UFileA(2))
    End Sub

    <Fact>
    Public Sub EmptyNameMissingFileAndOtherProgramAreRefused()
        Dim menu As FEM3VMenu = StartMenu()
        Dim other As String = Path.Combine(NewDir(), "other.dat")
        File.WriteAllLines(other, {"プログラム名,FEM3Vib", "x"})
        menu.MenuFileA0.PerformClick()
        Dim form As FEM3VDat6a = Opened(Of FEM3VDat6a)()
        For Each name As String In {"", other & "x", other}
            form.TextBox1.Text = name
            Dim shown = Run(Sub() form.Button1.PerformClick())
            Assert.Single(shown)
        Next
        Assert.Equal({"ファイルエラー|構造データファイルが指定されていません！", "ファイルエラー|構造データファイルを読み込めません！", "データエラー|データファイルが違います！"}, Messages)
        Assert.NotNull(Opened(Of FEM3VDat6a)())
        ' Refused files leave no structure set and the recent list empty.
        Assert.Equal("", Fstruct)
        Assert.Equal("", UFileA(1))
        form.Close()
    End Sub
End Class
