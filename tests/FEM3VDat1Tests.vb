Imports System.IO

''' <summary>
''' Exercises the form that edits vibration analysis data. ReadEditSave loads a file, lets the test
''' change the form, stores the edit, declines the unsaved-change prompt, then saves back to the
''' same file. One test turns an MK file into MCK with proportional damping, then into individual
''' damping with a damper, reloading after each save. The other test feeds one bad entry per click
''' and checks that each click gives its message and stores nothing.
''' </summary>
Public Class FEM3VDat1Tests
    ''' <summary>
    ''' データ > ファイル読み込み, then データ入力・修正, then データ > ファイルへ保存 to the same file.
    ''' </summary>
    Private Shared Function ReadEditSave(ByVal menu As FEM3VMenu, ByVal fv As String, ByVal edit As Action(Of FEM3VDat1)) As FEM3VDat1
        menu.MenuFile0.PerformClick()
        Opened(Of AnalDat6)().TextBox1.Text = fv
        Run(Sub() Opened(Of AnalDat6)().Button1.PerformClick())
        menu.MenuFile1.PerformClick()
        Dim form As FEM3VDat1 = Opened(Of FEM3VDat1)()
        edit(form)
        ' Button1 stores the edits in memory, and the prompt that follows shows the data is now
        ' marked changed but unsaved.
        form.Button1.PerformClick()
        ' 保存せずに別のファイルを読むと確認
        Assert.Equal({"データ変更の警告|" & fv & "ファイルが変更されていますが、保存なしでよいですか？"}, Run(Sub() menu.MenuFile0.PerformClick(), DialogResult.No))
        ' Answering No keeps the read form from opening, so the save below is the only file form
        ' in use.
        Assert.Null(Opened(Of AnalDat6)())
        ' No name is typed here, so the save writes to the file name already in use, which is fv.
        menu.MenuFile2.PerformClick()
        Run(Sub() Opened(Of AnalDat6)().Button1.PerformClick())
        Return form
    End Function

    <Fact>
    Public Sub MkFileBecomesMckProportionalThenIndividualWithADamper()
        Dim menu As FEM3VMenu = StartMenu()
        Dim beam As String = AnalDat6Tests.LoadBeamAndMass(menu, DialogResult.Yes)
        ' Completes the analysis file save that LoadBeamAndMass left open after answering Yes; the
        ' first edit then reads the file it wrote beside the structure.
        Run(Sub() Opened(Of AnalDat6)().Button1.PerformClick())
        Dim fv As String = Path.Combine(Path.GetDirectoryName(beam), "beamV.dat")
        Dim form As FEM3VDat1 = ReadEditSave(menu, fv, Sub(f)
                                                            Assert.True(f.RadioButton1.Checked)
                                                            Assert.False(f.GroupBox2.Enabled)
                                                            Assert.Equal("Cantilever test beam", f.TextBox1.Text)
                                                            ' 144 rows, one per matrix variable: 3 directions
                                                            ' for each of the 48 nodes left free once the 8
                                                            ' fixed nodes of beam.dat are removed.
                                                            Assert.Equal(144, f.DataGridView1.Rows.Count)
                                                            f.TextBox1.Text = "MCK beam"
                                                            f.RadioButton2.Checked = True
                                                            f.TextBox2.Text = "0.5" : f.TextBox3.Text = "0.0001"
                                                        End Sub)
        Assert.False(form.Visible)
        ' Clearing these shared values means the second edit can only see MCK, the title and the
        ' coefficients if they were read from the file.
        KindVEqua = 0 : CoeffM = 0 : CoeffK = 0 : Title = ""
        ReadEditSave(menu, fv, Sub(f)
                                   Assert.Equal("MCK beam", f.TextBox1.Text)
                                   Assert.True(f.RadioButton2.Checked And f.RadioButton3.Checked)
                                   Assert.Equal({"0.5", "0.0001"}, {f.TextBox2.Text, f.TextBox3.Text})
                                   f.RadioButton4.Checked = True
                                   ' Rows 0 and 143 are variables 1 and 144, the first and last
                                   ' entries of Cmatrix, checked again after the reload.
                                   f.DataGridView1.Rows(0).Cells(3).Value = "2.5"
                                   f.DataGridView1.Rows(143).Cells(3).Value = "3"
                                   ' One damper row: node 56, second node 0, the three direction
                                   ' values and coefficient 100, which come back as KPdamp and
                                   ' DataDamp.
                                   f.DataGridView2.Rows.Add("56", "0", "1", "0", "0.5", "100")
                               End Sub)
        ' Reset so the read below can only restore these values from the saved file.
        Cmatrix = Nothing : Ndamp = 0 : KindDamp = 0
        menu.MenuFile0.PerformClick()
        Run(Sub() Opened(Of AnalDat6)().Button1.PerformClick())
        Assert.Equal({1, 1, 1}, {KindVEqua, KindDamp, Ndamp})
        Assert.Equal({2.5F, 0, 3}, {Cmatrix(1), Cmatrix(2), Cmatrix(144)})
        Assert.Equal({56, 0}, {KPdamp(1, 1), KPdamp(1, 2)})
        Assert.Equal({1, 0, 0.5F, 100}, {DataDamp(1, 1), DataDamp(1, 2), DataDamp(1, 3), DataDamp(1, 4)})
        ' 再度開くとメモリ上の値
        menu.MenuFile1.PerformClick()
        form = Opened(Of FEM3VDat1)()
        Assert.Equal(2.5F, CSng(form.DataGridView1.Rows(0).Cells(3).Value))
        Assert.Equal(100.0F, CSng(form.DataGridView2.Rows(0).Cells(5).Value))
        Assert.Equal(2, form.DataGridView2.Rows.Count)
        form.Button2.PerformClick()
    End Sub

    <Fact>
    Public Sub NoDataOrABadEntryStoresNothing()
        Dim menu As FEM3VMenu = StartMenu()
        Assert.Equal({"操作エラー|解析データが読み込まれていません。"}, Run(Sub() menu.MenuFile1.PerformClick()))
        Assert.Null(Opened(Of FEM3VDat1)())
        AnalDat6Tests.LoadBeamAndMass(menu, DialogResult.No)
        menu.MenuFile1.PerformClick()
        Dim f As FEM3VDat1 = Opened(Of FEM3VDat1)()
        ' MCK is chosen first so the coefficient and damper checks all apply.
        f.RadioButton2.Checked = True
        ' Each step repairs the previous bad entry and introduces the next, so each click adds
        ' exactly one message, in the order asserted below.
        Dim steps As Action() = {
            Sub() f.TextBox2.Text = "a",
            Sub()
                f.TextBox2.Text = "0" : f.RadioButton4.Checked = True
                f.DataGridView1.Rows(4).Cells(3).Value = "x"
            End Sub,
            Sub()
                f.DataGridView1.Rows(4).Cells(3).Value = "1"
                ' An empty coefficient cell makes this damper row non-numeric.
                f.DataGridView2.Rows.Add("1", "0", "0", "0", "1", Nothing)
            End Sub,
            Sub()
                f.DataGridView2.Rows(0).Cells(5).Value = "1"
                ' A first node of 0 is refused here, and 57 in the next step; 56 then passes but a
                ' second node of -1 is refused, while the 0 in row one was accepted.
                f.DataGridView2.Rows.Add("0", "1", "0", "0", "0", "1")
            End Sub,
            Sub() f.DataGridView2.Rows(1).Cells(0).Value = "57",
            Sub()
                f.DataGridView2.Rows(1).Cells(0).Value = "56"
                f.DataGridView2.Rows(1).Cells(1).Value = "-1"
            End Sub}
        For Each s As Action In steps
            s()
            Run(Sub() f.Button1.PerformClick())
        Next
        ' Skip(3) passes over the messages from earlier in the test.
        Assert.Equal({"入力エラー|質量比例の減衰係数が数値ではありません！",
                      "入力エラー|減衰マトリックスの5行目の減衰係数が数値ではありません！",
                      "入力エラー|ダンパーデータの1行目に数値でない入力があります！",
                      "入力エラー|ダンパーデータの2行目の節点番号が範囲外です！",
                      "入力エラー|ダンパーデータの2行目の節点番号が範囲外です！",
                      "入力エラー|ダンパーデータの2行目の節点番号が範囲外です！"}, Messages.Skip(3))
        ' No refused click marks the data changed or stores the MCK type or any damper.
        Assert.Equal({0, 0, 0}, {KdataChange, KindVEqua, Ndamp})
        ' MK型ではダンパーなし（行は調べない）
        f.RadioButton1.Checked = True
        ' With MK chosen, the bad damper row is ignored and the save goes through.
        f.Button1.PerformClick()
        Assert.Equal({1, 0, 0}, {KdataChange, KindVEqua, Ndamp})
        Assert.False(f.Visible)
    End Sub
End Class
