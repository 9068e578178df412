Imports System.IO

''' <summary>
''' Checks the main window. It checks the menus, the description and the option and recent-file
''' lists read at startup. It checks that exiting with changed data asks first, and that No keeps
''' the window. It also checks that free memory is reported.
''' </summary>
Public Class FEM3VMenuTests
    <Fact>
    Public Sub MainWindowOpensWithMenusAndDescription()
        ' The program reads its option and recent-file lists beside the exe.
        Dim opt As String = Path.Combine(Application.StartupPath, "FEM3VMenu.tmp")
        Dim ufa As String = Path.Combine(Application.StartupPath, "FEM3VUFileA.tmp")
        ' Option lines: the 0 leaves KdataBackup off and MenuItem2 unchecked, and the 2 becomes
        ' Kscreen.
        File.WriteAllLines(opt, {"0", "2"})
        File.WriteAllLines(ufa, {"a1.dat", "a2.dat"})
        Try
            Dim menu As FEM3VMenu = StartMenu()
            Assert.Equal({"FEM3Dデータ", "データ", "計算", "後処理", "終了"}, menu.MainMenu1.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text.Trim()).ToArray())
            Assert.Contains("構造ファイル読み込み", menu.Label1.Text)
            Assert.Contains("変位モード図", menu.Label1.Text)
            Assert.Equal(0, KdataBackup)
            Assert.False(menu.MenuItem2.Checked)
            Assert.Equal(2, Kscreen)
            Assert.Equal("1: a1.dat", menu.UseFileA1.Text)
            ' Only two recent files were written, so the third entry is disabled.
            Assert.False(menu.UseFileA3.Enabled)
            menu.Close()
        Finally
            ' The Finally block deletes both lists so later tests start without them.
            File.Delete(opt) : File.Delete(ufa)
        End Try
    End Sub

    <Fact>
    Public Sub ExitAsksWhenDataChangedAndNoKeepsTheWindow()
        Dim menu As FEM3VMenu = StartMenu()
        Fm = "beamV.dat" : KdataChange = 1
        ' No declines leaving without saving, so the window stays and KdataChange stays 1.
        Dim shown = Run(Sub() menu.MenuEnd.PerformClick(), DialogResult.No)
        Assert.Equal({"データ変更の警告|beamV.datファイルが変更されていますが、保存なしでよいですか？"}, shown)
        Assert.True(menu.Visible)
        Assert.Equal(1, KdataChange)
        menu.Close()
    End Sub

    <Fact>
    Public Sub FreeMemoryIsReported()
        ' FEM3VCal3.MemoryCheck ends the program when this is below what the matrices need.
        Assert.True(FreeMemoryGet() > 1024)
    End Sub
End Class
