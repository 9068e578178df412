' Shared state and helpers for a finite-element vibration program that uses 20-node hexahedral
' elements (KindElem = 0). Dfile2InputU loads a structure file into the node, element, material,
' boundary and spring arrays, and DfileInputU and DfileOutU read and write the vibration data. For
' display, TmatrixCalA and ModelTrans rotate the nodes, PerspecCalc projects them, InnerCheck2 and
' EyeCheck mark hidden faces in KSelem, and SurfSort orders the visible faces from far to near.
' PnumImproveNew renumbers the nodes using the axis sort that gives the smallest BandWidth2
' result. The routines share data through the public variables, so counts such as Npoint, Nelem
' and KindElem must be set, and arrays sized, before the routines that loop over them run.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic

Module FEM3VCom
'
'======================================================================
'   定数----------------------------------------------------------------
    '
Public Const Pai As Single = 3.141593!
Public Const Dpai As Single = 6.283185!
'
'======================================================================
'   変数----------------------------------------------------------------
    '
Public ArrText As New ArrayList         '表示文字列テーブル
    '
Public Npoint, Nelem, Ndim, Nmat, Mprop As Integer
''' <summary>
''' These counts, together with Npoint, Nelem, Ndim, Nmat and Mprop declared just above, come from
''' the "label,value" header lines that Dfile2InputU reads. The arrays below are then sized to them
''' with ReDim and used from index 1, so index 0 stays unused. Only the boundary-point,
''' boundary-surface and spring records are kept; the load records counted by Nforce, NforceA and
''' Nsurf are read past.
''' </summary>
Public NboundP, NboundS, Nforce, NforceA, Nspring, Nsurf As Integer
    '
Public Ngaus, Nstress As Integer            '積分点数
'
Public NBalance, Norder, Ndamp, Nall As Integer
Public Nvar, Kaxis, Mset, NumLmax As Integer
''' <summary>
''' Fstruct is the structure file name, stored in the second line of the vibration data file and in
''' the first line of FEM3Vib.tmp. Title is the whole third line of either data file, kept verbatim.
''' </summary>
Public Fstruct, Title As String
Public Lcomp() As Integer
Public XRotate, YRotate, ZRotate, RatioSim As Single
Public DistFactor, HFactor As Single
''' <summary>
''' Rlenmodel and Eyeh fix the eye for hidden-face work. DistComp and EyeCheck measure from the
''' model point (0, −Rlenmodel, Eyeh), and PerspecCalc subtracts Eyeh from the vertical view
''' coordinate before dividing by depth.
''' </summary>
Public Rlenmodel, Rlenmax, Eyeh, EyeAngle, EigenFreq As Single
Public CoeffK, CoeffM, EpsT, DispmagStd As Single
''' <summary>
''' Cfix is the vertical-to-horizontal dots-per-inch ratio set by DrawScale. XYCalc, MouseCalc and
''' MouseCalcS apply it to the vertical axis when it is below 1 and to the horizontal axis
''' otherwise, so one model unit spans the same physical length on both axes.
''' </summary>
Public Cfix, VdispMin, VdispMax, DispRatio, RateEps, RateExe As Single
Public Cr As String
''' <summary>
''' XaxisMin and YaxisMin are the model values drawn at the left pixel edge Xlower and the bottom
''' pixel edge Yupper (pixel y grows downward). XYscale is pixels per model unit; XYCalc maps model
''' to pixels and MouseCalc reverses it.
''' </summary>
Public XaxisMin, XaxisMax, YaxisMin, YaxisMax As Single
Public Xlower, Xupper, Ylower, Yupper, XYscale As Single
Public X() As Single, Y() As Single
''' <summary>
''' Undeformed node coordinates from the structure file, indexed 1 to Npoint. The sorting,
''' bounding-box, cutting and deformation routines read them.
''' </summary>
Public Xdata() As Single, Ydata() As Single, Zdata() As Single
''' <summary>
''' RJmat is the element Jacobian, with row r the derivative along local s, t or u and column k the
''' global x, y or z. JacobElem stores its adjugate, not its inverse, in RinvJ and divides by the
''' determinant only when forming Dx, Dy and Dz.
''' </summary>
Public PosGaus(3), WeightG(3) As Single, RJmat(3, 3) As Single, RinvJ(3, 3) As Single
''' <summary>
''' Shape holds the 20 shape-function values from ShapeFunc, and Dx, Dy, Dz their derivatives in
''' global x, y, z from JacobElem; slot 0 is unused.
''' </summary>
Public Shape(20) As Single, Dx(20) As Single, Dy(20) As Single, Dz(20) As Single
''' <summary>
''' Local derivatives of the shape functions along s, t and u, filled by ShapeFunc only when its
''' kind argument is positive. JacobElem reads them, so ShapeFunc must run first at the same point.
''' </summary>
Public Ds(20) As Single, Dt(20) As Single, Du(20) As Single
''' <summary>
''' Coordinates of the element's 20 nodes in local node order; the caller fills these before
''' JacobElem builds the Jacobian from them.
''' </summary>
Public XE(20) As Single, YE(20) As Single, ZE(20) As Single
''' <summary>
''' Polygon corners for PaintExe, which reads slots 1 to ncount, so a polygon has at most eight
''' corners.
''' </summary>
Public Xdraw(8) As Single, Ydraw(8) As Single                            '描画点座標
'
Public KmousePoint, KE1, KE2, Kscreen, KsetDisp As Integer
''' <summary>
''' KEorder and KSorder give the element number and face number of each visible face. SurfSort
''' builds them in painting order (farthest first), and MousePointSearch walks them backward.
''' </summary>
Public KindComp As Integer, KEorder() As Integer, KSorder() As Integer
''' <summary>
''' InnerCheck2 sizes this to 12 × Nelem, and KSideLine supplies the index, so the edges of element
''' e occupy slots 12(e−1)+1 to 12e. A 1 marks an edge of a face shared by two elements.
''' </summary>
Public KinnerLine() As Integer    '線ごとのフラグ（0,1）
''' <summary>
''' Count of visible faces, which is the number of entries in KEorder and KSorder.
''' </summary>
Public NSdraw As Integer
''' <summary>
''' DirOpen is the folder for the .tmp settings files. Fm is the data file name shown in
''' DataStoreCheck's warning, and Fy is the result file name saved with it in FEM3Vib.tmp.
''' </summary>
Public DirOpen, Fm, CalcRes, FMid, Fy As String
Public KindOrder, KindEigen, KindCalc As Integer
Public KindBatch As Integer
Public InOut, Kmax As Integer
''' <summary>
''' Start time recorded by TimCal when it is called with ktim ≤ 0.
''' </summary>
Public Timst As Date
Public KindPost As Integer, KfileOK As Integer
Public KdataChange As Integer       '1:変更あり
Public KdataBackup As Integer    '1:都度バックアップ
''' <summary>
''' Only KindElem = 0, the 20-node hexahedron, is handled. The element loops set their node and face
''' counts inside If KindElem = 0 blocks, and Dfile2InputU rejects any other kind with a message.
''' </summary>
Public KindElem, KrearTreat, KMidFile, InitCond, KaddBalance As Integer
''' <summary>
''' PlaneCutElem reads KE3DCut(1) as the axis (1 = x, 2 = y, 3 = z) and uses the sign of KE3DCut(2)
''' to choose which side is hidden. VE3DCut(1) is the cut position, and VE3DCut(2) is an offset that
''' is subtracted from or added to it.
''' </summary>
Public KE3DCut(2) As Integer            '（1)=座標方向　（2)=切断する側
Public VE3DCut(2) As Single             '断面座標
Public Kfinish As Integer
''' <summary>
''' Material number of each element, taken from field 1 of its record in the structure file.
''' </summary>
Public NumMat() As Integer
''' <summary>
''' KindDamp 0 means damping proportional to mass and stiffness, using CoeffM and CoeffK; 1 means a
''' C matrix stored in Cmatrix. Either applies only when KindVEqua = 1.
''' </summary>
Public KindDamp, KindBalance As Integer
''' <summary>
''' 0 selects the MK equation and 1 the MCK equation, as the label written by DfileOutU states.
''' Damping data are read and written only for 1.
''' </summary>
Public KindVEqua As Integer
Public KindAuto As Integer    '1:自動計算
''' <summary>
''' RouMat holds one density per material from the vibration file. DataMat(material, property) holds
''' Mprop values per material from the structure file.
''' </summary>
Public RouMat() As Single, DataMat(,) As Single
Public Kindex As Integer, KdispMat As Integer
''' <summary>
''' For each matrix variable 1 to Norder, the node number and the displacement direction it belongs
''' to.
''' </summary>
Public NodeMatR() As Integer, KdispMatR() As Integer
''' <summary>
''' One value per matrix row, as the vibration data file stores them. Cmatrix is sized and filled
''' only when KindDamp = 1.
''' </summary>
Public RMmatrix() As Single, Cmatrix() As Single
''' <summary>
''' For each damper, KPdamp holds the two node numbers (BandWidth2 skips a second node ≤ 0).
''' DataDamp holds four values, which the file header lists as an outer point X, Y, Z and a damping
''' coefficient.
''' </summary>
Public KPdamp(,) As Integer, DataDamp(,) As Single
Public KnewUFileA, KnewUFileB As Integer
''' <summary>
''' Recent-file lists. Slot 0 takes the newly opened name before UFileAddA or UFileAddB shifts it
''' in. Slots 1 to 6 hold the list saved to FEM3VUFileA.tmp and FEM3VUFileB.tmp.
''' </summary>
Public UFileA(6) As String, UFileB(6) As String
'
'   ばね・境界条件
'
Public Cspring(,) As Single, Fspring(,) As Single
Public Tdisp(,) As Single
''' <summary>
''' Kcomp maps an original node number to its new number from PnumImproveNew, and KRcomp maps back.
''' Neither is sized here, so both need Npoint + 1 slots before PnumImproveNew runs.
''' </summary>
Public Kcomp() As Integer, KRcomp() As Integer
''' <summary>
''' For each spring, the two node numbers from the structure file; BandWidth2 skips a second node ≤
''' 0.
''' </summary>
Public KPspring(,) As Integer
Public Tf() As Single
Public NPrefer() As Integer
''' <summary>
''' For each boundary point, the node number and, for each direction up to Ndim, a condition code
''' (JdirectP) and a value (VdirectP), read as pairs from the file.
''' </summary>
Public NrestP() As Integer, JdirectP(,) As Integer, VdirectP(,) As Single
''' <summary>
''' KBsurf(j,1) is the element and KBsurf(j,2) the face set number of boundary surface j. The
''' per-direction code and value pairs work as they do for boundary points.
''' </summary>
Public KBsurf(,) As Integer, JdirectS(,) As Integer, VdirectS(,) As Single
''' <summary>
''' One entry per element and face (1 to 6). 0 means the face may be visible, 1 means InnerCheck2
''' found it shared with another element, and −1 means EyeCheck found it facing away from the eye.
''' OuterReset clears only the −1 marks.
''' </summary>
Public KSelem(,) As Integer

''' <summary>
''' The eight nodes of one face as SurfaceSet fills them: corners in slots 1, 3, 5, 7 and midside
''' nodes in slots 2, 4, 6, 8, in order around the face. Several routines overwrite it, so it holds
''' only the face set most recently.
''' </summary>
Public KsurfPoint(8) As Integer
''' <summary>
''' NNelem(element, k) is the node number of local node k (1 to 20), in the order ShapeFunc uses.
''' Nodes 1 to 8 lie on the u = +1 side, 9 to 12 on u = 0 and 13 to 20 on u = −1, with corners at
''' the odd positions of the two end sides.
''' </summary>
Public NNelem(,) As Integer
''' <summary>
''' A value above 0 means the element is drawn and is included by the bounding-box, projection and
''' face routines. ElemSearch and PlaneCutElem set entries to 0. Elem3DPrep, AxisValueTreat and
''' PnumImproveNew set all entries to 1.
''' </summary>
Public KdrawElem() As Integer
''' <summary>
''' View coordinates from CoordiChange: x unchanged, y taken from model z (vertical), and z from
''' model y plus an offset (depth).
''' </summary>
Public Xview() As Single, Yview() As Single, Zview() As Single
''' <summary>
''' Model coordinates that DistComp and EyeCheck use for distances and directions to the eye, and
''' that CoordiChange turns into view coordinates.
''' </summary>
Public Xmodel() As Single, Ymodel() As Single, Zmodel() As Single
''' <summary>
''' Deformed node coordinates written by AxisSet.
''' </summary>
Public Xnew() As Single, Ynew() As Single, Znew() As Single       '変形図用
''' <summary>
''' Projected screen coordinates of each node from PerspecCalc; DistComp uses them for its
''' edge-crossing tests.
''' </summary>
Public Xscreen() As Single, Yscreen() As Single
''' <summary>
''' Bounding box indexed 1 = x, 2 = y, 3 = z. Each AxisCheck call that is passed these arrays
''' overwrites them.
''' </summary>
Public AxisMax(3) As Single, AxisMin(3) As Single
''' <summary>
''' 4 × 4 homogeneous transform used from index 1. Rows and columns 1 to 3 rotate and column 4
''' translates, so ModelTrans computes p′ = R·p + t.
''' </summary>
Public TransMat(4, 4) As Single   '（モデル→回転変換マトリックス)
Public CenterPos(3) As Single
''' <summary>
''' Two mouse points: the drag start in slot 1 and the end in slot 2. MouseCalc converts them from
''' pixels to model coordinates in place, so calling it twice on the same points converts them
''' twice.
''' </summary>
Public Xmouse(2), Ymouse(2) As Single
    '
'=========================================================================

Public Sub AdjustRatio(ByRef ratio As Single)
    ' Replaces ratio, the ratio of maximum displacement to model size from DispRateSet, with the
    ' magnification factor 0.05 / ratio truncated (not rounded) to two significant digits. Each
    ' branch scales cx into about [1, 10), keeps Int of ten times that value, and scales back.
    Dim bx As Single, cx As Single, mx As Integer
    ' A ratio of 0 or one that is not finite (no displacement, or no extent) has no digits to
    ' adjust, and the loops below would not end; the factor is then 1.
    If Not (ratio > 0 And ratio < Single.MaxValue) Then ratio = 1 : Exit Sub
    '   桁数、１.０－１０調整
    cx = (0.05 / ratio)
    ' For cx = 0.0234, bx becomes 2.34 after two steps (mx = 2), and Int(23.4) / 10^3 gives 0.023.
    If cx < 1 Then
        bx = cx
        mx = 0
        Do
            bx = bx * 10
            mx = mx + 1
        Loop Until bx > 1
        bx = VB.Int(bx * 10) / (10 ^ (mx + 1))
        ratio = bx
    ElseIf cx < 10 Then
        ' Here cx is already between 1 and 10, so one digit after the point survives: cx = 3.47
        ' gives Int(34.7) / 10 = 3.4.
        bx = 10 * cx
        ratio = VB.Int(bx) / 10
    Else
        ' For cx ≥ 10 the loop divides cx down into [1, 10). For example, cx = 347 gives bx = 3.47
        ' with mx = 2, Int(34.7) = 34, and 34 × 10^1 = 340. With mx = 1 (cx = 47), Int(47) is
        ' already the answer.
        bx = cx
        mx = 0
        Do
            bx = bx / 10
            mx = mx + 1
        Loop Until bx < 10
        bx = VB.Int(bx * 10)
        If mx < 2 Then
            ratio = bx
        Else
            ratio = bx * 10 ^ (mx - 1)
        End If
    End If
End Sub

''' <summary>
''' Finds the bounding box of all nodes of the drawn elements (KdrawElem &gt; 0) in k1..k2 from the
''' given coordinate arrays, writes it to axmax and axmin (index 1 to 3), and returns the largest of
''' the three extents in rlenmax. If no element in the range is drawn, axmax and axmin keep their
''' previous contents and rlenmax is computed from them.
''' </summary>
Public Sub AxisCheck(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmax As Single, _
                     ByRef axmax() As Single, ByRef axmin() As Single, ByRef xdb() As Single, _
                     ByRef ydb() As Single, ByRef zdb() As Single)
    Dim i, j, ic, iens, ka, kb As Integer, a As Single
    '
    '   最大最小
    '
    If KindElem = 0 Then iens = 20
    ' The first node met seeds both min and max. After that a value can push only one side, hence
    ' the ElseIf.
    kb = 0                              '   0:1 min max set
    For i = k1 To k2
        If KdrawElem(i) <= 0 Then GoTo Cont200
        '
        '   要素内
        '
        For ic = 1 To iens
            ka = NNelem(i, ic)
            If kb = 0 Then
                kb = 1
                axmin(1) = xdb(ka)
                axmin(2) = ydb(ka)
                axmin(3) = zdb(ka)
                For j = 1 To 3
                    axmax(j) = axmin(j)
                Next j
            Else
                For j = 1 To 3
                    Select Case j
                        Case 1 : a = xdb(ka)
                        Case 2 : a = ydb(ka)
                        Case 3 : a = zdb(ka)
                    End Select
                    If a < axmin(j) Then
                        axmin(j) = a
                    ElseIf a > axmax(j) Then
                        axmax(j) = a
                    End If
                Next j
            End If
        Next ic
cont200:
Next i
    ' Example: extents of 10 in x, 4 in y and 25 in z give rlenmax = 25.
    rlenmax = axmax(1) - axmin(1)               '   x方向
    For j = 2 To 3
        a = (axmax(j) - axmin(j))
        If a > rlenmax Then rlenmax = a
    Next j
End Sub

''' <summary>
''' Screen-plane form of AxisCheck. The x and y bounds of the drawn elements' nodes in k1..k2 go
''' straight into xmin, xmax, ymin and ymax, which stay unchanged when nothing in the range is
''' drawn.
''' </summary>
Public Sub AxisCheckS(ByVal k1 As Integer, ByRef k2 As Integer, ByRef xmin As Single, _
                     ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single, _
                     ByRef xdb() As Single, ByRef ydb() As Single)
    Dim i, ic, iens, ka, kb As Integer
    '
    '   最大最小
    '
    If KindElem = 0 Then iens = 20
    kb = 0                              '   0:1 min max set
    For i = k1 To k2
        If KdrawElem(i) <= 0 Then GoTo Cont200
        '
        '   要素内
        '
        For ic = 1 To iens
            ka = NNelem(i, ic)
            If kb = 0 Then
                kb = 1
                xmin = xdb(ka)
                xmax = xmin
                ymin = ydb(ka)
                ymax = ymin
            Else
                If xdb(ka) < xmin Then
                    xmin = xdb(ka)
                ElseIf xdb(ka) > xmax Then
                    xmax = xdb(ka)
                End If
                If ydb(ka) < ymin Then
                    ymin = ydb(ka)
                ElseIf ydb(ka) > ymax Then
                    ymax = ydb(ka)
                End If
            End If
        Next ic
cont200:
Next i
End Sub

''' <summary>
''' Each node's displayed position is its undeformed coordinate plus dispc times its displacement
''' row in tdb (columns 1 to 3 for x, y, z), so dispc = 0 reproduces the undeformed shape. Xnew,
''' Ynew and Znew must already hold Npoint + 1 slots.
''' </summary>
Public Sub AxisSet(ByVal dispc As Single, ByRef tdb(,) As Single)
    Dim i As Integer
    '
    '   Deformation
    '
    For I = 1 To Npoint
        Xnew(I) = Xdata(I) + dispc * tdb(I, 1)        'Ｘ軸
        Ynew(I) = Ydata(I) + dispc * tdb(I, 2)        'Ｙ軸
        Znew(I) = Zdata(I) + dispc * tdb(I, 3)        'Ｚ軸
    Next I
End Sub

''' <summary>
''' Copies the node coordinates into xbuf, ybuf and zbuf, rounded to a step of about 0.00002 times
''' the model's largest extent. It first marks every element drawn so that AxisCheck spans the whole
''' mesh; that call also overwrites AxisMax and AxisMin.
''' </summary>
Public Sub AxisValueTreat(ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)
    '
    '   丸め
    '
    Dim B1 As Single, len As Single, I As Integer, c2, ka, ja, ula As Integer
    '
    ReDim KdrawElem(Nelem)
    For ja = 1 To Nelem
        KdrawElem(ja) = 1
    Next ja
    Call AxisCheck(1, Nelem, len, AxisMax, AxisMin, Xdata, Ydata, Zdata)
    '
    '   丸め桁数（最大長さの0.00002倍）
    '
    B1 = len * 0.00002 : c2 = 0
    ' c2 counts powers of ten and ula picks the direction. If B1 ≥ 1 it is divided by 10 until
    ' CInt(B1) < 10, and values round to 10^c2. Otherwise it is multiplied by 10 until CInt(B1) >
    ' 0, and values round to 10^−c2. Example: an extent of 1000 gives B1 = 0.02; two
    ' multiplications reach 2, so values round to 0.01. An extent of 1 000 000 gives B1 = 20; one
    ' division reaches 2, so values round to 10.
    ka = VB.Int(B1)
    If ka > 0 Then
        ula = 0
        Do
            I = CInt(B1)
            If I < 10 Then GoTo cont210
            c2 = c2 + 1 : B1 = B1 * 0.1
        Loop
    Else
        ula = 1
        Do
            I = CInt(B1)
            If I > 0 Then GoTo cont210
            c2 = c2 + 1 : B1 = B1 * 10
        Loop
    End If
cont210:
    For ja = 1 To Npoint
        xbuf(ja) = Xdata(ja) : ybuf(ja) = Ydata(ja) : zbuf(ja) = Zdata(ja)
    Next
    '
    '   節点座標
    '
    For ja = 1 To Npoint
        ' Exact zeros stay as copied; nonzero values go through RoundTreat with the chosen
        ' direction and digit count.
        If Xdata(ja) <> 0 Then Call RoundTreat(ula, c2, xbuf(ja))
        If Ydata(ja) <> 0 Then Call RoundTreat(ula, c2, ybuf(ja))
        If Zdata(ja) <> 0 Then Call RoundTreat(ula, c2, zbuf(ja))
    Next ja
End Sub

''' <summary>
''' Estimates the matrix bandwidth for a candidate numbering kcbuf (the new number of each node). It
''' takes the largest difference of new numbers between any two nodes of one element, the two nodes
''' of a spring, or the two nodes of a damper, adds one, and multiplies by Ndim degrees of freedom
''' per node. Example: a largest difference of 5 with Ndim = 3 gives mb = 18.
''' </summary>
Public Sub BandWidth2(ByRef mb As Integer, kcbuf() As Integer)
    Dim ID, IE, JE, KDIF, MBB1, kp, jx, jy, iens As Integer
    '
    If KindElem = 0 Then iens = 20
    KDIF = 0
    '
    '   要素内
    '
    For IE = 1 To Nelem
        ' Every pair within an element is compared, which is 190 pairs for 20 nodes.
        For ID = 1 To iens - 1
            JX = NNelem(IE, ID)
            For JE = ID + 1 To iens
                JY = NNelem(IE, JE)
                MBB1 = Math.Abs(kcbuf(JX) - kcbuf(JY))
                If MBB1 > KDIF Then KDIF = MBB1
            Next JE
        Next ID
    Next IE
    '
    '   バネデータ
    '
    If Nspring > 0 Then
        For ID = 1 To Nspring
            kp = KPspring(ID, 1)
            jx = KPspring(ID, 2)
            ' A spring whose second node is 0 or less adds nothing to the bandwidth.
            If jx <= 0 Then GoTo cont210
            jy = kcbuf(jx)
            jx = kcbuf(kp)
            MBB1 = Math.Abs(jx - jy)
            If MBB1 > KDIF Then KDIF = MBB1
cont210:
        Next ID
    End If
    '
    '   ダンパーデータ
    '
    If Ndamp > 0 Then
        For ID = 1 To Ndamp
            jy = KPdamp(ID, 2)
            ' Dampers follow the same rule: a second node of 0 or less is skipped.
            If jy <= 0 Then GoTo cont220
            jy = kcbuf(jy)
            jx = kcbuf(KPdamp(ID, 1))
            MBB1 = Math.Abs(jx - jy)
            If MBB1 > KDIF Then KDIF = MBB1
cont220:
        Next ID
    End If
    mb = (KDIF + 1) * Ndim
End Sub

''' <summary>
''' Turns model coordinates into view coordinates. Model z becomes the vertical axis, and model y
''' plus rlenb becomes depth, so rlenb moves the whole model along the depth axis.
''' </summary>
Public Sub CoordiChange(ByVal rlenb As Single)
    Dim i As Integer
    '
    '   Change global axis for screen axis
    '
    For i = 1 To Npoint
        Xview(i) = Xmodel(i)                      'x’=x
        Yview(i) = Zmodel(i)                      'y’=z
        Zview(i) = Ymodel(i) + rlenb            'z’=y+
    Next i
End Sub

''' <summary>
''' Tests whether segment 1 (xbuf, ybuf) and segment 2 (xbufc, ybufc) cross, each given by two
''' points in index 1 and 2. On a crossing, alphab and beta are the distances from each segment's
''' first point to the crossing as a fraction of that segment's length (0 to 1). Otherwise alphab is
''' −1 and beta keeps its old value. eps is a length tolerance and eps2 is its square.
''' </summary>
Private Sub CrosPoint(ByRef alphab As Single, ByRef beta As Single, _
        eps As Single, xbuf() As Single, ybuf() As Single, _
        xbufc() As Single, ybufc() As Single)
    Dim eps2, a1dif, a2dif As Single
    Dim b1dif As Single, b2dif As Single
    Dim a1, a2, a3 As Single, b1, b2 As Single, delt As Single, ix, xc, yc As Single
    Dim rlinel, rlinec As Single
    '
    alphab = -1.0# : eps2 = eps * eps
    '
    a1dif = ybuf(2) - ybuf(1)
    a2dif = -(xbuf(2) - xbuf(1))
    rlinel = Math.Sqrt(a1dif * a1dif + a2dif * a2dif)
    '
    b1dif = ybufc(2) - ybufc(1) : b2dif = -(xbufc(2) - xbufc(1))
    rlinec = Math.Sqrt(b1dif * b1dif + b2dif * b2dif)
    '
    '   零長さ判定
    '
    If rlinel < eps Or rlinec < eps Then Exit Sub
    '
    If Math.Abs(a1dif) < eps And Math.Abs(b2dif) < eps Then        '    線1が水平で線2が垂直
        ' A horizontal segment 1 meets a vertical segment 2 at (xbufc(1), ybuf(1)) without solving
        ' the system. Example: (0,0)–(2,0) against (1,−1)–(1,1) gives the point (1,0) with a2 = 1
        ' and b2 = 1. Both products are −1, so alphab = 1/2 and beta = 1/2.
        xc = xbufc(1)
        yc = ybuf(1)                                        '交点(xbufc(1), ybuf(1))
        a2 = xc - xbuf(1)
        b2 = yc - ybufc(1)
        ' A product (c − p1)(c − p2) below eps2 means c lies between the two endpoint values,
        ' since the factors then have opposite signs or one is zero, with a small allowance.
        ix = a2 * (xc - xbuf(2))
        a1 = b2 * (yc - ybufc(2))
        If ix < eps2 And a1 < eps2 Then    '　線はそれぞれ内転している
            alphab = Math.Abs(a2) / rlinel
            beta = Math.Abs(b2) / rlinec
            Exit Sub
        End If
    ElseIf Math.Abs(a2dif) < eps And Math.Abs(b1dif) < eps Then    '    線1が垂直で線2が水平
        ' Mirror case: a vertical segment 1 and a horizontal segment 2 meet at (xbuf(1),
        ' ybufc(1)).
        xc = xbuf(1)
        yc = ybufc(1)                                        '交点(xbuf(1), ybufc(1))
        a2 = yc - ybuf(1)
        b2 = xc - xbufc(1)
        ix = a2 * (yc - ybuf(2))
        a1 = b2 * (xc - xbufc(2))
        If ix < eps2 And a1 < eps2 Then    '　線はそれぞれ内転している
            alphab = Math.Abs(a2) / rlinel
            beta = Math.Abs(b2) / rlinec
            Exit Sub
        End If
    Else
        ' General case: Cramer's rule on the two line equations. delt is the determinant, and a
        ' value within eps2 of zero means the lines are parallel, so no crossing is reported.
        a1 = a1dif : a2 = a2dif
        b1 = a1 * xbuf(1) + a2 * ybuf(1) : b2 = b1dif * xbufc(1) + b2dif * ybufc(1)
        delt = a1 * b2dif - a2 * b1dif
        If Math.Abs(delt) <= eps2 Then Exit Sub
        xc = (b1 * b2dif - b2 * a2) / delt                              '交点
        yc = (b2 * a1 - b1 * b1dif) / delt
        ' The crossing must lie within segment 1's x and y spans, and then within segment 2's.
        ' Only then are the distances to it divided by the segment lengths.
        a2 = xc - xbuf(1)
        b2 = yc - ybuf(1)
        ix = a2 * (xc - xbuf(2))
        a1 = b2 * (yc - ybuf(2))
        If ix < eps2 And a1 < eps2 Then    '　線はそれぞれ内転している
            b1 = xc - xbufc(1)
            a3 = yc - ybufc(1)
            ix = b1 * (xc - xbufc(2))
            a1 = a3 * (yc - ybufc(2))
            If ix < eps2 And a1 < eps2 Then    '　線はそれぞれ内転している
                alphab = Math.Sqrt(a2 * a2 + b2 * b2) / rlinel
                beta = Math.Sqrt(b1 * b1 + a3 * a3) / rlinec
            End If
        End If
    End If
End Sub

''' <summary>
''' ix returns 0 when nothing changed, otherwise the MsgBox result (vbYes or vbNo). Yes clears
''' KdataChange.
''' </summary>
Public Sub DataStoreCheck(ByRef ix As Integer)
    Dim aa As String, bb As String
    '
    ix = 0
    If KdataChange <= 0 Then Exit Sub
    aa = Fm + "ファイルが変更されていますが、保存なしでよいですか？"
    bb = "データ変更の警告"
    ix = MsgBox(aa, vbYesNo, bb)
    If ix = vbYes Then KdataChange = 0
End Sub

''' <summary>
''' Reads a FEM3D structure data file (comma-separated, read as UTF-8, the StreamReader default)
''' into the model globals. Each header item is a "label,value" line with the value in field 1, and
''' data blocks begin with header lines that are read past. Option Strict Off converts the string
''' fields to numbers implicitly, so a non-numeric field raises a conversion exception.
''' </summary>
Public Sub Dfile2InputU(ByVal fxx As String)
    Dim i, j, j1, j2 As Integer, StFile As String
    '
    StFile = fxx
    Dim reader As StreamReader = New StreamReader(StFile)
    '
    '（プログラム名)
    '
    Dim astr() = reader.ReadLine().Split(",")
    ' If the first line lacks the program-name label in field 0 or "FEM3D" in field 1, a message
    ' is shown and nothing more is read.
    If astr(0) <> "プログラム名" Then
        MsgBox("本ソフトのUTF-8データファイルとは違います！", , "データエラー")
        reader.Close()
        Exit Sub
    End If
    If astr(1) <> "FEM3D" Then
        MsgBox("データファイルが違います！", , "データエラー")
        reader.Close()
        Exit Sub
    End If
    '
    '   要素タイプ
    '
    astr = reader.ReadLine.Split(",")
    ' KindElem is stored before it is checked, so a rejected file still leaves its element kind in
    ' KindElem.
    KindElem = astr(1)
    '
    '（タイトル)
    '
    Title = reader.ReadLine()
    Dim iens As Integer
    '
    '   正六面体要素
    '
    If KindElem = 0 Then
        iens = 20
    Else
        MsgBox("六面体要素以外は使用できません！", , "データエラー")
        reader.Close()
        Exit Sub
    End If
    '
    '   節点数
    '
    astr = reader.ReadLine.Split(",")
    Npoint = astr(1)
    '
    '   要素数
    '
    astr = reader.ReadLine.Split(",")
    Nelem = astr(1)
    '
    '   材料数
    '
    astr = reader.ReadLine.Split(",")
    Nmat = astr(1)
    '
    '   境界点数
    '
    astr = reader.ReadLine.Split(",")
    NboundP = astr(1)
    '
    '　境界面数
    '
    astr = reader.ReadLine.Split(",")
    NboundS = astr(1)
    '
    '   集中荷重数
    '
    astr = reader.ReadLine.Split(",")
    Nforce = astr(1)
    '
    '   自重荷重数
    '
    astr = reader.ReadLine.Split(",")
    NforceA = astr(1)
    '
    '　表面荷重面数
    '
    astr = reader.ReadLine.Split(",")
    Nsurf = astr(1)
    '
    '   ばね数
    '
    astr = reader.ReadLine.Split(",")
    Nspring = astr(1)
    '
    '   梁部材数
    '
    reader.ReadLine()
    ' The beam count is on the second line of this block. A positive count is followed by two more
    ' lines, which are read past.
    astr = reader.ReadLine.Split(",")
    If CInt(astr(1)) > 0 Then
        reader.ReadLine()
        reader.ReadLine()
    End If
    '
    '   積分点数
    '
    astr = reader.ReadLine.Split(",")
    Ngaus = astr(1)
    '
    '   次元数
    '
    astr = reader.ReadLine.Split(",")
    Ndim = astr(1)
    '
    '   等価物性値数
    '
    astr = reader.ReadLine.Split(",")
    Mprop = astr(1)
    '
    '   配列の確保
    '
    ReDim NNelem(Nelem, iens), NumMat(Nelem)
    ' The arrays are sized from the counts just read. Each ReDim discards earlier contents, and
    ' index 0 stays unused because the loops start at 1.
    ReDim Xdata(Npoint), Ydata(Npoint), Zdata(Npoint)
    ReDim DataMat(Nmat, Mprop)
    ReDim NrestP(NboundP), JdirectP(NboundP, Ndim), VdirectP(NboundP, Ndim)
    ReDim KBsurf(NboundS, 2), JdirectS(NboundS, Ndim), VdirectS(NboundS, Ndim)
    ReDim KPspring(Nspring, 2), Cspring(Nspring, 3), Fspring(Nspring, 3)
    '
    '   要素概要
    '
    reader.ReadLine()
    reader.ReadLine()
    ' Each element takes two lines. On the first, field 1 is the material and fields 2 to 11 are
    ' nodes 1 to 10; the second holds nodes 11 to 20 in fields 0 to 9.
    For I = 1 To Nelem
        astr = reader.ReadLine.Split(",")
        NumMat(I) = astr(1)
        For j = 1 To 10
            NNelem(I, j) = astr(j + 1)
        Next j
        If iens > 10 Then
            astr = reader.ReadLine.Split(",")
            For j = 11 To iens
                NNelem(I, j) = astr(j - 11)
            Next j
        End If
    Next I
    '
    '   座標データ
    '
    reader.ReadLine()
    reader.ReadLine()
    For I = 1 To Npoint
        astr = reader.ReadLine.Split(",")
        Xdata(I) = astr(1)
        Ydata(I) = astr(2)
        Zdata(I) = astr(3)
    Next I
    '
    '   材料データ
    '
    reader.ReadLine()
    reader.ReadLine()
    ' Field 0 of each material line (the material number) is ignored; the properties are fields 1
    ' to Mprop.
    For j = 1 To Nmat
        astr = reader.ReadLine.Split(",")
        '  材料番号
        For j1 = 1 To Mprop
            DataMat(j, j1) = astr(j1)        '  等価物性値
        Next j1
    Next j
    '
    '  境界点データ
    '
    If NboundP > 0 Then
        reader.ReadLine()
        reader.ReadLine()
        ' For direction j2, the code and value are at fields 2·j2 and 2·j2 + 1: fields 2 and 3 for
        ' x, 4 and 5 for y, and 6 and 7 for z.
        For j = 1 To NboundP
            astr = reader.ReadLine.Split(",")
            NrestP(j) = astr(1)
            For j2 = 1 To Ndim
                j1 = 2 * j2
                JdirectP(j, j2) = astr(j1)
                VdirectP(j, j2) = astr(j1 + 1)
            Next j2
        Next j
    End If
    '
    '  境界面データ
    '
    If NboundS > 0 Then
        reader.ReadLine()
        reader.ReadLine()
        ' Boundary surfaces have one more leading field than points, so the pairs shift to fields
        ' 3 and 4, then 5 and 6, then 7 and 8.
        For j = 1 To NboundS
            astr = reader.ReadLine.Split(",")
            KBsurf(j, 1) = astr(1)        '要素番号
            KBsurf(j, 2) = astr(2)        '面の節点番号列の組番号
            For j2 = 1 To Ndim
                j1 = 2 * j2
                JdirectS(j, j2) = astr(j1 + 1)
                VdirectS(j, j2) = astr(j1 + 2)
            Next j2
        Next j
    End If
    '
    '   集中荷重データ
    '
    If Nforce > 0 Then
        ' Concentrated, self-weight and surface load records are only counted past. Each block has
        ' two header lines plus one line per record, except the self-weight block, which has a
        ' single header line.
        reader.ReadLine()
        reader.ReadLine()
        For j = 1 To Nforce
            reader.ReadLine()
        Next
    End If
    If NforceA > 0 Then
        reader.ReadLine()
        For j = 1 To NforceA
            reader.ReadLine()
        Next
    End If
    '
    '   表面荷重データ
    '
    If Nsurf > 0 Then
        reader.ReadLine()
        reader.ReadLine()
        For j = 1 To Nsurf
            reader.ReadLine()
        Next
    End If
    '
    '   バネデータ
    '
    If Nspring > 0 Then
        reader.ReadLine()
        reader.ReadLine()
        ' Spring records have the nodes in fields 1 and 2. Then, for each direction, Cspring is at
        ' field 2·j2 + 1 and Fspring at 2·j2 + 2.
        For j = 1 To Nspring
            astr = reader.ReadLine.Split(",")
            '
            '   バネの節点番号
            '
            KPspring(j, 1) = astr(1)         '節点番号1
            KPspring(j, 2) = astr(2)         '節点番号2
            '
            For j2 = 1 To Ndim
                j1 = 2 * j2
                Cspring(j, j2) = astr(j1 + 1)
                Fspring(j, j2) = astr(j1 + 2)
            Next j2
        Next j
    End If
    reader.Close()
End Sub

''' <summary>
''' Reads a vibration data file in the layout DfileOutU writes. After the "FEM3Vib" header check
''' come the structure file name and title, then the node count, equation kind, optional damping
''' kind and damper count, matrix order and material count. The dampers, densities, variable map,
''' mass values and optional damping data follow. With kind ≤ 0 only the structure file name and
''' title are read.
''' </summary>
Public Sub DfileInputU(ByVal fxx As String, ByVal kind As Integer)
    Dim i, j As Integer, StFile As String
    '
    StFile = fxx
    Dim reader As StreamReader = New StreamReader(StFile)
    '
    '（プログラム名)
    '
    Dim astr() = reader.ReadLine().Split(",")
    If astr(0) <> "プログラム名" Then
        MsgBox("本ソフトのUTF-8データファイルとは違います！", , "データエラー")
        reader.Close()
        Exit Sub
    End If
    If astr(1) <> "FEM3Vib" Then
        MsgBox("データファイルが違います！", , "データエラー")
        reader.Close()
        Exit Sub
    End If
    '
    '   構造ファイル名
    '
    astr = reader.ReadLine.Split(",")
    Fstruct = astr(1)
    '
    '（タイトル)
    '
    Title = reader.ReadLine()
    If kind <= 0 Then
        reader.Close()
        Exit Sub
    End If
    '
    '   節点数
    '
    astr = reader.ReadLine.Split(",")
    Npoint = astr(1)
    '
    '   方程式種類
    '
    astr = reader.ReadLine.Split(",")
    KindVEqua = astr(1)
    ' The damping kind and damper count lines exist only when KindVEqua = 1; otherwise both are 0,
    ' as DfileOutU sets them.
    If KindVEqua = 1 Then
        '
        '   減衰設定区分
        '
        astr = reader.ReadLine.Split(",")
        KindDamp = astr(1)
        '
        '   ダンパー数
        '
        astr = reader.ReadLine.Split(",")
        Ndamp = astr(1)
    Else
        KindDamp = 0 : Ndamp = 0
    End If
    '
    '   行列の次数
    '
    astr = reader.ReadLine.Split(",")
    Norder = astr(1)
    '
    '   材料データ数
    '
    astr = reader.ReadLine.Split(",")
    Nmat = astr(1)
    '
    '   データダンパー
    '
    ReDim RouMat(Nmat)
    ' RouMat, NodeMatR and KdispMatR are always resized here. The damper arrays are resized only
    ' when Ndamp > 0, so with no dampers KPdamp and DataDamp keep what they held.
    ReDim NodeMatR(Norder), KdispMatR(Norder)
    If Ndamp > 0 Then
        ReDim KPdamp(Ndamp, 2), DataDamp(Ndamp, 4)
        reader.ReadLine()
        ' Each damper line has the two nodes in fields 1 and 2 and the four values in fields 3 to
        ' 6.
        For j = 1 To Ndamp
            astr = reader.ReadLine.Split(",")
            KPdamp(j, 1) = astr(1)      '節点番号1
            KPdamp(j, 2) = astr(2)      '節点番号2
            For i = 1 To 4
                DataDamp(j, i) = astr(i + 2)     '値
            Next i
        Next j
    End If
    '
    '   密度
    '
    reader.ReadLine()
    ' The density, variable-map and mass blocks each start with one header line, followed by one
    ' row per item with the value in field 1; map rows also carry the direction in field 2.
    For i = 1 To Nmat
        astr = reader.ReadLine.Split(",")
        RouMat(i) = astr(1)
    Next i
    '
    '   行列の並び順
    '
    reader.ReadLine()
    For i = 1 To Norder
        astr = reader.ReadLine.Split(",")
        NodeMatR(i) = astr(1)          '節点番号
        KdispMatR(i) = astr(2)         '変位方向
    Next i
    '
    '   質量行列
    '
    ReDim RMmatrix(Norder)
    reader.ReadLine()
    For i = 1 To Norder
        astr = reader.ReadLine.Split(",")
        RMmatrix(i) = astr(1)         '値
    Next i
    '
    '   減衰マトリックス
    '
    If KindVEqua <> 1 Then GoTo Reading210
    ' Damping data follow only for the MCK equation. For proportional damping there are two
    ' single-value lines (CoeffM, then CoeffK). For KindDamp = 1 there is a header line and Norder
    ' C-matrix rows.
    Select Case KindDamp
        Case 0
            '
            '   質量比例の減衰係数
            '
            astr = reader.ReadLine.Split(",")
            CoeffM = astr(1)
            '
            '   剛性比例の減衰係数
            '
            astr = reader.ReadLine.Split(",")
            CoeffK = astr(1)
        Case 1
            ReDim Cmatrix(Norder)
            reader.ReadLine()
            For i = 1 To Norder
                astr = reader.ReadLine.Split(",")
                Cmatrix(i) = astr(1)            '値
            Next i
    End Select
    '
Reading210:
    reader.Close()
    '
End Sub

''' <summary>
''' Writes the vibration data in the layout DfileInputU reads back, then shows a completion message.
''' Numbers go through Str, which puts a leading space before non-negative values, and fields are
''' separated by a comma and two spaces.
''' </summary>
Public Sub DfileOutU(ByVal fxx As String)
    Dim StFile As String, A1 As String
    Dim i, j As Integer
    '
    StFile = fxx
    Dim writer As New StreamWriter(StFile)
    '
    '（プログラム名)
    '
    A1 = "プログラム名,FEM3Vib"
    writer.WriteLine(A1)
    '
    '   構造ファイル
    '
    A1 = "［FEM3D構造ﾌｧｲﾙ］," + Fstruct
    writer.WriteLine(A1)
    '
    '（タイトル)
    '
    writer.WriteLine(Title)
    '
    '   節点数
    '
    A1 = "節点数," + Str(Npoint)
    writer.WriteLine(A1)
    '
    '   方程式種類
    '
    A1 = "方程式種類(0:MK型、1:MCK型)," + Str(KindVEqua)
    writer.WriteLine(A1)
    ' For the MK equation, the damping kind and damper count are forced to 0 in the globals and
    ' not written, so neither a damper block nor damping data follow. DfileInputU sets the same
    ' zeros when it reads such a file.
    If KindVEqua = 0 Then
        KindDamp = 0
        Ndamp = 0
    Else
        '
        '   減衰設定区分
        '
        A1 = "減衰設定区分(0:比例減衰、1:個別設定)," + Str(KindDamp)
        writer.WriteLine(A1)
        '
        '   ダンパー数
        '
        A1 = "ダンパー数," + Str(Ndamp)
        writer.WriteLine(A1)
    End If
    '
    '   行列の次数
    '
    A1 = "行列の次数," + Str(Norder)
    writer.WriteLine(A1)
    '
    '   材料データ数
    '
    A1 = "材料データ数," + Str(Nmat)
    writer.WriteLine(A1)
    '
    'データダンパー
    '
    If Ndamp > 0 Then
        A1 = "＜ダンパーデータ＞No.、節点番号1、節点番号2、外部点X、Y、Z、減衰係数"
        writer.WriteLine(A1)
        For i = 1 To Ndamp
            ' Each damper line holds the index, the two nodes, and the four DataDamp values,
            ' matching the fields DfileInputU reads.
            A1 = Str(i) + ",  " + Str(KPdamp(i, 1)) + ",  " + Str(KPdamp(i, 2))  '節点番号
            For j = 1 To 4
                A1 = A1 + ",  " + Str(DataDamp(i, j))
            Next j
            writer.WriteLine(A1)
        Next i
    End If
    '
    '   密度
    '
    writer.WriteLine("＜材料の密度＞材料番号、密度")
    For i = 1 To Nmat
        A1 = Str(i) + ",  " + Str(RouMat(i))
        writer.WriteLine(A1)
    Next i
    '
    '   行列の並び順
    '
    A1 = "＜行列の変数番号対応＞変数番号、節点番号、変位方向"
    writer.WriteLine(A1)
    For i = 1 To Norder
        A1 = Str(i) + ",  " + Str(NodeMatR(i))                  '節点番号
        A1 = A1 + ",  " + Str(KdispMatR(i))                     '変位方向
        writer.WriteLine(A1)
    Next i
    '
    '   質量行列
    '
    writer.WriteLine("＜Ｍ行列（質量マトリックス）＞行番号、各要素")
    For i = 1 To Norder
        A1 = Str(i) + ",  "
        A1 = A1 + Str(RMmatrix(i))                         '値
        writer.WriteLine(A1)
    Next i
    ' Damping data are written only for KindVEqua = 1, which is the case DfileInputU reads them
    ' for.
    If KindVEqua <> 1 Then GoTo Writing210
    Select Case KindDamp
        Case 0
            '
            '   質量比例の減衰係数
            '
            A1 = "質量比例の減衰係数," + Str(CoeffM)
            writer.WriteLine(A1)
            '
            '   剛性比例の減衰係数
            '
            A1 = "剛性比例の減衰係数," + Str(CoeffK)
            writer.WriteLine(A1)
        Case 1
            '
            '   減衰マトリックス
            '
            writer.WriteLine("＜Ｃ行列（減衰マトリックス）＞行番号、各要素")
            For i = 1 To Norder
                A1 = Str(i) + ",  "
                A1 = A1 + Str(Cmatrix(i))                         '値
                writer.WriteLine(A1)
            Next i
    End Select
    '
Writing210:
    writer.Close()
    A1 = "データをファイルへ保存しました。"
    MsgBox(A1, , "ファイル保存完了")
End Sub

''' <summary>
''' Returns the largest absolute displacement component (the x, y or z column of tdb) over all nodes
''' of the drawn elements in k1..k2, or 0 when none is drawn. A node shared by several elements is
''' checked once per element.
''' </summary>
Public Function DispMax(ByVal k1 As Integer, ByRef k2 As Integer, ByRef tdb(,) As Single) As Single
    Dim i, j, ic, ja, iens As Integer, ab, dsmax As Single
    '
    '   変位の最大値
    '
    If KindElem = 0 Then iens = 20
    dsmax = 0
    For i = k1 To k2
        If KdrawElem(i) <= 0 Then GoTo cont200
        For ic = 1 To iens
            ja = NNelem(i, ic)
            For j = 1 To 3
                ab = Math.Abs(tdb(ja, j))
                If ab > dsmax Then dsmax = ab
            Next
        Next ic
cont200:
    Next i
    DispMax = dsmax
    '
End Function

''' <summary>
''' Sets ratio to the largest displacement of the displayed elements (KE1..KE2) divided by their
''' largest extent, then AdjustRatio turns it into a two-digit magnification. A zero extent gives a
''' non-finite ratio, which AdjustRatio replaces with 1. This AxisCheck call also overwrites AxisMax
''' and AxisMin.
''' </summary>
Public Sub DispRateSet(ByRef ratio As Single, ByVal tfdb(,) As Single)
    Dim lenmax, ddmax As Single
    '
    Call AxisCheck(KE1, KE2, lenmax, AxisMax, AxisMin, Xdata, Ydata, Zdata)
    ddmax = DispMax(KE1, KE2, tfdb)
    ratio = ddmax / lenmax
    '
    '   桁数、１.０－１０調整
    '
    Call AdjustRatio(ratio)
End Sub

''' <summary>
''' Decides which of two faces is nearer the eye: the base face in KsurfPoint or the face in kbuf.
''' ic is 0 when the KsurfPoint face is nearer and 1 otherwise, including ties. If an outline edge
''' of one face crosses an outline edge of the other on screen, the two crossing points are
''' compared; otherwise the face centres are.
''' </summary>
Private Sub DistComp(ByRef ic As Integer, kbuf() As Integer)
    Dim i, j, ia, ib, ja, jb, jxsurf As Integer, xd, yd, zd As Single
    Dim xs, ys, zs, cros, crosb, dub, px, d0, d As Single, krr As Integer
    Dim xg(2), yg(2), xb(2), yb(2) As Single
    '
    '　各囲い線が交われば交点の前後を，交わらなければ形状中心の前後を判断
    '
    '   ic=0 自分が手前
    '   ic=1 相手が手前
    '
    If KindElem = 0 Then
        jxsurf = 8             '六面体要素
        px = 0.25              '形状中心
    End If
    ic = -1
    '
    '   まず要素の輪郭線を囲む基準線を設定
    '
    For I = 1 To jxsurf - 1 Step 2
        ' Each face outline goes corner to corner through the odd slots 1, 3, 5, 7, wrapping from
        ' 7 back to 1. Each face therefore gives four edges, and the midside nodes are ignored.
        ia = KsurfPoint(I)
        ib = I + 2
        If ib > jxsurf Then ib = 1
        ib = KsurfPoint(ib)
        xg(1) = Xscreen(ia)
        yg(1) = Yscreen(ia)
        xg(2) = Xscreen(ib)
        yg(2) = Yscreen(ib)
        '
        '   基準線と長さ
        '
        xd = Xmodel(ia) - Xmodel(ib)
        ' 0.0001 times this edge's 3D model length becomes dub, the eps tolerance that CrosPoint
        ' applies in screen units.
        yd = Ymodel(ia) - Ymodel(ib)
        zd = Zmodel(ia) - Zmodel(ib)
        '
        dub = 0.0001 * Math.Sqrt(xd * xd + yd * yd + zd * zd)
        '
        '   参照線が交わる線分探す
        '
        For j = 1 To jxsurf - 1 Step 2
            ja = kbuf(j)
            jb = j + 2
            If jb > jxsurf Then jb = 1
            jb = kbuf(jb)
            ' Edges sharing a corner node meet at that node by construction, so they are skipped
            ' rather than reported as crossing.
            krr = 0
            '
            '   頂点が共通であればチェックしない
            '
            If ia = ja Or ia = jb Then
                krr = 1
            ElseIf ib = ja Or ib = jb Then
                krr = 1
            End If
            If krr <> 0 Then GoTo cont240
            xb(1) = Xscreen(ja)
            yb(1) = Yscreen(ja)
            xb(2) = Xscreen(jb)
            yb(2) = Yscreen(jb)
            ' CrosPoint sets cros ≥ 0 only on a crossing. The GoTo leaves both loops with ia, ib,
            ' ja and jb still naming the two crossing edges.
            CrosPoint(cros, crosb, dub, xg, yg, xb, yb)
            '
            '   交わる線分が見つかれば，前後を判断するため，交点のモデル座標を求める
            '
            If cros >= 0 Then GoTo contA
cont240:
        Next j
    Next I
    '
    '   要素の形状中心モデル座標
    '
    xs = 0 : ys = 0 : zs = 0
    ' Each centre is 0.25 times the sum of the four corners. Distances are squared and measured to
    ' the eye at (0, −Rlenmodel, Eyeh), which is why ys adds Rlenmodel and zs subtracts Eyeh.
    For I = 1 To jxsurf - 1 Step 2
        ia = KsurfPoint(I)
        xs = xs + Xmodel(ia)
        ys = ys + Ymodel(ia)
        zs = zs + Zmodel(ia)
    Next I
    xs = px * xs : ys = px * ys + Rlenmodel : zs = px * zs - Eyeh
    '
    '   形状中心から眼座標までの距離（自分が要素）
    '
    d0 = xs * xs + ys * ys + zs * zs
    '
    '   形状中心モデル座標
    '
    xs = 0 : ys = 0 : zs = 0
    For I = 1 To jxsurf - 1 Step 2
        ia = kbuf(I)
        xs = xs + Xmodel(ia)
        ys = ys + Ymodel(ia)
        zs = zs + Zmodel(ia)
    Next I
    '
    '   形状中心から眼座標までの距離（相手が要素）
    '
    xs = px * xs : ys = px * ys + Rlenmodel : zs = px * zs - Eyeh
    d = xs * xs + ys * ys + zs * zs
    '
    '  前後判断
    '
    If d0 < d Then ic = 0 Else ic = 1
    Exit Sub
    '
    '   線の交点の前後を判断
    '
contA:
    ' The screen fractions cros and crosb are applied to the model endpoints to get a 3D point on
    ' each edge, and the squared eye distances of those two points decide.
    xs = 1.0 - cros : xs = xs * Xmodel(ia) + cros * Xmodel(ib)
    ys = 1.0 - cros : ys = ys * Ymodel(ia) + cros * Ymodel(ib) + Rlenmodel
    zs = 1.0 - cros : zs = zs * Zmodel(ia) + cros * Zmodel(ib) - Eyeh
    d0 = xs * xs + ys * ys + zs * zs
    '
    xs = 1.0 - crosb : xs = xs * Xmodel(ja) + crosb * Xmodel(jb)
    ys = 1.0 - crosb : ys = ys * Ymodel(ja) + crosb * Ymodel(jb) + Rlenmodel
    zs = 1.0 - crosb : zs = zs * Zmodel(ja) + crosb * Zmodel(jb) - Eyeh
    d = xs * xs + ys * ys + zs * zs
    '
    If d0 < d Then ic = 0 Else ic = 1
    '
End Sub

''' <summary>
''' Draws the drag rectangle between the two mouse points, treating Xmouse and Ymouse as pixel
''' positions. The corners are ordered first so that width and height are never negative.
''' </summary>
Public Sub DrawFocusRect(ByRef gr As System.Drawing.Graphics)
    Dim ax As Rectangle, px1 As Point, px2 As Point
    '
    '   マウスポイントの矩形表示
    '
    If Xmouse(1) <= Xmouse(2) Then
        px1.X = Xmouse(1) : px2.X = Xmouse(2)
    Else
        px1.X = Xmouse(2) : px2.X = Xmouse(1)
    End If
    If Ymouse(1) <= Ymouse(2) Then
        px1.Y = Ymouse(1) : px2.Y = Ymouse(2)
    Else
        px1.Y = Ymouse(2) : px2.Y = Ymouse(1)
    End If
    ax.X = px1.X : ax.Y = px1.Y
    ax.Width = (px2.X - px1.X) : ax.Height = (px2.Y - px1.Y)
    gr.DrawRectangle(Pens.DarkGray, ax)
End Sub

''' <summary>
''' Draws aa with a white outline: four white copies shifted one pixel left, right, up and down,
''' then the purple text on top at (xb, yb). The font is created and disposed on every call.
''' </summary>
Public Sub DrawNodeVar(ByRef gr As System.Drawing.Graphics, ByVal aa As String, ByVal xb As Single, ByVal yb As Single)
    Dim ax As Single, ay As Single
    Dim fon As Font
    fon = New Font("ＭＳ ゴシック", 10, FontStyle.Bold)
    '-x
    ax = xb - 1.0 : ay = yb
    gr.DrawString(aa, fon, System.Drawing.Brushes.White, ax, ay)
    '+x
    ax = xb + 1.0
    gr.DrawString(aa, fon, System.Drawing.Brushes.White, ax, ay)
    '-y
    ax = xb : ay = yb - 1.0
    gr.DrawString(aa, fon, System.Drawing.Brushes.White, ax, ay)
    '+y
    ay = yb + 1.0
    gr.DrawString(aa, fon, System.Drawing.Brushes.White, ax, ay)
    '
    gr.DrawString(aa, fon, System.Drawing.Brushes.Purple, xb, yb)
    fon.Dispose()
End Sub

''' <summary>
''' Sets Cfix from the two resolutions, and sets XYscale to the largest pixels-per-unit factor at
''' which the x range fits in xlen and the y range fits in ylen. Example with equal resolutions: an
''' x range of 200 in 800 pixels gives 4, and a y range of 100 in 600 pixels gives 6, so XYscale =
''' 4. A zero range defers to the other axis; if both are zero, XYscale becomes 0.
''' </summary>
Public Sub DrawScale(ByVal dpixb As Single, ByVal dpiyb As Single, ByVal xlen As Single, ByVal ylen As Single, _
                       ByVal xmin As Single, ByVal xmax As Single, ByVal ymin As Single, ByVal ymax As Single)
    Dim ax, ay As Single, rx, ry As Single
    '
    Cfix = dpiyb / dpixb
    '
    ax = xmax - xmin
    ay = ymax - ymin
    If Cfix < 1 Then
        If ax <> 0 Then rx = xlen / ax
        If ay <> 0 Then ry = (ylen / ay) / Cfix
    Else
        If ax <> 0 Then rx = Cfix * xlen / ax
        If ay <> 0 Then ry = ylen / ay
    End If
    '
    If ax = 0 Then XYscale = ry : Exit Sub
    If ay = 0 Then XYscale = rx : Exit Sub
    If ry < rx Then
        XYscale = ry
    Else
        XYscale = rx
    End If
End Sub

''' <summary>
''' Prepares display state for the current model. It sizes the model, view and screen coordinate
''' arrays to Npoint, makes every element drawn, and sets the displayed range to 1..Nelem. Npoint
''' and Nelem must already be set.
''' </summary>
Public Sub Elem3DPrep()
    Dim i As Integer
    '
    '---------------------------------------------------------------------
    ReDim KdrawElem(Nelem)
    '---------------------------------------------------------------------
    ReDim Xmodel(Npoint) : ReDim Ymodel(Npoint) : ReDim Zmodel(Npoint)
    ReDim Xscreen(Npoint) : ReDim Yscreen(Npoint)
    ReDim Xview(Npoint) : ReDim Yview(Npoint) : ReDim Zview(Npoint)
    '
    KE1 = 1 : KE2 = Nelem
    For i = KE1 To KE2
        KdrawElem(i) = 1
    Next i
    '
    '----------------------------------------------------
    KrearTreat = 1                              '   Mirror treatment
    KdispMat = 0
    Rlenmax = 0.0#                  '対象要素の最大長さ
    DistFactor = 0.0#               '視点の倍率に関わる距離
End Sub

''' <summary>
''' Sets icc to 1 when elements ie and ib share a corner node (local nodes 1, 3, 5, 7, 13, 15, 17,
''' 19). Otherwise icc keeps the value passed in, so the caller must clear it first. InnerCheck2
''' uses it as a quick test before comparing faces.
''' </summary>
Public Sub ElemRelation(ByRef icc As Integer, ByVal ie As Integer, ByVal ib As Integer)
    Dim i, j, ks As Integer
    '
    If KindElem = 0 Then
        i = 1
        While (1)
            '
            '  ie番要素の上面の頂点（ks）に対して
            '
            ks = NNelem(ie, i)
            For j = 1 To 7 Step 2
                '
                '   相手側の要素(要素ib)の頂点と比較
                '
                If ks = NNelem(ib, j) Then
                    icc = 1
                    Exit Sub
                End If
            Next j
            For j = 13 To 19 Step 2
                If ks = NNelem(ib, j) Then
                    icc = 1
                    Exit Sub
                End If
            Next j
            i = i + 2 : If i > 7 Then Exit While
        End While
        '
        i = 13
        While (1)
            '
            '  ie番要素の下面の頂点（ks）に対して
            '
            ks = NNelem(ie, i)
            For j = 1 To 7 Step 2
                '
                '   相手側の要素(要素ib)の頂点と比較
                '
                If ks = NNelem(ib, j) Then
                    icc = 1
                    Exit Sub
                End If
            Next j
            For j = 13 To 19 Step 2
                If ks = NNelem(ib, j) Then
                    icc = 1
                    Exit Sub
                End If
            Next j
            i = i + 2 : If i > 19 Then Exit While
        End While
    End If
End Sub

''' <summary>
''' Rubber-band selection. An element stays drawn only if all of its nodes lie with x between
''' Xmouse(1) and Xmouse(2) and y between Ymouse(2) and Ymouse(1), in the xsb, ysb coordinates; the
''' first node outside hides it. k1 and k2 return the lowest and highest selected element. When
''' nothing is selected, k1 = k2 = 0 and every KdrawElem flag is restored from ks.
''' </summary>
Public Sub ElemSearch(ByRef k1 As Integer, ByRef k2 As Integer, ByRef xsb() As Single, ByRef ysb() As Single)
    Dim ia, i, ic, iens, kmin, kmax As Integer
    Dim ch1, ch2 As Single, n1 As Integer, ks() As Integer
    '
    '------------------------------------------------------------------------
    ReDim ks(Nelem)
    '------------------------------------------------------------------------
    If KindElem = 0 Then iens = 20
    '
    ia = 0
    For I = 1 To Nelem
        ' The flags are backed up before they change so that an empty selection can be undone.
        ' Elements already hidden are skipped and stay hidden.
        ks(I) = KdrawElem(I)            '   Backup
        If KdrawElem(I) <= 0 Then GoTo cont200
        '
        '   要素選択
        '
        For ic = 1 To iens
            n1 = NNelem(I, ic)
            ch1 = xsb(n1) - Xmouse(1) : ch2 = xsb(n1) - Xmouse(2)
            If ch1 >= 0 And ch2 <= 0 Then
                ch1 = ysb(n1) - Ymouse(2) : ch2 = ysb(n1) - Ymouse(1)
                If ch1 >= 0 And ch2 <= 0 Then
                    ' A node inside the box only moves the loop on to the next node; the element
                    ' is accepted once the last node, iens, also passes.
                    If ic <> iens Then GoTo cont210
                    KdrawElem(I) = 1
                    If ia = 0 Then
                        ia = 1 : kmin = I : kmax = I
                    Else
                        If I < kmin Then
                            kmin = I
                        ElseIf I > kmax Then
                            kmax = I
                        End If
                    End If
                    GoTo cont200
                Else
                    KdrawElem(I) = 0
                    GoTo cont200
                End If
            Else
                KdrawElem(I) = 0
                GoTo cont200
            End If
cont210:
        Next ic
cont200:
    Next I
    k1 = kmin : k2 = kmax
    If k1 = 0 Then
        For I = 1 To Nelem
            KdrawElem(I) = ks(I)
        Next I
    End If
End Sub

''' <summary>
''' Back-face test for each drawn element in k1..k2 whose faces are still marked 0. A face is marked
''' −1 in KSelem when its normal points away from the eye at (0, −Rlenmodel, Eyeh). Faces already
''' marked 1 (shared) or −1 are not tested again.
''' </summary>
Public Sub EyeCheck(ByVal k1 As Integer, ByVal k2 As Integer)
    Dim i, j, k, kes, jes, keb, kpo As Integer
    Dim an1, an2, an3, anv, vx, vy, vz As Single
    Dim rine1(3), rine2(3), rine3(3), rine4(3), rine5(3), xg, yg, zg As Single
    '
    '   Outer Check
    '
    If KindElem = 0 Then
        jes = 6 : keb = 8 : kpo = 4
    End If
    For k = k1 To k2
        If KdrawElem(k) <= 0 Then GoTo contin210
        For i = 1 To jes
            If KSelem(k, i) <> 0 Then GoTo contin200
            If KindElem = 0 Then SurfaceSet(k, i, KsurfPoint)
            '
            '   Calcurate centar vector
            '
            xg = 0 : yg = 0 : zg = 0
            ' The normal comes from the midside nodes in the even slots. Their average is the face
            ' centre, and the cross product of (midside 2 − centre) with (midside 4 − centre) is
            ' the normal. All z values are taken relative to Eyeh. For face 1 of an axis-aligned
            ' cube this gives +u, pointing out of the element.
            For j = 2 To keb Step 2
                kes = KsurfPoint(j)
                xg = xg + Xmodel(kes)
                yg = yg + Ymodel(kes)
                zg = zg + Zmodel(kes) - Eyeh
                '
                Select Case j
                    Case 2
                        rine2(2) = Xmodel(kes) : rine3(2) = Ymodel(kes) : rine4(2) = Zmodel(kes) - Eyeh
                    Case 4
                        rine2(3) = Xmodel(kes) : rine3(3) = Ymodel(kes) : rine4(3) = Zmodel(kes) - Eyeh
                End Select
            Next j
            rine2(1) = xg / kpo : rine3(1) = yg / kpo : rine4(1) = zg / kpo
            ' rine1 is the unit vector from the face centre to the eye. A dot product ≤ 0 with the
            ' unit normal means the face is seen edge-on or from behind.
            an1 = -rine2(1) : an2 = -(Rlenmodel + rine3(1)) : an3 = -rine4(1)
            anv = Math.Sqrt(an1 * an1 + an2 * an2 + an3 * an3)
            rine1(1) = an1 / anv : rine1(2) = an2 / anv : rine1(3) = an3 / anv
            '
            vx = (rine3(2) - rine3(1)) * (rine4(3) - rine4(1))
            vx = vx - (rine4(2) - rine4(1)) * (rine3(3) - rine3(1))
            vy = (rine4(2) - rine4(1)) * (rine2(3) - rine2(1))
            vy = vy - (rine2(2) - rine2(1)) * (rine4(3) - rine4(1))
            vz = (rine2(2) - rine2(1)) * (rine3(3) - rine3(1))
            vz = vz - (rine3(2) - rine3(1)) * (rine2(3) - rine2(1))
            anv = Math.Sqrt(vx * vx + vy * vy + vz * vz)
            rine5(1) = vx / anv : rine5(2) = vy / anv : rine5(3) = vz / anv
            vx = 0
            For j = 1 To 3
                vx = vx + rine1(j) * rine5(j)
            Next j
            If vx <= 0 Then KSelem(k, i) = -1
contin200:
        Next i
contin210:
    Next k
End Sub

''' <summary>
''' Drops everything from the first "." anywhere in the string, so "data.csv" gives "data" and a dot
''' in a folder name also cuts there. A name without a dot is returned unchanged.
''' </summary>
Public Sub FileName(ByVal fxx As String, ByRef fxb As String)
    Dim j As Integer
    '
    j = InStr(fxx, ".")
    If j > 0 Then
        fxb = Left(fxx, j - 1)    '   タイプなし
    Else
        fxb = fxx
    End If
End Sub

''' <summary>
''' Available physical memory in kilobytes.
''' </summary>
Public Function FreeMemoryGet() As Single
    Return My.Computer.Info.AvailablePhysicalMemory / 1024
End Function

''' <summary>
''' Finds faces shared by two drawn elements within k1..k2 and marks them 1 in KSelem on both
''' elements, along with their four edges in KinnerLine. kused stops a matched face from being
''' tested again. Each face of kd is compared with the faces of every later element until a match is
''' found.
''' </summary>
Public Sub InnerCheck2(ByVal k1 As Integer, ByVal k2 As Integer)
    Dim kd, ka, j, k, kl, m, ks, ig, ih, ii, icc, kmis, kfound As Integer
    Dim jes, nline, jxs As Integer, isurf(8) As Integer, kused(,) As Integer
    '
    '   要素どうしで共有する面（内部面）を探し，その面と線に印を付ける
    '
    If KindElem = 0 Then
        jes = 6 : nline = 4 : jxs = 7
        ReDim KinnerLine(12 * Nelem)
    End If
    ReDim kused(Nelem, jes)
    For kd = k1 To k2 - 1
        If KdrawElem(kd) <= 0 Then GoTo cont200
        For j = 1 To jes
            ' icc is cleared at the first face of each kd and at each hidden candidate. In
            ' between, a 1 from ElemRelation carries over to later candidates, and only the face
            ' comparison decides a match.
            If j = 1 Then icc = 0
            If kused(kd, j) <> 0 Then GoTo cont210
            If KindElem = 0 Then SurfaceSet(kd, j, KsurfPoint)
            kfound = 0
            For ka = kd + 1 To k2
                If KdrawElem(ka) <= 0 Then
                    icc = 0
                    GoTo cont220
                End If
                If icc = 0 Then ElemRelation(icc, kd, ka)
                If icc <= 0 Then GoTo cont220
                For k = 1 To jes
                    If kused(ka, k) <> 0 Then GoTo cont230
                    If KindElem = 0 Then SurfaceSet(ka, k, isurf)
                    ks = KsurfPoint(1)
                    kmis = 0
                    ' A match requires the other face's corners in the opposite turning order.
                    ' Once kd's corner 1 is found at slot ig of the other face, that face is
                    ' walked backward. Example: if kd's corners in slots 1, 3, 5, 7 are a, b, c, d
                    ' and the other face holds a at slot 5, then its slots 3, 1 and 7 must hold b,
                    ' c and d.
                    For ig = 1 To jxs Step 2
                        If ks = isurf(ig) Then
                            '
                            '   逆回りで頂点が一致するか調べる
                            '
                            ii = ig
                            For ih = 3 To jxs Step 2
                                ii = ii - 2
                                If ii < 1 Then ii = jxs
                                If KsurfPoint(ih) <> isurf(ii) Then
                                    kmis = 1
                                    Exit For
                                End If
                            Next ih
                            If kmis <> 0 Then Exit For
                            kfound = 1
                            KSelem(kd, j) = 1 : KSelem(ka, k) = 1
                            kused(kd, j) = 1 : kused(ka, k) = 1
                            For kl = 1 To nline
                                m = KSideLine(kd, j, kl)
                                KinnerLine(m) = 1
                                m = KSideLine(ka, k, kl)
                                KinnerLine(m) = 1
                            Next kl
                            Exit For
                        End If
                    Next ig
                    If kfound = 1 Then Exit For
cont230:
                Next k
                If kfound = 1 Then Exit For
cont220:
            Next ka
cont210:
        Next j
cont200:
    Next kd
End Sub

''' <summary>
''' Builds the Jacobian of element ie at the current integration point from XE, YE, ZE and the local
''' derivatives Ds, Dt, Du; ShapeFunc must have run with kind &gt; 0. It returns the determinant in
''' dj and fills Dx, Dy, Dz with the shape-function derivatives in global x, y, z. A determinant of
''' 0 or less shows a message naming element ie and point numg, and then ends the program.
''' </summary>
Public Sub JacobElem(ByVal ie As Integer, ByVal numg As Integer, ByRef dj As Single)
    Dim bb As Single, ss As String
    '
    '   Initial work for Jacobian
    '
    Dim i, j, k, jxe As Integer
    If KindElem = 0 Then jxe = 20
    For i = 1 To 3
        For j = 1 To 3
            RinvJ(i, j) = 0 : RJmat(i, j) = 0
        Next j
    Next i
    '
    '   ｄx/ds、ｄx/dr、ｄx/du等を求める（ヤコビアン）
    '
    For j = 1 To jxe
        For k = 1 To 3
            Select Case k
                Case 1 : bb = XE(j)
                Case 2 : bb = YE(j)
                Case 3 : bb = ZE(j)
            End Select
            RJmat(1, k) = RJmat(1, k) + Ds(j) * bb
            RJmat(2, k) = RJmat(2, k) + Dt(j) * bb
            RJmat(3, k) = RJmat(3, k) + Du(j) * bb
        Next k
    Next j
    '
    '   Calcurate inverse Jacobian
    '
    RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)
    ' RinvJ is filled with the adjugate of RJmat (its transposed cofactors), so RJmat × RinvJ = dj
    ' × identity. The division by dj is left to the derivative step.
    RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)
    RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)
    '
    RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)
    RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)
    RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)
    '
    RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)
    RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)
    RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)
    '
    '   Jacobian(Volume)
    '
    bb = RJmat(1, 1) * RinvJ(1, 1) + RJmat(1, 2) * RinvJ(2, 1)
    ' dj is the determinant, expanded along the first row of RJmat with the matching adjugate
    ' column.
    dj = bb + RJmat(1, 3) * RinvJ(3, 1)
    If dj <= 0.0# Then
        ss = "計算実行エラー"
        MsgBox("要素" + LTrim(Str(ie)) + _
                                     "（ガウス点" + LTrim(Str(numg)) + _
                                     "）でヤコビアン体積が負か０になりました。" _
                                     , , ss)
        End
    End If
    '
    '   Calcurate dx/dx
    '
    For j = 1 To jxe
        ' Global derivatives: (Dx, Dy, Dz) of node j = (1/dj) × RinvJ × (Ds, Dt, Du), which is the
        ' inverse Jacobian applied to the local derivatives.
        For k = 1 To 3
            bb = RinvJ(k, 1) * Ds(j) + RinvJ(k, 2) * Dt(j)
            bb = (bb + RinvJ(k, 3) * Du(j)) / dj
            Select Case k
                Case 1 : Dx(j) = bb
                Case 2 : Dy(j) = bb
                Case 3 : Dz(j) = bb
            End Select
        Next k
    Next j
End Sub

''' <summary>
''' Returns the edge number for edge kk (1 to 4) of face kb. Each element owns 12 edge numbers,
''' 12(ib − 1) + 1 to 12ib, so a physical edge gets a different number in each element that uses it.
''' Faces 1 and 2 take edges 1 to 4 and 12 down to 9; the four side faces reuse those and add edges
''' 5 to 8. Example: element 3, face 5, edge 2 gives 24 + 10 = 34.
''' </summary>
Public Function KSideLine(ByVal ib As Integer, ByVal kb As Integer, ByVal kk As Integer) As Integer
    Dim kl As Integer
    '
    '   ib番要素のkb番目の面のkk番目の線の通し番号（要素あたり12本）
    '
    If KindElem = 0 Then
        Select Case kb
            Case 1
                kl = kk
            Case 2
                kl = 13 - kk
            Case 3
                Select Case kk
                    Case 1 : kl = 5
                    Case 2 : kl = 9
                    Case 3 : kl = 6
                    Case 4 : kl = 1
                End Select
            Case 4
                Select Case kk
                    Case 1 : kl = 7
                    Case 2 : kl = 11
                    Case 3 : kl = 8
                    Case 4 : kl = 3
                End Select
            Case 5
                Select Case kk
                    Case 1 : kl = 6
                    Case 2 : kl = 10
                    Case 3 : kl = 7
                    Case 4 : kl = 2
                End Select
            Case 6
                Select Case kk
                    Case 1 : kl = 8
                    Case 2 : kl = 12
                    Case 3 : kl = 5
                    Case 4 : kl = 4
                End Select
        End Select
        KSideLine = 12 * (ib - 1) + kl
    End If
End Function

''' <summary>
''' Refines a node order already sorted on one coordinate. Runs of nodes with exactly equal primary
''' values (work) are reordered by the coordinate named in kbuf(2). Runs still tied there are
''' reordered by the coordinate named in kbuf(3) (1 = x, 2 = y, 3 = z). nsort holds the node numbers
''' in order and is rewritten in place; work is only read.
''' </summary>
Public Sub MiniSort2(kbuf() As Integer, ByRef nsort() As Integer, work() As Single, ByVal xbuf() As Single, _
                    ByVal ybuf() As Single, ByVal zbuf() As Single)
    Dim kn(10) As Integer, nsort1(10) As Integer, index(10) As Integer
    Dim Dwork(10) As Single, work1(10) As Single                     '重複データー用
    Dim i, j, k, M1, M2, M3, msame, maxN, maxN2, ino, ks As Integer
    Dim d As Single, ms1 As Integer
    '
    '   同じ値の並びを第２、第３の座標で並べ替える
    '
    ms1 = 1
    ' Example: primary values 0, 0, 0, 1 for nodes 4, 2, 7, 5 form one run from M1 = 1 to M2 = 3.
    ' If their secondary values are 5, 1, 3, the run becomes 2, 7, 4 and node 5 stays last.
    Do
        If work(ms1) = work(ms1 + 1) Then
            '
            '    同じ値の座標数（maxN)を求める
            '
            d = work(ms1)
            M1 = ms1
            For j = ms1 + 1 To Npoint
                If d <> work(j) Then
                    Exit For
                Else
                    M2 = j
                End If
            Next j
            maxN = M2 - M1 + 1
            ReDim nsort1(maxN), Dwork(maxN)
            '
            '   蓄積する
            '
            ino = 0
            ' nsort1 holds offsets within the run (1 to maxN), not node numbers. The secondary and
            ' tertiary sorts permute these offsets, which are mapped back through nsort(M1 +
            ' offset − 1).
            For j = M1 To M2
                ino = ino + 1
                nsort1(ino) = ino
                ks = nsort(j)
                Select Case kbuf(2)
                    Case 1
                        Dwork(ino) = xbuf(ks)
                    Case 2
                        Dwork(ino) = ybuf(ks)
                    Case 3
                        Dwork(ino) = zbuf(ks)
                End Select
            Next j
            '
            '   ソート
            '
            Call ShellSortStd(maxN, nsort1, Dwork)
            k = 1
            Do
                If Dwork(k) = Dwork(k + 1) Then
                    d = Dwork(k)
                    msame = k
                    For j = k + 1 To maxN
                        If d <> Dwork(j) Then
                            Exit For
                        Else
                            M3 = j
                        End If
                    Next j
                    maxN2 = M3 - msame + 1
                    ReDim kn(maxN2), index(maxN2), work1(maxN2)
                    '
                    '   蓄積する
                    '
                    ino = 0
                    ' A run tied on the secondary value is sorted by the tertiary value through
                    ' index, and kn maps the sorted positions back to run offsets.
                    For j = msame To M3
                        ino = ino + 1
                        kn(ino) = nsort1(j)
                        index(ino) = ino
                        ks = nsort(M1 + nsort1(j) - 1)
                        Select Case kbuf(3)
                            Case 1
                                work1(ino) = xbuf(ks)
                            Case 2
                                work1(ino) = ybuf(ks)
                            Case 3
                                work1(ino) = zbuf(ks)
                        End Select
                    Next j
                    '
                    '   ソート
                    '
                    Call ShellSortStd(maxN2, index, work1)
                    For j = 1 To maxN2
                        ino = msame + j - 1
                        nsort1(ino) = kn(index(j))
                    Next j
                    k = M3 + 1
                Else
                    k = k + 1
                End If
            Loop While k < maxN
            '
            '    ｎｓｏｒｔに組み込む
            '
            For j = 1 To maxN
                ' Offsets are turned into node numbers in nsort1 before anything is written back,
                ' because nsort is still being read.
                i = M1 + nsort1(j) - 1
                nsort1(j) = nsort(i)
            Next j
            For j = 1 To maxN
                ino = M1 + j - 1
                nsort(ino) = nsort1(j)
            Next j
            '
            ms1 = M2 + 1
        Else
            ms1 = ms1 + 1
        End If
    Loop While ms1 < Npoint
End Sub

''' <summary>
''' Applies TransMat to the first nb points in place. Each point is copied to RST first, because
''' xbuf(I) is overwritten before its old value is needed for ybuf and zbuf.
''' </summary>
Public Sub ModelTrans(ByVal nb As Integer, ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)
    Dim I, J, K As Integer, b As Single, RST(3) As Single
    '
    For I = 1 To nb
        RST(1) = xbuf(I)
        RST(2) = ybuf(I)
        RST(3) = zbuf(I)
        For K = 1 To 3
            b = 0.0#
            For J = 1 To 3
                b = b + TransMat(K, J) * RST(J)
            Next J
            b = b + TransMat(K, 4)
            Select Case K
                Case 1
                    xbuf(I) = b
                Case 2
                    ybuf(I) = b
                Case 3
                    zbuf(I) = b
            End Select
        Next K
    Next I
End Sub

''' <summary>
''' Converts both mouse points from pixels to model coordinates in place, the exact reverse of
''' XYCalc, including its Cfix branch. Example with Cfix = 1, XYscale = 4, Xlower = 50 and XaxisMin
''' = −10: pixel x 130 becomes (130 − 50) / 4 − 10 = 10.
''' </summary>
Public Sub MouseCalc()
    Dim i As Integer, a As Single, b As Single, ax As Single, ay As Single
    '
    '   画面座標からモデル座標へ
    '
    For i = 1 To 2
        a = Xmouse(i) : b = Ymouse(i)
        If Cfix < 1 Then
            ax = (a - Xlower) / XYscale + XaxisMin
            ay = (Yupper - b) / XYscale / Cfix + YaxisMin
        Else
            ax = Cfix * (a - Xlower) / XYscale + XaxisMin
            ay = (Yupper - b) / XYscale + YaxisMin
        End If
        Xmouse(i) = ax : Ymouse(i) = ay
    Next i
End Sub

''' <summary>
''' Single-point form of MouseCalc: the pixel point comes in through xa and ya, and the model point
''' goes out through xb and yb.
''' </summary>
Public Sub MouseCalcS(ByVal xa As Single, ByRef xb As Single, ByVal ya As Single, ByRef yb As Single)
    Dim a, b, ax, ay As Single
    '
    '   画面座標からモデル座標へ
    '
    a = xa : b = ya
    If Cfix < 1 Then
        ax = (a - Xlower) / XYscale + XaxisMin
        ay = (Yupper - b) / XYscale / Cfix + YaxisMin
    Else
        ax = Cfix * (a - Xlower) / XYscale + XaxisMin
        ay = (Yupper - b) / XYscale + YaxisMin
    End If
    xb = ax : yb = ay
End Sub

''' <summary>
''' Returns in kp the node nearest to (xb, yb), by squared screen distance, among the eight nodes of
''' each visible face, or 0 when there are no visible faces. Faces are scanned from the end of the
''' SurfSort order, and kpuse makes each node count once. On equal distance, the node met first is
''' kept.
''' </summary>
Public Sub MousePointSearch(ByRef kp As Integer, ByVal xb As Single, ByVal yb As Single, ByRef xmb() As Single, ByRef ymb() As Single)
    Dim ia, ip, jp, ic, ie, jxe As Integer
    Dim dis, xd, yd, kdis As Single, kpuse() As Integer
    '
    '   Ｄatum point search in screen
    '
    ReDim kpuse(Npoint)
    If KindElem = 0 Then jxe = 8
    kp = 0                                     ' kpは見つからないフラグ
    For ia = NSdraw To 1 Step -1             '    iaは要素カウント
        ie = KEorder(ia) : ic = KSorder(ia)
        If KindElem = 0 Then SurfaceSet(ie, ic, KsurfPoint)
        '
        '   面の節点で探してみる
        '
        For ip = 1 To jxe
            jp = KsurfPoint(ip)
            If kpuse(jp) <> 0 Then GoTo contin110
            kpuse(jp) = 1
            xd = xmb(jp) - xb : yd = ymb(jp) - yb
            dis = xd * xd + yd * yd      '   xb,ybから距離計算(2乗)
            If kp = 0 Or dis < kdis Then
                kp = jp : kdis = dis
            End If
contin110:
        Next ip
    Next ia
End Sub

'=========================================================================
'   ファイル操作　関係----------------------------------------------------
    '
Public Sub OptFileIn()
    ' Reads two settings, one per line: the backup flag and the drawing-size code. Val turns a
    ' non-numeric line into 0. A missing file jumps to ErrorHandler and leaves both values as they
    ' were.
    Dim StFile As String
    StFile = DirOpen + "\FEM3VMenu.tmp"
    On Error GoTo ErrorHandler
    Dim reader As New StreamReader(StFile)
    '
    '   データバックアップ
    '
    KdataBackup = Val(reader.ReadLine())
    '
    '   図面サイズ
    '
    Kscreen = Val(reader.ReadLine())
    '
    reader.Close()
    Exit Sub
    '
    '   データファイルなしの場合
    '
ErrorHandler:
    Exit Sub
End Sub

''' <summary>
''' Writes the two settings in the order OptFileIn reads them.
''' </summary>
Public Sub OptFileOut()
    Dim StFile As String
    '
    StFile = DirOpen + "\FEM3VMenu.tmp"
    Dim writer As New StreamWriter(StFile)
    '
    '   データバックアップ
    '
    writer.WriteLine(KdataBackup)
    '
    '   図面サイズ
    '
    writer.WriteLine(Kscreen)
    '
    writer.Close()
End Sub

''' <summary>
''' Clears the −1 back-face marks of elements k1..k2 but keeps the 1 marks of shared faces, so
''' EyeCheck can test those faces again for a new view.
''' </summary>
Public Sub OuterReset(ByVal k1 As Integer, ByVal k2 As Integer)
    Dim i, j, jxe As Integer
    '
    If KindElem = 0 Then jxe = 6
    For i = k1 To k2
        For j = 1 To jxe
            If KSelem(i, j) < 0 Then KSelem(i, j) = 0
        Next j
    Next i
End Sub

''' <summary>
''' Fills the polygon given by slots 1 to ncount of Xdraw and Ydraw with colorx and, when kind &gt;
''' 0, outlines it in black. The Single coordinates are converted to integer pixel points on
''' assignment.
''' </summary>
Public Sub PaintExe(ByRef gr As System.Drawing.Graphics, ByVal ncount As Integer, ByVal colorx As Color, ByVal kind As Integer)
    Dim i As Integer
    Dim PArr(ncount - 1) As System.Drawing.Point
    Dim hb1 As New SolidBrush(colorx)
    '
    For i = 1 To ncount
        PArr(i - 1).X = Xdraw(i)
        PArr(i - 1).Y = Ydraw(i)
    Next i
    gr.FillPolygon(hb1, PArr)
    hb1.Dispose()
    If kind <= 0 Then Exit Sub
    gr.DrawPolygon(System.Drawing.Pens.Black, PArr)
End Sub

''' <summary>
''' Perspective projection of every node of the drawn elements in k1..k2. Screen x = rlenscreen · x
''' / depth and screen y = rlenscreen · (y − Eyeh) / depth, with depth taken from zvbuf. Example:
''' rlenscreen = 1000, x = 50 and depth = 500 give 100. The local draw flags ensure a node shared by
''' several elements is projected once.
''' </summary>
Public Sub PerspecCalc(ByVal k1 As Integer, ByVal k2 As Integer, ByVal rlenscreen As Single, _
                       ByRef xvbuf() As Single, ByRef yvbuf() As Single, ByRef zvbuf() As Single, _
                       ByRef xsbuf() As Single, ByRef ysbuf() As Single)
    Dim j, k, ks, jxe As Integer
    Dim d As Single
    Dim draw(Npoint) As Integer
    '
    '   視点座標移動後の要素を取り出す
    '
    If KindElem = 0 Then jxe = 20
    For k = k1 To k2
        '
        '   表示対象の要素のみ
        '
        If KdrawElem(k) <= 0 Then GoTo Contin200
        For j = 1 To jxe
            ks = NNelem(k, j)
            If draw(ks) <> 0 Then GoTo Cont210
            d = rlenscreen / zvbuf(ks)      '   透視変換
            '
            xsbuf(ks) = d * xvbuf(ks)
            ysbuf(ks) = d * (yvbuf(ks) - Eyeh)
            draw(ks) = 1
cont210:
        Next j
Contin200:
    Next k
End Sub

''' <summary>
''' Hides drawn elements that lie partly on the cut-away side of a plane normal to axis KE3DCut(1).
''' With KE3DCut(2) &gt; 0, the limit is VE3DCut(1) − VE3DCut(2) and any node below it hides the
''' element. Otherwise the limit is VE3DCut(1) + VE3DCut(2) and any node above it hides the element.
''' Example: x axis, side 1, VE3DCut = (10, 0.01): a node at x = 9.9 hides its element. Elements are
''' only hidden here, never shown again.
''' </summary>
Public Sub PlaneCutElem()
    Dim j, k, m, jxe As Integer, v As Single
    Dim flg As Integer, pp As Single
    '
    If KindElem = 0 Then jxe = 20
    If KE3DCut(2) > 0 Then
        pp = VE3DCut(1) - VE3DCut(2)
    Else
        pp = VE3DCut(1) + VE3DCut(2)
    End If
    For j = 1 To Nelem     '   要素方向
        If KdrawElem(j) <= 0 Then GoTo contin200
        flg = 0
        For k = 1 To jxe
            m = NNelem(j, k)
            Select Case KE3DCut(1)
                Case 1       'x軸
                    v = Xdata(m)
                Case 2       'y軸
                    v = Ydata(m)
                Case 3       'z軸
                    v = Zdata(m)
            End Select
            If KE3DCut(2) > 0 Then
                If v < pp Then flg = 1
            Else
                If v > pp Then flg = 1
            End If
            If flg > 0 Then
                KdrawElem(j) = 0
                Exit For
            End If
        Next k
contin200:
    Next j
End Sub

''' <summary>
''' Tries each axis as the primary sort key, with the longer of the other two bounding-box extents
''' as the secondary key, and keeps the numbering with the smallest bandwidth. If that beats mbx,
''' Kcomp receives it and mb its bandwidth; otherwise mb = mbx and Kcomp is kept. KRcomp is then
''' rebuilt as the inverse of Kcomp. All elements are marked drawn first so that AxisCheck measures
''' the whole mesh.
''' </summary>
Public Sub PnumImproveNew(ByRef mb As Integer, ByVal mbx As Integer, xbuf() As Single, _
                    ByVal ybuf() As Single, ByVal zbuf() As Single)
    Dim I, J, KX, KMBX, j1, j17, kx1, ky1 As Integer, D As Single
    Dim axminx(3), axminy(3), Nsort(3), Nsx(3), N0(Npoint) As Integer
    Dim dyz(3) As Single
    '
    '   モデルサイズを求める
    '
    For i = 1 To Nelem
        KdrawElem(i) = 1
    Next i
    Call AxisCheck(1, Nelem, D, AxisMax, AxisMin, xbuf, ybuf, zbuf)
    '
    '   ループ
    '
    KMBX = 0
    ' Example: with x as the primary key and y spanning 50 against z spanning 20, the order is x,
    ' then y, then z.
    For I = 1 To 3
        Nsort(1) = I
        Select Case I
            Case 1
                kx1 = 2
                ky1 = 3
            Case 2
                kx1 = 3
                ky1 = 1
            Case 3
                kx1 = 1
                ky1 = 2
        End Select
        dyz(kx1) = AxisMax(kx1) - AxisMin(kx1)
        dyz(ky1) = AxisMax(ky1) - AxisMin(ky1)
        If dyz(kx1) > dyz(ky1) Then         '   ｘはｙより長い
            Nsort(2) = kx1
            Nsort(3) = ky1
        Else
            Nsort(2) = ky1
            Nsort(3) = kx1
        End If
        Call ShellSort2(Nsort, N0, xbuf, ybuf, zbuf)
        Call BandWidth2(mb, N0)
        KX = 0
        ' The first axis always seeds the best result. Later axes must give a strictly smaller
        ' bandwidth, so ties keep the earlier axis.
        If I = 1 Or mb < KMBX Then KX = 1
        If KX > 0 Then
            For J = 1 To 3
                Nsx(J) = Nsort(J)
            Next J
            KMBX = mb
        End If
    Next I
    '
    '   最小のバンド幅で番号を付け直す
    '
    If KMBX < mbx Then
        ' N0 still holds the last trial ordering, so the best ordering is sorted again before it
        ' is copied.
        For J = 1 To 3
            Nsort(J) = Nsx(J)
        Next J
        Call ShellSort2(Nsort, N0, xbuf, ybuf, zbuf)
        Call BandWidth2(mb, N0)
        For j1 = 1 To Npoint
            Kcomp(j1) = N0(j1)
        Next j1
    Else
        mb = mbx
    End If
    ' Inverse map: if old node 7 became new node 3, then Kcomp(7) = 3 and KRcomp(3) = 7.
    For j17 = 1 To Npoint      '節点番号
        kx1 = Kcomp(j17)
        KRcomp(kx1) = j17
    Next j17
End Sub

''' <summary>
''' Turns the mouse drag into a rotation angle of 3 degrees per 50 pixels of drag length, signed by
''' the drag direction. kind (1 to 4) selects which pair of diagonal directions counts. A drag in
''' one of the other two directions, or a kind outside 1 to 4, leaves ksign at 0, so theta = 0.
''' Example: a drag of (30, 40) pixels is 50 long and gives ±3 degrees.
''' </summary>
Public Sub RotateCalc(ByVal kind As Integer, ByRef theta As Single)
    Dim XX, yy, ksign As Integer
    Dim ds2 As Single
    '
    '   マウスの移動座標
    '
    XX = Xmouse(2) - Xmouse(1)
    yy = Ymouse(2) - Ymouse(1)
    '
    '   回転中心との関係を見る
    '
    Select Case kind
        ' kind is passed ByVal, so setting it to 0 has no effect outside this routine. The
        ' rejected directions give theta = 0 only because ksign stays 0.
        Case 1
            If XX > 0 Then
                If yy >= 0 Then
                    ksign = -1
                Else
                    kind = 0       '   無効
                End If
            Else
                If yy >= 0 Then
                    kind = 0
                Else
                    ksign = 1
                End If
            End If
        Case 2
            If XX > 0 Then
                If yy >= 0 Then
                    kind = 0
                Else
                    ksign = -1
                End If
            Else
                If yy >= 0 Then
                    ksign = 1
                Else
                    kind = 0
                End If
            End If
        Case 3
            If XX > 0 Then
                If yy >= 0 Then
                    ksign = 1
                Else
                    kind = 0
                End If
            Else
                If yy >= 0 Then
                    kind = 0
                Else
                    ksign = -1
                End If
            End If
        Case 4
            If XX > 0 Then
                If yy >= 0 Then
                    kind = 0
                Else
                    ksign = 1
                End If
            Else
                If yy >= 0 Then
                    ksign = -1
                Else
                    kind = 0
                End If
            End If
    End Select
    ds2 = Math.Sqrt(XX * XX + yy * yy)           '長さ
    theta = ksign * 3.0# * ds2 / 50.0#      '回転角度（５０ピクセルで３度）
End Sub

''' <summary>
''' Rounds zb to a multiple of 10^nb when kind = 0, or of 10^−nb otherwise. Example: kind 1 with nb
''' 2 turns 123.456 into 123.46, and kind 0 with nb 1 turns 1234.5 into 1230. CInt rounds halves to
''' even and throws on values beyond the Integer range.
''' </summary>
Public Sub RoundTreat(ByVal kind As Integer, ByVal nb As Integer, ByRef zb As Single)
    Dim nz As Integer
    '
    If kind = 0 Then
        nz = CInt(CSng(zb * 10 ^ (-nb)))
        zb = CSng(nz) * 10 ^ nb
    Else
        nz = CInt(CSng(zb * 10 ^ nb))
        zb = CSng(nz) * 10 ^ (-nb)
    End If
End Sub

''' <summary>
''' Evaluates the 20 shape functions of the quadratic serendipity hexahedron at local point (s, t,
''' u) into Shape and, when kind &gt; 0, their derivatives into Ds, Dt and Du. The arithmetic is
''' done in Double and stored in Single arrays. Corner node 1 sits at (−1, −1, +1), where dm = tm =
''' up = 2 and the last factor is 1, so Shape(1) = 8 / 8 = 1.
''' </summary>
Public Sub ShapeFunc(ByVal kind As Integer, ByVal s As Double, ByVal t As Double, ByVal u As Double)
    Dim dp, dm, dnp As Double
    Dim tp, tm, Tpp As Double
    Dim up, um, Upp As Double
    '
    '   Calcurate Initial Value
    '
    dp = 1.0# + s : dm = 1.0# - s : Dnp = 1.0# - s * s
    tp = 1.0# + t : tm = 1.0# - t : Tpp = 1.0# - t * t
    up = 1.0# + u : um = 1.0# - u : Upp = 1.0# - u * u
    '
    '   Calcurate Shape Function
    '
    Shape(1) = dm * tm * up * ((-s) - t + u - 2) / 8
    Shape(2) = Dnp * tm * up / 4
    Shape(3) = dp * tm * up * (s - t + u - 2) / 8
    Shape(4) = dp * Tpp * up / 4
    Shape(5) = dp * tp * up * (s + t + u - 2) / 8
    Shape(6) = Dnp * tp * up / 4
    Shape(7) = dm * tp * up * (-s + t + u - 2) / 8
    Shape(8) = dm * Tpp * up / 4
    Shape(9) = dm * tm * Upp / 4
    Shape(10) = dp * tm * Upp / 4
    Shape(11) = dp * tp * Upp / 4
    Shape(12) = dm * tp * Upp / 4
    Shape(13) = dm * tm * um * ((-s) - t - u - 2) / 8
    Shape(14) = Dnp * tm * um / 4
    Shape(15) = dp * tm * um * (s - t - u - 2) / 8
    Shape(16) = dp * Tpp * um / 4
    Shape(17) = dp * tp * um * (s + t - u - 2) / 8
    Shape(18) = Dnp * tp * um / 4
    Shape(19) = dm * tp * um * ((-s) + t - u - 2) / 8
    Shape(20) = dm * Tpp * um / 4
    '
    If kind <= 0 Then Exit Sub
    '
    '   Calcurate Derivative
    '
    Ds(1) = tm * up * (s + t - u + 1.0# + s) / 8
    ' Each entry is the partial derivative of the matching Shape entry. For Ds(1), differentiating
    ' dm·tm·up·(−s − t + u − 2)/8 with respect to s gives tm·up·(2s + t − u + 1)/8.
    Ds(2) = -tm * up * s / 2
    Ds(3) = tm * up * (s - t + u - 1.0# + s) / 8
    Ds(4) = Tpp * up / 4
    Ds(5) = tp * up * (s + t + u - 1.0# + s) / 8
    Ds(6) = -tp * up * s / 2
    Ds(7) = tp * up * (s - t - u + 1.0# + s) / 8
    Ds(8) = -Tpp * up / 4
    Ds(9) = -tm * Upp / 4
    Ds(10) = tm * Upp / 4
    Ds(11) = tp * Upp / 4
    Ds(12) = -tp * Upp / 4
    Ds(13) = tm * um * (s + t + u + 1.0# + s) / 8
    Ds(14) = -tm * um * s / 2
    Ds(15) = tm * um * (s - t - u - 1.0# + s) / 8
    Ds(16) = Tpp * um / 4
    Ds(17) = tp * um * (s + t - u - 1.0# + s) / 8
    Ds(18) = -tp * um * s / 2
    Ds(19) = tp * um * (s - t + u + 1.0# + s) / 8
    Ds(20) = -Tpp * um / 4
    '
    Dt(1) = dm * up * (s + t - u + 1.0# + t) / 8
    Dt(2) = -Dnp * up / 4
    Dt(3) = dp * up * (-s + t - u + 1.0# + t) / 8
    Dt(4) = -dp * up * t / 2
    Dt(5) = dp * up * (s + t + u - 1.0# + t) / 8
    Dt(6) = Dnp * up / 4
    Dt(7) = dm * up * (-s + t + u - 1.0# + t) / 8
    Dt(8) = -dm * up * t / 2
    Dt(9) = -dm * Upp / 4
    Dt(10) = -dp * Upp / 4
    Dt(11) = dp * Upp / 4
    Dt(12) = dm * Upp / 4
    Dt(13) = dm * um * (s + t + u + 1.0# + t) / 8
    Dt(14) = -Dnp * um / 4
    Dt(15) = dp * um * (-s + t + u + 1.0# + t) / 8
    Dt(16) = -dp * um * t / 2
    Dt(17) = dp * um * (s + t - u - 1.0# + t) / 8
    Dt(18) = Dnp * um / 4
    Dt(19) = dm * um * (-s + t - u - 1.0# + t) / 8
    Dt(20) = -dm * um * t / 2
    '
    Du(1) = dm * tm * (-s - t + u - 1.0# + u) / 8
    Du(2) = Dnp * tm / 4
    Du(3) = dp * tm * (s - t + u - 1.0# + u) / 8
    Du(4) = dp * Tpp / 4
    Du(5) = dp * tp * (s + t + u - 1.0# + u) / 8
    Du(6) = Dnp * tp / 4
    Du(7) = dm * tp * (-s + t + u - 1.0# + u) / 8
    Du(8) = dm * Tpp / 4
    Du(9) = -dm * tm * u / 2
    Du(10) = -dp * tm * u / 2
    Du(11) = -dp * tp * u / 2
    Du(12) = -dm * tp * u / 2
    Du(13) = dm * tm * (s + t + u + 1.0# + u) / 8
    Du(14) = -Dnp * tm / 4
    Du(15) = dp * tm * (-s + t + u + 1.0# + u) / 8
    Du(16) = -dp * Tpp / 4
    Du(17) = dp * tp * (-s - t + u + 1.0# + u) / 8
    Du(18) = -Dnp * tp / 4
    Du(19) = dm * tp * (s - t + u + 1.0# + u) / 8
    Du(20) = -dm * Tpp / 4
End Sub

''' <summary>
''' Builds a new node numbering kcbuf, the new number of each node, from the keys in kbuf. Nodes are
''' sorted on the global Xdata, Ydata or Zdata chosen by kbuf(1), ties are refined by MiniSort2
''' using xbuf, ybuf and zbuf, and each node receives its rank. Example: primary values 3, 1, 2 for
''' nodes 1, 2, 3 sort to 2, 3, 1, so kcbuf(2) = 1, kcbuf(3) = 2 and kcbuf(1) = 3.
''' </summary>
Public Sub ShellSort2(kbuf() As Integer, ByRef kcbuf() As Integer, ByVal xbuf() As Single, _
                    ByVal ybuf() As Single, ByVal zbuf() As Single)
    Dim kdata(Npoint) As Integer, sortdata(Npoint) As Single
    Dim i, ic As Integer
    '
    '   kcbuf=節点の新しい番号
    '
    ic = kbuf(1)
    '
    '   データ作成
    '
    Select Case ic
        Case 1
            For i = 1 To Npoint
                kdata(i) = i
                sortdata(i) = Xdata(i)
            Next i
        Case 2
            For i = 1 To Npoint
                kdata(i) = i
                sortdata(i) = Ydata(i)
            Next i
        Case 3
            For i = 1 To Npoint
                kdata(i) = i
                sortdata(i) = Zdata(i)
            Next i
    End Select
    '
    '   Shell sort
    '
    Call ShellSortStd(Npoint, kdata, sortdata)
    '
    '   Arrange
    '
    Call MiniSort2(kbuf, kdata, sortdata, xbuf, ybuf, zbuf)
    '
    '   データ変換
    '
    For i = 1 To Npoint
        kcbuf(kdata(i)) = i
    Next i
End Sub

''' <summary>
''' Sorts work(1..nx) in ascending order by Shell sort, halving the gap from nx \ 2 down to 1 and
''' doing a gapped insertion sort at each gap. nsort moves with work so each key keeps its tag, and
''' equal keys may be reordered. For nx ≤ 1 nothing is sorted; nx = 10 uses gaps 5, 2, 1.
''' </summary>
Public Sub ShellSortStd(ByVal nx As Integer, ByRef nsort() As Integer, ByRef work() As Single)
    Dim i, j, k, g As Integer, h As Single
    '
    '   nsort()    :ソート番号
    '   work()  :ソート基本データ
    '   nx      :データ数
    '   g       :ギャップ数
    '   h       :ワーク
    '
    '   Calcurate gap knumber
    '
    g = nx
    Do While g > 1
        g = g \ 2
        '
        '   Sub work
        '
        For k = g + 1 To nx
            h = work(k) : j = nsort(k) : i = k - g
            While work(i) >= h
                work(i + g) = work(i) : nsort(i + g) = nsort(i)
                ' The check on i comes right after the step, so work(0) is never compared.
                i = i - g : If i <= 0 Then Exit While
            End While
            work(i + g) = h
            nsort(i + g) = j
        Next
    Loop
End Sub

''' <summary>
''' Fills kbuf(1..8) with the nodes of face kb of element ib, in order around the face with corners
''' in the odd slots. Face 1 is the u = +1 layer (nodes 1 to 8), and face 2 is the u = −1 layer
''' walked the other way round. Faces 3 to 6 are the four sides, each running from a u = +1 corner
''' down through a u = 0 midside node, along the u = −1 layer, and back up.
''' </summary>
Public Sub SurfaceSet(ByVal ib As Integer, ByVal kb As Integer, ByRef kbuf() As Integer)
    '
    '  kb番目の面に、ib番要素の節点８個を入れる
    '
    Select Case kb
        Case 1
            kbuf(1) = NNelem(ib, 1) : kbuf(2) = NNelem(ib, 2)
            kbuf(3) = NNelem(ib, 3) : kbuf(4) = NNelem(ib, 4)
            kbuf(5) = NNelem(ib, 5) : kbuf(6) = NNelem(ib, 6)
            kbuf(7) = NNelem(ib, 7) : kbuf(8) = NNelem(ib, 8)
        Case 2
            kbuf(1) = NNelem(ib, 13) : kbuf(2) = NNelem(ib, 20)
            kbuf(3) = NNelem(ib, 19) : kbuf(4) = NNelem(ib, 18)
            kbuf(5) = NNelem(ib, 17) : kbuf(6) = NNelem(ib, 16)
            kbuf(7) = NNelem(ib, 15) : kbuf(8) = NNelem(ib, 14)
        Case 3
            kbuf(1) = NNelem(ib, 1) : kbuf(2) = NNelem(ib, 9)
            kbuf(3) = NNelem(ib, 13) : kbuf(4) = NNelem(ib, 14)
            kbuf(5) = NNelem(ib, 15) : kbuf(6) = NNelem(ib, 10)
            kbuf(7) = NNelem(ib, 3) : kbuf(8) = NNelem(ib, 2)
        Case 4
            kbuf(1) = NNelem(ib, 5) : kbuf(2) = NNelem(ib, 11)
            kbuf(3) = NNelem(ib, 17) : kbuf(4) = NNelem(ib, 18)
            kbuf(5) = NNelem(ib, 19) : kbuf(6) = NNelem(ib, 12)
            kbuf(7) = NNelem(ib, 7) : kbuf(8) = NNelem(ib, 6)
        Case 5
            kbuf(1) = NNelem(ib, 3) : kbuf(2) = NNelem(ib, 10)
            kbuf(3) = NNelem(ib, 15) : kbuf(4) = NNelem(ib, 16)
            kbuf(5) = NNelem(ib, 17) : kbuf(6) = NNelem(ib, 11)
            kbuf(7) = NNelem(ib, 5) : kbuf(8) = NNelem(ib, 4)
        Case 6
            kbuf(1) = NNelem(ib, 7) : kbuf(2) = NNelem(ib, 12)
            kbuf(3) = NNelem(ib, 19) : kbuf(4) = NNelem(ib, 20)
            kbuf(5) = NNelem(ib, 13) : kbuf(6) = NNelem(ib, 9)
            kbuf(7) = NNelem(ib, 1) : kbuf(8) = NNelem(ib, 8)
    End Select
End Sub

''' <summary>
''' Writes into planevec(1..3) the unit normal of the plane through the first three points: (P2 −
''' P1) × (P3 − P1) divided by its length. planevec is ByVal, but it is an array reference, so the
''' caller sees the values. Collinear points give a zero length and non-finite results.
''' </summary>
Public Sub SurfaceVector(ByVal planevec() As Single, ByVal xbuf() As Single, _
                         ByVal ybuf() As Single, ByVal zbuf() As Single)
    Dim p1, p2, p3, ab As Single
    '
    '   単位法線ベクトルの成分を求める
    '
    p1 = (ybuf(2) - ybuf(1)) * (zbuf(3) - zbuf(1))
    p1 = p1 - (zbuf(2) - zbuf(1)) * (ybuf(3) - ybuf(1))
    p2 = (zbuf(2) - zbuf(1)) * (xbuf(3) - xbuf(1))
    p2 = p2 - (xbuf(2) - xbuf(1)) * (zbuf(3) - zbuf(1))
    p3 = (xbuf(2) - xbuf(1)) * (ybuf(3) - ybuf(1))
    p3 = p3 - (ybuf(2) - ybuf(1)) * (xbuf(3) - xbuf(1))
    ab = Math.Sqrt(p1 * p1 + p2 * p2 + p3 * p3)
    planevec(1) = p1 / ab
    planevec(2) = p2 / ab
    planevec(3) = p3 / ab
End Sub

''' <summary>
''' Lists the faces marked 0 in KSelem on the drawn elements in k1..k2 into KEorder and KSorder
''' (NSdraw entries), then orders them for painting from farthest to nearest. The first pass only
''' counts, so that the arrays can be sized.
''' </summary>
Public Sub SurfSort(ByVal k1 As Integer, ByVal k2 As Integer)
    Dim i, j, k, ia, ja, ib, jb, ka, ic, je1, je2 As Integer
    Dim kjdg As Integer, item(8) As Integer
    '
    If KindElem = 0 Then
        je1 = 6 : je2 = 8
    End If
    NSdraw = 0
    For i = k1 To k2
        If KdrawElem(i) <= 0 Then GoTo cont200
        For ic = 1 To je1
            If KSelem(i, ic) <> 0 Then GoTo cont210
            NSdraw = NSdraw + 1             ' 表で見える面数
cont210:
        Next ic
cont200:
    Next i
    ReDim KEorder(NSdraw), KSorder(NSdraw)
    '
    '   見える面の要素番号と面番号
    '
    ka = 0
    For i = k1 To k2
        If KdrawElem(i) <= 0 Then GoTo cont220
        For ic = 1 To je1
            If KSelem(i, ic) <> 0 Then GoTo cont230
            ka = ka + 1
            KEorder(ka) = i
            KSorder(ka) = ic        '   要素面
cont230:
        Next ic
cont220:
    Next i
    '
    '   距離の大きさ（遠いほうから）
    '
    For i = 1 To NSdraw - 1
        ' Selection-style ordering. Position i keeps its face while DistComp says the other face
        ' is nearer, and swaps with face j whenever the face at i is nearer, so the farthest faces
        ' move to the front. After a swap, KsurfPoint is refilled with the new base's nodes
        ' because DistComp reads the base face from it. The work grows with the square of NSdraw.
        ia = KEorder(i) : ja = KSorder(i)      '   ソートのベース
        If KindElem = 0 Then SurfaceSet(ia, ja, KsurfPoint)
        For j = i + 1 To NSdraw
            ib = KEorder(j) : jb = KSorder(j)
            '
            '   遠近判定
            '
            If KindElem = 0 Then SurfaceSet(ib, jb, item)
            DistComp(kjdg, item)
            If kjdg <> 0 Then GoTo cont210B   '   kjdg=0:ベースが手前にある
            KEorder(i) = ib : KSorder(i) = jb
            KEorder(j) = ia : KSorder(j) = ja
            ia = ib : ja = jb
            For k = 1 To je2
                KsurfPoint(k) = item(k)
            Next k
cont210B:
        Next j
    Next i
End Sub

''' <summary>
''' Reads the structure, data and result file names from FEM3Vib.tmp, one per line, in the order
''' TmpFileOut writes them. A missing file jumps to ErrorHandler and leaves the names unchanged.
''' </summary>
Public Sub TmpFileIn()
    Dim StFile As String
    '
    StFile = DirOpen + "\FEM3Vib.tmp"
    On Error GoTo ErrorHandler
    Dim reader As New StreamReader(StFile)
    '
    '［構造ファイル名］
    '
    Fstruct = reader.ReadLine()
    '
    '［データファイル名］
    '
    Fm = reader.ReadLine()
    '
    '［計算結果ファイル名］
    '
    Fy = reader.ReadLine()
    reader.Close()
    Exit Sub
    '
    '   データファイルなしの場合
    '
ErrorHandler:
    Exit Sub
End Sub

''' <summary>
''' Writes the three file names in the order TmpFileIn reads them.
''' </summary>
Public Sub TmpFileOut()
    Dim StFile As String
    '
    StFile = DirOpen + "\FEM3Vib.tmp"
    Dim writer As New StreamWriter(StFile)
    '
    '［構造ファイル名］
    '
    writer.WriteLine(Fstruct)
    '
    '［データファイル名］
    '
    writer.WriteLine(Fm)
    '
    '［計算結果ファイル名］
    '
    writer.WriteLine(Fy)
    writer.Close()
End Sub

''' <summary>
''' With ktim ≤ 0, records the current time in Timst. With ktim &gt; 0, formats the whole seconds
''' since Timst as hours, minutes and seconds. Example: 3725 seconds gives " 1h 2min 5s", with a
''' space before each number because Str puts one before non-negative values.
''' </summary>
Public Sub TimCal(ByRef ktim As Integer, ByRef timn As String)
    '
    Dim a As Date, d, hh, mm, ss As Single
    '
    '   時間計測
    '
    a = Now
    If ktim > 0 Then
        d = DateDiff(DateInterval.Second, Timst, a)
        hh = VB.Int(d / 3600.0!) : d = d - hh * 3600.0!
        mm = VB.Int(d / 60.0!) : d = d - mm * 60.0!
        ss = VB.Int(d)
        timn = Str(hh) + "h" + Str(mm) + "min" + Str(ss) + "s"
    Else
        Timst = a
    End If
End Sub

''' <summary>
''' Replaces tr2buf with tr2buf × tr1buf, tr1buf on the right. tr2buf is copied to cc first because
''' its entries are overwritten while the product still needs them.
''' </summary>
Public Sub TmatMulti(ByRef tr1buf As Single(,), ByRef tr2buf As Single(,))
    Dim i, j, k As Integer, b As Single, cc(4, 4) As Single
    '
    '   tr2buf   :　tr1bufを右から掛ける行列
    '   cc       : tr2bufのコピー
    '
    For i = 1 To 4
        For j = 1 To 4
            cc(i, j) = tr2buf(i, j)
        Next j
    Next i
    '
    '   マトリックスの掛け算
    '
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + cc(i, k) * tr1buf(k, j)
            Next k
            tr2buf(i, j) = b
        Next j
    Next i
End Sub

''' <summary>
''' Sets TransMat = T · Rx(xr) · Ry(yr) · Rz(zr), with angles in degrees and T a translation by (xs,
''' ys, zs). Applied to a point, this rotates about z, then y, then x, and then translates. Example:
''' xr = 90 with the other angles 0 turns (0, 1, 0) into about (0, 0, 1) before the shift.
''' </summary>
Public Sub TmatrixCalA(ByVal xs As Single, ByVal ys As Single, ByVal zs As Single, ByVal xr As Single, _
                        ByVal yr As Single, ByVal zr As Single)
    '
    '   初期配置行列計算
    '   回転中心（xs,ys,zs)
    '   回転角(xr,yr,zr)
    '
    Dim rm(4, 4), rma(4, 4), rmb(4, 4), rmc(4, 4) As Single
    Dim i, j, k As Integer, p, q, a, b, c As Single
    '
    ReDim TransMat(4, 4)
    '
    '   角度を弧度に変えて置く
    '
    p = Math.PI / 180.0#
    c = xr * p : b = yr * p : a = zr * p
    '
    '   初期化
    '
    For i = 1 To 4
        rm(i, i) = 1.0#
    Next i
    rm(1, 4) = xs : rm(2, 4) = ys : rm(3, 4) = zs
    q = Math.Cos(c) : p = Math.Sin(c)
    rma(1, 1) = 1.0# : rma(2, 2) = q : rma(2, 3) = -p
    rma(3, 2) = p : rma(3, 3) = q : rma(4, 4) = 1.0#
    q = Math.Cos(b) : p = Math.Sin(b)
    rmb(1, 1) = q : rmb(1, 3) = p : rmb(2, 2) = 1.0#
    rmb(3, 1) = -p : rmb(3, 3) = q : rmb(4, 4) = 1.0#
    q = Math.Cos(a) : p = Math.Sin(a)
    rmc(1, 1) = q : rmc(1, 2) = -p : rmc(2, 1) = p : rmc(2, 2) = q
    rmc(3, 3) = 1.0# : rmc(4, 4) = 1.0#
    '
    '   Rm*Rma*Rmb*Rmc
    '
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + rm(i, k) * rma(k, j)
            Next k
            TransMat(i, j) = b
        Next j
    Next i
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + TransMat(i, k) * rmb(k, j)
            Next k
            rm(i, j) = b
        Next j
    Next i
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + rm(i, k) * rmc(k, j)
            Next k
            TransMat(i, j) = b
        Next j
    Next i
End Sub

''' <summary>
''' Builds the same rotation product Rx(xr) · Ry(yr) · Rz(zr) as TmatrixCalA, without the
''' translation, into trbuf; trbuf also holds the intermediate product along the way.
''' </summary>
Public Sub TmatrixCalD(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, ByRef trbuf(,) As Single)
    Dim rm(4, 4), rma(4, 4), rmb(4, 4), rmc(4, 4) As Single
    Dim i, j, k As Integer, p, q, a, b, c As Single
    '
    '   回転角(xr,yr,zr)
    '
    p = Math.PI / 180.0#
    c = xr * p : b = yr * p : a = zr * p
    '
    '   初期化
    '
    For i = 1 To 4
        rm(i, i) = 1.0#
    Next i
    q = Math.Cos(c) : p = Math.Sin(c)
    rma(1, 1) = 1.0# : rma(2, 2) = q : rma(2, 3) = -p
    rma(3, 2) = p : rma(3, 3) = q : rma(4, 4) = 1.0#
    q = Math.Cos(b) : p = Math.Sin(b)
    rmb(1, 1) = q : rmb(1, 3) = p : rmb(2, 2) = 1.0#
    rmb(3, 1) = -p : rmb(3, 3) = q : rmb(4, 4) = 1.0#
    q = Math.Cos(a) : p = Math.Sin(a)
    rmc(1, 1) = q : rmc(1, 2) = -p : rmc(2, 1) = p : rmc(2, 2) = q
    rmc(3, 3) = 1.0# : rmc(4, 4) = 1.0#
    '
    '   Rm*Rma*Rmb*Rmc
    '
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + rm(i, k) * rma(k, j)
            Next k
            trbuf(i, j) = b
        Next j
    Next i
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + trbuf(i, k) * rmb(k, j)
            Next k
            rm(i, j) = b
        Next j
    Next i
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + rm(i, k) * rmc(k, j)
            Next k
            trbuf(i, j) = b
        Next j
    Next i
End Sub

''' <summary>
''' Builds the product of the three rotations with negated angles, Rx(−xr) · Ry(−yr) · Rz(−zr),
''' multiplied in the same order as in TmatrixCalD, into trbuf.
''' </summary>
Public Sub TmatrixCalE(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, ByRef trbuf(,) As Single)
    '
    '   回転角(xr,yr,zr)の逆回転
    '
    Dim rm(4, 4), rma(4, 4), rmb(4, 4), rmc(4, 4) As Single
    Dim i, j, k As Integer, p, q, a, b, c As Single
    '
    '   角度を弧度に変えて置く
    '
    p = Math.PI / 180.0#
    c = xr * p : b = yr * p : a = zr * p
    '
    '   初期化
    '
    For i = 1 To 4
        rm(i, i) = 1.0#
    Next i
    q = Math.Cos(c) : p = Math.Sin(c)
    rma(1, 1) = 1.0# : rma(2, 2) = q : rma(2, 3) = p
    rma(3, 2) = -p : rma(3, 3) = q : rma(4, 4) = 1.0#
    q = Math.Cos(b) : p = Math.Sin(b)
    rmb(1, 1) = q : rmb(1, 3) = -p : rmb(2, 2) = 1.0#
    rmb(3, 1) = p : rmb(3, 3) = q : rmb(4, 4) = 1.0#
    q = Math.Cos(a) : p = Math.Sin(a)
    rmc(1, 1) = q : rmc(1, 2) = p : rmc(2, 1) = -p : rmc(2, 2) = q
    rmc(3, 3) = 1.0# : rmc(4, 4) = 1.0#
    '
    '   Rm*Rma*Rmb*Rmc
    '
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + rm(i, k) * rma(k, j)
            Next k
            trbuf(i, j) = b
        Next j
    Next i
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + trbuf(i, k) * rmb(k, j)
            Next k
            rm(i, j) = b
        Next j
    Next i
    For i = 1 To 4
        For j = 1 To 4
            b = 0.0#
            For k = 1 To 4
                b = b + rm(i, k) * rmc(k, j)
            Next k
            trbuf(i, j) = b
        Next j
    Next i
End Sub

''' <summary>
''' UFileA(0) holds the new name. If it is found in slots 1–6, it moves to slot 1 and the entries
''' above it shift down to fill its place. Otherwise all entries shift down one and slot 6 is
''' dropped. The list is saved at once.
''' </summary>
Public Sub UFileAddA()
    ' Example: with slots 1 to 6 holding a to f, opening c gives c, a, b, d, e, f, and opening a
    ' new name g gives g, a, b, c, d, e.
    Dim J As Integer, k As Integer, Jold As Integer
    '
    Jold = 0
    For J = 1 To 6
        If UFileA(J) = UFileA(0) Then
            For k = J - 1 To 0 Step -1
                UFileA(k + 1) = UFileA(k)
            Next k
            Jold = 1
            Exit For
        End If
    Next J
    '
    If Jold = 0 Then
        For J = 5 To 0 Step -1
            UFileA(J + 1) = UFileA(J)
        Next J
    End If
    '
    Call UseFileAOut()
End Sub

''' <summary>
''' The same update as UFileAddA, applied to UFileB and saved through UseFileBOut.
''' </summary>
Public Sub UFileAddB()
    Dim J As Integer, k As Integer, Jold As Integer
    '
    Jold = 0
    For J = 1 To 6
        If UFileB(J) = UFileB(0) Then
            For k = J - 1 To 0 Step -1
                UFileB(k + 1) = UFileB(k)
            Next k
            Jold = 1
            Exit For
        End If
    Next J
    '
    If Jold = 0 Then
        For J = 5 To 0 Step -1
            UFileB(J + 1) = UFileB(J)
        Next J
    End If
    '
    Call UseFileBOut()
End Sub

''' <summary>
''' Loads FEM3VUFileA.tmp line by line into UFileA, starting at slot 1. Any error, from a missing
''' file to a seventh line past the end of the array, jumps to ErrorHandler and keeps the slots read
''' so far.
''' </summary>
Public Sub UseFileAIn()
    Dim StFile As String
    '
    StFile = DirOpen + "\FEM3VUFileA.tmp"
    On Error GoTo ErrorHandler
    '
    Dim reader As New StreamReader(StFile)
    Dim j As Integer = 0
    While reader.Peek <> -1
        j = j + 1
        UFileA(j) = reader.ReadLine
    End While
    '
    reader.Close()
    Exit Sub
ErrorHandler:
End Sub

''' <summary>
''' Saves slots 1 to 6 of UFileA, one per line, stopping at the first empty slot.
''' </summary>
Public Sub UseFileAOut()
    Dim StFile As String, J As Integer
    '
    StFile = DirOpen + "\FEM3VUFileA.tmp"
    Dim writer As New StreamWriter(StFile)
    For J = 1 To 6
        If UFileA(J) = "" Then Exit For
        writer.WriteLine(UFileA(J))
    Next J
    writer.Close()
End Sub

''' <summary>
''' Same as UseFileAIn, for UFileB and FEM3VUFileB.tmp.
''' </summary>
Public Sub UseFileBIn()
    Dim StFile As String
    '
    StFile = DirOpen + "\FEM3VUFileB.tmp"
    On Error GoTo ErrorHandler
    '
    Dim reader As New StreamReader(StFile)
    Dim j As Integer = 0
    While reader.Peek <> -1
        j = j + 1
        UFileB(j) = reader.ReadLine
    End While
    '
    reader.Close()
    Exit Sub
ErrorHandler:
End Sub

''' <summary>
''' Same as UseFileAOut, for UFileB and FEM3VUFileB.tmp.
''' </summary>
Public Sub UseFileBOut()
    Dim StFile As String, J As Integer
    '
    StFile = DirOpen + "\FEM3VUFileB.tmp"
    Dim writer As New StreamWriter(StFile)
    For J = 1 To 6
        If UFileB(J) = "" Then Exit For
        writer.WriteLine(UFileB(J))
    Next J
    writer.Close()
End Sub

''' <summary>
''' Converts a model point to pixels in place. x grows rightward from Xlower and y grows upward from
''' the bottom edge Yupper, scaled by XYscale, with Cfix correcting one axis; MouseCalc and
''' MouseCalcS reverse it. Example with Cfix = 1, XYscale = 4, Xlower = 50 and XaxisMin = −10: x =
''' 10 maps to 20 × 4 + 50 = 130.
''' </summary>
Public Sub XYCalc(ByRef xb As Single, ByRef yb As Single)
    Dim ab, bb As Single
    '
    ab = xb - XaxisMin : bb = yb - YaxisMin
    If Cfix < 1.0# Then
        xb = ab * XYscale + Xlower
        yb = Yupper - bb * XYscale * Cfix
    Else
        xb = ab * XYscale / Cfix + Xlower
        yb = Yupper - bb * XYscale
    End If
End Sub

End Module
