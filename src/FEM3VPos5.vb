''' <summary>
''' Lets the user choose an eigenvalue number from a result file and shows that mode in FEM3VPos6.
''' On load, CfileInput1U reads the mode count into Mset, from which Msall is set. The button
''' handler validates the chosen number and has CfileInput1U load that mode's frequency and vector
''' into Tf. If the vector was stored as two parts, DispCalc uses KHSolver and CalFunc to find the
''' phase at which the largest nodal vector is longest, then writes that phase's real vector back
''' into Tf. ResDataU reads the eigenvalue table once and caches it in Res for display.
''' </summary>
Public Class FEM3VPos5
    Dim Res As String
    Dim Msall As Integer
    ''' <summary>
    ''' Avec1 and Avec2 hold one node's two vector parts at indices 1 to 3, loaded by DispCalc
    ''' before each KHSolver run, and index 0 is unused.
    ''' </summary>
    Dim Avec1(3) As Single
    Dim Avec2(3) As Single
    Dim CInc As Single
    Dim CRed As Single
    Dim Dratio() As Single
    Dim EpsX() As Single
    Dim Tf1() As Single
    Dim Tf2() As Single

    ''' <summary>
    ''' Xvar, Dratio and EpsX are the per-variable search state shared by DispCalc and KHSolver,
    ''' sized in DispCalc with only index 1 used.
    ''' </summary>
    Dim Xvar() As Single

    ''' <summary>
    ''' Returns in sf the squared length of cos(x)·Avec1 − sin(x)·Avec2 at phase x = Xvar(1); for
    ''' example, Avec1 = (1,0,0), Avec2 = (0,1,0) and x = 0 give 1.
    ''' </summary>
    Private Sub CalFunc(ByRef sf As Single)
        Dim k As Integer
        Dim vx As Single
        Dim ca, sa As Single
        sf = 0
        ca = Math.Cos(Xvar(1))
        sa = Math.Sin(Xvar(1))
        For k = 1 To 3
            vx = ca * Avec1(k) - sa * Avec2(k)
            sf = sf + vx * vx
        Next k
    End Sub

    ''' <summary>
    ''' Any failed read, a missing line or a bad number conversion lands in the Catch, which sets ik
    ''' to -1.
    ''' </summary>
    Private Sub CfileInput1U(ByRef ik As Integer, ByRef kset As Integer, _
                ByVal fxx As String)
        ik = 0
        KindComp = 0
        Dim buf As String
        Dim readfile As System.IO.StreamReader = Nothing
        Try
            Dim k As Integer
            readfile = New System.IO.StreamReader(fxx)


            ' With kset = 0 only the mode count is read, from the second field of the fifth line.
            If kset = 0 Then
                For k = 1 To 4
                    buf = readfile.ReadLine()
                Next k

                buf = readfile.ReadLine()
                Dim buf1() As String = buf.Split(",")
                Mset = buf1(1)
            Else
                Dim buf1() As String
                Do
                    buf = readfile.ReadLine()
                    buf1 = buf.Split(",")
                Loop Until buf1(0) = "＜固有値＞"

                buf = readfile.ReadLine()
                Dim k1 As Integer

                ' Rows are read until the first field equals kset; the frequency column is 2 or 4
                ' depending on KindVEqua.
                Do
                    buf = readfile.ReadLine()
                    buf1 = buf.Split(",")
                    k1 = buf1(0)
                    If k1 = kset Then
                        If KindVEqua = 0 Then
                            EigenFreq = buf1(2)
                        Else
                            EigenFreq = buf1(4)
                        End If
                    End If

                Loop Until k1 = kset

                Do
                    buf = readfile.ReadLine()
                    buf1 = buf.Split(",")
                    If buf1(0) = "＜固有ベクトル＞  No." Then
                        k1 = buf1(1)
                        If k1 = kset Then Exit Do
                    End If
                Loop

                buf = readfile.ReadLine()
                ' The line after the matching vector header must be this exact text; otherwise the
                ' number has no vector output and ik becomes -1.
                If buf <> "検証誤差比、基準要素絶対値" Then
                    ik = -1
                    buf = "固有ベクトル出力のない固有値の番号が指定されました。"
                    buf &= Cr
                    buf &= "他の番号を指定してください。"
                    MsgBox(buf, , "入力エラー")
                    '再度設定をうながす
                Else
                    buf = readfile.ReadLine()

                    buf = readfile.ReadLine()
                    Dim k3, l2, k4 As Integer
                    ' Each point fills slots Ndim·(k−1)+1 to +3 of Tf, so with Ndim = 6 point 2
                    ' uses slots 7 to 9.
                    If KindVEqua = 0 Or (KindDamp = 0 And Ndamp = 0) Then
                        For k = 1 To Npoint
                            k4 = Ndim * (k - 1) + 1
                            buf = readfile.ReadLine()
                            buf1 = buf.Split(",")
                            Tf(k4) = buf1(1)
                            Tf(k4 + 1) = buf1(2)
                            Tf(k4 + 2) = buf1(3)
                        Next k
                    Else
                        ' The length of the second skipped line selects the layout: a short line
                        ' means one real value per component, and a longer one means two parts
                        ' plus a combined value, read into Tf1, Tf2 and Tf with KindComp set to 1.
                        If Len(buf) < 30 Then
                            For k = 1 To Npoint
                                l2 = Ndim * (k - 1)
                                For k3 = 1 To 3
                                    k4 = l2 + k3
                                    buf = readfile.ReadLine()
                                    buf1 = buf.Split(",")
                                    Tf(k4) = buf1(2)
                                Next k3
                            Next k
                        Else
                            ReDim Tf1(Nall)
                            ReDim Tf2(Nall)
                            KindComp = 1
                            For k = 1 To Npoint
                                l2 = Ndim * (k - 1)
                                For k3 = 1 To 3
                                    k4 = l2 + k3
                                    buf = readfile.ReadLine()
                                    buf1 = buf.Split(",")
                                    Tf1(k4) = buf1(2)
                                    Tf2(k4) = buf1(3)
                                    Tf(k4) = buf1(4)
                                Next k3

                            Next k
                        End If
                    End If
                End If
            End If
            readfile.Close()
        Catch
            If readfile IsNot Nothing Then readfile.Close()
            ik = -1
            buf = "計算結果ファイルのデータが不適合です！"
            MsgBox(buf, , "データエラー")
        End Try
    End Sub

    ''' <summary>
    ''' KHSolver runs only for a point whose Tf magnitude exceeds the best peak found so far, and
    ''' each run restarts from phase 0.1 with step ratio 0.1.
    ''' </summary>
    Private Sub DispCalc()
        Dim k, l, k2, k3 As Integer
        Dim k1, kmaxb As Integer
        Dim Kstep As Integer
        Kstep = 1
        ReDim Xvar(Kstep)
        ReDim Dratio(Kstep)
        ReDim EpsX(Kstep)
        CInc = 3
        CRed = 0.2
        kmaxb = 100
        Dim t1, t1m As Single
        Dim t2, Xmax As Single
        Dim cv, sv, sf0 As Single
        t2 = 0.0

        For k = 1 To Npoint
            k2 = Ndim * (k - 1)
            For k3 = 1 To 3
                k1 = k2 + k3
                If Tf(k1) > t2 Then t2 = Tf(k1)
            Next k3
        Next k
        Xmax = 0
        t1m = 0.0
        For k = 1 To Npoint
            k2 = Ndim * (k - 1)

            t1 = 0
            For k3 = 1 To 3
                k1 = k2 + k3
                t1 = t1 + Tf(k1) ^ 2
            Next k3
            t1 = Math.Sqrt(t1)
            If t1 > Xmax Then
                For k3 = 1 To 3
                    k1 = k2 + k3
                    Avec1(k3) = Tf1(k1)
                    Avec2(k3) = Tf2(k1)
                Next k3
                Xvar(1) = 0.1
                Dratio(1) = 0.1
                EpsX(1) = 0.0001
                ' On return, t1 holds the largest squared length found and Xvar(1) the phase that
                ' gave it.
                Call KHSolver(l, kmaxb, sf0, t1)
                t2 = Math.Sqrt(t1)
                If t2 > Xmax Then
                    Xmax = t2
                    t1m = Xvar(1)
                End If
            End If
        Next k
        ' The phase that gave the largest length overall is applied to every point, so Tf becomes
        ' a single real snapshot of the mode.
        cv = Math.Cos(t1m)
        sv = Math.Sin(t1m)

        For k = 1 To Npoint
            k2 = Ndim * (k - 1)

            t1 = 0
            For k3 = 1 To 3
                k1 = k2 + k3
                Tf(k1) = cv * Tf1(k1) - sv * Tf2(k1)
            Next k3
        Next k

    End Sub

    ''' <summary>
    ''' Maximises CalFunc over Xvar(1) by trying one step below and one above the current value and
    ''' keeping the better point; k returns the iteration count, s0 the starting value and sfm the
    ''' best value.
    ''' </summary>
    Private Sub KHSolver(ByRef k As Integer, ByVal kmaxb As Integer, _
                    ByRef s0 As Single, ByRef sfm As Single)

        Dim k1, k2, k3, nsw As Integer
        Dim Kstep As Integer
        Kstep = 1
        Dim xp, dx, sf As Single
        Dim x1, x2 As Single
        Dim dxp0(Kstep), xp0(Kstep) As Single

        k = 0
        Call CalFunc(s0)
        sfm = s0
        Do
            nsw = 0
            k = k + 1
            For k1 = 1 To Kstep
                x1 = Xvar(k1)
                x2 = x1
                ' The step is proportional to the current value but no smaller than EpsX, so the
                ' search still moves from zero.
                dx = x1 * Dratio(k1)
                If Math.Abs(dx) < EpsX(k1) Then dx = EpsX(k1)
                ' The loop goes on only while the position or the step changed since the last
                ' pass, so it stops once no move helps and the step cannot shrink.
                If k = 1 Or (x2 <> xp0(k1)) Or dx <> dxp0(k1) Then nsw = 1
                xp0(k1) = x2
                dxp0(k1) = dx

                k3 = 0
                For k2 = 1 To 2
                    If k2 = 1 Then
                        Xvar(k1) = x1 - dx
                    Else
                        Xvar(k1) = x1 + dx
                    End If
                    Call CalFunc(sf)
                    If sf > sfm Then
                        k3 = 1
                        sfm = sf
                        x2 = Xvar(k1)
                    End If
                Next k2
                Xvar(k1) = x2

                ' Success enlarges the ratio by CInc; failure shrinks it by CRed unless the step
                ' would fall below EpsX. For example, at x = 0.1 with ratio 0.1, a failure gives
                ' ratio 0.02 and step 0.002.
                If k3 > 0 Then
                    Dratio(k1) = CInc * Dratio(k1)
                Else

                    xp = Dratio(k1)
                    Dratio(k1) = CRed * xp
                    If Math.Abs(Xvar(k1) * Dratio(k1)) < EpsX(k1) Then
                        Dratio(k1) = xp
                    End If
                End If
            Next k1
        Loop While k < kmaxb And nsw = 1

    End Sub

    ''' <summary>
    ''' Takes the line after the eigenvalue marker plus the next Msall lines, joined with Cr; the
    ''' marker loop also stops at end of file.
    ''' </summary>
    Private Sub ResDataU()
        Dim buf As String
        Dim k As Integer
        Dim readfile As New System.IO.StreamReader(Fy)

        Do
            buf = readfile.ReadLine()
        Loop Until buf = "＜固有値＞" Or buf Is Nothing
        buf = readfile.ReadLine()
        Res = buf

        For k = 1 To Msall
            buf = readfile.ReadLine()
            Res = Res & Cr & buf
        Next k
        readfile.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' An entry of zero, including text that Val reads as zero, means mode 1; when KindVEqua is
        ' nonzero, only odd numbers are accepted.
        KsetDisp = Val(TextBox1.Text)
        Dim ik As Integer
        If KsetDisp = 0 Then
            KsetDisp = 1
        Else
            If (KsetDisp > Msall) Then
                MsgBox("設定番号が最大番号をオーバーしています！", , "設定エラー")
                Exit Sub
            ElseIf (KindVEqua > 0) Then
                If (KsetDisp Mod 2 = 0) Then
                    MsgBox("偶数番号は設定できません！", , "設定エラー")
                    Exit Sub
                End If
            End If
        End If
        Call CfileInput1U(ik, KsetDisp, Fy) '新設 2007.08.25

        '入力エラーがない場合処理続行    '新設 2007.08.25
        If ik = 0 Then
            ' DispCalc is needed only when the vector was read in two parts, because Tf1 and Tf2
            ' are filled only in that case.
            If KindComp > 0 Then Call DispCalc()
            Dim f As New FEM3VPos6
            f.Show()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The table is read only on the first click and reused afterwards.
        If Res = "" Then
            Call ResDataU()
        End If
        MsgBox(Res, , "固有値データ")
    End Sub

    Private Sub FEM3VPos5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ik As Integer
        Call CfileInput1U(ik, 0, Fy)   '新設 2007.08.25
        If KindVEqua = 0 Then
            Msall = Mset
            Label4.Visible = False
        Else
            ' When KindVEqua is nonzero, the selectable range is twice the count read from the
            ' file.
            Msall = Mset * 2
        End If
        Label3.Text = "出力対象の固有値番号（最大" & Str(Msall) & "）"
        KsetDisp = 1
        TextBox1.Text = LTrim(Str(KsetDisp))
    End Sub
End Class
