''' <summary>
''' A form that works on an input data file and a result file, whose paths are kept in the shared Fm
''' and Fy and mirrored in TextBox1 and TextBox2, and acts according to the shared KindPost. When
''' KindPost is 2, Button1 deletes the "-Mid.txt" file derived from the input path. Otherwise it
''' checks that both files open, loads the input data, writes TmpFileOut and then either opens
''' FEM3VPos5 or shows the eigenvalue summary from ResDataKeyDisp. Button3 and Button4 change the
''' paths only when the dialog's FileOk handler has set KfileOK to 1.
''' </summary>
Public Class FEM3VPost
    ''' <summary>
    ''' Reads the result file in Fy and adds a text table to CalcRes, which starts with the title
    ''' line. If the first line is exactly the first header, KindResMK is 0 and there are Mall =
    ''' Mset rows of 2 values. Any other first line gives KindResMK 1 and Mall = 2*Mset rows of 4
    ''' values. For example, Mset = 3 gives 6 rows.
    ''' </summary>
    Private Sub ResDataKeyDisp()
        Dim Str1 As String = ""
        Dim str2 As String
        Dim i As Integer
        Dim j As Integer
        Dim K1 As Integer
        Dim Ival As Integer
        Dim Mtmp As Integer
        Dim KindResMK As Integer
        Dim Mall As Integer
        'ファイル名
        Dim sr As System.IO.StreamReader
        'ファイルを読み込みのみで開く
        sr = New System.IO.StreamReader(Fy)
        '１行読み込む
        Str1 = sr.ReadLine()
        If Str1 = "＜＜ＭＫ型固有値解析の結果＞＞" Then
            KindResMK = 0
        Else
            KindResMK = 1
        End If
        Title = sr.ReadLine  'タイトル行
        CalcRes = Title
        Str1 = sr.ReadLine  'タイトル2行読み捨て
        Str1 = sr.ReadLine
        Str1 = sr.ReadLine
        ' The mode count Mset is the second comma field of the fifth line. CInt throws if that
        ' field is not numeric.
        Dim ArrayStr() As String = Str1.Split(","c)
        Mset = CInt(ArrayStr(1)) '解析モード数←これまでと変わる！
        If KindResMK = 0 Then
            Mall = Mset
            K1 = 2
        Else
            Mall = 2 * Mset
            K1 = 4  'rep.ファイルに出力する項目数
        End If
        '
        Dim EigenVal(Mall, 4) As Single  '固有値
        Dim FreqV(Mall) As Single  '固有振動数
        '
        ' A file without the eigenvalue header, such as an analysis file, gives a message at its end.
        Do
            Str1 = sr.ReadLine
        Loop While Str1 <> "＜固有値＞" And Str1 IsNot Nothing
        If Str1 Is Nothing Then
            sr.Close()
            MsgBox("計算結果ファイルのデータが不適合です！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        Str1 = sr.ReadLine '各列のタイトルを読み捨て
        '
        '固有値（実数と虚数と大きさと固有振動数と検証誤差比）を読み込み
        For i = 1 To Mall
            Str1 = sr.ReadLine
            ArrayStr = Str1.Split(","c)
            For j = 1 To K1
                EigenVal(i, j) = CSng(ArrayStr(j))
            Next
        Next
        '
        '固有ベクトルの情報を読み飛ばす
        If KindResMK = 0 Then
            ' For each mode, lines are skipped until field 0 equals the vector header. The
            ' frequency is field 0 of the second line after that header.
            For Mtmp = 1 To Mset
                Do
                    Str1 = sr.ReadLine
                    ArrayStr = Str1.Split(","c)
                Loop While ArrayStr(0) <> "＜固有ベクトル＞  No."
                Str1 = sr.ReadLine
                Str1 = sr.ReadLine
                ArrayStr = Str1.Split(","c)
                FreqV(Mtmp) = CSng(ArrayStr(0))
            Next Mtmp
        Else
            ' Ival alternates 0,1, so only the first vector of each pair has its frequency read,
            ' and the second copies it. With Mall = 4, modes 1 and 3 are read, and 2 and 4 repeat
            ' them. Both headers are still searched for, which keeps the reader in step.
            Ival = 0
            For Mtmp = 1 To Mall
                Do
                    Str1 = sr.ReadLine
                    ArrayStr = Str1.Split(","c)
                Loop While ArrayStr(0) <> "＜固有ベクトル＞  No."
                If Ival = 0 Then
                    Str1 = sr.ReadLine
                    Str1 = sr.ReadLine
                    ArrayStr = Str1.Split(","c)
                    FreqV(Mtmp) = CSng(ArrayStr(0))
                Else
                    FreqV(Mtmp) = FreqV(Mtmp - 1)
                End If
                Ival += 1
                If Ival = 2 Then
                    Ival = 0
                End If
            Next Mtmp
        End If
        '固有値について計算結果出力ファイルを作る
        If KindResMK = 0 Then
            Str1 = "No.、  固有値、  固有振動数、  検証誤差比"
        Else
            Str1 = "No.、  実数部、  虚数部、  大きさ、  固有振動数、  検証誤差比"
        End If
        CalcRes = CalcRes & Cr & Str1
        ' Each row is Str(i), then K1 values, then the frequency, joined by ",   ". Str puts a
        ' leading space before non-negative numbers.
        For i = 1 To Mall
            Str1 = Str(i)
            For j = 1 To K1
                Str1 = Str1 & ",   " & Str(EigenVal(i, j))
            Next
            Str1 = Str1 & ",   " & Str(FreqV(i))
            CalcRes = CalcRes & Cr & Str1
        Next i
        CalcRes = CalcRes & Cr
        'ファイルを閉じる
        sr.Close()
        str2 = CalcRes & Cr & Cr & "クリップボードにコピーしますか？"
        ' Only CalcRes is copied, without the question text appended in str2.
        If (MsgBox(str2, MsgBoxStyle.YesNo, "解析結果の主要値表示") = MsgBoxResult.Yes) Then
            Clipboard.SetData(DataFormats.Text, CalcRes)
        End If
    End Sub
    ''' <summary>
    ''' Every path that does not exit early ends with Close(). This includes a return from
    ''' ResDataKeyDisp after its own format error.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim str As String = ""
        Dim str2 As String = ""
        Fm = TextBox1.Text
        If KindPost = 2 Then
            ' The file to delete is the str filled by FileName plus "-Mid.txt". Nothing is deleted
            ' unless the user answers Yes.
            FileName(Fm, str)
            FMid = str & "-Mid.txt"
            If System.IO.File.Exists(FMid) Then
                str = FMid & Cr
                str = str & "を削除してよろしいですか？"
                If (MsgBox(str, MsgBoxStyle.YesNo, "削除の確認") <> MsgBoxResult.Yes) Then
                    Exit Sub
                End If
                System.IO.File.Delete(FMid)
                str = "中間ファイルを削除しました！"
                MsgBox(str, MsgBoxStyle.OkOnly, "処理終了")
            Else
                str = "中間ファイルが出力されていません！"
                MsgBox(str, MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End If
        Else
            Fy = TextBox2.Text
            For j As Integer = 1 To 2
                If j = 1 Then
                    str2 = Fm
                Else
                    str2 = Fy
                End If
                'ファイルを読み込みのみで開く
                Try
                    ' Each file is opened and closed at once only to test it can be read. j = 1
                    ' tests the input path and j = 2 the result path, which the error message
                    ' names.
                    Dim sr1 As New System.IO.StreamReader(str2)
                    sr1.Close() 'ファイルを閉じる
                Catch
                    If j = 1 Then
                        str = "入力"
                    Else
                        str = "結果"
                    End If
                    str = str & "データファイルが開けません！"
                    MsgBox(str, MsgBoxStyle.OkOnly, "オープンエラー")
                    Exit Sub
                End Try
            Next
            '
            Dim jf As Integer = 0
            ' Any exception from DfileInputU becomes jf = -1, which stops with a message.
            Try
                DfileInputU(Fm, 1)
            Catch e1 As Exception
                jf = -1
            End Try
            If jf < 0 Then
                str = "入力データファイルを読み込めません！"
                MsgBox(str, MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End If
            If KindPost < 2 Then
                ' Title is saved before Dfile2InputU and restored afterwards, so loading the
                ' structure file does not change the title in use.
                str = Title
                jf = 0
                Try
                    Dfile2InputU(Fstruct)
                Catch e1 As Exception
                    jf = -1
                End Try
                If jf < 0 Then
                    str = "構造データファイルを読み込めません！"
                    MsgBox(str, MsgBoxStyle.OkOnly, "ファイルエラー")
                    Exit Sub
                End If
                Title = str
                ' The size comes from Ndim*Npoint. For example, 3 and 100 give ReDim Tf(300),
                ' which is 301 slots with indices 0 to 300.
                Nall = Ndim * Npoint
                ReDim Tf(Nall)
            End If
            TmpFileOut()
            If KindPost < 2 Then
                Elem3DPrep()
                Dim fem3vpos51 As New FEM3VPos5()
                Call fem3vpos51.Show()
            Else
                Call ResDataKeyDisp()
            End If
        End If
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Str As String = ""
        ' KfileOK is cleared first because only FileOk sets it. A cancelled dialog therefore
        ' leaves Fm and the text boxes unchanged.
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            If Fm <> "" Then
                FileName(Fm, Str)
                ' Picking an input file always replaces the result path with the derived ".rep"
                ' name, discarding an earlier Button4 choice.
                Fy = Str & ".rep"
                TextBox2.Text = Fy
            End If
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|" & "計算結果ファイル(*.rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        ' The dialog starts at the current result path only when the box is non-empty.
        If TextBox2.Text <> "" Then
            OpenFileDialog1.FileName = TextBox2.Text
        End If
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fy = OpenFileDialog1.FileName
            TextBox2.Text = Fy
        End If
    End Sub

    Private Sub FEM3VPost_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Str As String = ""
        ' TmpFileIn runs only when Fm is empty on load.
        If Fm = "" Then TmpFileIn()
        TextBox1.Text = Fm
        Select Case KindPost
            Case 1
                Label1.Text = "変位モード図の作成"
            Case 2
                Label1.Text = "中間ファイルの削除"
            Case 3
                Label1.Text = "解析結果の主要値表示"
        End Select
        ' Deletion needs no result file, so its controls are hidden and disabled, and Fy is left
        ' untouched.
        If KindPost = 2 Then
            Button4.Visible = False
            Button4.Enabled = False
            TextBox2.Visible = False
            TextBox2.Enabled = False
            Exit Sub
        End If
        '
        If Fm <> "" And Fy = "" Then
            FileName(Fm, Str)
            Fy = Str & ".rep"
        End If
        TextBox2.Text = Fy
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
