''' <summary>
''' Runs the eigenvalue calculation over a list of analysis files, one after another. Button3 adds
''' the files picked in the open dialog to ListBox1, and Button4 removes the selected one. For each
''' file in turn, Button1_Click sets the shared method, order, count and file globals and shows a
''' FEM3VCal3 form. It collects a pair of lines per file for the closing message.
''' </summary>
Public Class FEM3VCalB
    ''' <summary>
    ''' Runs FEM3VCal3 for each listed file with FEM3VCalc's automatic parameters, no intermediate
    ''' file and the result file &lt;input&gt;.rep. A file that cannot be read is noted and skipped; one
    ''' message at the end lists each file with its result file or why it failed.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim str As String = ""
        Dim str2 As String = ""
        If ListBox1.Items.Count = 0 Then
            MsgBox("計算するファイルがありません！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        ' OrElse keeps CInt from running on text that is not numeric.
        If Not IsNumeric(TextBox1.Text) OrElse CInt(TextBox1.Text) < 1 Then
            MsgBox("固有値の数が正しくありません！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        For Each f As String In ListBox1.Items
            str2 = FEM3VCalc.FilesIn(f)
            If str2 = "" Then
                ' ＭＣＫ型の個別減衰・ダンパー付きはアーノルディ法
                If KindEigen = 2 Then
                    KindCalc = 3
                ElseIf RadioButton1.Checked Then
                    KindCalc = 0
                Else
                    KindCalc = 1
                End If
                If RadioButton3.Checked Then
                    KindOrder = -1
                Else
                    KindOrder = 1
                End If
                Mset = TextBox1.Text
                FEM3VCalc.AutoSet()
                ' AutoSet sizes NumLmax from the requested Mset before MsetMax reads it. For
                ' Norder 144 with Lanczos, a request of 100 gives NumLmax 144 and Mset 72, while
                ' 10 gives NumLmax 40 and stays 10.
                Mset = Math.Min(Mset, FEM3VCalc.MsetMax())
                Fm = f
                FileName(Fm, str2)
                Fy = str2 & ".rep"
                KMidFile = 0
                TmpFileOut()
                Kfinish = 0
                Dim fem3vcal31 As New FEM3VCal3()
                fem3vcal31.Show()
                ' Show runs FEM3VCal3_Load, which does the whole calculation, so Kfinish, cleared
                ' just above, is already final here.
                If Kfinish = 1 Then
                    str2 = Fy
                Else
                    str2 = "計算が終了しませんでした！"
                End If
            End If
            str = str & Cr & f & Cr & "　→ " & str2
        Next
        MsgBox("バッチ処理が終了しました。" & str, MsgBoxStyle.OkOnly, "計算確認")
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.ShowDialog()
        ' AddRange takes every selected name without checking for repeats, so a file added twice
        ' is computed twice.
        If KfileOK > 0 Then ListBox1.Items.AddRange(OpenFileDialog1.FileNames)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If ListBox1.SelectedIndex >= 0 Then ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
