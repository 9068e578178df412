Public Class FEM3VDat6a
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ff As String = TextBox1.Text
        If ff = "" Then
            MsgBox("構造データファイルが指定されていません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If
        ' Dfile2InputU refuses a file of another program with its own message, before Npoint is
        ' read, so Npoint = 0 afterwards means the file was not read.
        Npoint = 0
        Try
            Dfile2InputU(ff)
        Catch e1 As Exception
            MsgBox("構造データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try
        If Npoint = 0 Then Exit Sub
        Fstruct = ff
        '最近使用したファイルへ追加
        UFileA(0) = Fstruct
        UFileAddA()
        KnewUFileA = 1
        TmpFileOut()
        ff = Title & Cr & "節点数 =" & Str(Npoint) & Cr & "要素数 =" & Str(Nelem) & Cr & "材料数 =" & Str(Nmat)
        MsgBox(ff, MsgBoxStyle.OkOnly, "構造ファイル読み込み完了")
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' KfileOK is set only by the FileOk handler, so a cancelled dialog leaves the name unchanged.
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = TextBox1.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            TextBox1.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub FEM3VDat6a_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = Fstruct
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
