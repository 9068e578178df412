' Shows a 3D finite element mesh displaced by one eigenmode in a perspective view, drawing the
' displaced mesh in blue over the undisplaced structure, and lets the user rotate, pan, zoom, pick
' nodes and step back through earlier views. Load sizes the per-node arrays, copies the mode's
' displacements into Tdisp and draws the first picture. Every later redraw goes through
' InitDrawExe or ReDrawExe into DrawExecute, which reads the text boxes, rebuilds model and view
' coordinates as the InitFlag and KparamChange flags require, and paints into the off-screen
' bitmap PicImage. Mouse handlers set these flags or the shared transform in FEM3VCom before
' asking for a redraw, while panning and wheel zoom only rescale the finished bitmap on screen.
' DrawExecute also records each new view in fixed-size history arrays that Button6 reads back.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

Public Class FEM3VPos6

	'描画向け変数
	Dim PicImage As Bitmap
	''' <summary>
	''' Lab1Buf holds the problem type and title, and LabBuf holds the mode and displacement line;
	''' both are shown in Label1 and printed as the page header.
	''' </summary>
	Dim Lab1Buf As String
	Dim LabBuf As String
	''' <summary>
	''' InitFlag 0 makes DrawExecute recompute bounds, centering and displaced coordinates;
	''' InitDrawExe always leaves it at 2, so later draws reuse those coordinates until a handler
	''' resets it to 0.
	''' </summary>
	Dim InitFlag As Integer
	''' <summary>
	''' Kbackward -1 stops DrawExecute from writing a history entry; it is used while stepping back
	''' and while picking a node.
	''' </summary>
	Dim Kbackward As Integer
	Dim KeyShift As Integer
	''' <summary>
	''' A nonzero KindRot makes DrawExecute call OuterReset instead of InnerCheck2 and skip the
	''' history save; DrawExecute sets it back to 0 on every run.
	''' </summary>
	Dim KindRot As Integer
	''' <summary>
	''' KmouseDrag 1 tells DrawExecute to keep the current model coordinates (set during a zoom); 2
	''' means a reversible rubber-band frame is on screen and must be erased before the next one is
	''' drawn.
	''' </summary>
	Dim KmouseDrag As Integer
	''' <summary>
	''' KparamChange 1 recomputes the eye height and the projection, 2 recomputes the projection but
	''' keeps the current Eyeh, and 0 reuses the screen coordinates already computed.
	''' </summary>
	Dim KparamChange As Integer
	''' <summary>
	''' A positive Kstruct also draws the undisplaced structure, in black, under the displaced mesh.
	''' </summary>
	Dim Kstruct As Integer
	Dim LineWidth As Integer
	''' <summary>
	''' Nstore is the current history slot, from 0 to 8; callers raise it before drawing a new view,
	''' and DrawExecute shifts the slots down once it passes 8.
	''' </summary>
	Dim Nstore As Integer
	''' <summary>
	''' DrawRatio, Xmove and Ymove are the on-screen zoom and offset of PicImage, so bitmap x =
	''' (screen x - Xmove) / DrawRatio.
	''' </summary>
	Dim DrawRatio As Single
	''' <summary>
	''' Xm0 and Ym0 are where a middle-button pan began; Xm1 and Ym1 are the last pan position
	''' accepted.
	''' </summary>
	Dim Xm0 As Single
	Dim Ym0 As Single
	Dim Xm1 As Single
	Dim Ym1 As Single
	''' <summary>
	''' Xmb and Ymb are the last left-button position, used to ignore mouse moves that do not change
	''' it.
	''' </summary>
	Dim Xmb As Single
	Dim Ymb As Single
	Dim Xmove As Single
	Dim Ymove As Single
	Dim XYfocus As Rectangle
	''' <summary>
	''' KdrawStore(slot, element) keeps each history slot's element visibility; its slots 0 to 8 run
	''' parallel to the other Store arrays.
	''' </summary>
	Dim KdrawStore(,) As Integer
	Dim KE1Store(8) As Integer
	Dim KE2Store(8) As Integer
	Dim KMatStore(8) As Integer
	Dim KMDragStore(8) As Integer
    Dim KrearStore(8) As Integer
    Dim LineWStore(8) As Integer
    Dim DistFStore(8) As Single
    Dim HFactStore(8) As Single
    ''' <summary>
    ''' The second coordinate set holds the displaced mesh in model, view and screen form, indexed 1
    ''' to Npoint; the unsuffixed arrays in FEM3VCom hold the undisplaced mesh.
    ''' </summary>
    Dim Xmodel2() As Single
    Dim Ymodel2() As Single
    Dim Zmodel2() As Single
    Dim Xscreen2() As Single
    Dim Yscreen2() As Single
    Dim Xview2() As Single
    Dim Yview2() As Single
    Dim Zview2() As Single

#Region "コントロール操作"

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

		' Print raises PrintPage, which draws the header text and the current bitmap.
		PrintDocument1.Print()
		Application.DoEvents()

	End Sub
	Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

		Me.Close()

	End Sub
	Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

		' Restores every element to visible and starts a new history slot, then rebuilds the view
		' with a full recompute (InitFlag 0).
		FEM3VCom.KE1 = 1
		FEM3VCom.KE2 = FEM3VCom.Nelem
		Dim i As Integer
		For i = 1 To FEM3VCom.Nelem Step 1
			FEM3VCom.KdrawElem(i) = 1
		Next i
		Nstore = Nstore + 1
		InitFlag = 0
		KmouseDrag = 0
		KindRot = 0
		KparamChange = 1
        FEM3VCom.ZRotate = 30
		InitDrawExe()

	End Sub
	Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

		' InitFlag 2 skips the geometry rebuild, so only the projection step, if flagged, and the
		' drawing run again.
		InitFlag = 2
        FEM3VCom.ZRotate = 0
		Nstore = Nstore + 1
		KmouseDrag = 0
		InitDrawExe()

	End Sub
	Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

		Dim i As Integer
		Dim p As Single
		Dim Pbuf(2) As Single
		' Pbuf keeps the old factors so the loop below can flag KparamChange when a reset value
		' differs.
		If InitFlag > 0 Then
			Pbuf(1) = FEM3VCom.DistFactor
			Pbuf(2) = FEM3VCom.HFactor
		End If
        ' Resets the view factors and line width to their defaults and shows them in the text
        ' boxes; nothing is redrawn until the next draw reads them back through ParamInp.
        FEM3VCom.DistFactor = 3
        FEM3VCom.HFactor = 2
		LineWidth = 1
		TextDispAll()
		For i = 1 To 2 Step 1
			Select Case i
				Case 1
                    p = FEM3VCom.DistFactor
                Case 2
                    p = FEM3VCom.HFactor
            End Select
            If p <> Pbuf(i) Then KparamChange = 1
		Next

	End Sub
	Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

		' Slot 0 is the oldest view, so there is nothing to step back to.
		If Nstore <= 0 Then Exit Sub
		Kbackward = -1
        ' The drag flag is read from the slot being left, before Nstore drops, and decides below
        ' whether the restored view is rebuilt from scratch or only redrawn.
        Dim KMDstr As Integer = KMDragStore(Nstore)
        Nstore = Nstore - 1
        FEM3VCom.KE1 = KE1Store(Nstore)
        FEM3VCom.KE2 = KE2Store(Nstore)
        FEM3VCom.KdispMat = KMatStore(Nstore)
        FEM3VCom.KrearTreat = KrearStore(Nstore)
        FEM3VCom.DistFactor = DistFStore(Nstore)
        FEM3VCom.HFactor = HFactStore(Nstore)
        LineWidth = LineWStore(Nstore)
		ParamDisp()
		Dim i As Integer
		' Visibility is restored only for the restored slot's KE1..KE2 range; elements outside it
		' keep their current flags.
		For i = FEM3VCom.KE1 To FEM3VCom.KE2 Step 1
			FEM3VCom.KdrawElem(i) = KdrawStore(Nstore, i)
		Next i
		KmouseDrag = 0
		KindRot = 0
		If KMDstr > 0 Then
			InitFlag = 0
            FEM3VCom.ZRotate = 30
		Else
			InitFlag = 2
            FEM3VCom.ZRotate = 0
		End If
		' Kbackward stays at -1 through InitDrawExe, so the restored view is not saved again as a
		' new entry.
		KparamChange = 1
		InitDrawExe()
		Kbackward = 0

	End Sub
	Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click

        ' Toggles between a window that fills the working area and a fixed 824×651 window with a
        ' 600×450 picture.
        If FEM3VCom.Kscreen = 0 Then
            FEM3VCom.Kscreen = 1
        Else
            FEM3VCom.Kscreen = 0
        End If
		FEM3VCom.OptFileOut()
		If FEM3VCom.Kscreen = 0 Then
            DesktopBounds = Screen.PrimaryScreen.WorkingArea
            ' The picture leaves 208 pixels of width and 160 of height for the surrounding
            ' controls; ResizeEnd uses the same margins.
            PictureBox1.Size = New System.Drawing.Size(Me.ClientSize.Width - 208, Me.ClientSize.Height - 160)
        Else
            SetDesktopBounds(0, 0, 824, 651)
            PictureBox1.Size = New System.Drawing.Size(600, 450)
        End If
		InitFlag = 2
		KmouseDrag = 0
		KindRot = 1
		KparamChange = 1
        FEM3VCom.ZRotate = 0
		' The drawing area and the bitmap must follow the new picture size before the redraw.
		DrawAreaSet()
		PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
		InitDrawExe()

	End Sub
	Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click

        ' Rebuilds the view from scratch at the default 30 degree Z rotation without changing
        ' visibility or history.
        FEM3VCom.ZRotate = 30
		InitFlag = 0
		KmouseDrag = 0
		KindRot = 1
		KparamChange = 1
		InitDrawExe()

	End Sub
	Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click

		Dim f As New E3DPlaneCut
		f.Show()

	End Sub

#End Region
#Region "全体描画関連"

	''' <summary>
	''' Finds the bounding box over both the data coordinates and the Xnew/Ynew/Znew coordinates of
	''' every node of the visible elements in k1..k2, and returns its largest side in rlenmaxb.
	''' </summary>
	Private Sub AxisDoubleCheck(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmaxb As Single)

		Dim i, j, n, nmax, k, ksw As Integer
		Dim p As Single
		' For KindElem 0, each element reads the first 20 node slots of NNelem.
		If FEM3VCom.KindElem = 0 Then nmax = 20
		ksw = 0
		For i = k1 To k2 Step 1
			If FEM3VCom.KdrawElem(i) > 0 Then
				For j = 1 To nmax Step 1
					n = FEM3VCom.NNelem(i, j)
					' The first node seeds both the minimum and the maximum, so after that a value
					' can only widen one side and ElseIf is enough.
					If ksw = 0 Then
						ksw = 1
                        FEM3VCom.AxisMin(1) = FEM3VCom.Xdata(n)
                        FEM3VCom.AxisMin(2) = FEM3VCom.Ydata(n)
                        FEM3VCom.AxisMin(3) = FEM3VCom.Zdata(n)
						For k = 1 To 3 Step 1
                            FEM3VCom.AxisMax(k) = FEM3VCom.AxisMin(k)
                        Next k
					Else
						For k = 1 To 3 Step 1
							Select Case k
								Case 1
                                    p = FEM3VCom.Xdata(n)
                                Case 2
                                    p = FEM3VCom.Ydata(n)
                                Case 3
                                    p = FEM3VCom.Zdata(n)
                            End Select
                            If p < FEM3VCom.AxisMin(k) Then
                                FEM3VCom.AxisMin(k) = p
                            ElseIf p > FEM3VCom.AxisMax(k) Then
                                FEM3VCom.AxisMax(k) = p
                            End If
                        Next k
                    End If
                    For k = 1 To 3 Step 1
                        Select Case k
                            Case 1
                                p = FEM3VCom.Xnew(n)
                            Case 2
                                p = FEM3VCom.Ynew(n)
                            Case 3
                                p = FEM3VCom.Znew(n)
                        End Select
                        If p < FEM3VCom.AxisMin(k) Then
                            FEM3VCom.AxisMin(k) = p
                        ElseIf p > FEM3VCom.AxisMax(k) Then
                            FEM3VCom.AxisMax(k) = p
                        End If
                    Next k
                Next j
			End If
		Next i
        ' The largest of the three extents is returned; for extents 4, 10 and 6 the result is 10.
        rlenmaxb = FEM3VCom.AxisMax(1) - FEM3VCom.AxisMin(1)
		For k = 2 To 3 Step 1
            p = FEM3VCom.AxisMax(k) - FEM3VCom.AxisMin(k)
            If p > rlenmaxb Then rlenmaxb = p
        Next k

	End Sub
	''' <summary>
	''' Maps model axes to view axes (view y is model z, view depth is model y) and pushes the mesh
	''' Rlenmodel away from the eye; with Rlenmodel 30, a node at model Y -2 gets Zview 28.
	''' </summary>
	Private Sub CoordiChange2(ByVal Rlenmodel As Single)

		Dim i As Integer
        For i = 1 To FEM3VCom.Npoint Step 1
            Xview2(i) = Xmodel2(i)
            Yview2(i) = Zmodel2(i)
            Zview2(i) = Ymodel2(i) + Rlenmodel
        Next i

	End Sub
	''' <summary>
	''' Draws the outline of one face of the displaced mesh from the KsurfPoint node list that the
	''' caller has just filled.
	''' </summary>
	Private Sub DispDraw(ByVal gr As System.Drawing.Graphics, ByVal kind As Integer)

		Dim pen As New Drawing.Pen(Color.Blue)
		pen.Width = LineWidth
		Dim i As Integer
		Dim n As Integer
		Dim sx, sy, px, py, pxb, pyb As Single
		Dim nlim As Integer
		' For KindElem 0, a face outline uses eight nodes.
		If FEM3VCom.KindElem = 0 Then nlim = 8
		' When rear faces are treated and the structure is hidden, the face is first filled white
		' so that lines drawn earlier behind it are covered.
		If FEM3VCom.KrearTreat > 0 And Kstruct = 0 Then
			For i = 1 To nlim
                n = FEM3VCom.KsurfPoint(i)
                sx = Xscreen2(n)
                sy = Yscreen2(n)
                FEM3VCom.XYCalc(sx, sy)
				FEM3VCom.Xdraw(i) = sx
				FEM3VCom.Ydraw(i) = sy
			Next i
			FEM3VCom.PaintExe(gr, nlim, System.Drawing.Color.White, kind)
		End If
        ' Starting from the last node closes the outline: the first segment runs from node nlim to
        ' node 1.
        n = FEM3VCom.KsurfPoint(nlim)
        pxb = Xscreen2(n)
        pyb = Yscreen2(n)
		FEM3VCom.XYCalc(pxb, pyb)
		For i = 1 To nlim Step 1
            n = FEM3VCom.KsurfPoint(i)
            px = Xscreen2(n)
            py = Yscreen2(n)
			FEM3VCom.XYCalc(px, py)
			gr.DrawLine(pen, pxb, pyb, px, py)
			pxb = px : pyb = py
		Next i
		pen.Dispose()

	End Sub
	''' <summary>
	''' Returns in deltamax the largest displacement length over all nodes of the visible elements
	''' in k1..k2.
	''' </summary>
	Private Sub DispRange(ByVal k1 As Integer, ByVal k2 As Integer, ByRef deltamax As Single)

		Dim i, j, k, nmax, n As Integer
        If FEM3VCom.KindElem = 0 Then nmax = 20
		Dim dlen2 As Single
		' Squared lengths are compared in the loop and only the maximum is square-rooted; a node
		' shared by several elements is simply checked again.
		deltamax = 0
		For i = k1 To k2 Step 1
			If FEM3VCom.KdrawElem(i) > 0 Then
				For j = 1 To nmax Step 1
                    n = FEM3VCom.NNelem(i, j)
                    dlen2 = 0
                    For k = 1 To 3 Step 1
                        dlen2 = dlen2 + FEM3VCom.Tdisp(n, k) ^ 2
                    Next k
                    If dlen2 > deltamax Then deltamax = dlen2
                Next j
			End If
        Next i
        deltamax = System.Math.Sqrt(deltamax)

	End Sub
    ''' <summary>
    ''' Copies the first three entries of each node's block of Ndim values in Tf into Tdisp; with
    ''' Ndim 6, node 2 reads Tf(7) to Tf(9).
    ''' </summary>
    Private Sub DispSet()

        Dim i, ne As Integer
        For i = 1 To FEM3VCom.Npoint Step 1
            ne = FEM3VCom.Ndim * (i - 1) + 1
            FEM3VCom.Tdisp(i, 1) = FEM3VCom.Tf(ne)
            FEM3VCom.Tdisp(i, 2) = FEM3VCom.Tf(ne + 1)
            FEM3VCom.Tdisp(i, 3) = FEM3VCom.Tf(ne + 2)
        Next i

    End Sub
	''' <summary>
	''' Keeps a 40 pixel margin on every side of the picture for the drawing.
	''' </summary>
	Private Sub DrawAreaSet()

        FEM3VCom.Xlower = 40
        FEM3VCom.Xupper = PictureBox1.Width - 40
        FEM3VCom.Ylower = 40
        FEM3VCom.Yupper = PictureBox1.Height - 40

	End Sub
	''' <summary>
	''' Does one full draw into gr: it reads the inputs, applies the material filter, rebuilds
	''' coordinates as the flags require, draws the faces and the picked node, then saves the view
	''' to history.
	''' </summary>
	Private Sub DrawExecute(ByRef gr As System.Drawing.Graphics)

		Dim s1, s2 As String
		Dim i, kbuf, k1, k2 As Integer
		Dim rbuf, rwb, rhb, rmag As Single
		rwb = gr.DpiX
        rhb = gr.DpiY
		Dim rlenmax, rxl, ryb As Single
		Dim xmin, xmax, ymin, ymax As Single
        rxl = FEM3VCom.Xupper - FEM3VCom.Xlower
		Dim deltamax As Single = 0
        ryb = FEM3VCom.Yupper - FEM3VCom.Ylower
		Call ParamInp()
        ' A positive KdispMat hides every element of another material, a negative one hides only
        ' material -KdispMat, and 0 or a single material leaves visibility alone; hidden elements
        ' stay hidden until Button3 or history restores them.
        If FEM3VCom.Nmat > 1 And FEM3VCom.KdispMat <> 0 Then
            If FEM3VCom.KdispMat > 0 Then
                For i = 1 To FEM3VCom.Nelem Step 1
                    If FEM3VCom.NumMat(i) <> FEM3VCom.KdispMat Then
                        FEM3VCom.KdrawElem(i) = 0
                    End If
                Next i
            Else
                kbuf = -FEM3VCom.KdispMat
                For i = 1 To FEM3VCom.Nelem Step 1
                    If FEM3VCom.NumMat(i) = kbuf Then FEM3VCom.KdrawElem(i) = 0
                Next i
            End If
        End If
		If InitFlag = 0 Then
			Call AxisDoubleCheck(FEM3VCom.KE1, FEM3VCom.KE2, rlenmax)
			' Rlenmax is fixed by the first full draw after Load resets it to 0, so later zooms
			' keep the same eye distance and height scale.
			If FEM3VCom.Rlenmax = 0 Then FEM3VCom.Rlenmax = rlenmax
			' After a zoom, KmouseDrag keeps the earlier centering, so the zoomed part is not
			' moved to the middle of the view.
			If KmouseDrag = 0 Then
                For i = 1 To 3 Step 1
                    FEM3VCom.CenterPos(i) = 0.5 * (FEM3VCom.AxisMin(i) + FEM3VCom.AxisMax(i))
                Next i
                For i = 1 To FEM3VCom.Npoint Step 1
                    FEM3VCom.Xmodel(i) = FEM3VCom.Xdata(i) - FEM3VCom.CenterPos(1)
                    FEM3VCom.Ymodel(i) = FEM3VCom.Ydata(i) - FEM3VCom.CenterPos(2)
                    FEM3VCom.Zmodel(i) = FEM3VCom.Zdata(i) - FEM3VCom.CenterPos(3)
                Next i
            End If
            s1 = "X座標 " & Str(FEM3VCom.AxisMin(1)) & "～" & Str(FEM3VCom.AxisMax(1))
            s1 = s1 & "    Y座標 " & Str(FEM3VCom.AxisMin(2)) & "～" & Str(FEM3VCom.AxisMax(2))
            Label7.Text = s1 & "    Z座標 " & Str(FEM3VCom.AxisMin(3)) & "～" & Str(FEM3VCom.AxisMax(3))
            Call DispRange(FEM3VCom.KE1, FEM3VCom.KE2, deltamax)
            s1 = "固有値No." & Str(FEM3VCom.KsetDisp) & "  変位ﾓｰﾄﾞ図    "
            s2 = "作画範囲の最大変位量＝" & Str(deltamax)
            s2 = s2 & "    固有振動数＝" & Str(FEM3VCom.EigenFreq)
            LabBuf = s1 & s2
            Label1.Text = Lab1Buf & vbCrLf & LabBuf
            ' Displaced coordinates are the centred model coordinates plus displacement times
            ' DispmagStd·DispRatio; both coordinate sets then receive the same initial Z rotation.
            If KmouseDrag = 0 Then
                rmag = FEM3VCom.DispmagStd * FEM3VCom.DispRatio
                For i = 1 To FEM3VCom.Npoint Step 1
                    Xmodel2(i) = FEM3VCom.Xmodel(i) + rmag * FEM3VCom.Tdisp(i, 1)
                    Ymodel2(i) = FEM3VCom.Ymodel(i) + rmag * FEM3VCom.Tdisp(i, 2)
                    Zmodel2(i) = FEM3VCom.Zmodel(i) + rmag * FEM3VCom.Tdisp(i, 3)
                Next i
                FEM3VCom.Eyeh = FEM3VCom.Rlenmax * FEM3VCom.HFactor
                FEM3VCom.TmatrixCalD(0, 0, FEM3VCom.ZRotate, FEM3VCom.TransMat)
                FEM3VCom.ModelTrans(FEM3VCom.Npoint, FEM3VCom.Xmodel, FEM3VCom.Ymodel, FEM3VCom.Zmodel)
                FEM3VCom.ModelTrans(FEM3VCom.Npoint, Xmodel2, Ymodel2, Zmodel2)
            End If
        End If
		If KparamChange > 0 Then
			' Eye height and eye distance are both multiples of Rlenmax; with Rlenmax 10, HFactor
			' 2 and DistFactor 3, Eyeh is 20 and Rlenmodel is 30.
			If KparamChange = 1 Then FEM3VCom.Eyeh = FEM3VCom.Rlenmax * FEM3VCom.HFactor
            FEM3VCom.Rlenmodel = FEM3VCom.Rlenmax * FEM3VCom.DistFactor
            FEM3VCom.CoordiChange(FEM3VCom.Rlenmodel)
            CoordiChange2(FEM3VCom.Rlenmodel)
            rbuf = 0.8 * FEM3VCom.Rlenmax
            FEM3VCom.PerspecCalc(FEM3VCom.KE1, FEM3VCom.KE2, rbuf, FEM3VCom.Xview, FEM3VCom.Yview, FEM3VCom.Zview, FEM3VCom.Xscreen, FEM3VCom.Yscreen)
            FEM3VCom.PerspecCalc(FEM3VCom.KE1, FEM3VCom.KE2, rbuf, Xview2, Yview2, Zview2, Xscreen2, Yscreen2)
            FEM3VCom.AxisCheckS(FEM3VCom.KE1, FEM3VCom.KE2, FEM3VCom.XaxisMin, FEM3VCom.XaxisMax, FEM3VCom.YaxisMin, FEM3VCom.YaxisMax, FEM3VCom.Xscreen, FEM3VCom.Yscreen)
            ' The screen bounds take in both meshes, so the scale fits the undisplaced and the
            ' displaced shape together.
            FEM3VCom.AxisCheckS(FEM3VCom.KE1, FEM3VCom.KE2, xmin, xmax, ymin, ymax, Xscreen2, Yscreen2)
			If xmin < FEM3VCom.XaxisMin Then FEM3VCom.XaxisMin = xmin
			If xmax > FEM3VCom.XaxisMax Then FEM3VCom.XaxisMax = xmax
			If ymin < FEM3VCom.YaxisMin Then FEM3VCom.YaxisMin = ymin
            If ymax > FEM3VCom.YaxisMax Then FEM3VCom.YaxisMax = ymax
            FEM3VCom.DrawScale(rwb, rhb, rxl, ryb, FEM3VCom.XaxisMin, FEM3VCom.XaxisMax, FEM3VCom.YaxisMin, FEM3VCom.YaxisMax)
			If KindRot = 0 Then
                ' KSelem is cleared before InnerCheck2 fills it again for the current element
                ' range.
                ReDim FEM3VCom.KSelem(FEM3VCom.Nelem, 6)
                FEM3VCom.InnerCheck2(FEM3VCom.KE1, FEM3VCom.KE2)
			Else
                FEM3VCom.OuterReset(FEM3VCom.KE1, FEM3VCom.KE2)
			End If
			If FEM3VCom.KrearTreat > 0 Then
                FEM3VCom.EyeCheck(FEM3VCom.KE1, FEM3VCom.KE2)
                FEM3VCom.SurfSort(FEM3VCom.KE1, FEM3VCom.KE2)
            End If
        End If
        Call SurfaceDraw2(gr, FEM3VCom.KE1, FEM3VCom.KE2, 1)
        If FEM3VCom.KmousePoint > 0 Then Call MousePointDisp(gr)
		' History is written only for views drawn with KindRot 0 and not while stepping back.
		If KindRot = 0 And Kbackward = 0 Then
			' When the slot index passes 8, slots 1 to 8 move down to 0 to 7 and the new view goes
			' into slot 8, so the oldest view is dropped.
			If Nstore > 8 Then
				Nstore = 8
				For i = 1 To Nstore Step 1
					k1 = i - 1
                    For k2 = 1 To FEM3VCom.Nelem Step 1
                        KdrawStore(k1, k2) = KdrawStore(i, k2)
                    Next k2
                    KE1Store(k1) = KE1Store(i)
                    KE2Store(k1) = KE2Store(i)
                    KMatStore(k1) = KMatStore(i)
                    KMDragStore(k1) = KMDragStore(i)
                    KrearStore(k1) = KrearStore(i)
                    DistFStore(k1) = DistFStore(i)
                    HFactStore(k1) = HFactStore(i)
                    LineWStore(k1) = LineWStore(i)
                Next i
			End If
            For k2 = FEM3VCom.KE1 To FEM3VCom.KE2 Step 1
                KdrawStore(Nstore, k2) = FEM3VCom.KdrawElem(k2)
            Next k2
            KE1Store(Nstore) = FEM3VCom.KE1
            KE2Store(Nstore) = FEM3VCom.KE2
            KMatStore(Nstore) = FEM3VCom.KdispMat
            KMDragStore(Nstore) = KmouseDrag
            KrearStore(Nstore) = FEM3VCom.KrearTreat
            DistFStore(Nstore) = FEM3VCom.DistFactor
            HFactStore(Nstore) = FEM3VCom.HFactor
            LineWStore(Nstore) = LineWidth
        End If
		' The flags are consumed here, so the next draw reuses the coordinates unless a handler
		' sets them again.
		KparamChange = 0
		KindRot = 0
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Draws the rubber-band frame between the two mouse corners; DrawReversibleFrame uses screen
	''' coordinates and inverts pixels, so drawing the same frame twice erases it.
	''' </summary>
	Private Sub DrawFocusRect2()

		Dim rect1 As Rectangle
		Dim pb, pe As Point
        If FEM3VCom.Xmouse(1) <= FEM3VCom.Xmouse(2) Then
            pb.X = FEM3VCom.Xmouse(1) : pe.X = FEM3VCom.Xmouse(2)
        Else
            pb.X = FEM3VCom.Xmouse(2) : pe.X = FEM3VCom.Xmouse(1)
        End If
        If FEM3VCom.Ymouse(1) <= FEM3VCom.Ymouse(2) Then
            pb.Y = FEM3VCom.Ymouse(1) : pe.Y = FEM3VCom.Ymouse(2)
        Else
            pb.Y = FEM3VCom.Ymouse(2) : pe.Y = FEM3VCom.Ymouse(1)
        End If
        pb = PictureBox1.PointToScreen(pb)
        pe = PictureBox1.PointToScreen(pe)
        rect1.X = pb.X : rect1.Y = pb.Y
		rect1.Width = pe.X - pb.X : rect1.Height = pe.Y - pb.Y
		ControlPaint.DrawReversibleFrame(rect1, Color.DarkGray, FrameStyle.Dashed)

	End Sub
	''' <summary>
	''' Draws from scratch into PicImage and resets the screen zoom and pan, since the new bitmap
	''' already fits the view.
	''' </summary>
	Private Sub InitDrawExe()

		PictureBox1.Image = PicImage
		Dim gr As System.Drawing.Graphics = Graphics.FromImage(PictureBox1.Image)
		gr.Clear(Color.White)
		DrawExecute(gr)
		DrawRatio = 1
		InitFlag = 2
		Xmove = 0 : Ymove = 0
		gr.Dispose()
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Marks the picked node of the displaced mesh with a circle and writes its displacement
	''' components and length in a box beside it.
	''' </summary>
	Private Sub MousePointDisp(ByRef gr As System.Drawing.Graphics)

		Dim s1 As String
        Dim s2, s3, s4 As String
		Dim k, nb, ml, nlen As Integer
		Dim w, h, d As Single
		Dim x(3), xs, ys As Single
		Dim pen As New Drawing.Pen(Color.Purple)
		pen.Width = 3
		nb = FEM3VCom.KmousePoint
        For k = 1 To 3 Step 1
            x(k) = FEM3VCom.Tdisp(nb, k)
        Next k
        xs = Xscreen2(nb) : ys = Yscreen2(nb)
		FEM3VCom.XYCalc(xs, ys)
		d = 8
		w = 2 * d
        pen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
		gr.DrawEllipse(pen, xs - d, ys - d, w, w)
		'名称ウィンドウ座標の計算
        xs = xs - d
        ' Near the right edge, the box is shifted left by an estimate of 7 pixels per character of
        ' the longest value plus three more characters.
        If FEM3VCom.Xupper - xs < 121 Then
            ml = Len(Str(x(1)))
            For k = 2 To 3 Step 1
                nlen = Len(Str(x(k)))
                If nlen > ml Then ml = nlen
            Next k
            w = FEM3VCom.Xupper - (3 + ml) * 7
            If w < xs Then xs = w
        End If
		w = 0.5 * (FEM3VCom.XaxisMax + FEM3VCom.XaxisMin)
		h = 0.5 * (FEM3VCom.YaxisMax + FEM3VCom.YaxisMin)
		FEM3VCom.XYCalc(w, h)
		w = ys
        ' The box goes above the node when the node is in the upper half of the axis range, and
        ' below it otherwise, switching sides when it would run past the top or bottom of the
        ' area.
        If ys < h Then
            ys = w - d - 54
            If ys < 10 Then ys = w + d + 5
        Else
            ys = w + d + 5
            If FEM3VCom.Yupper < ys + 50 Then ys = w - d - 54
        End If
        w = System.Math.Sqrt(x(1) ^ 2 + x(2) ^ 2 + x(3) ^ 2)
		s1 = "全δ" & Str(w) & vbCrLf
        s2 = "δX " & Str(x(1)) & vbCrLf
        s3 = "δY " & Str(x(2)) & vbCrLf
        s4 = "δZ " & Str(x(3))
        FEM3VCom.DrawNodeVar(gr, s1 & s2 & s3 & s4, xs, ys)
        pen.Dispose()

	End Sub
	''' <summary>
	''' Shows the current parameters in the text boxes and the rear-face mode in the radio buttons;
	''' ParamInp reads them back.
	''' </summary>
	Private Sub ParamDisp()

		Call TextDispAll()
		If FEM3VCom.KrearTreat = 0 Then
			RadioButton1.Checked = True
		Else
			RadioButton2.Checked = True
		End If

	End Sub
	Private Sub ParamInp()

		' TextInputAll runs first because it compares the new values against the old ones to set
		' KparamChange.
		Call TextInputAll()
		If RadioButton1.Checked = True Then
			FEM3VCom.KrearTreat = 0
		Else
			FEM3VCom.KrearTreat = 1
		End If

	End Sub
	''' <summary>
	''' Redraws the bitmap with the current flags and then shows it with the existing zoom and pan,
	''' unlike InitDrawExe, which resets them.
	''' </summary>
	Private Sub ReDrawExe()

		Dim w, h As Integer
        Dim gr As System.Drawing.Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        DrawExecute(gr)
        gr.Dispose()
        Dim grs As System.Drawing.Graphics = PictureBox1.CreateGraphics
        w = CInt(DrawRatio * PicImage.Width)
		h = CInt(DrawRatio * PicImage.Height)
		grs.Clear(Color.White)
		grs.DrawImage(PicImage, Xmove, Ymove, w, h)
		grs.Dispose()
		Application.DoEvents()

	End Sub
	Private Sub SurfaceDraw2(ByRef gr As System.Drawing.Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal kind As Integer)

		Dim pen As New Drawing.Pen(Color.Blue)
		pen.Width = LineWidth
		Dim i, j, k, n, nh, nlim, ne, nhmax, n1, n2 As Integer
        Dim pxb, pyb, x5, y5, x6, y6 As Single
        If FEM3VCom.KindElem = 0 Then
            nlim = 6 : nhmax = 8
        End If
		If FEM3VCom.KrearTreat > 0 Then
            For k = 1 To FEM3VCom.NSdraw Step 1
                ne = FEM3VCom.KEorder(k)
                nh = FEM3VCom.KSorder(k)
                If FEM3VCom.KindElem = 0 Then FEM3VCom.SurfaceSet(ne, nh, FEM3VCom.KsurfPoint)
				If Kstruct > 0 Then
					For i = 1 To nhmax
                        n = FEM3VCom.KsurfPoint(i)
                        pxb = FEM3VCom.Xscreen(n)
                        pyb = FEM3VCom.Yscreen(n)
                        FEM3VCom.XYCalc(pxb, pyb)
                        FEM3VCom.Xdraw(i) = pxb : FEM3VCom.Ydraw(i) = pyb
                    Next i
                    FEM3VCom.PaintExe(gr, nhmax, System.Drawing.Color.White, kind)
				End If
                'デジタル画作図のためのX、Y座標の計算と描画
                Call DispDraw(gr, kind)
            Next k
        Else
            For i = k1 To k2 Step 1
                If FEM3VCom.KdrawElem(i) > 0 Then
                    For k = 1 To nlim Step 1
                        If FEM3VCom.KindElem = 0 Then FEM3VCom.SurfaceSet(i, k, FEM3VCom.KsurfPoint)
                        'デジタル画作図のためのX、Y座標の計算
                        If Kstruct > 0 Then
                            n1 = FEM3VCom.KsurfPoint(nhmax)
                            x5 = FEM3VCom.Xscreen(n1)
                            y5 = FEM3VCom.Yscreen(n1)
                            FEM3VCom.XYCalc(x5, y5)
                            For j = 1 To nhmax Step 1
                                n2 = FEM3VCom.KsurfPoint(j)
                                x6 = FEM3VCom.Xscreen(n2)
                                y6 = FEM3VCom.Yscreen(n2)
                                FEM3VCom.XYCalc(x6, y6)
                                gr.DrawLine(System.Drawing.Pens.Black, x5, y5, x6, y6)
                                x5 = x6 : y5 = y6
                            Next j
                        End If
                        Call DispDraw(gr, kind)
                    Next k
                End If
            Next i
        End If
        pen.Dispose()

	End Sub

#End Region
#Region "入出力関連"

	''' <summary>
	''' Shows values without the leading space that Str adds for positive numbers.
	''' </summary>
	Private Sub TextDispAll()

        TextBox1.Text = LTrim(Str(FEM3VCom.DistFactor))
        TextBox2.Text = LTrim(Str(FEM3VCom.HFactor))
        TextBox3.Text = LTrim(Str(LineWidth))
        TextBox6.Text = LTrim(Str(FEM3VCom.KdispMat))

	End Sub
	''' <summary>
	''' Reads the view factors, line width and material filter from the text boxes; Val gives 0 for
	''' text that is not numeric.
	''' </summary>
	Private Sub TextInputAll()

		Dim i, Kpara As Integer
		Dim v, Pbuf(2) As Single
		' Old values are captured only after the first draw, so the first draw never raises
		' KparamChange here.
		If InitFlag > 0 Then
            Pbuf(1) = FEM3VCom.DistFactor
            Pbuf(2) = FEM3VCom.HFactor
            Kpara = FEM3VCom.KdispMat
		End If
        FEM3VCom.DistFactor = Val(TextBox1.Text)
        FEM3VCom.HFactor = Val(TextBox2.Text)
		LineWidth = Val(TextBox3.Text)
		' The line width is kept within 1 to 3 pixels.
		If LineWidth < 1 Then LineWidth = 1 Else If LineWidth > 3 Then LineWidth = 3
        FEM3VCom.KdispMat = Val(TextBox6.Text)
        ' A material number above Nmat turns the filter off and writes 0 back to the box.
        If FEM3VCom.KdispMat > FEM3VCom.Nmat Then
            FEM3VCom.KdispMat = 0
            TextBox6.Text = LTrim(Str(FEM3VCom.KdispMat))
        End If
		If InitFlag > 0 Then
            If Kpara <> FEM3VCom.KdispMat Then KparamChange = 1
			For i = 1 To 2 Step 1
				Select Case i
                    Case 1
                        v = FEM3VCom.DistFactor
                    Case 2
                        v = FEM3VCom.HFactor
				End Select
				If v <> Pbuf(i) Then KparamChange = 1
			Next
		End If

	End Sub

#End Region
#Region "マウス操作いろいろ"

	''' <summary>
	''' Builds TransMat as the product T(-s)·T(s)·Rx·Ry·Rz, where T(s) translates by (xs, ys, zs)
	''' and Rx, Ry and Rz rotate about the X, Y and Z axes.
	''' </summary>
	Private Sub TmatrixCalB(ByVal xs As Single, ByVal ys As Single, ByVal zs As Single, ByVal xr As Single, ByVal yr As Single, ByVal zr As Single)

		'繰り返し計算時の同時変換値計算
		Dim i, j, k As Integer
		Dim p, r1, r2, rx, ry, rz As Single
		Dim Tcopy(4, 4), Tr1(4, 4), Tr2(4, 4), Tr3(4, 4) As Single
        ReDim FEM3VCom.TransMat(4, 4)
		' p is close to π/180, so xr, yr and zr are taken in degrees before Cos and Sin.
		p = 0.017453294
		rx = xr * p
        ry = yr * p
		rz = zr * p
		'平行移動
        For i = 1 To 4 Step 1
            ' The work arrays are new and zero-filled, so only the nonzero entries of each matrix
            ' are set; indices 1 to 4 are used and index 0 is ignored.
            Tcopy(i, i) = 1
        Next i
        Tcopy(1, 4) = xs : Tcopy(2, 4) = ys
		Tcopy(3, 4) = zs
		'Ｘ軸回り
        r1 = System.Math.Cos(rx) : r2 = System.Math.Sin(rx)
        Tr1(1, 1) = 1 : Tr1(2, 2) = r1 : Tr1(2, 3) = -r2
        Tr1(3, 2) = r2 : Tr1(3, 3) = r1 : Tr1(4, 4) = 1
		'Ｙ軸回り
        r1 = System.Math.Cos(ry) : r2 = System.Math.Sin(ry)
        Tr2(1, 1) = r1 : Tr2(1, 3) = r2 : Tr2(2, 2) = 1
        Tr2(3, 1) = -r2 : Tr2(3, 3) = r1 : Tr2(4, 4) = 1
		'Ｚ軸回り
        r1 = System.Math.Cos(rz) : r2 = System.Math.Sin(rz)
        Tr3(1, 1) = r1 : Tr3(1, 2) = -r2 : Tr3(2, 1) = r2
        Tr3(2, 2) = r1 : Tr3(3, 3) = 1 : Tr3(4, 4) = 1
        For i = 1 To 4 Step 1
            For j = 1 To 4 Step 1
                r1 = 0
                For k = 1 To 4 Step 1
                    r1 = r1 + Tcopy(i, k) * Tr1(k, j)
                Next k
                FEM3VCom.TransMat(i, j) = r1
            Next j
        Next i
        For i = 1 To 4 Step 1
            For j = 1 To 4 Step 1
                r1 = 0
                For k = 1 To 4 Step 1
                    r1 = r1 + FEM3VCom.TransMat(i, k) * Tr2(k, j)
                Next k
                Tcopy(i, j) = r1
            Next j
        Next i
        For i = 1 To 4 Step 1
            For j = 1 To 4 Step 1
                r1 = 0
                For k = 1 To 4 Step 1
                    r1 = r1 + Tcopy(i, k) * Tr3(k, j)
                Next k
                Tr1(i, j) = r1
            Next j
        Next i
		'平行移動
        For i = 1 To 4 Step 1
            For j = 1 To 4 Step 1
                Tcopy(i, j) = 0
            Next j
        Next i
        For i = 1 To 4 Step 1
            Tcopy(i, i) = 1
        Next i
        Tcopy(1, 4) = -xs : Tcopy(2, 4) = -ys
		Tcopy(3, 4) = -zs
        For i = 1 To 4 Step 1
            For j = 1 To 4 Step 1
                r1 = 0
                For k = 1 To 4 Step 1
                    r1 = r1 + Tcopy(i, k) * Tr1(k, j)
                Next k
                FEM3VCom.TransMat(i, j) = r1
            Next j
        Next i

	End Sub
	''' <summary>
	''' Left with Shift starts a rotation gesture, plain left starts a zoom frame, middle starts a
	''' pan, and right picks a node when rear faces are treated.
	''' </summary>
	Private Sub PictureBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown

		Dim p1, p2, xs, ys As Single
		Dim kp As Integer
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                ' Both corners start at the press point, so a release without movement gives dx =
                ' dy = 0 and no rotation.
                If KeyShift > 0 Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        FEM3VCom.Xmouse(1) = Xmb : FEM3VCom.Ymouse(1) = Ymb
                        FEM3VCom.Xmouse(2) = Xmb : FEM3VCom.Ymouse(2) = Ymb
                    End If
                Else
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        FEM3VCom.Xmouse(1) = Xmb : FEM3VCom.Ymouse(1) = Ymb
                        KmouseDrag = 1
                    End If
                End If
            Case Windows.Forms.MouseButtons.Middle
                If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    Xm0 = e.X : Ym0 = e.Y
                    Xm1 = Xm0 : Ym1 = Ym0
                End If
            Case Windows.Forms.MouseButtons.Right
                If FEM3VCom.KrearTreat > 0 Then
                    ' Converts the click from screen to bitmap coordinates; with e.X 300, Xmove 50
                    ' and DrawRatio 1.25, p1 is 200.
                    p1 = (e.X - Xmove) / DrawRatio
                    p2 = (e.Y - Ymove) / DrawRatio
                    FEM3VCom.MouseCalcS(p1, xs, p2, ys)
                    FEM3VCom.MousePointSearch(kp, xs, ys, Xscreen2, Yscreen2)
                    FEM3VCom.KmousePoint = kp
                    ' The lookup itself is not saved to history; later draws that add an entry
                    ' save it while the value is shown.
                    Kbackward = -1
                    Call ReDrawExe()
                    Kbackward = 0
                End If
        End Select

	End Sub
	''' <summary>
	''' Selecting the picture on mouse entry gives it focus, so it receives wheel events.
	''' </summary>
	Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter

		PictureBox1.Select()

	End Sub
	''' <summary>
	''' Left with Shift only tracks the rotation end corner, plain left drags the zoom frame, and
	''' middle pans the bitmap on screen without redrawing it.
	''' </summary>
	Private Sub PictureBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

		Dim km, w, h As Integer
		Dim xx, yy, dx0, dy0 As Single
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        FEM3VCom.Xmouse(2) = Xmb : FEM3VCom.Ymouse(2) = Ymb
                    End If
                End If
            Else
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        ' The previous frame is drawn again to erase it before the new one is
                        ' drawn.
                        If KmouseDrag > 1 Then
                            Call DrawFocusRect2()
                            KmouseDrag = 1
                        End If
                        Xmb = e.X : Ymb = e.Y
                        ' Xmouse(1) stays the point where the drag began; the corners are ordered
                        ' on release.
                        FEM3VCom.Xmouse(2) = Xmb : FEM3VCom.Ymouse(2) = Ymb
                        XYfocus.X = Math.Min(FEM3VCom.Xmouse(1), FEM3VCom.Xmouse(2))
                        XYfocus.Y = Math.Min(FEM3VCom.Ymouse(1), FEM3VCom.Ymouse(2))
                        XYfocus.Width = Math.Abs(FEM3VCom.Xmouse(2) - FEM3VCom.Xmouse(1))
                        XYfocus.Height = Math.Abs(FEM3VCom.Ymouse(2) - FEM3VCom.Ymouse(1))
                        Call DrawFocusRect2()
                        KmouseDrag = 2
                    End If
                End If
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            ' Pans are applied only after the mouse has moved more than 5 pixels from both the
            ' start and the last accepted point, which limits repaints.
            km = 5
            dx0 = System.Math.Abs(e.X - Xm0)
            dy0 = System.Math.Abs(e.Y - Ym0)
            If dx0 > km Or dy0 > km Then
                dx0 = System.Math.Abs(e.X - Xm1)
                dy0 = System.Math.Abs(e.Y - Ym1)
                If dx0 > km Or dy0 > km Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xm1 = e.X : Ym1 = e.Y
                        Dim grs As System.Drawing.Graphics = PictureBox1.CreateGraphics
                        ' The offset is only previewed here; MouseUp adds it to Xmove and Ymove.
                        xx = Xmove + Xm1 - Xm0 : yy = Ymove + Ym1 - Ym0
                        w = CInt(DrawRatio * PicImage.Width)
                        h = CInt(DrawRatio * PicImage.Height)
                        grs.Clear(Color.White)
                        grs.DrawImage(PicImage, xx, yy, w, h)
                        grs.Dispose()
                    End If
                End If
            End If
        End If

	End Sub
	Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp

		Dim k, k0, k1, k2, kp, dx, dy As Integer
        Dim xc, theta, xmin, xmax, ymin, ymax As Single
        Dim TmatB(4, 4) As Single
        Dim grs As System.Drawing.Graphics = PictureBox1.CreateGraphics

        ' On left release, Shift applies a rotation from the drag vector and plain left offers to
        ' zoom into the frame; on middle release the pan offset is kept.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then    '	マウス　ドラッグ　処理
                KindRot = 1 : InitFlag = 2
                dx = FEM3VCom.Xmouse(2) - FEM3VCom.Xmouse(1)
                dy = FEM3VCom.Ymouse(2) - FEM3VCom.Ymouse(1)
                ' Drags of 50 pixels or less in both directions are ignored.
                If Math.Abs(dx) > 50 Or Math.Abs(dy) > 50 Then
                    xmin = 0.2 * PictureBox1.Width
                    xmax = 0.8 * PictureBox1.Width
                    ymin = 0.2 * PictureBox1.Height
                    ymax = 0.8 * PictureBox1.Height
                    ' A drag inside the top or bottom 20% band turns about the Z axis by 3 degrees
                    ' per 50 pixels of horizontal travel, so dx 100 gives 6; the left and right
                    ' bands turn about the X axis using dy.
                    If (FEM3VCom.Ymouse(1) < ymin And FEM3VCom.Ymouse(2) < ymin) Or (FEM3VCom.Ymouse(1) > ymax And FEM3VCom.Ymouse(2) > ymax) Then
                        theta = 3 * dx / 50
                        FEM3VCom.TmatrixCalD(0, 0, theta, FEM3VCom.TransMat)
                        FEM3VCom.ModelTrans(FEM3VCom.Npoint, FEM3VCom.Xmodel, FEM3VCom.Ymodel, FEM3VCom.Zmodel)
                        FEM3VCom.ModelTrans(FEM3VCom.Npoint, Xmodel2, Ymodel2, Zmodel2)
                    ElseIf (FEM3VCom.Xmouse(1) < xmin And FEM3VCom.Xmouse(2) < xmin) Or (FEM3VCom.Xmouse(1) > xmax And FEM3VCom.Xmouse(2) > xmax) Then
                        theta = 3 * dy / 50
                        FEM3VCom.TmatrixCalD(theta, 0, 0, FEM3VCom.TransMat)
                        FEM3VCom.ModelTrans(FEM3VCom.Npoint, FEM3VCom.Xmodel, FEM3VCom.Ymodel, FEM3VCom.Zmodel)
                        FEM3VCom.ModelTrans(FEM3VCom.Npoint, Xmodel2, Ymodel2, Zmodel2)
                    Else
                        ' Otherwise the quadrant is taken from the drag midpoint, compared through
                        ' sums of the two corners with the full width and height, and k0 1 to 4 is
                        ' passed to RotateCalc.
                        xc = FEM3VCom.Xmouse(1) + FEM3VCom.Xmouse(2)
                        If FEM3VCom.Ymouse(1) + FEM3VCom.Ymouse(2) < PictureBox1.Height Then
                            If xc < PictureBox1.Width Then k0 = 2 Else k0 = 1
                        Else
                            If xc < PictureBox1.Width Then k0 = 3 Else k0 = 4
                        End If
                        FEM3VCom.RotateCalc(k0, theta)
                        If k0 > 0 Then
                            ' The rotation is wrapped between tilts by 90 minus the eye elevation;
                            ' with Eyeh 20 and Rlenmodel 30 the elevation is about 33.7 degrees.
                            FEM3VCom.EyeAngle = System.Math.Atan(FEM3VCom.Eyeh / FEM3VCom.Rlenmodel) * 180 / FEM3VCom.Pai
                            FEM3VCom.TmatrixCalE(90 - FEM3VCom.EyeAngle, 0, 0, FEM3VCom.TransMat)
                            FEM3VCom.TmatrixCalD(0, 0, theta, TmatB)
                            FEM3VCom.TmatMulti(FEM3VCom.TransMat, TmatB)
                            FEM3VCom.TmatrixCalE(FEM3VCom.EyeAngle - 90, 0, 0, FEM3VCom.TransMat)
                            FEM3VCom.TmatMulti(TmatB, FEM3VCom.TransMat)
                            FEM3VCom.ModelTrans(FEM3VCom.Npoint, FEM3VCom.Xmodel, FEM3VCom.Ymodel, FEM3VCom.Zmodel)
                            FEM3VCom.ModelTrans(FEM3VCom.Npoint, Xmodel2, Ymodel2, Zmodel2)
                        End If
                    End If
                    ' KparamChange 2 re-projects without resetting Eyeh.
                    KparamChange = 2
                    Call InitDrawExe()
                    ' Moving the start corner to the end corner makes the next Shift drag start
                    ' where this one stopped.
                    FEM3VCom.Xmouse(1) = FEM3VCom.Xmouse(2) : FEM3VCom.Ymouse(1) = FEM3VCom.Ymouse(2)
                End If
            Else
                k0 = 0
                KindRot = 0
                ' DrawFocusRect in FEM3VCom is called with the picture's graphics before the
                ' dialog opens.
                Call FEM3VCom.DrawFocusRect(grs)
                ' The zoom code needs Xmouse(1) ≤ Xmouse(2) and Ymouse(1) ≤ Ymouse(2).
                xmin = Math.Min(FEM3VCom.Xmouse(1), FEM3VCom.Xmouse(2))
                ymin = Math.Min(FEM3VCom.Ymouse(1), FEM3VCom.Ymouse(2))
                xmax = Math.Max(FEM3VCom.Xmouse(1), FEM3VCom.Xmouse(2))
                ymax = Math.Max(FEM3VCom.Ymouse(1), FEM3VCom.Ymouse(2))
                k = MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大")
                If k = MsgBoxResult.Yes Then
                    ' The ordered corners are converted from screen to bitmap coordinates, undoing
                    ' pan and zoom, before the element search.
                    FEM3VCom.Xmouse(1) = (xmin - Xmove) / DrawRatio
                    FEM3VCom.Ymouse(1) = (ymin - Ymove) / DrawRatio
                    FEM3VCom.Xmouse(2) = (xmax - Xmove) / DrawRatio
                    FEM3VCom.Ymouse(2) = (ymax - Ymove) / DrawRatio
                    FEM3VCom.MouseCalc()
                    k1 = FEM3VCom.KE1 : k2 = FEM3VCom.KE2
                    ' A copy of the visibility flags is kept, because ElemSearch changes KE1, KE2
                    ' and the flags, and a failed search must restore them.
                    Dim kdrawb(FEM3VCom.Nelem) As Integer
                    For kp = k1 To k2 Step 1
                        kdrawb(kp) = FEM3VCom.KdrawElem(kp)
                    Next kp
                    FEM3VCom.ElemSearch(FEM3VCom.KE1, FEM3VCom.KE2, Xscreen2, Yscreen2)
                    ' A KE1 below 1 means no element lies in the frame.
                    If FEM3VCom.KE1 < 1 Then
                        MsgBox("拡大する要素がありません！", MsgBoxStyle.OkOnly, "操作エラー")
                        FEM3VCom.KE1 = k1 : FEM3VCom.KE2 = k2
                        For kp = k1 To k2 Step 1
                            FEM3VCom.KdrawElem(kp) = kdrawb(kp)
                        Next kp
                    Else
                        k0 = 1
                    End If
                End If
                If k0 = 0 Then
                    Call ReDrawExe()
                Else
                    ' A successful zoom starts a new history slot and redraws with the current
                    ' centering kept (KmouseDrag 1) on a new bitmap.
                    Nstore = Nstore + 1
                    KmouseDrag = 1
                    InitFlag = 0 : KparamChange = 1
                    PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                    Call InitDrawExe()
                End If
                KmouseDrag = 0
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            KindRot = 0
            Xmove = Xmove + Xm1 - Xm0
            Ymove = Ymove + Ym1 - Ym0
        End If
        grs.Dispose()

	End Sub
	''' <summary>
	''' Scales the shown bitmap by 1.1 or 0.9 per wheel event while keeping the bitmap point under
	''' the cursor fixed; with e.X 200, Xmove 0 and zoom in, Xmove becomes -20.
	''' </summary>
	Private Sub PictureBox1_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel

		If e.Delta = 0 Then Exit Sub
		Dim rx0 As Integer = (e.X - Xmove)
		Dim ry0 As Integer = (e.Y - Ymove)
		Dim grs As System.Drawing.Graphics = PictureBox1.CreateGraphics
		Dim rat As Single
		If e.Delta > 0 Then rat = 1.1 Else rat = 0.9
		DrawRatio = rat * DrawRatio
		Xmove = e.X - rat * rx0 : Ymove = e.Y - rat * ry0
		Dim w As Integer = CInt(DrawRatio * PicImage.Width)
		Dim h As Integer = CInt(DrawRatio * PicImage.Height)
		grs.Clear(Color.White)
		grs.DrawImage(PicImage, Xmove, Ymove, w, h)
		grs.Dispose()

	End Sub
	''' <summary>
	''' Prints the header text, view factors and displacement scale above the current bitmap, drawn
	''' at 600×450.
	''' </summary>
	Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

		Dim gr As Graphics = e.Graphics
        Dim s1 As String
        Dim ff As New Font("ＭＳ ゴシック", 12)
        Dim ff2 As New Font("ＭＳ ゴシック", 10)
        Dim bsh As Brush = New SolidBrush(Color.Black)
        gr.DrawString(Lab1Buf, ff, bsh, 20, 20)
        gr.DrawString(LabBuf, ff2, bsh, 20, 40)
        s1 = "    視点とモデルの距離倍率＝"
        s1 = s1 & Str(FEM3VCom.DistFactor)
        gr.DrawString(s1, ff2, bsh, 20, 60)
        s1 = "    視点の高さ倍率＝"
        s1 = s1 & Str(FEM3VCom.HFactor)
        gr.DrawString(s1, ff2, bsh, 20, 80)
        s1 = "変位作画の倍率" & Str(FEM3VCom.DispRatio)
        gr.DrawString(s1, ff2, bsh, 20, 100)
        gr.DrawImage(PictureBox1.Image, 20, 120, 600, 450)
        ff.Dispose() : ff2.Dispose() : bsh.Dispose()

	End Sub

#End Region

	''' <summary>
	''' Runs on every activation and adds a history slot each time; a nonzero KE3DCut(1) forces a
	''' full rebuild once and is then cleared.
	''' </summary>
	Private Sub FEM3VPos6_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

		If FEM3VCom.KE3DCut(1) = 0 Then
			InitFlag = 2
            FEM3VCom.ZRotate = 0
		Else
			InitFlag = 0
            FEM3VCom.ZRotate = 30
			KparamChange = 1
			FEM3VCom.KE3DCut(1) = 0
		End If
		Nstore = Nstore + 1
		Call InitDrawExe()

	End Sub

	Private Sub FEM3VPos6_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

		If (e.Modifiers And Keys.Shift) = Keys.Shift Then KeyShift = 1

	End Sub

	Private Sub FEM3VPos6_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        ' Escape removes the node marker only when a node is picked.
        If e.KeyChar = ChrW(Keys.Escape) And FEM3VCom.KmousePoint > 0 Then
            FEM3VCom.KmousePoint = 0
            Call ReDrawExe()
        End If

	End Sub

	Private Sub FEM3VPos6_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

		KeyShift = 0

	End Sub

	''' <summary>
	''' Sizes the per-node arrays (index 0 unused), loads the displacements, sets defaults and draws
	''' the first view; DispRateSet and AxisSet both read Tdisp, so DispSet must run first.
	''' </summary>
	Private Sub FEM3VPos6_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim s1 As String
        ReDim Xmodel2(FEM3VCom.Npoint)
        ReDim Ymodel2(FEM3VCom.Npoint)
        ReDim Zmodel2(FEM3VCom.Npoint)
        ReDim Xscreen2(FEM3VCom.Npoint)
        ReDim Yscreen2(FEM3VCom.Npoint)
        ReDim Xview2(FEM3VCom.Npoint)
        ReDim Yview2(FEM3VCom.Npoint)
        ReDim Zview2(FEM3VCom.Npoint)
        ReDim FEM3VCom.Xmouse(2) : ReDim FEM3VCom.Ymouse(2)
        ReDim FEM3VCom.Tdisp(FEM3VCom.Npoint, 3)
        Call DispSet()
        If FEM3VCom.Kscreen = 0 Then
            DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New System.Drawing.Size(Me.ClientSize.Width - 208, Me.ClientSize.Height - 160)
        Else
            SetDesktopBounds(0, 0, 824, 651)
            PictureBox1.Size = New System.Drawing.Size(600, 450)
        End If
        If FEM3VCom.KindVEqua = 0 Then
            s1 = "［ＭＫ型固有値問題］  "
        Else
            s1 = "［ＭＣＫ型固有値問題］  "
        End If
        Lab1Buf = s1 & FEM3VCom.Title
        FEM3VCom.KrearTreat = 1
        FEM3VCom.Rlenmax = 0
        ' A DistFactor of 0 means no view factors are set yet, so both get their defaults; nonzero
        ' values are kept.
        If FEM3VCom.DistFactor = 0 Then
            FEM3VCom.DistFactor = 3
            FEM3VCom.HFactor = 2
        End If
        LineWidth = 1
        Call ParamDisp()
        FEM3VCom.DispRateSet(FEM3VCom.DispmagStd, FEM3VCom.Tdisp)
        FEM3VCom.DispRatio = 1
        TextBox5.Text = Str(FEM3VCom.DispRatio)
        ReDim FEM3VCom.Xnew(FEM3VCom.Npoint)
        ReDim FEM3VCom.Ynew(FEM3VCom.Npoint)
        ReDim FEM3VCom.Znew(FEM3VCom.Npoint)
        Call FEM3VCom.AxisSet(FEM3VCom.DispmagStd, FEM3VCom.Tdisp)
        Kstruct = 1
        Button13.Text = "構造図消去"
        ' History holds nine slots, 0 to 8, each with a flag for every element.
        ReDim KdrawStore(8, FEM3VCom.Nelem)
        Nstore = 0
        KmouseDrag = 0 : InitFlag = 0
        KparamChange = 1
        KindRot = 0
        FEM3VCom.ZRotate = 30
        FEM3VCom.KmousePoint = 0
        DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()

	End Sub

	Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click

        FEM3VCom.KrearTreat = 0

	End Sub

	Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click

        FEM3VCom.KrearTreat = 1

	End Sub

	Private Sub FEM3VPos6_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

		' Nothing is redrawn before the first draw has finished and set InitFlag.
		If InitFlag <= 0 Then Exit Sub
		' The window is kept at least 824×651, the fixed-size layout of Button7.
		If Me.Width < 824 Then Me.Width = 824
		If Me.Height < 651 Then Me.Height = 651
		PictureBox1.Size = New System.Drawing.Size(Me.ClientSize.Width - 208, Me.ClientSize.Height - 160)
		'パラメタ変更、初期化処理
		InitFlag = 2
		KparamChange = 1
		PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
		PictureBox1.Image = PicImage
		Dim gr As System.Drawing.Graphics = Graphics.FromImage(PictureBox1.Image)
		DrawAreaSet()
		gr.Clear(Color.White)
		DrawExecute(gr)
		DrawRatio = 1
		Xmove = 0 : Ymove = 0
		gr.Dispose()

	End Sub

	Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click

		Dim i, j As Integer
        ' Reversing every displacement shows the opposite phase of the mode; the axis data is set
        ' again with the current scale, and the view is rebuilt.
        For i = 1 To FEM3VCom.Npoint Step 1
            For j = 1 To 3 Step 1
                FEM3VCom.Tdisp(i, j) = -FEM3VCom.Tdisp(i, j)
            Next j
        Next i
		Call FEM3VCom.AxisSet(FEM3VCom.DispmagStd * FEM3VCom.DispRatio, FEM3VCom.Tdisp)
		KmouseDrag = 0 : InitFlag = 0
		KparamChange = 1
		KindRot = 0
        FEM3VCom.ZRotate = 30
		Call InitDrawExe()

	End Sub

	Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click

		Dim f As New MouseShift
        f.Show()

	End Sub

	Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click

        ' Val gives 0 for non-numeric text, which draws the mesh with no displacement.
        FEM3VCom.DispRatio = Val(TextBox5.Text)
        Call FEM3VCom.AxisSet(FEM3VCom.DispmagStd * FEM3VCom.DispRatio, FEM3VCom.Tdisp)
		KmouseDrag = 0 : InitFlag = 0
		KparamChange = 1
		KindRot = 0
        FEM3VCom.ZRotate = 30
        FEM3VCom.KmousePoint = 0
		Call InitDrawExe()

	End Sub

	Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click

		' Toggles drawing of the undisplaced structure and rebuilds the view.
		If Kstruct = 0 Then
			Kstruct = 1
			Button13.Text = "構造図消去"
		Else
			Kstruct = 0
			Button13.Text = "構造図作画"
		End If
		KmouseDrag = 0 : InitFlag = 0
		KparamChange = 1
		KindRot = 0
        FEM3VCom.ZRotate = 30
        FEM3VCom.KmousePoint = 0
		Call InitDrawExe()

	End Sub

End Class
