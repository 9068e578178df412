Imports System.IO

''' <summary>
''' Runs the batch eigenvalue form over three queued entries: two analysis files from
''' FEM3VCalcTests.MakeFiles and one path that was never written. It then checks the single summary
''' message, the finish flag, the closed form, and the method and frequencies written to each result
''' file.
''' </summary>
Public Class FEM3VCalBTests
    <Fact>
    Public Sub BatchWritesAResultPerFileAndReportsARemovedOne()
        Dim menu As FEM3VMenu = StartMenu()
        Dim files() As String = FEM3VCalcTests.MakeFiles(menu)
        Dim gone As String = Path.Combine(NewDir(), "gone.dat")
        menu.MenuCalB.PerformClick()
        Dim form As FEM3VCalB = Opened(Of FEM3VCalB)()
        ' MCK damped at one node (Arnoldi), a removed file, then MK (Jacobi).
        form.ListBox1.Items.AddRange({files(2), gone, files(0)})
        form.TextBox1.Text = "4"
        Dim shown = Run(Sub() form.Button1.PerformClick())
        Dim rep0 As String = Path.ChangeExtension(files(0), ".rep")
        Dim rep2 As String = Path.ChangeExtension(files(2), ".rep")
        ' Outcomes are listed in queue order, so the unreadable middle entry is reported without
        ' stopping the file queued after it.
        Assert.Equal({"計算確認|バッチ処理が終了しました。" & Cr & files(2) & Cr & "　→ " & rep2 & Cr & gone & Cr & "　→ 入力データファイルを読み込めません！" & Cr & files(0) & Cr & "　→ " & rep0}, shown)
        Assert.Equal(1, Kfinish)
        Assert.Null(Opened(Of FEM3VCalB)())
        Assert.Equal(File.ReadAllLines(rep2)(3), "計算方法：アーノルディ法")
        FEM3VCalcTests.AssertNear({42.5, 42.5, 83.6, 83.6, 263.8, 263.8, 436.3, 436.3}, FEM3VCalcTests.RepFreq(rep2))
        FEM3VCalcTests.AssertNear({42.5, 83.6, 263.8, 436.3}, FEM3VCalcTests.RepFreq(rep0))
    End Sub
End Class
