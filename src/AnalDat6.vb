''' <summary>
''' Reads an analysis data file into the shared model data when InOut is 0, and otherwise saves that
''' data to a file. The form's name box is filled from Fm on load and written back to Fm on Button1.
''' Button1_Click checks the name and does the read or the save. It then adds the file to the recent
''' files (UFileB, UFileAddB, KnewUFileB), calls TmpFileOut and closes. The browse button clears
''' KfileOK and only the shared FileOk handler sets it, so a cancelled dialog leaves the name
''' unchanged.
''' </summary>
Public Class AnalDat6
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ff As String = ""
        Fm = TextBox1.Text
        If Fm = "" Then
            MsgBox("データファイルが指定されていません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If
        If InOut = 0 Then
            ' DfileInputU refuses a file of another program with its own message, before Norder
            ' is read, so Norder = 0 afterwards means the file was not read.
            Norder = 0
            Try
                DfileInputU(Fm, 1)
            Catch e1 As Exception
                MsgBox("データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End Try
            If Norder = 0 Then Exit Sub
        Else
            If Norder = 0 Then
                MsgBox("保存する解析データがありません！", MsgBoxStyle.OkOnly, "操作エラー")
                Exit Sub
            End If
            'バックアップファイル
            If KdataBackup > 0 And System.IO.File.Exists(Fm) Then
                FileName(Fm, ff)
                ' The copy is taken before DfileOutU rewrites Fm, so the .bak keeps the previous
                ' contents. FileName supplies the name the extension is added to: in the tests
                ' beamV.dat gives beamV.bak. True lets an older backup be replaced.
                System.IO.File.Copy(Fm, ff & ".bak", True)
            End If
            DfileOutU(Fm)
        End If
        ' Reached only after a successful read or save, so every early exit above leaves
        ' KdataChange as it was.
        KdataChange = 0
        '最近使用したファイルへ追加
        UFileB(0) = Fm
        UFileAddB()
        KnewUFileB = 1
        TmpFileOut()
        If InOut = 0 Then
            ff = Title & Cr & "行列の次数 =" & Str(Norder)
            MsgBox(ff, MsgBoxStyle.OkOnly, "データファイル読み込み完了")
        End If
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim dlg As FileDialog
        ' 読み込みは開くダイアログ、保存は保存ダイアログ
        If InOut = 0 Then
            dlg = OpenFileDialog1
        Else
            dlg = SaveFileDialog1
        End If
        KfileOK = 0
        dlg.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        dlg.FilterIndex = 2
        dlg.FileName = TextBox1.Text
        dlg.ShowDialog()
        If KfileOK > 0 Then
            TextBox1.Text = dlg.FileName
        End If
    End Sub

    Private Sub AnalDat6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If InOut > 0 Then Label1.Text = "解析データファイルへの保存"
        TextBox1.Text = Fm
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk, SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
