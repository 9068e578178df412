''' <summary>
''' Builds a diagonal (lumped) mass matrix for a mesh of 20-node solid elements when the form loads,
''' and shows progress while it runs. InitialSet1 runs first: it merges point and surface
''' constraints, numbers the free degrees of freedom in Lcomp, sizes RMmatrix and sets the
''' three-point Gauss rule. Then, for each element, ElemMatrix clears Em, loads the coordinates and
''' the local-to-equation map NPrefer, and calls CoeffMatrix. CoeffMatrix integrates density times
''' squared shape functions over 27 points and rescales them so each direction carries the element's
''' full mass. Store then adds Em into RMmatrix. Remaining time is estimated every ten elements, and
''' at the end the user can pass the result to AnalDat6 for saving.
''' </summary>
Public Class FEM3VCal3a
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nbound, Nrest, Jdirect and Vdirect hold the merged constraint list built by InitialSet1,
    ''' ordered by ascending node number. Jdirect(i, d) is nonzero where direction d of node
    ''' Nrest(i) is fixed.
    ''' </summary>
    Private Nbound As Integer
    Private Fw1, Fw2 As Single
    Private Jdirect(,) As Integer
    Private Nrest() As Integer
    ''' <summary>
    ''' Element mass diagonal, one entry per local DOF, with indices 3*a-2 to 3*a for node a.
    ''' ElemMatrix refills it for each element and Store reads it.
    ''' </summary>
    Private Em() As Single
    Private Vdirect(,) As Single

    Private Sub CoeffMatrix(ByVal ie As Integer, ByVal rou As Single)

        Dim a As Integer
        Dim IN1, IN2, IN3 As Integer
        Dim J As Integer = 0
        Dim dvol As Single
        Dim Vol, emass As Single

        Dim i1, i2, i3 As Integer
        Dim xg, yg, zg As Single
        Dim VolAmass, VolTAmass As Single

        VolTAmass = 0.0F
        VolAmass = 0.0F
        ' Loops over the 27 points of the 3x3x3 rule; J numbers them 1 to 27 and is passed to
        ' JacobElem together with the element.
        For i1 = 1 To Ngaus
            xg = PosGaus(i1)
            For i2 = 1 To Ngaus
                yg = PosGaus(i2)
                For i3 = 1 To Ngaus
                    J += 1
                    zg = PosGaus(i3)
                    Call ShapeFunc(1, xg, yg, zg)
                    Call JacobElem(ie, J, Vol)
                    ' The weight of this point is Vol from JacobElem times the three Gauss
                    ' weights, which sum to about 2 along each axis.
                    dvol = Vol * WeightG(i1) * WeightG(i2) * WeightG(i3)
                    emass = rou * dvol
                    ' VolTAmass accumulates the element's total mass, that is density times the
                    ' summed point volumes.
                    VolTAmass += emass

                    For a = 1 To 20
                        IN1 = 3 * a - 2
                        IN2 = IN1 + 1
                        IN3 = IN1 + 2
                        ' Only the diagonal products Shape(a)^2 are kept. The same value goes to
                        ' all three DOFs of node a, while VolAmass sums it once per node, not once
                        ' per DOF.
                        Dim h As Single = emass * Shape(a) * Shape(a)
                        VolAmass += h

                        Em(IN1) = Em(IN1) + h
                        Em(IN2) = Em(IN2) + h
                        Em(IN3) = Em(IN3) + h
                    Next
                Next
            Next
        Next

        Dim AmassDvolave As Single
        ' The factor makes the 20 diagonal entries in each direction add up to the total mass. For
        ' example, a total mass of 8 and summed N² terms of 2 give a factor of 4, so each
        ' direction's entries then sum to 8.
        AmassDvolave = VolTAmass / VolAmass

        For a = 1 To 20
            IN1 = 3 * a - 2
            IN2 = IN1 + 1
            IN3 = IN1 + 2

            Em(IN1) = Em(IN1) * AmassDvolave
            Em(IN2) = Em(IN2) * AmassDvolave
            Em(IN3) = Em(IN3) * AmassDvolave
        Next
    End Sub

    ''' <summary>
    ''' The ByRef kb caches the material across calls, so density is looked up only when the
    ''' element's material differs from the previous one. For KindElem other than 0, ln stays 0, so
    ''' only Em is cleared and neither NPrefer nor Em is refilled.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByRef kb As Integer, ByRef rou As Single)

        Dim IN1, IN2 As Integer
        Dim inod, ip, mat, J As Integer
        Dim ln As Integer = 0

        If KindElem = 0 Then
            ln = 20
        End If

        'mat
        mat = NumMat(ie)
        If mat <> kb Then
            kb = mat
            rou = RouMat(mat)
        End If

        'mass
        For J = 1 To Nvar
            Em(J) = 0
        Next

        IN2 = 0
        For inod = 1 To ln
            J = NNelem(ie, inod)
            XE(inod) = Xdata(J)
            YE(inod) = Ydata(J)
            ZE(inod) = Zdata(J)

            ' IN1 is the offset of node J's first global DOF in Lcomp; for example, node 7 with
            ' Ndim 3 reads Lcomp(19..21). IN2 runs over the local DOFs, which matches
            ' CoeffMatrix's 3*a-2 layout when Ndim is 3. Fixed DOFs give NPrefer 0.
            IN1 = Ndim * (J - 1)

            For ip = 1 To Ndim
                IN2 += 1
                IN1 += 1
                NPrefer(IN2) = Lcomp(IN1)
            Next
        Next

        If KindElem = 0 Then
            Call CoeffMatrix(ie, rou)
        End If


    End Sub

    ''' <summary>
    ''' Writes the current element's Em, one index and value per line, to FEM3Vdebug.dat in DirOpen,
    ''' overwriting that file. The Stop statement then suspends execution in the debugger.
    ''' </summary>
    Private Sub EmCheck()

        Dim J As Integer
        Dim txt, debugFile As String
        Dim fn As Integer

        fn = FreeFile()
        debugFile = DirOpen & "\FEM3Vdebug.dat"

        FileOpen(fn, debugFile, OpenMode.Output)

        WriteLine(fn, "Em()の計算結果")
        For J = 1 To Nvar
            txt = Str(J)
            txt = txt & ",  " & Str(Em(J))
            PrintLine(fn, txt)
        Next
        FileClose(fn)
        Stop
    End Sub

    Private Sub InitialSet1()

        Dim i, i1, i2, KB2, kr1, kr2 As Integer
        Dim nn, nn1, n1, n2, n2a, nn2, nn3 As Integer
        Dim nn5, nn4 As Integer
        Dim nn6 As Integer
        Dim n, nn7, nn10, J As Integer
        Dim nn8 As Integer
        Dim ln As Integer = 0

        ' For 20-node elements there are 60 element DOFs and 8 nodes per face, and ln sizes each
        ' surface constraint's node list.
        If KindElem = 0 Then
            Nvar = 60
            ln = 8
        End If
        Nstress = 6

        Nall = Ndim * Npoint

        ReDim NPrefer(Nvar)
        ReDim Em(Nvar)
        ReDim KdispMatR(Nall)
        ReDim NodeMatR(Nall)


        'bfix  
        Dim n1a As Integer
        ' n1a counts raw constraint entries before duplicates are merged: one per point constraint
        ' plus ln per surface constraint.
        n1a = NboundP
        If NboundS > 0 Then
            n1a += (ln * NboundS)
        End If

        If n1a > 0 Then
            Dim nr1(n1a) As Integer
            Dim nc1(n1a, Ndim) As Integer
            Dim Vc(n1a, Ndim) As Single

            i = 0

            If NboundP > 0 Then
                For nn = 1 To NboundP
                    i += 1
                    nr1(i) = NrestP(nn)
                    For nn1 = 1 To Ndim
                        nc1(i, nn1) = JdirectP(nn, nn1)
                        Vc(i, nn1) = VdirectP(nn, nn1)
                    Next
                Next
            End If

            If NboundS > 0 Then

                Dim nodeS(8) As Integer

                For n = 1 To NboundS
                    n1 = KBsurf(n, 1)
                    n2a = KBsurf(n, 2)

                    If KindElem = 0 Then
                        ' SurfaceSet fills nodeS with the face nodes for surface entry n, using
                        ' KBsurf columns 1 and 2. Every node on that face receives the surface's
                        ' direction flags and values.
                        Call SurfaceSet(n1, n2a, nodeS)
                    End If

                    For nn2 = 1 To ln

                        i += 1
                        nr1(i) = nodeS(nn2)
                        For nn3 = 1 To Ndim
                            nc1(i, nn3) = JdirectS(n, nn3)
                            Vc(i, nn3) = VdirectS(n, nn3)
                        Next
                    Next

                Next
            End If

            ' Entries for the same node are merged into the earlier entry. For each direction the
            ' later entry fixes, the earlier one takes the later value if it was free there or had
            ' a smaller value. For example, node 5 listed first with x fixed at 0.0 and later with
            ' x at 0.2 ends with x fixed at 0.2.
            For nn4 = 1 To n1a
                n2 = nn4 + 1
                For nn5 = n2 To n1a
                    If nr1(nn4) = nr1(nn5) Then
                        For nn6 = 1 To Ndim
                            If nc1(nn5, nn6) > 0 Then
                                i1 = 0
                                If nc1(nn4, nn6) = 0 Then
                                    i1 = 1
                                ElseIf Vc(nn5, nn6) > Vc(nn4, nn6) Then
                                    i1 = 1
                                End If
                                If i1 > 0 Then
                                    nc1(nn4, nn6) = 1
                                    Vc(nn4, nn6) = Vc(nn5, nn6)
                                End If
                            End If
                        Next
                        ' The later entry is dropped by zeroing its node number, and zero marks an
                        ' unused entry from here on.
                        nr1(nn5) = 0
                    End If
                Next
            Next


            i2 = 0
            For nn7 = 1 To n1a
                If nr1(nn7) > 0 Then
                    i2 += 1
                End If
            Next

            Nbound = i2
            Nrest = New Integer(Nbound) {}
            Jdirect = New Integer(Nbound, Ndim) {}
            Vdirect = New Single(Nbound, Ndim) {}

            ' Works as a selection sort: each pass takes the remaining entry with the smallest
            ' node number and zeroes it. Nodes 12, 3, 7 therefore come out as 3, 7, 12.
            For nn8 = 1 To Nbound
                i1 = 0
                For nn7 = 1 To n1a
                    If nr1(nn7) > 0 Then
                        If i1 = 0 Then
                            kr1 = nn7
                            i1 = 1
                        Else
                            If nr1(nn7) < nr1(kr1) Then
                                kr1 = nn7
                            End If
                        End If
                    End If
                Next
                Nrest(nn8) = nr1(kr1)
                For nn10 = 1 To Ndim
                    Jdirect(nn8, nn10) = nc1(kr1, nn10)
                    Vdirect(nn8, nn10) = Vc(kr1, nn10)
                Next
                nr1(kr1) = 0
            Next

            'boundcond
        End If
        'end bfix

        'Condition of reput displacement
        'lcomp
        Lcomp = New Integer(Nall) {}

        ' Lcomp uses node-major order with Ndim entries per node. It first marks every global DOF
        ' as free, then clears each fixed direction.
        For nn6 = 1 To Nall
            Lcomp(nn6) = 1
        Next nn6

        If Nbound > 0 Then
            For i = 1 To Nbound
                n1 = Ndim * (Nrest(i) - 1)
                For J = 1 To Ndim
                    kr2 = Jdirect(i, J)
                    If kr2 > 0 Then
                        Lcomp(n1 + J) = 0
                    End If
                Next J
            Next i
        End If

        ' Free DOFs are numbered 1, 2, … in node-major order, and NodeMatR and KdispMatR record
        ' each number's node and direction. With Ndim 3 and only node 1's x fixed, Lcomp becomes
        ' 0, 1, 2, 3, …, and equation 1 is node 1, direction 2.
        KB2 = 0
        For i = 1 To Npoint
            n1 = Ndim * (i - 1)
            For J = 1 To Ndim
                n1 += 1
                If Lcomp(n1) > 0 Then
                    KB2 += 1
                    Lcomp(n1) = KB2
                    NodeMatR(KB2) = i
                    KdispMatR(KB2) = J
                End If
            Next J
        Next i

        ' RMmatrix holds one assembled mass per free equation, and Norder is the count of those
        ' equations.
        ReDim RMmatrix(KB2)

        Norder = KB2

        'Gauss Point
        PosGaus(3) = 0.7745967!
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0
        WeightG(1) = 0.5555556!
        WeightG(3) = WeightG(1)
        WeightG(2) = 0.8888889!

    End Sub

    ''' <summary>
    ''' Scales the elapsed seconds b1 by remaining over finished elements. For example, 10 elements
    ''' done in 20 s with 90 left gives 180 s, drawn as 0h 3min 0s.
    ''' </summary>
    Private Sub ReqTime(ByVal crate As Single, ByVal rmesh As Single, ByVal b1 As Single)

        Dim gr As System.Drawing.Graphics = PictureBox1.CreateGraphics()
        Dim txt, tima As String
        tima = ""

        ' A negative elapsed time is treated as having crossed midnight.
        If b1 < 0 Then
            b1 += 86400
        End If

        Dim time1 As Single = b1 * rmesh / crate
        TimConv(tima, time1)

        txt = "残り " & tima
        gr.Clear(Color.White)
        Dim fn As Font = New Font("ＭＳ ゴシック", 9)
        gr.DrawString(txt, fn, Brushes.Black, 1, 1)
        fn.Dispose()
        gr.Dispose()

    End Sub

    ''' <summary>
    ''' Adds each element DOF's mass to its equation in RMmatrix; fixed DOFs have NPrefer 0 and are
    ''' skipped. Because Em is diagonal, RMmatrix is a vector.
    ''' </summary>
    Private Sub Store()
        Dim i, kr As Integer
        For i = 1 To Nvar
            kr = NPrefer(i)
            If kr > 0 Then
                RMmatrix(kr) += Em(i)
            End If
        Next
    End Sub

    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)

        Dim ihr, imn As Single

        ' Seconds are rounded up before the split, so they carry into the minutes. For example,
        ' 3725.4 s gives 1h 2min 6s, and 59.6 s gives 0h 1min 0s.
        rsec = -Int(-rsec)
        ihr = Int(rsec / 3600)
        rsec = rsec - ihr * 3600
        imn = Int(rsec / 60)
        rsec = rsec - imn * 60
        tima = Str(ihr) & "h" & Str(imn) & "min" & Str(rsec) & "s"

    End Sub

    ''' <summary>
    ''' Returns date2 minus date1 in seconds from the time-of-day fields, adding exactly one day
    ''' whenever the calendar dates differ.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As System.DateTime, ByVal date2 As System.DateTime) As Single

        Dim rsec1, rsec2, rsec2a As Single

        rsec2 = 0
        ' For example, 23:59:50.000 followed by 00:00:10.500 on the next day gives 86400 + 10.5 -
        ' 86390 = 20.5 s.
        If Date.Compare(date1.Date, date2.Date) <> 0 Then
            rsec2 = 86400
        End If

        rsec2a = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        rsec1 = rsec2a + 0.001 * date1.Millisecond

        rsec2a = 3600 * date2.Hour + 60 * date2.Minute + date2.Second
        rsec2 += rsec2a
        rsec2 = rsec2 + 0.001 * date2.Millisecond
        TimeLap = rsec2 - rsec1

    End Function

    Private Sub FEM3VCal3a_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'KindElem=0,  mass matrix   

        'fw1,fw2:start,end of current line
        'ProgressBar1.Value:current line*c/fw2
        'dw:current line *c/fw2       
        'c=progressbar.value/progressbar.maximum
        Dim gr As System.Drawing.Graphics = PictureBox1.CreateGraphics()
        Dim fn As Font = New Font("ＭＳ ゴシック", 9)
        Dim br As SolidBrush = New SolidBrush(Color.Black)
        Dim tim As Date
        Dim Ff, txt, tim2 As String
        Dim crbar, d, rou As Single

        ' The form is shown before the loop so the labels and progress bar are visible while the
        ' calculation runs.
        Me.Show()

        tim2 = ""
        Ff = ""

        Call TimCal(0, tim2)
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""
        Refresh()

        Fw1 = 0.0
        Fw2 = 100.0

        crbar = 0.0
        ' d is the progress step per element, so crbar reaches Fw2 = 100 after Nelem steps.
        d = Fw2 / Nelem

        Dim rem1, time1, rmesh As Single

        'start
        Call InitialSet1()

        Dim kb, cd1, c As Integer

        ' kb serves as ElemMatrix's material cache. Starting it at 0 forces a density lookup on
        ' the first element unless that element's material number is 0.
        kb = 0
        cd1 = 0
        Application.DoEvents()

        Dim c1 As Integer = 0
        For c = 1 To Nelem

            Call ElemMatrix(c, kb, rou)
            Call Store()

            crbar += d
            ProgressBar1.Value = CInt(crbar)

            ' cd1 counts from 0 to 9, so every 10th element the remaining time is estimated from
            ' the time elapsed since Timst.
            If cd1 = 9 Then
                rem1 = c
                tim = Now
                time1 = TimeLap(Timst, tim)
                rmesh = Nelem - rem1

                Call ReqTime(rem1, rmesh, time1)
                cd1 = 0
            Else
                cd1 += 1
            End If

            ' DoEvents runs once every 100 elements, keeping the window responsive without paying
            ' its cost on every element.
            If c1 < 99 Then
                c1 += 1
            Else
                Application.DoEvents()
                c1 = 0
            End If
        Next

        gr.Clear(Color.White)
        gr.Dispose()
        fn.Dispose()
        br.Dispose()

        Call TimCal(1, tim2)

        txt = "END   " & tim2
        Label1.Text = "計算終了！"
        Label2.Text = "質量ﾏﾄﾘｯｸｽを算出しました。"
        Label3.Text = txt

        txt = "質量ﾏﾄﾘｯｸｽを解析用ファイルに保存しますか？"
        BringToFront()

        ' On Yes, sets the globals for saving (Ff with "V.dat" appended, KindVEqua 0, InOut 1) and
        ' opens AnalDat6. This form closes either way.
        If MsgBox(txt, MsgBoxStyle.YesNo, "ファイル保存") = MsgBoxResult.Yes Then
            KindVEqua = 0
            FileName(Fstruct, Ff)
            Fm = Ff & "V.dat"
            InOut = 1

            Dim od As AnalDat6 = New AnalDat6()
            od.Show()

        End If

        Me.Close()

    End Sub

End Class
