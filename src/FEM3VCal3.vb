''' <summary>
''' Computes natural frequencies and mode shapes of a three-dimensional solid finite-element model
''' inside a Windows form, and draws progress text in two picture boxes as it goes. The Load handler
''' drives the run. MatrixMake numbers the degrees of freedom, lays out a skyline profile and
''' assembles stiffness, mass and damping. InitialSet and AmatSet or AmatSet2 then build the
''' eigenproblem matrix, which Jacobi, Lanczos plus Jacobi, or Arnoldi plus Householder and double
''' QR reduce to eigenvalues. EVecCalc solves one linear system per eigenvalue for its vector, and
''' ResFileU, EigenOut, EVecOut and Verification write the results. Most routines share the single
''' working array Amatrix and overwrite it stage by stage, so the call order in the Load handler
''' must be kept.
''' </summary>
Public Class FEM3VCal3

    ''' <summary>
    ''' Designer-required constructor; InitializeComponent must run before any control, such as the
    ''' picture boxes used for progress, is touched.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化を InitializeComponent() 呼び出しの後で追加します。

    End Sub

    '３次元弾性解析プログラム（モード解析関連）

    '【グローバル変数の宣言】
    '  行列処理を伴うモジュールで共有する変数の宣言
    '     Mband   : 行列 A の半帯幅
    '     Nbound  : 境界条件の総数
    '     NBvar   : 境界条件を与える自由度の総数
    '     KBfix() : 拘束される自由度番号（全自由度に対する）
    '     VBfix() : 拘束される自由度の境界条件（全自由度に対する）
    '     Lcomp() : 全体自由度と有効自由度との対応表
    '               （Lcomp(I) <= 0 の場合は拘束されている自由度である。）
    '     Neff    : 境界条件を与えた後の全体自由度
    '     NumEff  : 対称マトリックスとして非零要素を蓄えるための必要配列変数の数
    '     Idiag() : 対角要素の配列変数上の番号
    '     Kiter   : イタレーションの実際の回数
    '     KOrder  : 求める固有値の順序の指定符号
    '       KOrder = 0  : 大きい方から小さいものの順
    '              < 0  : 逆行列を用いて最小固有値から順
    '     Rmyu1(),Rmyu2() : 固有値の実数部および虚数部
    '     Efreq()  : 固有振動数
    '     Evector() : 固有ベクトル
    '     ZError() : 固有ベクトルの検証誤差
    '     RKmatb(), RMmatb(), Cmatb() : 剛性、質量、減衰マトリックスの要素

    Private Cmax As Single
    ''' <summary>
    ''' Zero tolerance for matrix elements, recomputed from the largest element times RateEps by
    ''' DoubleQR and JacobiCalc. QRCalc tests convergence against it, and ElimCalc scales it by
    ''' RateExe to decide whether a rotation is worth doing.
    ''' </summary>
    Private Epsa As Double
    ''' <summary>
    ''' Set only in InitialSet: -1 for Lanczos or Arnoldi runs with KindOrder below zero, otherwise
    ''' 0. AmatSet, AmatSet2, Arnordi2, Balance2 and the Load handler branch on it.
    ''' </summary>
    Private KOrder As Integer
    ''' <summary>
    ''' Each QRCalc and JacobiCalc call resets it, so it holds the count of the latest call only.
    ''' </summary>
    Private Kiter As Integer
    ''' <summary>
    ''' Set from the renumbering in MatrixMake. Solver2 and the band loops in AmatSet2 and EvecCalc2
    ''' look no farther than Mband - 1 entries beyond the diagonal, so it must cover the tallest
    ''' skyline column.
    ''' </summary>
    Private Mband As Integer
    ''' <summary>
    ''' Counted from the nonzero direction flags in Jdirect; it sizes KBfix and VBfix.
    ''' </summary>
    Private NBvar As Integer
    Private Nbound As Integer
    ''' <summary>
    ''' Total stored length of the skyline profile, the last value written to Idiag, and the length
    ''' of RKmatb, Cmatb and TKmatb.
    ''' </summary>
    Private NumEff As Integer
    ''' <summary>
    ''' Order of the reduced matrix for Lanczos and Arnoldi. It starts at NumLmax and shrinks when
    ''' the process breaks down early. Arnoldi keeps it even.
    ''' </summary>
    Private NumL As Integer
    ''' <summary>
    ''' Number of diagonal entries that EigenSet scans: twice the wanted count, capped in the Load
    ''' handler.
    ''' </summary>
    Private NumMax As Integer
    Private RKmax As Single
    Private RMmax As Single
    ''' <summary>
    ''' Opened by ResFileU and written by EigenOut, EVecOut and Verification. It is closed at the
    ''' end of the Load handler, so nothing may write through it before ResFileU runs.
    ''' </summary>
    Private SwK As System.IO.StreamWriter
    Private Neff As Integer
    ''' <summary>
    ''' Order of the first-order problem, 2·Norder, when KindEigen is 2. InitialSet, AmatSet2 and
    ''' AmatIn set it.
    ''' </summary>
    Private NN As Integer
    Private ZError() As Single
    ''' <summary>
    ''' Diagonal coefficients of the Lanczos tridiagonal matrix, indexed 1..NumL.
    ''' </summary>
    Private Alpha() As Double
    ''' <summary>
    ''' Off-diagonal Lanczos coefficients. Beta(0) stays 0, so the first recurrence step and the
    ''' tridiagonal assembly get no term from before the first vector.
    ''' </summary>
    Private Beta() As Double
    ''' <summary>
    ''' One row per merged boundary condition after sorting by node. A nonzero entry fixes that
    ''' direction, Vdirect holds the value and Nrest the node number.
    ''' </summary>
    Private Jdirect(,) As Integer
    Private Nrest() As Integer
    ''' <summary>
    ''' Idiag(0) stays 0, so column 1 starts at position 1. Column J occupies positions
    ''' Idiag(J-1)+1..Idiag(J), holding rows J-(Idiag(J)-Idiag(J-1))+1 through J. Entry (i, j) with
    ''' i ≤ j therefore sits at Idiag(j) - j + i.
    ''' </summary>
    Private Idiag() As Integer
    Private KBfix() As Integer
    Private Lcomp() As Integer
    ''' <summary>
    ''' Shared working matrix, reallocated and overwritten by nearly every stage from setup through
    ''' eigenvector solution.
    ''' </summary>
    Private Amatrix(,) As Double
    ''' <summary>
    ''' Shifted matrix that QRCalc reduces to triangular form with Givens rotations; BmatSet
    ''' allocates it.
    ''' </summary>
    Private Bmatrix(,) As Double
    ''' <summary>
    ''' Product of the row rotations applied to Bmatrix; DoubleQR allocates it and releases it at
    ''' the end.
    ''' </summary>
    Private Qmatrix(,) As Double
    Private Tmatrix(,) As Double
    Private RKmatb() As Single
    Private RMmatb() As Single
    Private Cmatb() As Single
    Private Rmyu1() As Double
    Private Rmyu2() As Double
    Private Efreq() As Single
    ''' <summary>
    ''' Working skyline copy that Solver1 factors in place into Uᵀ·D·U, so RKmatb itself stays
    ''' untouched.
    ''' </summary>
    Private TKmatb() As Double
    ''' <summary>
    ''' Holds the right-hand side and then the solution for GausCalc. For a complex vector, the real
    ''' part is in 1..Norder and the imaginary part in Norder+1..2·Norder.
    ''' </summary>
    Private Evector() As Double
    Private VBfix() As Double
    Private Vdirect(,) As Single
    ''' <summary>
    ''' Diagonal of the identity block of the first-order matrix, which is never stored in Amatrix.
    ''' It starts at 1 and Balance2 rescales it.
    ''' </summary>
    Private Dstd() As Single
    ''' <summary>
    ''' Strain–displacement matrix, Nstress rows by Nvar columns, refilled at each Gauss point.
    ''' </summary>
    Private B(,) As Single
    ''' <summary>
    ''' Isotropic stress–strain matrix, rebuilt only when the material changes.
    ''' </summary>
    Private D(,) As Single
    ''' <summary>
    ''' Product D·B at the current Gauss point.
    ''' </summary>
    Private Db(,) As Single
    ''' <summary>
    ''' Element stiffness; only its upper triangle is accumulated and read.
    ''' </summary>
    Private Ek(,) As Double

    ''' <summary>
    ''' Completes one double-shift QR step. Qmatrix holds the product of the row rotations that
    ''' ElimCalc applied to Bmatrix, so forming Qmatrix·A·Qmatrixᵀ is an orthogonal similarity that
    ''' keeps the eigenvalues of the leading nmatp block of Amatrix.
    ''' </summary>
    Private Sub AmatCalc(ByVal nmatp As Integer)

        Dim I, L As Integer
        Dim J As Integer
        Dim Sum As Double
        Dim Bndash(,) As Double

        '「QRCalc」の中で実行される。QRCalc を複雑にしない
        '目的でこのサブルーチンを設けた。

        '行列を Q で直交変換する （Ａ行列 <== QT * A * Q）

        ReDim Bndash(nmatp, nmatp)

        '   Ｗ行列 ＜== A * Q
        For I = 1 To nmatp
            For J = 1 To nmatp
                Sum = 0.0#
                For L = 1 To nmatp
                    ' Qmatrix is indexed (J, L) rather than (L, J), so this pass multiplies by the
                    ' transpose of the stored rotation product.
                    Sum = Sum + Amatrix(I, L) * Qmatrix(J, L)
                Next L
                Bndash(I, J) = Sum
            Next J
        Next I

        '   Ａ行列 ＜== Ｑ * Ｗ行列
        For I = 1 To nmatp
            For J = 1 To nmatp
                Sum = 0.0#
                For L = 1 To nmatp
                    Sum = Sum + Qmatrix(I, L) * Bndash(L, J)
                Next L
                ' Amatrix can be overwritten in place because the whole intermediate product is
                ' held in Bndash.
                Amatrix(I, J) = Sum
            Next J
        Next I

    End Sub

    ''' <summary>
    ''' Reads the matrix back in the layout that AmatOut writes. Input takes comma-separated fields
    ''' regardless of line breaks, so AmatOut's ten-field lines need no special handling.
    ''' </summary>
    Private Sub AmatIn()

        '【機能】 中間ファイル（FMid）にあらかじめ書き出しておいた
        '         行列 Ａ を読み込み、行列 Ａ を定義する。

        Dim S, S2 As String
        Dim K, KK, Nca As Integer
        Dim AA As Integer
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush
        Dim KFile As Integer

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)
        ' When A is read from the file, AmatSet2 is skipped. For KindEigen 2 this branch therefore
        ' sets NN and allocates TKmatb and Dstd itself, and each row then holds 2·Norder values
        ' followed by its Dstd entry.
        If KindEigen < 2 Then
            Nca = Norder
            ReDim Amatrix(Norder, Norder)
        Else
            NN = 2 * Norder
            Nca = NN
            ReDim TKmatb(NumEff)   'Allocate space for TK vector
            ReDim Amatrix(Norder, Nca)
            ReDim Dstd(Norder)
        End If
        S2 = ""
        S = "Ａ行列読み込み開始"
        Gbg1.Clear(System.Drawing.Color.White)
        Gbg1.DrawString(S, NgF, NgB, 1, 1)
        Call TimCal(1, S2)
        S = "経過時間" + S2
        Gbg2.Clear(System.Drawing.Color.White)
        Gbg2.DrawString(S, NgF, NgB, 1, 1)
        Application.DoEvents()
        KFile = FreeFile()
        FileOpen(KFile, FMid, OpenMode.Input)
        ' The title line and the label of the row-count line are read and discarded; KK receives
        ' the stored order.
        Input(KFile, S)
        Input(KFile, S)
        Input(KFile, KK)
        ' A stored order that differs from the current model ends the program, because the
        ' following loop would read rows of the wrong length.
        If KK <> Norder Then
            S = "中間ファイルの行列の行数が違います！"
            MsgBox(S, , "ファイルエラー")
            End
        End If
        ' Discards the column heading line.
        Input(KFile, S)
        For K = 1 To Norder
            ' AA takes the row number written at the start of each row; it is read but not
            ' checked.
            Input(KFile, AA)
            For KK = 1 To Nca
                Input(KFile, Amatrix(K, KK))
            Next KK
            If KindEigen = 2 Then Input(KFile, Dstd(K))
        Next K
        FileClose(KFile)
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Writes Amatrix, plus Dstd for KindEigen 2, to FMid so that a later run with KMidFile 1 can
    ''' read it. The row count goes on the second line so that AmatIn can reject a file made for
    ''' another model.
    ''' </summary>
    Private Sub AmatOut()

        '【機能】  行列 Ａ を書き出す。

        Dim S, S2 As String
        Dim K, KK, ICou As Integer
        Dim Mm, KFile As Integer
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)
        S2 = ""
        S = "Ａ行列書き出し開始"
        Gbg1.Clear(System.Drawing.Color.White)
        Gbg1.DrawString(S, NgF, NgB, 1, 1)
        Call TimCal(1, S2)
        S = "経過時間" + S2
        Gbg2.Clear(System.Drawing.Color.White)
        Gbg2.DrawString(S, NgF, NgB, 1, 1)
        Application.DoEvents()
        KFile = FreeFile()
        FileOpen(KFile, FMid, OpenMode.Output)
        S = "３次元振動解析の中間ファイル（Ａ行列）"
        WriteLine(KFile, S)
        S = "行列の行数"
        WriteLine(KFile, S, Norder)
        S = "行No.、行の各要素"
        If KindEigen < 2 Then
            Mm = Norder
        Else
            Mm = NN
            S = S + "、基本対角要素"
        End If
        WriteLine(KFile, S)
        For K = 1 To Norder
            S = Str(K)
            ' ICou counts the fields on the current text line and starts at 1 because the row
            ' number takes the first field; a line is printed whenever ten fields build up. With
            ' Norder 12 and KindEigen below 2, a row prints its number plus 9 values, then a
            ' second line with the last 3.
            ICou = 1
            For KK = 1 To Mm
                If ICou = 0 Then
                    S = Str(Amatrix(K, KK))
                Else
                    S = S + "," + Str(Amatrix(K, KK))
                End If
                ICou = ICou + 1
                If ICou = 10 Then
                    PrintLine(KFile, S)
                    S = ""
                    ICou = 0
                End If
            Next KK
            If KindEigen = 2 Then
                If ICou = 0 Then
                    S = Str(Dstd(K))
                Else
                    S = S + ",  " + Str(Dstd(K))
                End If
                ICou = ICou + 1
            End If
            ' Prints the partial last line. When a row ends exactly on a ten-field boundary, ICou
            ' is 0 and nothing extra is written.
            If ICou > 0 Then
                PrintLine(KFile, S)
            End If
        Next K
        FileClose(KFile)
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Expands the skyline stiffness into a full symmetric matrix and scales it on both sides by
    ''' the inverse square roots of the diagonal masses. The result is a symmetric matrix with the
    ''' eigenvalues of K·x = λ·M·x. Every RMmatb entry must be positive for the square root and the
    ''' division.
    ''' </summary>
    Private Sub AmatSet()

        '【機能】 固有値計算のための行列 Ａ を作成する。
        '         Ｍマトリックスは対角マトリックスを前提とする。よって、
        '         Ａ行列は標準形対称マトリックスである。

        Dim S, S2 As String
        Dim I, J, K As Integer
        Dim Bmm As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush
        Dim Did() As Double

        '行列 Ａ を作成する。

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)
        ReDim Did(Norder)
        ' Ends the program before the Norder×Norder allocation if free memory is too small.
        Call MemoryCheck(Norder, Norder)
        ReDim Amatrix(Norder, Norder)
        S2 = ""
        S = "Ａ行列設定開始"
        Gbg1.Clear(System.Drawing.Color.White)
        Gbg1.DrawString(S, NgF, NgB, 1, 1)
        Call TimCal(1, S2)
        S = "経過時間" + S2
        Gbg2.Clear(System.Drawing.Color.White)
        Gbg2.DrawString(S, NgF, NgB, 1, 1)
        Application.DoEvents()
        For J = 1 To Norder
            ' Walks column J of the skyline. I = J - (Idiag(J) - K) turns the storage position
            ' into a row number, so the last position K = Idiag(J) is the diagonal. Entries above
            ' the diagonal are mirrored to keep Amatrix symmetric.
            For K = Idiag(J - 1) + 1 To Idiag(J)
                I = J - (Idiag(J) - K)
                Amatrix(I, J) = RKmatb(K)
                If I < J Then
                    Amatrix(J, I) = RKmatb(K)
                End If
            Next K
        Next J
        ' Row scaling followed by column scaling gives A(i, j) = K(i, j) / sqrt(m_i·m_j). For
        ' example, K(1, 2) = 6 with masses 4 and 9 becomes 6 / (2·3) = 1.
        For I = 1 To Norder
            Bmm = 1.0# / Math.Sqrt(RMmatb(I))
            Did(I) = Bmm
            For J = 1 To Norder
                Amatrix(I, J) = Bmm * Amatrix(I, J)
            Next J
        Next I
        For I = 1 To Norder
            For J = 1 To Norder
                Amatrix(I, J) = Amatrix(I, J) * Did(J)
            Next J
        Next I
        ' With KOrder -1 the matrix is inverted, so the smallest eigenvalues of the original
        ' become the largest, which Lanczos finds first. Reciprocal later maps them back.
        If KOrder < 0 Then
            '求める固有値が最小固有値を初めとする場合
            Call InvMatCalc(Norder)
        End If
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the Norder stored rows of the first-order form of M·x'' + C·x' + K·x = 0; the
    ''' identity block is kept only as the diagonal Dstd. With KOrder 0 the full 2·Norder matrix is
    ''' [[0, Dstd], [-M⁻¹K, -M⁻¹C]]. Otherwise it is [[-K⁻¹C, -K⁻¹M], [Dstd, 0]], its inverse, whose
    ''' largest eigenvalues are the reciprocals of the smallest. Arnordi2 and Balance2 rebuild the
    ''' missing half from Dstd.
    ''' </summary>
    Private Sub AmatSet2()

        'Function : Ａ行列を計算する。
        '           Ｍマトリックスは対角マトリックスを前提とする。Ｋマトリックス
        '           は一般的な形のものであり、標準形ではない。よって、
        '           Ａ行列も一般的な形のものとなる。

        Dim S, S2 As String
        Dim I, J, K, L1, NumBM As Integer
        Dim Bmm As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)
        ReDim TKmatb(NumEff)   'Allocate space for TK vector
        S2 = ""
        NN = 2 * Norder
        NumBM = NN
        Call MemoryCheck(Norder, NumBM)
        ReDim Amatrix(Norder, NumBM)
        ReDim Dstd(Norder)
        For I = 1 To Norder
            ' Dstd starts as an exact identity block; Balance2 may rescale it later.
            Dstd(I) = 1.0#
        Next I

        S2 = ""
        S = "Ａ行列設定開始"
        Gbg1.Clear(System.Drawing.Color.White)
        Gbg1.DrawString(S, NgF, NgB, 1, 1)
        Call TimCal(1, S2)
        S = "経過時間" + S2
        Gbg2.Clear(System.Drawing.Color.White)
        Gbg2.DrawString(S, NgF, NgB, 1, 1)
        Application.DoEvents()
        If KOrder = 0 Then
            '求める固有値が大きい方から小さいものの順とする場合
            '初期設定
            For J = 1 To Norder
                For K = Idiag(J - 1) + 1 To Idiag(J)
                    I = J - (Idiag(J) - K)
                    ' The left half receives -K and the right half -C, both mirrored from the
                    ' upper skyline. The next loop divides each row by its diagonal mass, which is
                    ' all of M⁻¹ because M is diagonal.
                    Amatrix(I, J) = -RKmatb(K)
                    Amatrix(I, Norder + J) = -Cmatb(K)
                    If I < J Then
                        Amatrix(J, I) = -RKmatb(K)
                        Amatrix(J, Norder + I) = -Cmatb(K)
                    End If
                Next K
            Next J
            For I = 1 To Norder
                Bmm = 1.0F / RMmatb(I)
                For J = 1 To Norder
                    Amatrix(I, J) = Bmm * Amatrix(I, J)
                    Amatrix(I, Norder + J) = Bmm * Amatrix(I, Norder + J)
                Next J
            Next I
        Else
            Dim Buff() As Double
            '求める固有値が最小固有値を初めとする場合
            ReDim Buff(Norder)
            ' TKmatb gets a copy of the stiffness because Solver1 factors its argument in place,
            ' and RKmatb is still needed later.
            For I = 1 To NumEff
                TKmatb(I) = RKmatb(I)
            Next I
            Call Solver1(Norder)
            ' Each column J of C and of M is expanded to a full vector and solved against the
            ' factored K, giving column J of K⁻¹C and of K⁻¹M.
            For J = 1 To Norder
                For I = 1 To Norder
                    Buff(I) = 0.0#
                Next I
                For K = Idiag(J - 1) + 1 To Idiag(J)
                    I = J - (Idiag(J) - K)
                    Buff(I) = Cmatb(K)
                Next K
                ' Rows below J in column J of the symmetric C are stored in row J of later skyline
                ' columns L1. The search stops at J + Mband - 1, and the position test skips rows
                ' above the profile of column L1.
                If J < Norder Then
                    K = J + Mband - 1
                    If K > Norder Then K = Norder
                    For L1 = J + 1 To K
                        I = Idiag(L1) - (L1 - J)
                        If I > Idiag(L1 - 1) Then
                            Buff(L1) = Cmatb(I)
                        End If
                    Next L1
                End If
                Call Solver2(Mband, Norder, Buff)
                For I = 1 To Norder
                    Amatrix(I, J) = -Buff(I)
                Next I
                For I = 1 To Norder
                    Buff(I) = 0.0#
                Next I
                ' M is diagonal, so its column J has the single entry RMmatb(J).
                Buff(J) = RMmatb(J)
                Call Solver2(Mband, Norder, Buff)
                For I = 1 To Norder
                    Amatrix(I, Norder + J) = -Buff(I)
                Next I
            Next J
        End If

        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the Arnoldi process on the explicit nx×nx matrix in Amatrix. It builds an orthonormal
    ''' basis in Vmatrix and the NumL×NumL upper Hessenberg matrix Hmatrix, then copies Hmatrix over
    ''' the leading block of Amatrix. The Load handler uses it to reduce the small matrix again
    ''' after each Balance call.
    ''' </summary>
    Private Sub Arnordi(ByVal nx As Integer)

        'Function : Arnordi法による小行列のＨバーを作る。

        Dim I, J, K, L As Integer
        Dim uu_para As Integer
        Dim Sum, uu_norm As Double
        Dim Pmatrix() As Double
        Dim Hmatrix(,) As Double
        Dim Vmatrix(,) As Double
        Dim S, S2 As String
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        ReDim Pmatrix(nx)
        ReDim Hmatrix(NumL, NumL)
        ReDim Vmatrix(NumL, nx)

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        ' The starting vector has 1/sqrt(nx) in every component, so it already has unit length.
        uu_norm = 1.0# / Math.Sqrt(nx)
        For I = 1 To nx
            Vmatrix(1, I) = uu_norm
        Next I
        S = "小行列のArnoldi法"
        Gbg1.Clear(System.Drawing.Color.White)
        Gbg1.DrawString(S, NgF, NgB, 1, 1)
        Call TimCal(1, S2)
        S = "経過時間" + S2
        Gbg2.Clear(System.Drawing.Color.White)
        Gbg2.DrawString(S, NgF, NgB, 1, 1)

        uu_para = 0
        For K = 1 To NumL
            Try
                'step a and b
                For I = 1 To nx
                    Sum = 0.0#
                    For J = 1 To nx
                        Sum = Sum + Amatrix(I, J) * Vmatrix(K, J)
                    Next J
                    Pmatrix(I) = Sum
                Next I

                'step c and d
                For I = 1 To K
                    Sum = 0.0#
                    For J = 1 To nx
                        Sum = Sum + Pmatrix(J) * Vmatrix(I, J)
                    Next J
                    ' Each earlier basis vector is projected out right after its coefficient is
                    ' taken (modified Gram–Schmidt), and the coefficients fill column K of
                    ' Hmatrix.
                    Hmatrix(I, K) = Sum
                    For J = 1 To nx
                        Pmatrix(J) = Pmatrix(J) - Sum * Vmatrix(I, J)
                    Next J
                Next I

                'step e and f
                Sum = 0.0#
                For I = 1 To nx
                    Sum = Sum + Pmatrix(I) * Pmatrix(I)
                Next I
                Sum = Math.Sqrt(Sum)
                ' A residual norm below 1e-32 means the Krylov space is exhausted. Otherwise the
                ' normalised residual becomes the next basis vector and its norm the subdiagonal
                ' entry. At K = NumL no further vector is built.
                If Sum < 1.0E-32 Then
                    uu_para = 1
                ElseIf K < NumL Then
                    L = K + 1
                    Hmatrix(L, K) = Sum
                    For I = 1 To nx
                        Vmatrix(L, I) = Pmatrix(I) / Sum
                    Next I
                End If
            Catch
                uu_para = 1
            End Try
            ' On breakdown, either a tiny residual or any exception, the reduced order drops to
            ' the last completed step, rounded down to even, and Mset is cut to half of it if more
            ' were requested. For example, a breakdown at K = 7 gives NumL = 6, and a requested
            ' Mset of 4 becomes 3.
            If uu_para > 0 Then
                NumL = K - 1
                If NumL Mod 2 > 0 Then NumL = NumL - 1
                If NumL < 2 * Mset Then
                    Mset = NumL / 2
                End If
                Exit For
            End If
            Application.DoEvents()

        Next K

        ' Only the NumL×NumL block is copied, so entries of Amatrix outside it keep their old
        ' values.
        For K = 1 To NumL
            For L = 1 To NumL
                Amatrix(K, L) = Hmatrix(K, L)
            Next L
        Next K
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the same Arnoldi process as Arnordi, but never forms the 2·Norder operator. Each
    ''' product is assembled from the Norder stored rows of Amatrix plus the diagonal Dstd, in the
    ''' block layout AmatSet2 chose for the current KOrder. The resulting Hessenberg matrix replaces
    ''' the leading NumL×NumL block of Amatrix.
    ''' </summary>
    Private Sub Arnordi2(ByVal nx As Integer)

        'Function : Arnordi Method2

        Dim I, J, K, L As Integer
        Dim uu_para As Integer
        Dim Sum, uu_norm As Double
        Dim Pmatrix() As Double
        Dim Hmatrix(,) As Double
        Dim Vmatrix(,) As Double
        Dim S, S2 As String
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        ReDim Pmatrix(nx)
        ReDim Hmatrix(NumL, NumL)
        ReDim Vmatrix(NumL, nx)

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        uu_norm = 1.0# / Math.Sqrt(nx)
        For I = 1 To nx
            Vmatrix(1, I) = uu_norm
        Next I

        uu_para = 0
        For K = 1 To NumL
            Try
                'step a and b

                S = "Arnoldi法  k=" & Str(K)
                Gbg1.Clear(System.Drawing.Color.White)
                Gbg1.DrawString(S, NgF, NgB, 1, 1)
                Call TimCal(1, S2)
                S = "経過時間" & S2
                Gbg2.Clear(System.Drawing.Color.White)
                Gbg2.DrawString(S, NgF, NgB, 1, 1)

                ' Block layout [[0, Dstd], [stored rows]]. The top half of the product is the
                ' second half of the vector scaled by Dstd; the bottom half applies the stored
                ' rows to the whole vector.
                If KOrder = 0 Then
                    '求める固有値が大きい方から小さいものの順とする場合
                    For I = 1 To Norder
                        Pmatrix(I) = Dstd(I) * Vmatrix(K, Norder + I)
                    Next I
                    For I = 1 To Norder
                        Sum = 0.0#
                        For J = 1 To nx
                            Sum = Sum + Amatrix(I, J) * Vmatrix(K, J)
                        Next J
                        Pmatrix(Norder + I) = Sum
                    Next I
                Else
                    '求める固有値が最小固有値を初めとする場合
                    For I = 1 To Norder
                        Sum = 0.0#
                        For J = 1 To nx
                            Sum = Sum + Amatrix(I, J) * Vmatrix(K, J)
                        Next J
                        Pmatrix(I) = Sum
                    Next I
                    ' Inverse layout [[stored rows], [Dstd, 0]]: the stored rows gave the top half
                    ' above, and the Dstd block copies the scaled first half of the vector into
                    ' the bottom half.
                    For I = 1 To Norder
                        Pmatrix(Norder + I) = Dstd(I) * Vmatrix(K, I)
                    Next I
                End If

                'step c and d
                For I = 1 To K
                    Sum = 0.0#
                    For J = 1 To nx
                        Sum = Sum + Pmatrix(J) * Vmatrix(I, J)
                    Next J
                    Hmatrix(I, K) = Sum
                    For J = 1 To nx
                        Pmatrix(J) = Pmatrix(J) - Sum * Vmatrix(I, J)
                    Next J
                Next I

                'step e and f
                Sum = 0.0#
                For I = 1 To nx
                    Sum = Sum + Pmatrix(I) * Pmatrix(I)
                Next I
                Sum = Math.Sqrt(Sum)
                If Sum < 1.0E-32 Then
                    uu_para = 1
                ElseIf K < NumL Then
                    L = K + 1
                    Hmatrix(L, K) = Sum
                    For I = 1 To nx
                        Vmatrix(L, I) = Pmatrix(I) / Sum
                    Next I
                End If
            Catch
                uu_para = 1
            End Try
            If uu_para > 0 Then
                NumL = K - 1
                If NumL Mod 2 > 0 Then NumL = NumL - 1
                If NumL < 2 * Mset Then
                    Mset = NumL / 2
                End If
                Exit For
            End If
            Application.DoEvents()

        Next K

        For K = 1 To NumL
            For L = 1 To NumL
                Amatrix(K, L) = Hmatrix(K, L)
            Next L
        Next K
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Balances the explicit nx×nx matrix with a diagonal similarity D·A·D⁻¹. The scale factors G
    ''' are estimated from products with random ±1 vectors, so each pass needs two matrix–vector
    ''' products instead of row and column norms. Eigenvalues are unchanged; only element magnitudes
    ''' even out.
    ''' </summary>
    Private Sub Balance(ByVal nx As Integer)

        Dim I, J, K, Aeme As Integer
        Dim S, S2 As String
        Dim A1, A2, Abig, Bmax As Double
        Dim Rw(), Rwn(), G(), Fw(), ZG(), Ghat() As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        '    Function: 行列Ａのバランス処理を行う。
        '    Arguments:
        '      nx : マトリックスAの行数および列数（正方）

        ReDim Rw(nx), Rwn(nx), G(nx), Fw(nx),
          ZG(nx), Ghat(nx)

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        Bmax = 0.0#
        For I = 1 To nx
            For J = 1 To nx
                Abig = Math.Abs(Amatrix(I, J))
                If Abig > Bmax Then Bmax = Abig
            Next J
        Next I
        ' Row or column estimates no larger than 1e-8 of the largest element magnitude are treated
        ' as zero and leave their scale factor alone.
        Bmax = Bmax * 0.00000001

        For K = 1 To nx
            G(K) = 1.0#
        Next K
        For K = 1 To NBalance
            Application.DoEvents()
            S = "行列のﾊﾞﾗﾝｽ処理  k=" + Str(K)
            Gbg1.Clear(System.Drawing.Color.White)
            Gbg1.DrawString(S, NgF, NgB, 1, 1)
            Call TimCal(1, S2)
            S = "経過時間" + S2
            Gbg2.Clear(System.Drawing.Color.White)
            Gbg2.DrawString(S, NgF, NgB, 1, 1)

            'Step 1.
            For I = 1 To nx
                If Rnd() < 0.5 Then
                    ZG(I) = -1.0#
                Else
                    ZG(I) = 1.0#
                End If
            Next I

            'Step 2.
            For I = 1 To nx
                ' Rw = D⁻¹·z and Fw = D·z. After steps 3 and 4, Rw holds (D·A·D⁻¹)·z and Fw holds
                ' its transpose times z: random-sign estimates of the row and column sizes of the
                ' matrix balanced so far.
                Rw(I) = ZG(I) / G(I)
                Fw(I) = G(I) * ZG(I)
            Next I

            'Step 3.
            For I = 1 To nx
                A1 = 0.0#
                A2 = 0.0#
                For J = 1 To nx
                    A1 = A1 + Amatrix(I, J) * Rw(J)
                    A2 = A2 + Amatrix(J, I) * Fw(J)
                Next J
                Rwn(I) = A1
                Ghat(I) = A2
            Next I

            'Step 4.
            For I = 1 To nx
                Rw(I) = G(I) * Rwn(I)
                Fw(I) = Ghat(I) / G(I)
            Next I

            'Step 5.
            Aeme = 0
            For I = 1 To nx
                If (Math.Abs(Rw(I)) > Bmax) And (Fw(I) <> 0.0#) Then
                    Aeme = 1
                    A1 = Math.Sqrt(Math.Abs(Fw(I) / Rw(I)))
                    G(I) = G(I) * A1
                End If
            Next I
            ' Stops early once a pass changes no factor; otherwise it runs NBalance passes.
            If Aeme = 0 Then GoTo Lp30
        Next K
Lp30:
        ' Applies the accumulated factors: rows are multiplied by G and columns divided by G.
        For I = 1 To nx
            A1 = G(I)
            For J = 1 To nx
                Amatrix(I, J) = A1 * Amatrix(I, J)
            Next J
        Next I
        For J = 1 To nx
            A1 = 1.0# / G(J)
            For I = 1 To nx
                Amatrix(I, J) = Amatrix(I, J) * A1
            Next I
        Next J
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Balances the implicit 2·Norder first-order matrix F. The products in step 3 rebuild F and Fᵀ
    ''' from the stored Norder rows of Amatrix and Dstd, in the KOrder-dependent layout of AmatSet2.
    ''' The final scaling is split between Amatrix and Dstd, so the implicit block stays consistent
    ''' with the stored rows.
    ''' </summary>
    Private Sub Balance2(ByVal nx As Integer)

        Dim I, J, K, Aeme As Integer
        Dim S, S2 As String
        Dim A1, Abig, Bmax As Double
        Dim Rw(), Rwn(), G(), Fw(), ZG(), Ghat() As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        '   Function: 行列Ａ（Dstd を含む）のバランス処理を行う。
        '   Arguments:
        '      nx : マトリックスAの列数

        ReDim Rw(nx), Rwn(nx), G(nx), Fw(nx),
          ZG(nx), Ghat(nx)

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        Bmax = 0.0#
        For I = 1 To Norder
            For J = 1 To nx
                Abig = Math.Abs(Amatrix(I, J))
                If Abig > Bmax Then Bmax = Abig
            Next J
        Next I
        ' Raising Bmax to at least 1 keeps the threshold at 1e-8 or more even when every element
        ' is small.
        If Bmax < 1 Then Bmax = 1
        Bmax = Bmax * 0.00000001

        For K = 1 To nx
            G(K) = 1.0#
        Next K
        For K = 1 To NBalance
            Application.DoEvents()
            S = "行列のﾊﾞﾗﾝｽ処理  k=" + Str(K)
            Gbg1.Clear(System.Drawing.Color.White)
            Gbg1.DrawString(S, NgF, NgB, 1, 1)
            Call TimCal(1, S2)
            S = "経過時間" + S2
            Gbg2.Clear(System.Drawing.Color.White)
            Gbg2.DrawString(S, NgF, NgB, 1, 1)

            'Step 1.
            For I = 1 To nx
                If Rnd() < 0.5 Then
                    ZG(I) = -1.0#
                Else
                    ZG(I) = 1.0#
                End If
            Next I

            'Step 2.
            For I = 1 To nx
                Rw(I) = ZG(I) / G(I)
                Fw(I) = G(I) * ZG(I)
                Rwn(I) = 0.0#
                Ghat(I) = 0.0#
            Next I

            'Step 3.
            If KOrder = 0 Then
                '求める固有値が大きい方から小さいものの順とする場合
                For I = 1 To Norder
                    Rwn(I) = Dstd(I) * Rw(Norder + I)
                    A1 = 0.0#
                    For J = 1 To Norder
                        A1 = A1 + Amatrix(J, I) * Fw(Norder + J)
                    Next J
                    Ghat(I) = A1
                Next I
                For I = 1 To Norder
                    A1 = 0.0#
                    For J = 1 To nx
                        A1 = A1 + Amatrix(I, J) * Rw(J)
                    Next J
                    Rwn(Norder + I) = A1
                    A1 = Dstd(I) * Fw(I)
                    For J = 1 To Norder
                        A1 = A1 + Amatrix(J, Norder + I) * Fw(Norder + J)
                    Next J
                    Ghat(Norder + I) = A1
                Next I
            Else
                '求める固有値が最小固有値を初めとする場合
                For I = 1 To Norder
                    A1 = 0.0#
                    For J = 1 To nx
                        A1 = A1 + Amatrix(I, J) * Rw(J)
                    Next J
                    Rwn(I) = A1
                    Rwn(Norder + I) = Dstd(I) * Rw(I)
                Next I
                For I = 1 To nx
                    A1 = 0.0#
                    For J = 1 To Norder
                        A1 = A1 + Amatrix(J, I) * Fw(J)
                    Next J
                    ' Inverse layout, F = [[stored rows], [Dstd, 0]]: Dstd enters the lower half
                    ' of F·Rw above and, here, the first Norder entries of Fᵀ·Fw.
                    If I <= Norder Then A1 = A1 + Dstd(I) * Fw(Norder + I)
                    Ghat(I) = A1
                Next I
            End If

            'Step 4.
            For I = 1 To nx
                Rw(I) = G(I) * Rwn(I)
                Fw(I) = Ghat(I) / G(I)
            Next I

            'Step 5.
            Aeme = 0
            For I = 1 To nx
                If (Math.Abs(Rw(I)) > Bmax) And (Fw(I) <> 0.0#) Then
                    Aeme = 1
                    A1 = Math.Sqrt(Math.Abs(Fw(I) / Rw(I)))
                    G(I) = G(I) * A1
                End If
            Next I
            If Aeme = 0 Then GoTo Lp30
        Next K
Lp30:
        ' Applies D·F·D⁻¹ with Dstd in the top rows. The top-row factors go into Dstd, the stored
        ' rows are scaled by the factor of their position Norder + J, all columns are divided by
        ' G, and the Dstd entry in column Norder + J is divided by that column's factor.
        If KOrder = 0 Then
            For I = 1 To Norder
                Dstd(I) = G(I) * Dstd(I)
            Next I
            For J = 1 To Norder
                A1 = G(Norder + J)
                For I = 1 To nx
                    Amatrix(J, I) = A1 * Amatrix(J, I)
                Next I
            Next J
            For J = 1 To Norder
                Dstd(J) = Dstd(J) / G(Norder + J)
            Next J
            For J = 1 To nx
                A1 = 1.0# / G(J)
                For I = 1 To Norder
                    Amatrix(I, J) = Amatrix(I, J) * A1
                Next I
            Next J
        Else
            ' Inverse layout: the stored rows use factors 1..Norder, the Dstd rows use
            ' Norder+1..2·Norder, and Dstd sits in columns 1..Norder, so it is divided by G(J).
            For J = 1 To Norder
                A1 = G(J)
                For I = 1 To nx
                    Amatrix(J, I) = A1 * Amatrix(J, I)
                Next I
            Next J
            For J = 1 To Norder
                Dstd(J) = G(Norder + J) * Dstd(J)
            Next J
            For J = 1 To nx
                A1 = 1.0# / G(J)
                For I = 1 To Norder
                    Amatrix(I, J) = Amatrix(I, J) * A1
                Next I
            Next J
            For J = 1 To Norder
                Dstd(J) = Dstd(J) / G(J)
            Next J
        End If
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Applies plane rotations to the symmetric matrix held in the upper triangle of Amatrix. Each
    ''' rotation works on the pair of diagonal entries that differ most. The rotations are
    ''' orthogonal similarities, so eigenvalues are kept. It runs before Jacobi and Lanczos when
    ''' balancing is on.
    ''' </summary>
    Private Sub BalanceS(ByVal nx As Integer)

        Dim ICou, I, J, K, P, Pr, Q, L2, M, Mloop As Integer
        Dim S, S2 As String
        Dim U, U2, R, Si, H1, H2, H3, Di As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        ' The number of rotations per pass grows with the order: nx = 100 gives 0.05·100 + 1 = 6.
        Mloop = 0.05 * nx + 1

        For K = 1 To NBalance
            S = "行列のﾊﾞﾗﾝｽ処理  k=" + Str(K)
            Gbg1.Clear(System.Drawing.Color.White)
            Gbg1.DrawString(S, NgF, NgB, 1, 1)
            Call TimCal(1, S2)
            S = "経過時間" + S2
            Gbg2.Clear(System.Drawing.Color.White)
            Gbg2.DrawString(S, NgF, NgB, 1, 1)
            Application.DoEvents()

            J = 0
            For ICou = 1 To Mloop
                U = 0.0#
                For L2 = 1 To nx - 1
                    H1 = Amatrix(L2, L2)
                    For M = L2 + 1 To nx
                        U2 = Math.Abs(H1 - Amatrix(M, M))
                        If U2 > U Then
                            P = L2
                            Q = M
                            U = U2
                        End If
                    Next M
                Next L2

                ' U > 0 guarantees that the diagonal difference H1 below is nonzero, so the
                ' division for Di is never by zero.
                If U > 0.0# Then

                    H1 = Amatrix(P, P) - Amatrix(Q, Q)
                    H2 = 2.0# * Amatrix(P, Q)
                    H3 = H2 + Math.Sqrt(H2 * H2 + H1 * H1)
                    Di = H3 / H1
                    ' Si is the cosine and R = Si·Di the sine, so Si² + R² = 1, as an orthogonal
                    ' rotation requires.
                    Si = 1.0# / Math.Sqrt(1.0# + (Di * Di))
                    R = Si * Di

                    ' Only upper-triangle entries are read and written. Rows above P use column
                    ' entries, rows between P and Q use (P, Pr) and (Pr, Q), and rows below Q use
                    ' row entries.
                    For Pr = 1 To P - 1
                        H1 = Amatrix(Pr, P)
                        Amatrix(Pr, P) = Si * H1 + R * Amatrix(Pr, Q)
                        Amatrix(Pr, Q) = Si * Amatrix(Pr, Q) - R * H1
                    Next Pr
                    For Pr = P + 1 To Q - 1
                        H1 = Amatrix(P, Pr)
                        Amatrix(P, Pr) = Si * H1 + R * Amatrix(Pr, Q)
                        Amatrix(Pr, Q) = Si * Amatrix(Pr, Q) - R * H1
                    Next Pr
                    For Pr = Q + 1 To nx
                        H1 = Amatrix(P, Pr)
                        Amatrix(P, Pr) = Si * H1 + R * Amatrix(Q, Pr)
                        Amatrix(Q, Pr) = Si * Amatrix(Q, Pr) - R * H1
                    Next Pr

                    H1 = Amatrix(P, P)
                    H2 = Amatrix(P, Q)
                    H3 = Amatrix(Q, Q)

                    ' The 2×2 block at (P, Q) is updated from its values saved in H1, H2 and H3
                    ' before the rotation.
                    Di = R * R
                    U = Si * Si
                    U2 = R * Si
                    Amatrix(P, P) = H1 * U + 2 * H2 * U2 + H3 * Di
                    Amatrix(Q, Q) = H1 * Di - 2 * H2 * U2 + H3 * U
                    Amatrix(P, Q) = H2 * (U - Di) + (H3 - H1) * U2
                End If
                If J < 99 Then
                    J = J + 1
                Else
                    Application.DoEvents()
                    J = 0
                End If
            Next ICou
        Next K

        ' Lanczos multiplies by the full matrix, so its lower triangle is rebuilt from the upper
        ' one; Jacobi reads only the upper triangle.
        If KindCalc = 1 Then
            For I = 2 To nx
                For J = 1 To I
                    Amatrix(I, J) = Amatrix(J, I)
                Next J
            Next I
        End If
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Fills the strain–displacement matrix from the shape-function derivatives Dx, Dy and Dz at
    ''' the current sampling point. Node J owns columns 3J-2..3J for its x, y and z displacements.
    ''' </summary>
    Private Sub BMatrixF()

        'Function : Bmatrix (Nstress*Nvar)

        Dim I, J, Ld, Nnode As Integer

        '   It is supposed that this matrix is for linear case only!
        '
        '   {epsilon} = [B]*{dK}  (dK : nodal variables)
        '
        '   And D matrix (Nstress*Nstress) is the matrix
        '   relating stress and strain as follows:
        '
        '   {sigma} = [D]*{epsilon}
        '
        '   Then the element stiffness matrix is:
        '
        '   [K] = integral([B]_t*[D]*[B]) dV
        '
        '   The stress set is adopted as follows:
        '
        '   sigma = {sigma11 sigma22 sigma33 sigma12 sigma23 sigma13}   6x1

        If KindElem = 0 Then
            Nnode = 20
        End If
        ' Every entry is cleared first because the node loop writes only the nonzero positions.
        For I = 1 To Nstress
            For J = 1 To Nvar
                B(I, J) = 0.0#
            Next J
        Next I
        For J = 1 To Nnode
            Ld = (J - 1) * Ndim
            B(1, Ld + 1) = Dx(J)
            B(2, Ld + 2) = Dy(J)
            B(3, Ld + 3) = Dz(J)
            ' Rows 4 to 6 are the shear strains 12, 23 and 13, each combining two derivatives, in
            ' the stress order listed above.
            B(4, Ld + 1) = Dy(J) : B(4, Ld + 2) = Dx(J)
            B(5, Ld + 2) = Dz(J) : B(5, Ld + 3) = Dy(J)
            B(6, Ld + 1) = Dz(J) : B(6, Ld + 3) = Dx(J)
        Next J
    End Sub

    ''' <summary>
    ''' When bsum and bpro are the sum and product of two shifts s1 and s2, the result equals (A -
    ''' s1·I)(A - s2·I). One QR factorisation of B then performs two shifted steps and keeps complex
    ''' conjugate shifts in real arithmetic. With bsum = bpro = 0, on the first iteration, B is
    ''' simply A².
    ''' </summary>
    Private Sub BmatSet(ByVal bsum As Double, ByVal bpro As Double, ByVal nmatp As Integer)

        Dim I, J, K As Integer
        Dim Sum As Double
        Dim Bndash(,) As Double

        '「QRCalc」の中で実行される。QRCalc を複雑にしない
        '目的でこのサブルーチンを設けた。

        'ダブルＱＲ法のシフト付き行列 B ＝ A * A - bsum * A + bpro * I を計算する。

        ReDim Bndash(nmatp, nmatp)
        ReDim Bmatrix(nmatp, nmatp)

        For I = 1 To nmatp
            For J = 1 To nmatp
                Bndash(I, J) = bsum * Amatrix(I, J)
            Next J
        Next I

        For I = 1 To nmatp
            For J = 1 To nmatp
                Sum = 0.0#
                For K = 1 To nmatp
                    Sum = Sum + Amatrix(I, K) * Amatrix(K, J)
                Next K
                If (I = J) Then
                    Sum = Sum + bpro
                End If
                Bmatrix(I, J) = Sum - Bndash(I, J)
            Next J
        Next I


    End Sub

    ''' <summary>
    ''' Builds the skyline damping matrix in the same layout as RKmatb, so it must run after
    ''' stiffness assembly and MmatSet. Proportional damping mixes the stiffness with the diagonal
    ''' mass; otherwise per-direction values from Cmatrix go on the diagonal. Dampers are then
    ''' added, and zero diagonal entries are replaced by a small positive value.
    ''' </summary>
    Private Sub CmatSet()

        '【機能】 減衰マトリックスＣの設定

        ReDim Cmatb(NumEff)

        '【比例減衰の場合】
        '    減衰マトリックスＣに C = (CoeffK * Ｋ) + (CoeffM * Ｍ) の関係があるものとする。

        Dim I, J, II As Integer
        Dim Cm As Single
        Dim I1, I2, I3, I4 As Integer

        If KindDamp = 0 Then
            '比例減衰の場合
            For I = 1 To NumEff
                Cmatb(I) = CoeffK * RKmatb(I)
            Next I
            ' The mass is diagonal, so the CoeffM term touches only the diagonal positions
            ' Idiag(I).
            For I = 1 To Norder
                I1 = Idiag(I)
                Cmatb(I1) = Cmatb(I1) + (CoeffM * RMmatb(I))
            Next I
        Else
            '集中減衰の場合
            I3 = 0
            ' Cmatrix holds one value per free degree of freedom, read in input node order and
            ' direction order. I3 advances only for free directions, and Lcomp maps each one to
            ' its renumbered equation.
            For J = 1 To Npoint
                I2 = Ndim * (Kcomp(J) - 1)
                For I = 1 To Ndim
                    I2 = I2 + 1
                    I4 = Lcomp(I2)
                    If I4 > 0 Then

                        I3 = I3 + 1
                        I1 = Idiag(I4)
                        Cmatb(I1) = Cmatrix(I3)

                    End If
                Next I
            Next J
        End If
        If Ndamp > 0 Then

            'Set damper conditions.
            Call DampSet()
        End If

        Dim Cmin As Single

        ' Cmin ends up as the largest nonzero diagonal damping value, whatever its name suggests;
        ' J flags whether any diagonal entry is zero.
        J = 0
        Cmin = 0.0#
        For I = 1 To Norder
            Cm = Cmatb(Idiag(I))
            If Cm = 0.0# Then
                J = 1
            Else
                If Cm > Cmin Then Cmin = Cm
            End If
        Next I
        If J > 0 Then
            If Cmin > 0.0# Then
                ' Zero diagonals become 1e-10 times that largest value; a largest value of 5, for
                ' example, gives 5e-10. If every diagonal entry is zero, the program stops with a
                ' message.
                Cmin = Cmin * 0.0000000001#
                For I = 1 To Norder
                    II = Idiag(I)
                    If Cmatb(II) = 0.0# Then
                        Cmatb(II) = Cmin
                    End If
                Next I
            Else
                MsgBox("ＭＣＫ型で減衰係数の設定がありません！", , "データエラー")
                End
            End If
        End If

    End Sub

    ''' <summary>
    ''' Example: the block [[2, 1], [3, 4]] gives bsum = 6 and bpro = 8 - 3 = 5, the coefficients of
    ''' its characteristic polynomial x² - 6x + 5.
    ''' </summary>
    Private Sub CoeffCalc(ByRef bsum As Double, ByRef bpro As Double, ByVal i1 As Integer)

        '【機能】　A行列の i1、i1 + 1 の２行２列の小行列から
        '          シフト量の係数を求める。
        '　　引数：
        '    bsum : 小行列の対角要素の和
        '    bpro : 小行列の行列式

        Dim i2 As Integer
        Dim A11, A12, A21, A22 As Double

        i2 = i1 + 1
        A11 = Amatrix(i1, i1)
        A12 = Amatrix(i1, i2)
        A21 = Amatrix(i2, i1)
        A22 = Amatrix(i2, i2)
        bsum = A11 + A22
        bpro = A11 * A22 - A12 * A21
    End Sub

    ''' <summary>
    ''' Integrates the element stiffness ∫BᵀDB dV with Ngaus points per direction. Igp numbers the
    ''' sampling points 1..Ngaus³ in the order the loops visit them and is passed to JacobElem with
    ''' the element number. Contributions are added, so Ek must be zeroed first, which ElemMatrix
    ''' does.
    ''' </summary>
    Private Sub CoeffMatrix(ByVal ie As Integer, ByVal istage As Integer)

        'Note: This subroutine is called only for solid element.

        'Arguments;
        '   ie : Element number
        '   istage : 0 = make the element stiffness matrix Ek

        Dim I, J, K, L, M, N As Integer
        Dim Igp As Integer
        Dim Jacopro As Single
        Dim BK As Single
        Dim Pxi, Pet, Pze As Single

        '   Gauss integration over the sampling points.

        Igp = 0
        For J = 1 To Ngaus

            Pxi = PosGaus(J)
            For K = 1 To Ngaus
                Pet = PosGaus(K)
                For L = 1 To Ngaus
                    Igp = Igp + 1
                    Pze = PosGaus(L)
                    Call ShapeFunc(1, Pxi, Pet, Pze)
                    ' The integration weight for this point is Jacopro times the three
                    ' one-dimensional Gauss weights.
                    Call JacobElem(ie, Igp, Jacopro)

                    '   Jacobian * Wi * Wj * Wk

                    BK = Jacopro * WeightG(J) * WeightG(K) * WeightG(L)

                    '   Make the BMatrix.
                    BMatrixF()

                    '   Multiply "Db = D*B".
                    For I = 1 To Nstress
                        For M = 1 To Nvar
                            Db(I, M) = 0.0#
                            For N = 1 To Nstress
                                Db(I, M) = Db(I, M) + D(I, N) * B(N, M)
                            Next N

                        Next M
                    Next I

                    '   Make the stiffness matrix Ek (i<=j).

                    If istage = 0 Then

                        ' Only the upper triangle N ≥ M of Ek is accumulated, and Store reads only
                        ' that part.
                        For M = 1 To Nvar
                            For N = M To Nvar
                                For I = 1 To Nstress
                                    Ek(M, N) = Ek(M, N) + B(I, M) * Db(I, N) * BK
                                Next I

                            Next N

                        Next M
                    End If

                Next L
            Next K
        Next J
    End Sub

    ''' <summary>
    ''' Example: from (0, 0, 0) to (3, 4, 0) the length is 5 and the cosines are 0.6, 0.8 and 0.
    ''' </summary>
    Private Sub CosCalc2(ByVal aval1() As Single, ByVal aval2() As Single, ByRef acos() As Single)

        'Description: Calculate the directional cosines.
        '  Arguments:
        '            aval1(3),aval2(3)  : Coordination pair for the
        '                                 start point and the end point.
        '            acos(3) : Directional cosines.

        Dim I As Integer
        Dim Amat(3) As Single, Det1 As Single

        For I = 1 To 3 : Amat(I) = aval2(I) - aval1(I) : Next I
        Det1 = 0.0#
        For I = 1 To 3 : Det1 = Det1 + Amat(I) * Amat(I) : Next I
        Det1 = Math.Sqrt(Det1)
        For I = 1 To 3 : acos(I) = Amat(I) / Det1 : Next I
    End Sub

    ''' <summary>
    ''' Adds each discrete damper as Cz·n·nᵀ on the diagonal blocks of its end points and -Cz·n·nᵀ
    ''' on their coupling block, where n is the unit direction between the points. When the second
    ''' point number is zero, DataDamp columns 1 to 3 only supply the far point for the direction,
    ''' and only the start block is added.
    ''' </summary>
    Private Sub DampSet()

        '   Function; Set the damper conditions to the upper triangular
        '   damping matrix Cmatb().

        Dim ISpr, J11, J12, IP1, IP2, JIP, J1, J2, JJ2 As Integer
        Dim BB3, BB2, Cz As Single
        Dim IC3(3), IC4(3), IC5(3), IC1(3), IC2(3) As Single

        For ISpr = 1 To Ndamp
            IP1 = KPdamp(ISpr, 1)
            IC1(1) = Xdata(IP1)
            IC1(2) = Ydata(IP1)
            IC1(3) = Zdata(IP1)
            IP2 = KPdamp(ISpr, 2)
            If IP2 > 0 Then
                '   Both damper points are given.
                IC2(1) = Xdata(IP2)
                IC2(2) = Ydata(IP2)
                IC2(3) = Zdata(IP2)
            Else
                '   Only a start point is given.
                IC2(1) = DataDamp(ISpr, 1)
                IC2(2) = DataDamp(ISpr, 2)
                IC2(3) = DataDamp(ISpr, 3)
            End If

            '   Make the direction cosines.

            Call CosCalc2(IC1, IC2, IC5)

            Cz = DataDamp(ISpr, 4)

            '   Degrees of freedom of the start point.

            JIP = Ndim * (Kcomp(IP1) - 1)
            For J12 = 1 To 3
                IC3(J12) = Lcomp(JIP + J12)
            Next J12
            ' Within one node, free directions get increasing equation numbers. J11 ≤ J12
            ' therefore gives J1 ≤ J2, and Idiag(J2) - J2 + J1 addresses the upper-triangle entry
            ' (J1, J2).
            For J11 = 1 To 3
                J1 = IC3(J11)
                If J1 > 0 Then
                    BB3 = IC5(J11) * Cz
                    For J12 = J11 To 3
                        J2 = IC3(J12)
                        If J2 > 0 Then
                            JJ2 = Idiag(J2) - J2 + J1
                            Cmatb(JJ2) = Cmatb(JJ2) + BB3 * IC5(J12)
                        End If
                    Next J12
                End If
            Next J11

            '   Degrees of freedom of the end point and the coupling terms.

            If IP2 > 0 Then

                JIP = Ndim * (Kcomp(IP2) - 1)
                For J12 = 1 To 3
                    IC4(J12) = Lcomp(JIP + J12)
                Next J12
                For J11 = 1 To 3
                    J1 = IC4(J11)
                    If J1 > 0 Then
                        BB3 = IC5(J11) * Cz
                        For J12 = J11 To 3
                            J2 = IC4(J12)
                            If J2 > 0 Then
                                JJ2 = Idiag(J2) - J2 + J1
                                Cmatb(JJ2) = Cmatb(JJ2) + BB3 * IC5(J12)
                            End If
                        Next J12
                        ' All nine start–end direction pairs are coupled. The lower equation
                        ' number selects the row and the higher one the column, so each entry
                        ' stays in the upper triangle.
                        For J12 = 1 To 3
                            J2 = IC3(J12)
                            If J2 > 0 Then
                                BB2 = BB3 * IC5(J12)
                                If J2 > J1 Then
                                    JJ2 = Idiag(J2) - J2 + J1
                                Else
                                    JJ2 = Idiag(J1) - J1 + J2
                                End If
                                Cmatb(JJ2) = Cmatb(JJ2) - BB2
                            End If
                        Next J12
                    End If
                Next J11
            End If
        Next ISpr

    End Sub

    ''' <summary>
    ''' Dumps the nonzero entries of the first nz rows of Amatrix, nx columns each, as column–value
    ''' pairs five to a line, into FEM3VCal3debug1.dat under DirOpen, then reaches Stop.
    ''' </summary>
    Private Sub Debug1(ByVal nx As Integer, ByVal nz As Integer)

        Dim S As String
        Dim S2 As String
        Dim I, J, IP As Integer
        Dim AA As Single
        Dim kFile As Integer

        S2 = DirOpen & "\FEM3VCal3debug1.dat"
        kFile = FreeFile()
        FileOpen(kFile, S2, OpenMode.Output)
        S = "Ａ行列"
        WriteLine(kFile, S)
        For I = 1 To nz
            S = "行" + Str(I)
            WriteLine(kFile, S)
            IP = 0
            For J = 1 To nx
                AA = Amatrix(I, J)
                If AA <> 0.0# Then
                    If IP = 0 Then
                        S = Str(J) + ",  " + Str(AA)
                    Else
                        S = S + ",    " + Str(J) + ",  " + Str(AA)
                    End If
                    If IP = 4 Then
                        PrintLine(kFile, S)
                        IP = 0
                    Else
                        IP = IP + 1
                    End If
                End If
            Next J
            If IP > 0 Then PrintLine(kFile, S)
        Next I
        FileClose(kFile)
        Stop
    End Sub

    Private Sub Debug2(ByVal mh As Integer, ByVal nx As Integer)

        Dim S As String
        Dim S2 As String
        Dim I As Integer
        Dim IP As Integer
        Dim J, K1, K2 As Integer
        Dim AA As Single
        Dim kFile As Integer

        kFile = FreeFile()
        S2 = DirOpen & "\FEM3VCal3debug2.dat"
        FileOpen(kFile, S2, OpenMode.Output)
        S = "＜＜剛性マトリックスデータ＞＞"
        WriteLine(kFile, S)
        For I = 1 To nx
            S = "行" + Str(I)
            WriteLine(kFile, S)
            J = I + mh - 1
            If J > nx Then J = nx
            IP = 0
            For K1 = I To J
                K2 = Idiag(K1) - (K1 - I)
                If K2 > Idiag(K1 - 1) Then
                    AA = RKmatb(K2)
                    If AA <> 0.0# Then
                        If IP = 0 Then
                            S = Str(K1) + ",  " + Str(AA)
                        Else
                            S = S + ",    " + Str(K1) + ",  " + Str(AA)
                        End If
                        If IP = 4 Then
                            PrintLine(kFile, S)
                            IP = 0
                        Else
                            IP = IP + 1
                        End If
                    End If
                End If
            Next K1

            If IP > 0 Then PrintLine(kFile, S)
        Next I
        FileClose(kFile)
        Stop
    End Sub

    ''' <summary>
    ''' Produces the same row dump as Debug2 for the damping matrix Cmatb.
    ''' </summary>
    Private Sub Debug3(ByVal mh As Integer, ByVal nx As Integer)

        Dim S As String
        Dim S2 As String
        Dim I As Integer
        Dim J, K1, K2, Ip As Integer
        Dim AA As Single
        Dim kFile As Integer

        kFile = FreeFile()
        S2 = DirOpen & "\FEM3VCal3debug3.dat"
        FileOpen(kFile, S2, OpenMode.Output)
        S = "＜＜減衰マトリックスデータ＞＞"

        WriteLine(kFile, S)
        For I = 1 To nx
            S = "行" + Str(I)
            WriteLine(kFile, S)
            J = I + mh - 1
            If J > nx Then J = nx
            Ip = 0
            For K1 = I To J
                K2 = Idiag(K1) - (K1 - I)
                If K2 > Idiag(K1 - 1) Then
                    AA = Cmatb(K2)
                    If AA <> 0.0# Then
                        If Ip = 0 Then
                            S = Str(K1) + ",  " + Str(AA)
                        Else
                            S = S + ",    " + Str(K1) + ",  " + Str(AA)
                        End If
                        If Ip = 4 Then
                            PrintLine(kFile, S)
                            Ip = 0
                        Else
                            Ip = Ip + 1
                        End If
                    End If
                End If
            Next K1
            If Ip > 0 Then PrintLine(kFile, S)
        Next I
        FileClose(kFile)
        Stop
    End Sub

    ''' <summary>
    ''' Finds the eigenvalues of the NumL×NumL Hessenberg matrix by deflation from the bottom. For
    ''' each trailing block it tries double-shift QR and, if that fails, single-shift QR. It then
    ''' reads off a 2×2 pair or a single value and shrinks the active size, with K counting the
    ''' eigenvalues found. The results are finally sorted by modulus in Rmyu1 and Rmyu2.
    ''' </summary>
    Private Sub DoubleQR()

        Dim ICa, ICou, IBo, I, J, Ietc, K As Integer
        Dim I1, I2, B1 As Integer
        Dim Bmax, Br As Double
        Dim Nmatp As Integer
        Dim Bsum, Bpro, Emax, Emax0 As Double
        Dim Rsort1() As Double
        Dim Rsort2() As Double
        Dim Bndash(,) As Double
        Dim Etcm() As Integer

        '行列 Ａ に対する固有値を求める。
        '  Ａｋ  ＝ Ｑｋ * Ｒｋ
        '  Ａｋ+1 ＝ Ｒｋ * Ｑｋ
        'Ａｋ を得ること自体が目的なので、Ｒｋは考慮しない。

        Nmatp = NumL
        ReDim Qmatrix(Nmatp, Nmatp), Rsort1(Nmatp), Rsort2(Nmatp)
        ReDim Bndash(Nmatp, Nmatp)

        ' Epsa is fixed here for the whole deflation, scaled from the largest element of the
        ' starting matrix.
        Bmax = 0.0#
        For I = 1 To Nmatp
            For J = 1 To Nmatp
                Br = Math.Abs(Amatrix(I, J))
                If Br > Bmax Then Bmax = Br
            Next J
        Next I

        'Note: "Epsa" is the criteria tolerance of the matrix element.

        Epsa = Bmax * RateEps

        B1 = Nmatp - 2
        K = 1

        Do
            'Note: Reduce the matrix dimension from the large one.

            I1 = Nmatp - K + 1
            I2 = I1 - 1
            ' The active block is saved so that a failed attempt can be undone before another
            ' method is tried.
            For I = 1 To I1
                For J = 1 To I1
                    Bndash(I, J) = Amatrix(I, J)
                Next J
            Next I
            ICou = 0

            Do
                ' ICou = 0 ... Double QR
                '        1 ... Single QR
                Call QRCalc(IBo, ICou, I1, Bsum, Bpro, Emax)
                ' IBo = 0 means QRCalc reached Kmax without converging. After a failed double
                ' step, the block is restored and the loop retries with single QR. If that fails
                ' too, the step whose last subdiagonal Emax was smaller wins: a worse single
                ' result restores the block and reruns double QR, otherwise the single result is
                ' kept. Either way IBo is forced to 1 so that a value is taken.
                If IBo = 0 Then
                    If ICou = 0 Then
                        Emax0 = Emax
                        For I = 1 To I1
                            For J = 1 To I1
                                Amatrix(I, J) = Bndash(I, J)
                            Next J
                        Next I
                    Else
                        If (Emax > Emax0) Then
                            For I = 1 To I1
                                For J = 1 To I1
                                    Amatrix(I, J) = Bndash(I, J)
                                Next J
                            Next I

                            Call QRCalc(IBo, 0, I1, Bsum, Bpro, Emax)
                            Ietc = 0
                        Else
                            Ietc = 1
                        End If
                        IBo = 1
                    End If
                Else
                    Ietc = ICou
                End If

                If (IBo = 1) Then
                    ' Ietc 0 takes the trailing 2×2 block as a pair; Ietc 1 takes the last
                    ' diagonal entry alone, and the inner loop then ends because ICou passes 1.
                    If (Ietc = 0) Then

                        '   Calculate the pair of eigen values.

                        Call CoeffCalc(Bsum, Bpro, I2)
                        Call EigenSolve(Bsum, Bpro, I2)

                        K = K + 2
                        Exit Do
                    Else
                        Rmyu1(I1) = Amatrix(I1, I1)
                        Rmyu2(I1) = 0.0#
                        K = K + 1
                    End If
                End If
                ICou = ICou + 1
            Loop Until ICou > 1

        Loop Until K > B1

        ' Arnoldi runs, and runs seeking as many eigenvalues as the order, also take the top
        ' remainder. Tracing NumL = 6 with only pairs: K goes 1, 3, 5, the loop stops at 5 > 4,
        ' and since 5 < 6 rows 1 and 2 give a final pair. After one single, one row remains and is
        ' taken directly.
        If (KindCalc = 3) Or (Mset = Norder) Then
            If (K < Nmatp) Then
                Call CoeffCalc(Bsum, Bpro, 1)
                Call EigenSolve(Bsum, Bpro, 1)
            Else
                Rmyu1(1) = Amatrix(1, 1)
                Rmyu2(1) = 0.0#
            End If
        End If

        ' Arrange the eigen values into descending order of the absolute value.
        ' Rmyu1(),Rmyu2() are the real and imaginary part of
        ' the eigen value on the complex plane, respectively.

        ReDim Etcm(B1), Rsort1(B1), Rsort2(B1)

        ' Selection sort by squared modulus, largest first, over the first B1 entries. When a
        ' larger candidate appears, the mark of the previous candidate is cleared, with index 0 as
        ' a spare when none exists yet, so only the final winner stays marked.
        For I = 1 To B1
            Ietc = 0
            Bmax = 0.0#
            For ICa = 1 To B1
                If Etcm(ICa) = 0 Then
                    Br = Rmyu1(ICa) ^ 2 + Rmyu2(ICa) ^ 2
                    If Br > Bmax Then
                        Etcm(Ietc) = 0
                        Etcm(ICa) = 1
                        Ietc = ICa
                        Bmax = Br
                    End If
                End If
            Next ICa
            Rsort1(I) = Rmyu1(Ietc)
            Rsort2(I) = Rmyu2(Ietc)
        Next I
        For I = 1 To B1
            Rmyu1(I) = Rsort1(I)
            Rmyu2(I) = Rsort2(I)
        Next I
        ' Releases the rotation matrix after use.
        ReDim Qmatrix(0, 0)

    End Sub

    Private Sub EigenOut()

        '固有値の書き出し

        Dim S2 As String
        Dim I, ICou, ICS As Integer
        Dim A1, A2, A3, A4, A5, A6 As Single

        ' For KindEigen 0 the eigenvalue is ω², so the frequency printed is sqrt(λ)/Dpai;
        ' non-positive values give 0.
        If KindEigen = 0 Then
            SwK.WriteLine("＜固有値＞")
            S2 = "No.、      固有値、" + Space(7) + "固有振動数"
            SwK.WriteLine(S2)
            For I = 1 To Mset
                A1 = Rmyu1(I)
                If A1 > 0.0# Then
                    A2 = Math.Sqrt(A1) / Dpai
                Else
                    A2 = 0.0#
                End If
                Efreq(I) = A2
                S2 = Str(I) + ","
                S2 = S2 + Space(10 - Len(S2)) + Str(A1) + ","
                S2 = S2 + Space(25 - Len(S2)) + Str(A2)
                SwK.WriteLine(S2)
            Next I
        Else
            SwK.WriteLine("＜固有値＞")
            S2 = "No.、      実数部、" + Space(7) + "虚数部、"
            S2 = S2 + Space(7) + "大きさ、" + Space(7) + "固有振動数"
            SwK.WriteLine(S2)

            ' In the first-order problem each complex value is printed with its modulus, and the
            ' frequency comes from the magnitude of the imaginary part.
            If KindEigen = 2 Then
                For I = 1 To 2 * Mset
                    A1 = Rmyu1(I)           'Real part
                    A2 = Rmyu2(I)           'Imaginary part
                    If A2 = 0.0# Then
                        A3 = System.Math.Abs(A1)
                    Else
                        A3 = Math.Sqrt(A1 * A1 + A2 * A2)
                    End If
                    A4 = System.Math.Abs(A2) / Dpai
                    Efreq(I) = A4
                    S2 = Str(I) + ","
                    S2 = S2 + Space(10 - Len(S2)) + Str(A1) + ","
                    S2 = S2 + Space(25 - Len(S2)) + Str(A2) + ","
                    S2 = S2 + Space(40 - Len(S2)) + Str(A3) + ","
                    S2 = S2 + Space(55 - Len(S2)) + Str(A4)
                    SwK.WriteLine(S2)
                Next I
            Else
                For I = 1 To Mset
                    ' KindEigen 1, proportional damping: each undamped eigenvalue μ gives s² + a·s
                    ' + μ = 0 with a = CoeffM + CoeffK·μ, whose roots are -a/2 ± sqrt(a²/4 - μ).
                    ' With CoeffM 0, CoeffK 0.02 and μ 100: a = 2, A6 = 1 - 100 = -99, so s = -1 ±
                    ' 9.95i, with modulus 10 and frequency 9.95/Dpai.
                    A1 = CoeffM + CoeffK * Rmyu1(I)
                    A6 = 0.25# * ((A1 * A1) - (4.0# * Rmyu1(I)))
                    A2 = -0.5# * A1
                    ' For real roots only -a/2 + sqrt(A6) is kept, and both printed lines show it
                    ' with a zero imaginary part.
                    If A6 >= 0.0# Then
                        A2 = A2 + Math.Sqrt(A6)
                        A3 = 0.0#
                    Else
                        A3 = Math.Sqrt(-A6)
                    End If
                    If A3 = 0.0# Then
                        A4 = System.Math.Abs(A2)
                    Else
                        A4 = Math.Sqrt(A2 * A2 + A3 * A3)
                    End If
                    A5 = System.Math.Abs(A3) / Dpai
                    Efreq(I) = A5
                    ' Each μ produces two numbered lines, 2I-1 and 2I, the second with the
                    ' imaginary part negated.
                    ICS = (2 * I) - 2
                    For ICou = 1 To 2
                        If ICou = 2 Then A3 = -A3
                        ICS = ICS + 1
                        S2 = Str(ICS) + ","
                        S2 = S2 + Space(10 - Len(S2)) + Str(A2) + ","
                        S2 = S2 + Space(25 - Len(S2)) + Str(A3) + ","
                        S2 = S2 + Space(40 - Len(S2)) + Str(A4) + ","
                        S2 = S2 + Space(55 - Len(S2)) + Str(A5)
                        SwK.WriteLine(S2)
                    Next ICou
                Next I
            End If
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Picks Mset eigenvalues from the diagonal left by JacobiCalc, scanning NumMax entries. Dimc
    ''' marks entries already taken, and a better candidate clears the mark of the previous one,
    ''' with index 0 as a spare.
    ''' </summary>
    Private Sub EigenSet(ByVal nx As Integer)

        Dim K, K2, K3 As Integer
        Dim Aa As Double
        Dim Dimc() As Integer
        Dim Den() As Double

        ReDim Dimc(NumMax), Den(NumMax)
        If KindCalc = 0 Then
            ' The largest-first search starts from 0, so only positive diagonal values can be
            ' chosen; if none remain, 0 is stored.
            If KindOrder > 0 Then
                For K = 1 To NumMax
                    Den(K) = Amatrix(K, K)
                Next K

                '   Set eigen values in descending order by search.

                For K = 1 To Mset
                    K2 = 0
                    Aa = 0.0#
                    For K3 = 1 To NumMax
                        If Dimc(K3) = 0 Then
                            If Den(K3) > Aa Then
                                Dimc(K2) = 0
                                Dimc(K3) = 1
                                K2 = K3
                                Aa = Den(K3)
                            End If
                        End If
                    Next K3
                    Rmyu1(K) = Aa
                Next K
            Else
                ' Smallest-first Jacobi runs read the diagonal from the bottom, covering the last
                ' NumMax entries, and start from the bound 1e16.
                For K = 1 To NumMax
                    K2 = nx - K + 1
                    Den(K) = Amatrix(K2, K2)
                Next K
                For K = 1 To Mset
                    K2 = 0
                    Aa = 1.0E+16
                    For K3 = 1 To NumMax
                        If Dimc(K3) = 0 Then
                            If Den(K3) < Aa Then
                                Dimc(K2) = 0
                                Dimc(K3) = 1
                                K2 = K3
                                Aa = Den(K3)
                            End If
                        End If
                    Next K3
                    Rmyu1(K) = Aa
                Next K
            End If
        Else
            ' For Lanczos the largest positive values are taken. With KOrder -1 the matrix was
            ' inverted, so after Reciprocal these become the smallest.
            For K = 1 To NumMax
                Den(K) = Amatrix(K, K)
            Next K
            For K = 1 To Mset
                K2 = 0
                Aa = 0.0#
                For K3 = 1 To NumMax
                    If Dimc(K3) = 0 Then
                        If Den(K3) > Aa Then
                            Dimc(K2) = 0
                            Dimc(K3) = 1
                            K2 = K3
                            Aa = Den(K3)
                        End If
                    End If
                Next K3
                Rmyu1(K) = Aa
            Next K
        End If
    End Sub

    ''' <summary>
    ''' Solves x² - bsum·x + bpro = 0. For real roots, the one with the larger magnitude goes to i1:
    ''' bsum 6 and bpro 5 give B = 3, gg = 16, G = 2, and the roots 5 and 1. For complex roots B ±
    ''' iG, the positive imaginary part comes first: bsum 2 and bpro 5 give gg = -16 and 1 ± 2i.
    ''' </summary>
    Private Sub EigenSolve(ByVal bsum As Double, ByVal bpro As Double, ByVal i1 As Integer)

        '【機能】　２行２列の小行列の固有値を計算し、
        '          固有値の設定を行う。
        '　　引数：
        '    bsum, bpro : Ａ行列の i1、i1 + 1 の小行列の係数

        Dim i2 As Integer
        Dim B, gg, G As Double
        i2 = i1 + 1
        B = 0.5# * bsum
        gg = bsum * bsum - 4.0# * bpro
        If (gg >= 0.0#) Then
            G = Math.Sqrt(gg)
        Else
            G = Math.Sqrt(-gg)
        End If

        G = 0.5# * G
        If (gg >= 0.0#) Then
            If (B >= 0.0#) Then
                Rmyu1(i1) = B + G
                Rmyu1(i2) = B - G
            Else
                Rmyu1(i1) = B - G
                Rmyu1(i2) = B + G
            End If
            Rmyu2(i1) = 0.0#
            Rmyu2(i2) = 0.0#
        Else
            Rmyu1(i1) = B
            Rmyu1(i2) = B
            Rmyu2(i1) = G
            Rmyu2(i2) = -G
        End If
    End Sub

    ''' <summary>
    ''' Prepares one element. It rebuilds the isotropic D only when the material number differs from
    ''' kb, so consecutive elements of one material reuse it. It then clears Ek, gathers the nodal
    ''' coordinates into XE, YE and ZE and the equation number of each element direction into
    ''' NPrefer, and integrates Ek.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByVal istage As Integer, ByRef kb As Integer, ByRef E As Single, ByRef RNU As Single, ByVal mh As Integer)

        '【機能】
        '    ①応力－ひずみ関係式のDマトリックスをセットする。
        '    ②要素マトリックス計算前の準備を行う。
        '    ③要素剛性マトリックスの計算を行う。
        '    【引数】
        '        ie    : 要素通し番号
        '        kb    : 前回の材料番号
        '        e,rnu : ヤング率、ポアソン比が返される

        Dim I As Integer
        Dim J As Integer
        Dim II As Integer
        Dim I2 As Integer
        Dim JS As Integer
        Dim mat As Integer
        Dim IC0 As Integer

        If KindElem = 0 Then
            IC0 = 20
        End If

        '   Dマトリックス（等方性材料）

        mat = NumMat(ie)
        If (mat <> kb) Then

            For I = 1 To Nstress
                For J = 1 To Nstress
                    D(I, J) = 0.0#
                Next J
            Next I
            kb = mat
            E = DataMat(mat, 1)
            RNU = DataMat(mat, 2)
            Dim c As Single
            Dim B1 As Single
            Dim B2 As Single
            Dim mu As Single
            ' Lamé form of isotropic elasticity. With E = 200 and ν = 0.25: c = 200 / (1.25·0.5) =
            ' 320, the normal diagonal term is 240, the normal off-diagonal term 80 and the shear
            ' modulus 80.
            c = E / ((1.0F + RNU) * (1.0F - 2.0F * RNU))
            B1 = c * (1.0F - RNU)
            B2 = c * RNU
            mu = E / (2.0F * (1.0F + RNU))
            D(1, 1) = B1
            D(2, 2) = B1
            D(3, 3) = B1
            D(1, 2) = B2
            D(1, 3) = B2
            D(2, 1) = B2
            D(2, 3) = B2
            D(3, 1) = B2
            D(3, 2) = B2
            D(4, 4) = mu
            D(5, 5) = mu
            D(6, 6) = mu

        End If

        '   Ek の初期化
        For I = 1 To Nvar
            For J = 1 To Nvar
                Ek(I, J) = 0.0#
            Next J
        Next I

        '   Make the NPrefer() and the nodal coordinates of the element.

        II = 0
        For I = 1 To IC0
            I2 = NNelem(ie, I)
            XE(I) = Xdata(I2) : YE(I) = Ydata(I2) : ZE(I) = Zdata(I2)
            ' Kcomp gives the renumbered position of the node. Lcomp then yields the equation
            ' number, or 0 for a fixed direction, which makes Store skip it.
            JS = Ndim * (Kcomp(I2) - 1)
            For J = 1 To Ndim
                II = II + 1
                JS = JS + 1
                NPrefer(II) = Lcomp(JS)

            Next J
        Next I

        If KindElem = 0 Then
            Call CoeffMatrix(ie, istage)
        End If

    End Sub

    ''' <summary>
    ''' k1 is below k2, and (k2, k2) is the pivot. With As11 = 3 and As12 = 4: Qq1 = 5, c = 0.6 and
    ''' s = 0.8, so the new B(k2, k2) is 5 and B(k1, k2) becomes 0.
    ''' </summary>
    Private Sub ElimCalc(ByVal k1 As Integer, ByVal k2 As Integer, ByVal nmatp As Integer)

        Dim J As Integer
        Dim Bb1 As Double
        Dim Bb2 As Double
        Dim As11 As Double
        Dim As12 As Double
        Dim Ep As Double
        Dim Qq1 As Double
        Dim Qq2 As Double
        Dim Qq3 As Double

        '   Givens rotation to eliminate Bmatrix(k1, k2), applied to
        '   Bmatrix and Qmatrix.
        Ep = Epsa * RateExe

        As11 = Bmatrix(k2, k2)
        As12 = Bmatrix(k1, k2)

        ' The rotation is skipped when the entry is already within Epsa·RateExe of zero.
        If (Math.Abs(As12) > Ep) Then
            Qq1 = Math.Sqrt(As11 * As11 + As12 * As12)
            Qq2 = As11 / Qq1         'ｃ
            Qq3 = As12 / Qq1         'ｓ

            ' The update of Bmatrix starts at column k2; entries to its left in both rows are left
            ' as they are.
            For J = k2 To nmatp
                Bb1 = Bmatrix(k2, J)
                Bb2 = Bmatrix(k1, J)
                Bmatrix(k2, J) = Qq2 * Bb1 + Qq3 * Bb2
                Bmatrix(k1, J) = -Qq3 * Bb1 + Qq2 * Bb2
            Next J

            ' Qmatrix takes the same rotation on full rows, starting from the identity set in
            ' QRCalc.
            For J = 1 To nmatp
                Bb1 = Qmatrix(k2, J)
                Bb2 = Qmatrix(k1, J)
                Qmatrix(k2, J) = Qq2 * Bb1 + Qq3 * Bb2
                Qmatrix(k1, J) = -Qq3 * Bb1 + Qq2 * Bb2
            Next J
        End If

    End Sub

    ''' <summary>
    ''' For each wanted eigenvalue, builds the singular matrix of that eigenvalue, fixes the first
    ''' component to 1, solves for the rest with GausCalc, normalises, checks the equation left out
    ''' and writes the vector. Real problems use K - λM. The first-order problem uses K + λC + λ²M
    ''' for real λ and hands complex λ to EvecCalc2, which does its own solve.
    ''' </summary>
    Private Sub EVecCalc(ByVal n As Integer)

        Dim lmtcnt As Integer
        Dim S2 As String
        Dim s5 As String
        Dim I, J, K, I2, nrw, Neq As Integer
        Dim Zratio As Single
        Dim a1, nud, nim As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        s5 = "固有ﾍﾞｸﾄﾙ計算中"
        Gbg1.Clear(System.Drawing.Color.White)
        Gbg1.DrawString(s5, NgF, NgB, 1, 1)
        Call TimCal(1, S2)
        s5 = "経過時間" + S2
        Gbg2.Clear(System.Drawing.Color.White)
        Gbg2.DrawString(s5, NgF, NgB, 1, 1)
        ' nrw counts vectors: Mset for KindEigen below 2, and 2·Mset when each eigenvalue of the
        ' first-order problem is listed separately.
        If KindEigen < 2 Then
            nrw = Mset
            Neq = n
        Else
            nrw = 2 * Mset
        End If
        lmtcnt = 0
        For K = 1 To nrw
            If K = 1 Then
                ' Evector has length n, the order of the eigenvalue matrix, so for the first-order
                ' problem it has room for both real and imaginary parts.
                ReDim Evector(n)          'Evector() ... Solver2()からの作業用に用いる。
            Else
                For I = 1 To n
                    Evector(I) = 0.0#
                Next I
            End If
            If KindEigen < 2 Then
                lmtcnt = 0
                nud = Rmyu1(K)
                For I = 1 To Norder
                    For J = 1 To Norder
                        Amatrix(I, J) = 0.0#
                    Next J
                Next I
                For J = 1 To Norder
                    For I2 = Idiag(J - 1) + 1 To Idiag(J)
                        I = J - (Idiag(J) - I2)
                        Amatrix(I, J) = RKmatb(I2)
                        If J > I Then
                            Amatrix(J, I) = RKmatb(I2)
                        End If
                    Next I2
                Next J
                For I = 1 To Norder
                    ' The mass is diagonal, so λ·M affects only the diagonal.
                    Amatrix(I, I) = Amatrix(I, I) - (nud * RMmatb(I))
                Next I
            Else
                If (lmtcnt = 0) Then
                    nud = Rmyu1(K)
                    nim = Rmyu2(K)
                    ' A real eigenvalue of the first-order problem needs only the Norder real
                    ' equations K + λC + λ²M.
                    If nim = 0.0# Then
                        lmtcnt = 0
                        a1 = nud * nud
                        For I = 1 To Norder
                            For J = 1 To Norder
                                Amatrix(I, J) = 0.0#
                            Next J
                        Next I
                        For J = 1 To Norder
                            For I2 = Idiag(J - 1) + 1 To Idiag(J)
                                I = J - (Idiag(J) - I2)
                                Amatrix(I, J) = (nud * Cmatb(I2)) + RKmatb(I2)
                                If J > I Then
                                    Amatrix(J, I) = Amatrix(I, J)
                                End If
                            Next I2
                        Next J
                        For I = 1 To Norder
                            Amatrix(I, I) = Amatrix(I, I) + (a1 * RMmatb(I))
                        Next I
                        Neq = Norder
                    Else
                        ' lmtcnt 1 records that a complex vector was just solved. The next
                        ' eigenvalue is treated as its conjugate: lmtcnt becomes 2, nothing is
                        ' solved, and EVecOut prints a note instead. This relies on the conjugate
                        ' directly following its partner in Rmyu1 and Rmyu2.
                        lmtcnt = 1
                        '   Given:     Rmyu1(K), Rmyu2(K)
                        '   Retrn.: Amatrix(,), Evector()
                        Call EvecCalc2(nud, nim)
                        Neq = n
                    End If
                Else
                    lmtcnt = 2
                End If
            End If
            If (lmtcnt < 2) Then
                If (KindEigen < 2) Or (nim = 0.0#) Then
                    ' Setting the first component to 1 removes the free scale. Column 1 moves to
                    ' the right-hand side and rows and columns 2..Neq are solved, which leaves row
                    ' 1 out for Verification.
                    Evector(1) = 1.0#
                    ' When row 1 has a nonzero first entry and row 2 a zero one, the rows are
                    ' exchanged, so the equation left out for Verification is the one with no
                    ' first-column term.
                    If (Amatrix(1, 1) <> 0.0#) And (Amatrix(2, 1) = 0.0#) Then
                        For J = 1 To Neq
                            a1 = Amatrix(2, J)
                            Amatrix(2, J) = Amatrix(1, J)
                            Amatrix(1, J) = a1
                        Next J
                    End If
                    For I = 2 To Neq
                        Evector(I) = -Amatrix(I, 1)
                        Amatrix(I, 1) = 0.0#
                    Next I
                    ' GausCalc reads the right-hand sides from Evector(2..Neq) and returns the
                    ' solution in the same place.
                    Call GausCalc(Neq)
                End If
                Call EVecNormal(Neq)
                ' Verification uses row 1 of Amatrix, which GausCalc leaves unchanged.
                Call Verification(K, Neq, Zratio)
            End If
            ' For a skipped conjugate (lmtcnt = 2), Zratio still holds its partner's value, so both
            ' entries get the same error.
            ZError(K) = Zratio
            Application.DoEvents()
            Call EVecOut(lmtcnt, K)
            If lmtcnt = 2 Then lmtcnt = 0
        Next K
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' For λ = alp + i·bet and x = xr + i·xi, (λ²M + λC + K)·x = 0 splits into Ar·xr - Ai·xi = 0
    ''' and Ai·xr + Ar·xi = 0, with Ar = K + alp·C + Rlam2·M and Ai = bet·C + Ilam2·M. The second
    ''' gives xi = -Ar⁻¹·Ai·xr, so xr solves (Ar + Ai·Ar⁻¹·Ai)·xr = 0. The routine forms that
    ''' matrix, solves for xr with xr(1) = 1, then computes xi.
    ''' </summary>
    Private Sub EvecCalc2(ByVal alp As Double, ByVal bet As Double)

        Dim S2 As String
        Dim s5 As String
        Dim K, J, I, I2, LMVM, MVM As Integer
        Dim I0, J0 As Integer
        Dim Rlam2, Ilam2, Buf2(), s3 As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        ReDim Buf2(Norder)
        S2 = ""
        s5 = "複素数固有ﾍﾞｸﾄﾙ計算中"
        Gbg1.Clear(System.Drawing.Color.White)
        Gbg1.DrawString(s5, NgF, NgB, 1, 1)
        Call TimCal(1, S2)
        s5 = "経過時間" + S2
        Gbg2.Clear(System.Drawing.Color.White)
        Gbg2.DrawString(s5, NgF, NgB, 1, 1)
        S2 = ""
        MVM = 2 * Norder

        ' Rlam2 and Ilam2 are the real and imaginary parts of lambda^2. For alp = -1 and bet = 3,
        ' Rlam2 = 1 - 9 = -8 and Ilam2 = -6.
        Rlam2 = (alp * alp) - (bet * bet)

        Ilam2 = 2.0# * alp * bet
        ' Ar is placed in TKmatb in skyline form and factored by Solver1, so later Solver2 calls
        ' apply Ar⁻¹.
        For I = 1 To NumEff
            TKmatb(I) = (alp * Cmatb(I)) + RKmatb(I)
        Next I
        For I = 1 To Norder
            J = Idiag(I)
            TKmatb(J) = TKmatb(J) + (Rlam2 * RMmatb(I))
        Next I
        Call Solver1(Norder)
        For I = 1 To Norder
            For J = 1 To MVM
                Amatrix(I, J) = 0.0#
            Next J
        Next I
        ' Ai is expanded to full form in the left half; its band reaches at most Mband - 1 past
        ' the diagonal.
        For J = 1 To Norder
            K = J + Mband - 1
            If K > Norder Then K = Norder
            For I = J To K
                I2 = Idiag(I) - (I - J)
                If I2 > Idiag(I - 1) Then
                    Amatrix(J, I) = bet * Cmatb(I2)
                    If I > J Then
                        Amatrix(I, J) = Amatrix(J, I)
                    End If
                End If
            Next I
        Next J
        For I = 1 To Norder
            Amatrix(I, I) = Amatrix(I, I) + (Ilam2 * RMmatb(I))
        Next I
        ' Each column of Ai is solved through the factored Ar, so the right half then holds
        ' Ar⁻¹·Ai.
        For J = 1 To Norder
            For I = 1 To Norder
                Buf2(I) = Amatrix(I, J)
            Next I
            Call Solver2(Mband, Norder, Buf2)
            For I = 1 To Norder
                Amatrix(I, Norder + J) = Buf2(I)
            Next I
        Next J

        '   Matrix multiplication

        For LMVM = 1 To Norder
            s5 = "行列掛け算  i=" + LTrim(Str(LMVM)) + "  "
            Call TimCal(1, S2)
            s5 = s5 + S2
            Gbg2.Clear(System.Drawing.Color.White)
            Gbg2.DrawString(s5, NgF, NgB, 1, 1)
            Application.DoEvents()
            ' Each row of the left half (Ai) is replaced by that row times Ar⁻¹·Ai. The row is
            ' copied to Buf2 first because it is overwritten while in use, and the sum runs only
            ' between its first and last nonzero entries, J0..I0.
            For J = 1 To Norder
                Buf2(J) = Amatrix(LMVM, J)
            Next J
            For J = 1 To Norder
                If Buf2(J) <> 0.0# Then
                    J0 = J
                    Exit For
                End If
            Next J
            For J = Norder To 1 Step -1
                If Buf2(J) <> 0.0# Then
                    I0 = J
                    Exit For
                End If
            Next J
            For J = 1 To Norder
                s3 = 0.0#
                For I = J0 To I0
                    If Buf2(I) <> 0.0# Then
                        s3 = s3 + (Buf2(I) * Amatrix(I, Norder + J))
                    End If
                Next I
                Amatrix(LMVM, J) = s3
            Next J
        Next LMVM

        For I = 1 To Norder
            For J = 1 To Norder
                Amatrix(I, Norder + J) = 0.0#
            Next J
        Next I
        ' The right half is rebuilt as the full Ar and then added to the left half, giving Ar +
        ' Ai·Ar⁻¹·Ai.
        For J = 1 To Norder
            K = J + Mband - 1
            If K > Norder Then K = Norder
            For I = J To K
                I2 = Idiag(I) - (I - J)
                If I2 > Idiag(I - 1) Then
                    Amatrix(J, Norder + I) = (alp * Cmatb(I2)) + RKmatb(I2)
                    If I > J Then
                        Amatrix(I, Norder + J) = Amatrix(J, Norder + I)
                    End If
                End If
            Next I
        Next J

        For I = 1 To Norder
            Amatrix(I, Norder + I) = Amatrix(I, Norder + I) + (Rlam2 * RMmatb(I))
        Next I

        For J = 1 To Norder
            For I = 1 To Norder
                Amatrix(I, J) = Amatrix(I, J) + Amatrix(I, Norder + J)
            Next I
        Next J
        ' Uses the same normalisation and row exchange as EVecCalc; GausCalc then leaves xr in
        ' Evector(1..Norder).
        Evector(1) = 1.0#
        If (Amatrix(1, 1) <> 0.0#) And (Amatrix(2, 1) = 0.0#) Then
            For J = 1 To Norder
                Rlam2 = Amatrix(2, J)
                Amatrix(2, J) = Amatrix(1, J)
                Amatrix(1, J) = Rlam2
            Next J
        End If
        For I = 2 To Norder
            Evector(I) = -Amatrix(I, 1)
            Amatrix(I, 1) = 0.0#
        Next I
        Call GausCalc(Norder)

        '   Set the matrix again for the imaginary part.

        For I = 1 To Norder
            For J = 1 To MVM
                Amatrix(I, J) = 0.0#
            Next J
        Next I
        For J = 1 To Norder
            K = J + Mband - 1
            If K > Norder Then K = Norder
            For I = J To K
                I2 = Idiag(I) - (I - J)
                If I2 > Idiag(I - 1) Then
                    Amatrix(J, I) = bet * Cmatb(I2)
                    If I > J Then
                        Amatrix(I, J) = Amatrix(J, I)
                    End If
                End If
            Next I
        Next J
        For I = 1 To Norder
            Amatrix(I, I) = Amatrix(I, I) + (Ilam2 * RMmatb(I))
        Next I
        ' Ar⁻¹·Ai is rebuilt in the right half because the earlier product overwrote it.
        For J = 1 To Norder
            For I = 1 To Norder
                Buf2(I) = Amatrix(I, J)
            Next I
            Call Solver2(Mband, Norder, Buf2)
            For I = 1 To Norder
                Amatrix(I, Norder + J) = Buf2(I)
            Next I
        Next J

        ' xi = -(Ar⁻¹·Ai)·xr fills Evector(Norder+1..2·Norder).
        For I = 1 To Norder
            s3 = 0.0#
            For J = 1 To Norder
                s3 = s3 + (Amatrix(I, Norder + J) * Evector(J))
            Next J
            Evector(Norder + I) = -s3
        Next I

        'Eigen vector calculation has been ended until here.

        For I = 1 To 2

            ' Rows 1 and 2 are refilled with the real equations [Ar | -Ai] for Verification, using
            ' the upper part of each row from the skyline.
            For J = 1 To MVM
                Amatrix(I, J) = 0.0#
            Next J

            ' Set the first two rows of the matrix for verification.

            K = I + Mband - 1
            If K > Norder Then K = Norder
            For J = I To K
                I2 = Idiag(J) - (J - I)
                If I2 > Idiag(J - 1) Then
                    Amatrix(I, J) = (alp * Cmatb(I2)) + RKmatb(I2)
                    Amatrix(I, Norder + J) = -(bet * Cmatb(I2))
                End If
            Next J
            Amatrix(I, I) = Amatrix(I, I) + (Rlam2 * RMmatb(I))
            Amatrix(I, Norder + I) = Amatrix(I, Norder + I) - (Ilam2 * RMmatb(I))
        Next I
        ' Entries (2, 1) and (2, Norder+1) come from symmetry with row 1. Row 2 then replaces row
        ' 1 under the same condition used for the exchange before GausCalc.
        Amatrix(2, 1) = Amatrix(1, 2)
        Amatrix(2, Norder + 1) = Amatrix(1, Norder + 2)
        If (Amatrix(1, 1) <> 0.0#) And (Amatrix(2, 1) = 0.0#) Then
            For J = 1 To MVM
                Amatrix(1, J) = Amatrix(2, J)
            Next J
        End If
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Scales the first n entries, both halves for a complex vector, to unit Euclidean length; for
    ''' example (3, 4) becomes (0.6, 0.8).
    ''' </summary>
    Private Sub EVecNormal(ByVal n As Integer)

        Dim H1, H2 As Double
        Dim I As Integer

        H1 = 0.0
        For I = 1 To n
            H1 = H1 + Evector(I) * Evector(I)
        Next I
        H2 = Math.Sqrt(H1)
        For I = 1 To n
            Evector(I) = Evector(I) / H2
        Next I
    End Sub

    ''' <summary>
    ''' icc is 0 for a real vector, 1 for a complex one and 2 for a skipped conjugate. Vectors are
    ''' listed in input node order, with Kcomp and Lcomp translating each node direction to its
    ''' equation; fixed directions print as 0.
    ''' </summary>
    Private Sub EVecOut(ByVal icc As Integer, ByVal kk As Integer)

        Dim S2 As String
        Dim S3 As String
        Dim S4 As String
        Dim I, J As Integer
        Dim AA, AAi, AAr, AAABS As Single
        Dim L2, L1 As Integer

        S2 = ""
        S4 = "-------------------------------------------------------"


        If icc < 2 Then
            If KindEigen < 2 Then
                S2 = "節点番号、  δX、" + Space(10) + "δY、"
                S2 = S2 + Space(10) + "δZ"
                SwK.WriteLine(S2)
                For I = 1 To Npoint
                    S2 = Str(I)
                    L1 = Ndim * (Kcomp(I) - 1)
                    For J = 1 To Ndim
                        L2 = Lcomp(L1 + J)
                        If L2 = 0 Then
                            AA = 0.0#
                        Else
                            AA = Evector(L2)
                        End If
                        S2 = S2 + ","
                        ' Pads so that the value for direction J starts at column 15·J - 5.
                        S2 = S2 + Space(15 * J - 5 - Len(S2)) + Str(AA)

                    Next J
                    SwK.WriteLine(S2)

                Next I
            Else
                S3 = "節点番号、変位No.(1～3:δX～Z)、"

                Select Case icc
                    Case 0
                        S2 = S3 + "変数値"
                    Case 1
                        S2 = S3 + "実数部、" + Space(7) + "虚数部、"
                        S2 = S2 + Space(7) + "大きさ"
                End Select
                SwK.WriteLine(S2)
                For I = 1 To Npoint
                    L1 = Ndim * (Kcomp(I) - 1)
                    For J = 1 To Ndim
                        S2 = Str(I) + ","
                        S2 = S2 + Space(10 - Len(S2)) + Str(J) + ","
                        L2 = Lcomp(L1 + J)
                        If L2 = 0 Then
                            AAr = 0.0# : AAi = 0.0# : AAABS = 0.0#
                        Else
                            AAr = Evector(L2)
                            Select Case icc
                                Case 0
                                    AAi = 0.0# : AAABS = 0.0#
                                Case 1
                                    ' The imaginary part sits Norder positions after the real
                                    ' part, as EvecCalc2 stores it.
                                    AAi = Evector(Norder + L2)
                                    AAABS = Math.Sqrt(AAr * AAr + AAi * AAi)
                            End Select
                        End If
                        Select Case icc
                            Case 0
                                S2 = S2 + Space(30 - Len(S2)) + Str(AAr)
                            Case 1
                                S2 = S2 + Space(30 - Len(S2)) + Str(AAr) + ","
                                S2 = S2 + Space(45 - Len(S2)) + Str(AAi) + ","
                                S2 = S2 + Space(60 - Len(S2)) + Str(AAABS)
                        End Select
                        SwK.WriteLine(S2)
                    Next J

                Next I
            End If
        Else
            S2 = "＜固有ベクトル＞  No.," + Str(kk)
            SwK.WriteLine(S2)
            SwK.WriteLine("  前記ベクトルの虚数部の符号を反転させたもの")
        End If
        SwK.WriteLine(S4)
        ' For proportional damping each undamped mode stands for two eigenvalues, so the vector
        ' numbered 2·kk is recorded as identical.
        If KindEigen = 1 Then
            S2 = "＜固有ベクトル＞  No.," + Str(2 * kk)
            SwK.WriteLine(S2)
            SwK.WriteLine("  前記ベクトルと同じ")
            SwK.WriteLine(S4)
        End If
    End Sub

    ''' <summary>
    ''' Solves the system in rows and columns 2..n of Amatrix by Gaussian elimination with row
    ''' exchanges; the right-hand side and solution share Evector(2..n). Row 1 and column 1 are
    ''' never touched, as both callers require. Each pivot row is divided by its pivot, so the
    ''' reduced matrix has a unit diagonal.
    ''' </summary>
    Private Sub GausCalc(ByVal n As Integer)

        Dim S2 As String
        Dim s5 As String
        Dim iGBal As Integer
        Dim I, J, K, L As Integer
        Dim IPA, ifg As Integer
        Dim AA, bb, cc, AAS As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush
        Dim Ar2() As Double

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        ReDim Ar2(n)

        iGBal = 9
        Application.DoEvents()
        IPA = 0
        For J = 2 To n
            If iGBal = 9 Then

                s5 = "GaussCalc  k=" + Str(J)
                Gbg1.Clear(System.Drawing.Color.White)
                Gbg1.DrawString(s5, NgF, NgB, 1, 1)
                Call TimCal(1, S2)
                s5 = "経過時間" + S2
                Gbg2.Clear(System.Drawing.Color.White)
                Gbg2.DrawString(s5, NgF, NgB, 1, 1)
                iGBal = 0
            Else
                iGBal = iGBal + 1
            End If
            ifg = 0
            AA = 0.0
            ' The pivot search keeps the largest nonzero magnitude seen so far but stops at the
            ' first value of at least 1, so it may not scan every row.
            For I = J To n
                AAS = Math.Abs(Amatrix(I, J))
                If (AAS > 0.0#) Then
                    If (ifg = 0) Then
                        ifg = 1
                        K = I
                        AA = AAS
                    ElseIf (AAS > AA) Then
                        K = I
                        AA = AAS
                    End If
                    If (AA >= 1.0#) Then Exit For
                End If
            Next I
            ' A column with no nonzero entry from row J down leaves the system unsolvable; the
            ' program stops with a message.
            If (ifg = 0) Then
                S2 = "解は定まりません。計算を中止します。"
                MsgBox(S2, , "方程式エラー")

                End
            Else
                bb = Amatrix(K, J)
                For I = J To n
                    AA = Amatrix(K, I)
                    Amatrix(K, I) = Amatrix(J, I)
                    ' Ar2 keeps the normalised pivot row so that elimination can skip columns
                    ' where it is zero.
                    Ar2(I) = AA / bb
                    Amatrix(J, I) = Ar2(I)
                Next I
                AA = Evector(K)
                Evector(K) = Evector(J)
                Evector(J) = AA / bb
                For I = J + 1 To n
                    cc = Amatrix(I, J)
                    If (cc <> 0.0#) Then
                        For L = J To n
                            If (Ar2(L) <> 0.0#) Then
                                Amatrix(I, L) = Amatrix(I, L) - (cc * Amatrix(J, L))
                            End If
                        Next L
                        Evector(I) = Evector(I) - (cc * Evector(J))
                    End If
                Next I
            End If

            If IPA < 99 Then
                IPA = IPA + 1
            Else
                Application.DoEvents()
                IPA = 0
            End If
        Next J
        ' Row n was normalised in the last pass, so Amatrix(n, n) is 1 here, and the back
        ' substitution needs no further division.
        Evector(n) = Evector(n) / Amatrix(n, n)
        ' Back substitution stops at row 2; Evector(1) keeps its fixed value of 1.
        For J = n - 1 To 2 Step -1
            bb = 0.0
            For L = (J + 1) To n
                bb = bb + (Amatrix(J, L) * Evector(L))
            Next L
            Evector(J) = Evector(J) - bb
        Next J
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Reduces Amatrix to upper Hessenberg form by nx - 2 reflections H = I - v·vᵀ/Bb, each applied
    ''' on both sides as H·A·H. This orthogonal similarity keeps the eigenvalues, and DoubleQR then
    ''' works on the Hessenberg shape.
    ''' </summary>
    Private Sub Householder(ByVal nx As Integer)

        Dim I, J, K, L, I2 As Integer
        Dim Sum, ssq, Bb, Sq, alfa, Vm As Double
        Dim ChouH(,), ChouV() As Double
        Dim Amatr(,) As Double
        Dim S, S2, S3 As String
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)


        ReDim Amatr(nx, nx)

        ReDim ChouV(nx)

        'Householder 変換を繰り返して三重対角化する。

        S3 = ""
        For K = 1 To nx - 2
            S = "Householder法  k=" + Str(K)

            ssq = 0.0#


            For I = K + 1 To nx
                ssq = ssq + (Amatrix(I, K) ^ 2)
            Next I
            Sq = Math.Sqrt(ssq)
            alfa = Amatrix(K + 1, K)
            ' The sign of Vm follows alfa, so alfa + Vm adds magnitudes instead of cancelling. Bb
            ' = Vm·(alfa + Vm) equals half of |v|², which makes H a reflection.
            If (alfa >= 0.0#) Then
                Vm = Sq
            Else
                Vm = -Sq
            End If
            ChouV(K + 1) = alfa + Vm
            Bb = Vm * ChouV(K + 1)
            ChouV(K) = 0.0#
            For I = K + 2 To nx
                ChouV(I) = Amatrix(I, K)
            Next I

            'Householder matrix H = I - v * vT / Bb

            ReDim ChouH(nx, nx)
            ' H is the identity outside rows and columns K..nx, so only that block is built and
            ' multiplied.
            For I = K To nx
                ChouH(I, I) = 1.0#
            Next I
            For I = K To nx
                For J = K To nx
                    ChouH(I, J) = ChouH(I, J) - (ChouV(I) * ChouV(J) / Bb)
                Next J
            Next I

            ' H leaves rows 1..K unchanged, so Amatr takes them straight from Amatrix.
            For I = 1 To K
                For J = K To nx
                    Amatr(I, J) = Amatrix(I, J)
                Next J
            Next I
            I2 = 9

            ' Amatr = H * A

            For I = K + 1 To nx
                If (I2 = 9) Then
                    Application.DoEvents()
                    S2 = S + "  i=" + Str(I)
                    Gbg1.Clear(System.Drawing.Color.White)
                    Gbg1.DrawString(S2, NgF, NgB, 1, 1)
                    Call TimCal(1, S3)
                    S2 = "経過時間" + S3
                    Gbg2.Clear(System.Drawing.Color.White)
                    Gbg2.DrawString(S2, NgF, NgB, 1, 1)
                    I2 = 0
                Else
                    I2 = I2 + 1
                End If
                For J = K To nx
                    Sum = 0.0#
                    For L = K To nx
                        Sum = Sum + (ChouH(I, L) * Amatrix(L, J))
                    Next L
                    Amatr(I, J) = Sum
                Next J
            Next I
            For J = 1 To K
                For I = K To nx
                    Amatrix(I, J) = Amatr(I, J)
                Next I
            Next J
            I2 = 9

            ' A = Amatr * H

            For J = K + 1 To nx
                If (I2 = 9) Then
                    S2 = S + "  j=" + Str(J)
                    Gbg1.Clear(System.Drawing.Color.White)
                    Gbg1.DrawString(S2, NgF, NgB, 1, 1)
                    Call TimCal(1, S3)
                    S2 = "経過時間" + S3
                    Gbg2.Clear(System.Drawing.Color.White)
                    Gbg2.DrawString(S2, NgF, NgB, 1, 1)
                    I2 = 0
                Else
                    I2 = I2 + 1
                End If
                For I = 1 To nx
                    Sum = 0.0#
                    For L = K To nx
                        Sum = Sum + (Amatr(I, L) * ChouH(L, J))
                    Next L
                    Amatrix(I, J) = Sum
                Next I
            Next J

        Next K

        'Set zero below the sub-diagonal elements.

        For J = 3 To nx
            For I = 1 To J - 2
                Amatrix(J, I) = 0.0#
            Next I
        Next J
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Sizes the eigenvalue arrays, sets the reduced order NumL for Lanczos and Arnoldi, and
    ''' chooses KOrder. It must run before AmatSet or AmatSet2, which read KOrder. Jacobi runs keep
    ''' KOrder 0 and pick the smallest values directly in EigenSet.
    ''' </summary>
    Private Sub InitialSet()

        Dim K As Integer

        '   固有値配列の大きさと小行列の次数の設定

        If KindEigen = 2 Then
            NN = 2 * Norder
            K = NN
        Else
            K = Norder
        End If

        ReDim Rmyu1(K)
        ReDim Rmyu2(K)
        If KindCalc = 1 Or KindCalc = 3 Then

            NumL = NumLmax
            If (KindCalc = 1) Then    ' Lanczos.

                '   Arrays for the coefficients of the tri-diagonal matrix.

                ReDim Alpha(NumL), Beta(NumL - 1)


            Else
                If KindCalc = 3 Then
                    ' Arnoldi keeps NumL even, as Arnordi and Arnordi2 also do after a breakdown.
                    If NumL Mod 2 > 0 Then NumL = NumL - 1
                End If
            End If
        End If
        ' KOrder becomes -1 only for Lanczos or Arnoldi asked for the smallest values first.
        KOrder = 0

        Select Case KindCalc
            Case 1, 3
                If KindOrder < 0 Then
                    KOrder = -1
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sets the element sizes, merges point and surface boundary conditions into one sorted list,
    ''' and derives the fixed and effective degrees of freedom: KBfix, VBfix, Lcomp and Neff. The
    ''' degree-of-freedom layout uses renumbered positions from Kcomp, so this must follow the
    ''' renumbering.
    ''' </summary>
    Private Sub InitialSet1()

        Dim I, J, K, JN, JJ, JK, Ip, ICou, KNx As Integer
        Dim NNS As Integer
        Dim KB0 As Integer         ' size of the boundary condition arrays
        Dim NKK, NKK0, KJ, NBx As Integer

        ' KindElem 0 is the 20-node element, with 60 variables and 8 nodes per face.
        If KindElem = 0 Then

            Nvar = 60

            '   Number of nodes on a surface.

            NNS = 8

        End If

        Nstress = 6
        Nall = Ndim * Npoint

        ReDim NPrefer(Nvar)
        ReDim Ek(Nvar, Nvar)

        '   Make matrix B storing strain-displacement relationship
        '   and matrix D storing stress-strain relationship.

        ReDim B(Nstress, Nvar)
        ReDim D(Nstress, Nstress)

        '   Set the temporary used matrix for the multiplication of
        '   the B and D matrix

        ReDim Db(Nstress, Nvar)

        'Set up the boundary conditions given by points and surfaces.
        KB0 = NboundP
        ' Each surface condition expands to one entry per face node, so KB0 bounds the number of
        ' raw entries.
        If NboundS > 0 Then
            KB0 = KB0 + (NNS * NboundS)
        End If

        If KB0 > 0 Then
            Dim NrestS(KB0) As Integer
            Dim Imatricx(KB0, Ndim) As Integer
            Dim Vmatricx(KB0, Ndim) As Single

            NKK = 0
            If NboundP > 0 Then
                For I = 1 To NboundP
                    NKK = NKK + 1
                    NrestS(NKK) = NrestP(I)
                    For J = 1 To Ndim
                        Imatricx(NKK, J) = JdirectP(I, J)
                        Vmatricx(NKK, J) = VdirectP(I, J)
                    Next J
                Next I
            End If
            If NboundS > 0 Then
                Dim Surf(8) As Integer
                For I = 1 To NboundS
                    JN = KBsurf(I, 1)
                    NKK0 = KBsurf(I, 2)
                    If KindElem = 0 Then
                        Call SurfaceSet(JN, NKK0, Surf)
                    End If
                    For J = 1 To NNS
                        NKK = NKK + 1
                        NrestS(NKK) = Surf(J)
                        For Ip = 1 To Ndim
                            Imatricx(NKK, Ip) = JdirectS(I, Ip)
                            Vmatricx(NKK, Ip) = VdirectS(I, Ip)
                        Next Ip
                    Next J
                Next I
            End If

            'Merge the conditions given to the same node, keeping the larger one.

            For JJ = 1 To KB0
                ' When a node appears twice, each direction the later entry fixes is copied to the
                ' earlier entry if the earlier one leaves it free or has a smaller value. The
                ' later entry is then dropped by zeroing its node number.
                For JN = JJ + 1 To KB0
                    If NrestS(JJ) = NrestS(JN) Then
                        For Ip = 1 To Ndim
                            If Imatricx(JN, Ip) > 0 Then
                                ICou = 0
                                If (Imatricx(JJ, Ip) = 0) Then
                                    ICou = 1
                                Else
                                    If (Vmatricx(JN, Ip) > Vmatricx(JJ, Ip)) Then
                                        ICou = 1
                                    End If
                                End If
                                If ICou > 0 Then
                                    Imatricx(JJ, Ip) = 1
                                    Vmatricx(JJ, Ip) = Vmatricx(JN, Ip)
                                End If
                            End If
                        Next Ip
                        NrestS(JN) = 0
                    End If
                Next JN
            Next JJ
            Nbound = 0
            For JJ = 1 To KB0
                If NrestS(JJ) > 0 Then
                    Nbound = Nbound + 1
                End If
            Next JJ
            ' A repeated minimum search places the surviving entries in ascending input node
            ' order; each picked entry is zeroed so it is not picked again.
            ReDim Nrest(Nbound), Jdirect(Nbound, Ndim), Vdirect(Nbound, Ndim)

            'Sort the conditions in ascending order of the node number.

            For Ip = 1 To Nbound
                KNx = 0
                For JN = 1 To KB0
                    If NrestS(JN) > 0 Then
                        If KNx = 0 Then
                            JK = JN
                            KNx = 1
                        Else
                            If (NrestS(JN) < NrestS(JK)) Then JK = JN
                        End If
                    End If
                Next JN
                Nrest(Ip) = NrestS(JK)
                For JJ = 1 To Ndim
                    Jdirect(Ip, JJ) = Imatricx(JK, JJ)
                    Vdirect(Ip, JJ) = Vmatricx(JK, JJ)
                Next JJ
                NrestS(JK) = 0
            Next Ip
        End If

        '   Set the fixed degrees of freedom KBfix() and VBfix().

        Dim Ibound(Nbound) As Integer

        NBvar = 0
        For I = 1 To Nbound
            Ibound(I) = 1
            For J = 1 To Ndim
                If Jdirect(I, J) <> 0 Then NBvar = NBvar + 1
            Next J
        Next I
        ReDim KBfix(NBvar), VBfix(NBvar)
        NBx = 0
        ' A second ordering, this time by renumbered position, so KBfix lists global indices
        ' Ndim·(position - 1) + direction in ascending node order.
        For I = 1 To Nbound
            ICou = 0
            For J = 1 To Nbound
                If Ibound(J) > 0 Then
                    If ICou = 0 Then
                        K = J
                        KJ = Kcomp(Nrest(J))
                        ICou = 1
                    Else
                        If Kcomp(Nrest(J)) < KJ Then
                            K = J
                            KJ = Kcomp(Nrest(J))
                        End If
                    End If
                End If
            Next J
            KJ = Ndim * (KJ - 1)
            For J = 1 To Ndim
                If Jdirect(K, J) <> 0 Then
                    NBx = NBx + 1
                    KBfix(NBx) = KJ + J
                    VBfix(NBx) = Vdirect(K, J)
                End If
            Next J

            Ibound(K) = 0

        Next I

        '   Make the Lcomp()
        ReDim Lcomp(Nall)
        ' Example: Nall = 6 with KBfix = {1, 5} gives Lcomp = 0, 1, 2, 3, 0, 4 after the numbering
        ' below, and Neff = 4.
        For I = 1 To Nall
            Lcomp(I) = 1 'Initialized as one. Zero is fixed degree of freedom.
        Next I
        Dim NRa As Integer

        NRa = 0
        For I = 1 To NBvar
            NRa = NRa + 1
            Lcomp(KBfix(I)) = 0
        Next I
        Neff = Nall - NRa

        '   Number the effective degrees of freedom.

        J = 0

        For I = 1 To Nall
            If Lcomp(I) > 0 Then
                J = J + 1
                Lcomp(I) = J
            End If
        Next I

        '   Gauss integration points and weights.

        PosGaus(3) = 0.7745967
        ' These are the three-point Gauss positions and weights on [-1, 1].
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0
        WeightG(1) = 0.5555556
        WeightG(3) = WeightG(1)
        WeightG(2) = 0.8888889
    End Sub

    ''' <summary>
    ''' Builds the skyline profile Idiag over the effective degrees of freedom. For each node
    ''' position MP with a free direction, it marks every position up to MP linked to it through an
    ''' element, spring or damper. It then takes the first free equation II1 from the earliest
    ''' marked node on, and gives each free equation II2 of node MP a column of height II2 - II1 +
    ''' 1.
    ''' </summary>
    Private Sub InitialSet2(ByVal mb As Integer)

        Dim I, J, K, N, MP, KB, KB1, K1, i1, J1, J2, Jp, JJ, II1, II2, JB, JN, MBe As Integer

        '   Make the column vector Idiag() which determines the
        '   region of the matrix A (skyline storage).

        Dim Commna(Npoint) As Integer

        ReDim Idiag(Neff)
        If KindElem = 0 Then
            MBe = 20
        End If
        JN = 0

        For MP = 1 To Npoint
            KB = 0
            Jp = Ndim * (MP - 1)
            For N = 1 To Ndim
                If Lcomp(Jp + N) > 0 Then
                    KB = 1
                    Exit For

                End If
            Next N

            If KB > 0 Then
                ' Only positions 1..MP are cleared because only those can be marked.
                For I = 1 To MP
                    Commna(I) = 0
                Next I
                ' KRcomp turns the position back into the input node number used by NNelem,
                ' KPspring and KPdamp.
                K1 = KRcomp(MP)

                '   Mark the nodes connected by elements.

                For i1 = 1 To Nelem
                    KB1 = 0
                    For I = 1 To MBe
                        If NNelem(i1, I) = K1 Then
                            KB1 = 1
                            Exit For
                        End If
                    Next I
                    If KB1 > 0 Then
                        For J1 = 1 To MBe
                            J2 = NNelem(i1, J1)
                            J = Kcomp(J2)
                            If J <= MP Then
                                Commna(J) = 1
                            End If
                        Next J1
                    End If
                Next i1

                '   Mark the nodes connected by springs.

                If Nspring > 0 Then
                    For i1 = 1 To Nspring
                        II1 = KPspring(i1, 1)
                        II2 = KPspring(i1, 2)
                        If II1 = K1 Then
                            If II2 > 0 Then
                                J = Kcomp(II2)
                                If J <= MP Then
                                    Commna(J) = 1
                                End If
                            End If
                        Else
                            If II2 = K1 Then
                                J = Kcomp(II1)
                                If J <= MP Then
                                    Commna(J) = 1
                                End If
                            End If
                        End If
                    Next i1
                End If

                '   Mark the nodes connected by dampers.

                If Ndamp > 0 Then
                    For i1 = 1 To Ndamp
                        II1 = KPdamp(i1, 1)
                        II2 = KPdamp(i1, 2)
                        If II1 = K1 Then
                            If II2 > 0 Then
                                J = Kcomp(II2)
                                If J <= MP Then
                                    Commna(J) = 1
                                End If
                            End If
                        Else
                            If II2 = K1 Then
                                J = Kcomp(II1)
                                If J <= MP Then
                                    Commna(J) = 1
                                End If
                            End If
                        End If
                    Next i1
                End If
                Jp = 0
                For I = 1 To MP
                    If Commna(I) > 0 Then
                        Jp = I
                        Exit For
                    End If
                Next I

                '   The first effective degree of freedom of the connected nodes.

                II1 = 0
                For J = Jp To MP
                    JJ = Ndim * (J - 1)
                    For K = 1 To Ndim
                        If Lcomp(JJ + K) > 0 Then
                            II1 = Lcomp(JJ + K)
                            Exit For
                        End If
                    Next K
                    If II1 > 0 Then Exit For
                Next J

                JJ = Ndim * (MP - 1)
                For K = 1 To Ndim
                    II2 = Lcomp(JJ + K)
                    If II2 > 0 Then
                        ' Example: with II1 = 4 and free equations 7, 8 and 9 at node MP, the
                        ' column heights are 4, 5 and 6, and Idiag advances by each in turn.
                        JB = II2 - II1 + 1
                        JN = JN + JB
                        Idiag(II2) = JN
                    End If
                Next K
            End If
        Next MP
        ' The running total ends as the full profile length, which sizes RKmatb here and Cmatb and
        ' TKmatb elsewhere.
        NumEff = JN
        ReDim RKmatb(NumEff)   'Allocate space for Rk vector

    End Sub

    ''' <summary>
    ''' Inverts Amatrix in place by Gauss–Jordan sweeps, taking each diagonal position as pivot in
    ''' order, without row exchanges. A pivot smaller than RateEps times the largest element
    ''' magnitude stops the program. Example: for diag(2, 4), the first sweep turns A(1, 1) into 1/2
    ''' and the second turns A(2, 2) into 1/4.
    ''' </summary>
    Private Sub InvMatCalc(ByVal nx As Integer)

        Dim I, L, J, ICou, IPA As Integer
        Dim S, S2 As String
        Dim Aaa, Bbb, As11, Epsa2 As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        '【機能】 逆行列を求める。

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        Aaa = 0.0#
        For I = 1 To nx
            For J = 1 To nx
                Bbb = Math.Abs(Amatrix(I, J))
                If (Bbb > Aaa) Then Aaa = Bbb
            Next J
        Next I
        Epsa2 = Aaa * RateEps

        L = 1

        ICou = 9
        Application.DoEvents()
        IPA = 0
        Do
            If (ICou = 9) Then
                S = "逆行列の計算  k=" + Str(L)
                Gbg1.Clear(System.Drawing.Color.White)
                Gbg1.DrawString(S, NgF, NgB, 1, 1)
                Call TimCal(1, S2)
                S = "経過時間" + S2
                Gbg2.Clear(System.Drawing.Color.White)
                Gbg2.DrawString(S, NgF, NgB, 1, 1)
                ICou = 0
            Else
                ICou = ICou + 1
            End If
            As11 = Amatrix(L, L)
            If (Math.Abs(As11) < Epsa2) Then
                S = "桁落ちによるエラーの恐れがあります。計算を中止します。"
                MsgBox(S, , "逆行列計算エラー")

                End
            Else
                ' Row L is divided by the pivot, and the other rows are reduced everywhere except
                ' column L. Column L then becomes -A(I, L)/pivot and the diagonal 1/pivot; this
                ' order leaves the inverse in the same storage.
                For J = 1 To nx
                    Amatrix(L, J) = Amatrix(L, J) / As11
                Next J
                For I = 1 To nx
                    If I <> L Then

                        Aaa = Amatrix(I, L)

                        If Aaa <> 0.0# Then
                            For J = 1 To nx
                                If (J <> L) Then
                                    Amatrix(I, J) = Amatrix(I, J) - Aaa * Amatrix(L, J)
                                End If
                            Next J
                        End If
                    End If
                Next I

                For I = 1 To nx
                    Amatrix(I, L) = -Amatrix(I, L) / As11
                Next I
                Amatrix(L, L) = 1.0# / As11
            End If
            L = L + 1
            If IPA < 99 Then
                IPA = IPA + 1
            Else
                Application.DoEvents()
                IPA = 0

            End If
        Loop Until L > nx
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Diagonalises the symmetric matrix held in the upper triangle of Amatrix by Jacobi rotations,
    ''' leaving the eigenvalues on the diagonal for EigenSet. Rows are grouped in blocks of 10, and
    ''' each sweep rotates away the largest off-diagonal entry of each block. Sweeps repeat until no
    ''' block has an entry above Epsa or Kmax sweeps are done.
    ''' </summary>
    Private Sub JacobiCalc(ByVal nx As Integer)

        Dim S5, S6, S7, S8 As String
        Dim I, J, K, L, M, Nx10, Iflag As Integer
        Dim P1, P2, P3 As Integer
        Dim A12, A21, A22, A32, MAX0, MAX2, S31, S32, S21, S11 As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S7 = ""

        '   Criteria tolerance from the maximum element.

        MAX0 = 0.0

        ' The tolerance uses the largest upper-triangle value as stored, without taking its
        ' magnitude.
        For I = 1 To nx
            For J = I To nx
                S11 = Amatrix(I, J)
                If (S11 > MAX0) Then MAX0 = S11
            Next J
        Next I
        Epsa = MAX0 * RateEps


        '   The matrix rows are divided into blocks of 10 rows.

        Nx10 = Int(nx / 10)

        ' Example: nx = 25 gives blocks 1–10, 11–20 and 21–24, and nx = 20 gives 1–10 and 11–19.
        ' The last block stops at nx - 1 because row nx has no entry to the right of the diagonal.
        If (nx - 10 * Nx10) = 0 Then Nx10 = Nx10 - 1
        S5 = "Jacobi 繰返し回数"
        S6 = "経過時間"
        Kiter = 0
        P1 = 9
        Do

            'Iterate until the absolute value of the off-diagonal
            'elements is less than Epsa.

            Kiter = Kiter + 1
            If (P1 = 9) Then
                Application.DoEvents()
                S8 = S5 + Str(Kiter)
                Gbg1.Clear(System.Drawing.Color.White)
                Gbg1.DrawString(S8, NgF, NgB, 1, 1)
                Call TimCal(1, S7)
                S8 = S6 + S7
                Gbg2.Clear(System.Drawing.Color.White)
                Gbg2.DrawString(S8, NgF, NgB, 1, 1)
                P1 = 0
            Else
                P1 = P1 + 1

            End If

            Iflag = 0

            For M = 0 To Nx10

                J = 10 * M + 1
                If M = Nx10 Then
                    K = nx - 1
                Else
                    K = J + 9
                End If

                ' Search the largest off-diagonal element in the block.

                MAX2 = 0.0#
                For I = J To K
                    For L = I + 1 To nx
                        MAX0 = Math.Abs(Amatrix(I, L))
                        If (MAX0 > MAX2) Then
                            P2 = I
                            P3 = L
                            MAX2 = MAX0
                        End If
                    Next L
                Next I

                If MAX2 > Epsa Then
                    Iflag = 1
                    A21 = Amatrix(P2, P2) - Amatrix(P3, P3)
                    ' A32/S31 is the tangent t of the rotation angle, with c = 1/sqrt(1 + t²) and
                    ' s = c·t. The rotation zeroes A(P2, P3), which is then set exactly to 0.
                    A32 = -A21 + Math.Sqrt(A21 * A21 + 4.0# * MAX2 * MAX2)
                    S31 = 2.0# * Amatrix(P2, P3)

                    ' Calculate Jacobi Elements.

                    S32 = A32 / S31
                    S21 = 1.0# / Math.Sqrt(1.0# + S32 * S32)
                    S11 = S21 * S32

                    ' Three index ranges keep every access in the upper triangle.
                    For L = 1 To P2 - 1
                        A12 = Amatrix(L, P2)
                        Amatrix(L, P2) = S21 * A12 + S11 * Amatrix(L, P3)
                        Amatrix(L, P3) = S21 * Amatrix(L, P3) - S11 * A12
                    Next L
                    For L = P2 + 1 To P3 - 1
                        A12 = Amatrix(P2, L)
                        Amatrix(P2, L) = S21 * A12 + S11 * Amatrix(L, P3)
                        Amatrix(L, P3) = S21 * Amatrix(L, P3) - S11 * A12
                    Next L
                    For L = P3 + 1 To nx
                        A12 = Amatrix(P2, L)
                        Amatrix(P2, L) = S21 * A12 + S11 * Amatrix(P3, L)
                        Amatrix(P3, L) = S21 * Amatrix(P3, L) - S11 * A12
                    Next L

                    A12 = Amatrix(P2, P2)
                    A22 = 2.0# * S21 * S11 * Amatrix(P2, P3)
                    A32 = S21 * S21 * A12 + A22

                    Amatrix(P2, P2) = A32 + S11 * S11 * Amatrix(P3, P3)
                    A32 = S21 * S21 * Amatrix(P3, P3) + S11 * S11 * A12
                    Amatrix(P3, P3) = A32 - A22
                    Amatrix(P2, P3) = 0.0#
                End If
            Next M

        Loop Until ((Kiter >= Kmax) Or (Iflag = 0))

        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the symmetric Lanczos process on the nx×nx matrix, starting from a uniform vector. It
    ''' produces the tridiagonal coefficients Alpha and Beta, keeps each basis vector in Vtemp for
    ''' re-orthogonalisation, and writes the NumL×NumL tridiagonal matrix into Amatrix for
    ''' JacobiCalc.
    ''' </summary>
    Private Sub Lanczos(ByVal nx As Integer)

        Dim I, J, lk, LC As Integer
        Dim S, S2 As String
        Dim Norm1, Bet21 As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush
        Dim Vcur(), Phi(), Znp1(), Gam(), Vtemp(,) As Double

        '   Function: Lanczos法による小行列のＴバーを作る。

        ReDim Vcur(nx), Phi(nx), Znp1(nx), Gam(nx),
          Vtemp(NumL, nx)

        '   ... Initial value
        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""

        Norm1 = 1.0# / Math.Sqrt(nx)


        For I = 1 To nx

            Vcur(I) = Norm1

        Next I
        Beta(0) = 0.0#

        LC = 0

        For lk = 1 To NumL

            Try
                S = "Lnaczos法  k=" + Str(lk)
                Gbg1.Clear(System.Drawing.Color.White)
                Gbg1.DrawString(S, NgF, NgB, 1, 1)
                Call TimCal(1, S2)
                S = "経過時間" + S2
                Gbg2.Clear(System.Drawing.Color.White)
                Gbg2.DrawString(S, NgF, NgB, 1, 1)

                For I = 1 To nx
                    Norm1 = 0.0#
                    For J = 1 To nx
                        Norm1 = Norm1 + (Amatrix(I, J) * Vcur(J))
                    Next J
                    Phi(I) = Norm1
                Next I

                '   Calculate "alpha".

                Norm1 = 0.0#

                For I = 1 To nx
                    Norm1 = Norm1 + (Vcur(I) * Phi(I))
                Next I

                ' A near-zero Rayleigh quotient, like an exception, ends the process and cuts
                ' NumL, Mset and NumMax to the steps completed.
                If (Math.Abs(Norm1) < 1.0E-32) Then
                    LC = 1
                Else
                    Alpha(lk) = Norm1
                    Norm1 = 0.0#
                    For I = 1 To nx
                        Bet21 = Phi(I) - Alpha(lk) * Vcur(I)
                        ' Three-term recurrence z = A·v - α·v - β·v_prev. Gam starts at zero, so
                        ' the first step has no previous-vector term.
                        Znp1(I) = Bet21 - Beta(lk - 1) * Gam(I)
                        Norm1 = Norm1 + (Znp1(I) * Znp1(I))
                    Next I
                    If (lk < NumL) Then
                        Beta(lk) = Math.Sqrt(Norm1)
                        Norm1 = 1.0# / Beta(lk)
                        For I = 1 To nx
                            Gam(I) = Vcur(I)
                            Vtemp(lk, I) = Gam(I)
                            Vcur(I) = Norm1 * Znp1(I)
                        Next I
                    End If
                    ' The new vector is re-orthogonalised against stored vectors 1..lk-1; the
                    ' vector just stored in Vtemp(lk) is not included. Projections smaller than
                    ' EpsT are ignored.
                    If (lk > 1) Then

                        '   Re-orthogonalization

                        For I = 1 To lk - 1
                            Bet21 = 0.0#
                            For J = 1 To nx
                                Bet21 = Bet21 + (Vcur(J) * Vtemp(I, J))
                            Next J
                            Znp1(I) = Bet21
                            If (Math.Abs(Znp1(I)) < EpsT) Then
                                Znp1(I) = 0.0#
                            End If
                        Next I
                        For I = 1 To lk - 1
                            If Znp1(I) <> 0.0# Then
                                For J = 1 To nx
                                    Vcur(J) = Vcur(J) - (Znp1(I) * Vtemp(I, J))
                                Next J
                            End If
                        Next I
                    End If
                End If
            Catch
                LC = 1

            End Try

            If (LC > 0) Then

                NumL = lk - 1
                If (NumL < Mset) Then
                    Mset = NumL
                End If
                If (NumMax > NumL) Then NumMax = NumL
                Exit For


            End If
            Application.DoEvents()

        Next lk

        For I = 1 To NumL
            For J = 1 To NumL
                Amatrix(I, J) = 0.0#
            Next J
        Next I
        For I = 1 To NumL
            Amatrix(I, I) = Alpha(I)
            If (I < NumL) Then
                Amatrix(I, I + 1) = Beta(I)
            End If
            ' For I = 1 this writes Amatrix(1, 0) with Beta(0) = 0, outside the matrix proper.
            Amatrix(I, I - 1) = Beta(I - 1)
        Next I
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' The maxima start from the field values, 0 unless set earlier, so only positive diagonal
    ''' values are recorded; ResFileU prints them.
    ''' </summary>
    Private Sub MatMaxCalc()

        '【機能】
        '    行列Ｍ、Ｃ、Ｋの対角要素の最大値を求める。

        Dim I As Integer
        Dim I2 As Integer

        For I = 1 To Norder
            I2 = Idiag(I)
            If (RMmatrix(I) > RMmax) Then RMmax = RMmatrix(I)
            If (RKmatb(I2) > RKmax) Then RKmax = RKmatb(I2)
        Next I
        If KindVEqua > 0 Then
            For I = 1 To Norder
                I2 = Idiag(I)
                If Cmatb(I2) > Cmax Then Cmax = Cmatb(I2)
            Next I
        End If


    End Sub

    ''' <summary>
    ''' Assembles the model. It renumbers nodes to reduce the bandwidth, sets up the boundary
    ''' conditions and skyline layout, and adds each element's stiffness. It then adds springs, the
    ''' diagonal mass and, for damped problems, damping, and records the largest diagonal values.
    ''' InitialSet2 needs Lcomp from InitialSet1, and CmatSet needs the finished stiffness and mass.
    ''' </summary>
    Private Sub MatrixMake()

        '【機能】
        '     各行列(M,C,K)を作る。

        Dim S, S2 As String
        Dim I, J, MbandNew, ICou As Integer
        Dim E, RNU As Single
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush
        Dim Y(), Y1(), Y2() As Single
        Dim Mband2 As Integer

        '----------------------- Ｋマトリックスの組立

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        '行列の作成

        S2 = ""
        ReDim Y(Npoint), Y1(Npoint), Y2(Npoint)

        '    【機能】
        '       座標値の軸変換処理を行う。
        Call AxisValueTreat(Y, Y1, Y2)

        ReDim Kcomp(Npoint)
        ReDim KRcomp(Npoint)
        For I = 1 To Npoint
            ' Kcomp starts as the identity; BandWidth2 and PnumImproveNew then reorder it.
            Kcomp(I) = I
        Next I

        '    節点番号の並べ替えによる帯幅の縮小
        Call BandWidth2(Mband2, Kcomp)
        Call PnumImproveNew(MbandNew, Mband2, Y, Y1, Y2)
        Erase Y, Y1, Y2
        Application.DoEvents()
        Mband = MbandNew
        Call InitialSet1()
        Call InitialSet2(MbandNew)

        ' ICou is passed as the previous material number and starts at 0, so the first element
        ' with a nonzero material number builds D.
        ICou = 0
        Application.DoEvents()
        I = 0
        For J = 1 To Nelem

            S = "行列の作成中"
            Gbg1.Clear(System.Drawing.Color.White)
            Gbg1.DrawString(S, NgF, NgB, 1, 1)
            Call TimCal(1, S2)
            S = "要素" + Str(J) + "   " + S2
            Gbg2.Clear(System.Drawing.Color.White)
            Gbg2.DrawString(S, NgF, NgB, 1, 1)

            Call ElemMatrix(J, 0, ICou, E, RNU, MbandNew)
            Call Store()
            If I < 99 Then
                I = I + 1
            Else
                Application.DoEvents()
                I = 0
            End If
        Next J

        If Nspring > 0 Then

            '当面ラボ用に作られ、一般向きには対応していない。注意！

            Call SpringSet1()
        End If
        Application.DoEvents()
        '----------------------- Ｍマトリックス及びＣマトリックスを組み立てる

        Call MmatSet()

        If KindVEqua > 0 Then
            Call CmatSet()
        End If
        Application.DoEvents()
        '---------------------- 行列の最大値を決定する。M K C

        Call MatMaxCalc()
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Example: a need of 2.5e9 bytes is reported as (25 + 1)/10 = 2.6 GB, rounded up to the next
    ''' tenth.
    ''' </summary>
    Private Sub MemoryCheck(ByVal nx1 As Integer, ByVal nx2 As Integer)

        '【機能】
        '   要求される配列の総メモリーが、現在のコンピュータの空きメモリ容量
        ' を超えないかチェックする。
        '   演算では "Double" 変数を使っているため、実容量は 8 * nx1 * nx2
        ' となるが、余裕を見て 8 * 1.05 として比較している。
        '   配列の総容量が空きメモリより大きい場合は、問題が生じる事を表示し
        ' て、プログラムを終了する。

        Dim iMem, Imem2 As Single

        ' Multiplying by 1000 turns the kilobyte figure into bytes.
        iMem = 1000 * FreeMemoryGet()   'kilo-Byte unit

        Imem2 = 8.0# * nx1 * nx2 * 1.05

        If Imem2 > iMem Then

            Imem2 = (Int(Imem2 / 100000000.0F) + 1.0F) / 10.0F
            MsgBox("変数の数が大き過ぎるため、配列変数のメモリーが足りません！" +
             vbCrLf + "固有値計算で必要な空きメモリー容量は約" +
             Str(Imem2) + "ＧＢです。", , "メモリー不足")
            End
        End If
    End Sub

    ''' <summary>
    ''' RMmatrix lists masses for free directions only, in input node order. Nmm counts them, and
    ''' Lcomp of the renumbered position sends each one to its equation. Example: if node 1 has x
    ''' fixed, its y and z masses are RMmatrix(1) and RMmatrix(2).
    ''' </summary>
    Private Sub MmatSet()

        '【機能】 
        '    初期設定後のメモリーマップに基づき、質量マトリックスの設定を行う。
        ReDim RMmatb(Norder)

        '----------------------- Ｍマトリックスを組み立てる 
        Dim I As Integer
        Dim J As Integer
        Dim Nmm As Integer
        Dim N As Integer

        Nmm = 0
        For I = 1 To Npoint
            J = Ndim * (Kcomp(I) - 1)
            For N = 1 To Ndim
                J = J + 1
                If Lcomp(J) > 0 Then
                    Nmm = Nmm + 1

                    RMmatb(Lcomp(J)) = RMmatrix(Nmm)

                End If
            Next N
        Next I

    End Sub

    ''' <summary>
    ''' Repeats QR steps on the leading nmatp block until the watched subdiagonal is within Epsa or
    ''' Kmax iterations pass, leaving Kiter, bsum, bpro and emax for the caller. The single stage
    ''' reuses the Bmatrix array that BmatSet allocated during an earlier double stage, so a double
    ''' call must come first.
    ''' </summary>
    Private Sub QRCalc(ByRef ic As Integer, ByVal istage As Integer, ByVal nmatp As Integer, ByRef bsum As Double, ByRef bpro As Double, ByRef emax As Double)

        '【機能】  
        '　　行列Ａ（nmatp 次元）に対して、ＱＲ法による反復計算を行う。

        '【引数】
        '　ic     : 収束した場合に１を返す
        '　istage : ダブルＱＲ法の場合＝０、シングルＱＲ法の場合＝１
        '　nmatp  : 行列の行数
        '　bsum, bpro : シフト量の係数
        '　emax   : 収束判定に用いる副対角要素の絶対値

        Dim S, S2, S3 As String
        Dim I, J, K, K2, K3 As Integer
        Dim Msum As Double
        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)


        S = ""
        S3 = ""
        Select Case istage
            Case 0
                S = "ﾀﾞﾌﾞﾙ"
            Case 1
                S = "ｼﾝｸﾞﾙ"
        End Select
        S = S + "QR  n=" + Str(nmatp)

        K3 = nmatp - 1
        Kiter = 0
        ic = 0
        Do

            Kiter = Kiter + 1
            S2 = S + "  k=" + Str(Kiter)

            Gbg1.Clear(System.Drawing.Color.White)
            Gbg1.DrawString(S2, NgF, NgB, 1, 1)
            Call TimCal(1, S3)
            S2 = "経過時間" + S3

            Gbg2.Clear(System.Drawing.Color.White)
            Gbg2.DrawString(S2, NgF, NgB, 1, 1)

            ' The first double step uses no shift, so B = A². Later steps take their shifts from
            ' the trailing 2×2 block at K3 = nmatp - 1.
            If (istage = 0) Then

                'Double QR process

                If (Kiter = 1) Then
                    bsum = 0.0#
                    bpro = 0.0#
                Else
                    Call CoeffCalc(bsum, bpro, K3)
                End If
                Call BmatSet(bsum, bpro, nmatp)
            Else

                'Single QR process

                If (Kiter = 1) Then
                    bpro = 0.0#
                Else
                    ' The single shift is the last diagonal entry; on the first step it is zero.
                    bpro = Amatrix(nmatp, nmatp)

                End If

                For I = 1 To nmatp
                    For J = 1 To nmatp
                        Bmatrix(I, J) = Amatrix(I, J)
                    Next J
                Next I
                For I = 1 To nmatp
                    Bmatrix(I, I) = Bmatrix(I, I) - bpro
                Next I
            End If

            'Set Qmatrix to the unit matrix.

            For I = 1 To nmatp
                For J = 1 To nmatp
                    Qmatrix(I, J) = 0.0#
                Next J
            Next I
            For I = 1 To nmatp
                Qmatrix(I, I) = 1.0#
            Next I

            'Eliminate the sub-diagonal elements.

            For I = 2 To nmatp
                ' B from a double step can have two nonzero subdiagonals, so each row starts two
                ' columns left of the diagonal; a single step needs one. J > 0 skips the
                ' out-of-range column for row 2.
                If (istage = 0) Then
                    K2 = I - 2
                Else
                    K2 = I - 1
                End If
                For J = K2 To I - 1
                    If (J > 0) Then
                        Call ElimCalc(I, J, nmatp)
                    End If
                Next J
            Next I
            ' Double stage: A becomes Q·A·Qᵀ, and convergence watches A(K3, K3 - 1), which
            ' isolates a trailing 2×2 block. Single stage: A becomes R·Qᵀ plus the shift, where R
            ' is the reduced Bmatrix, and convergence watches A(nmatp, nmatp - 1).
            If (istage = 0) Then
                Call AmatCalc(nmatp)
                emax = Math.Abs(Amatrix(K3, K3 - 1))
            Else
                For I = 1 To nmatp
                    For J = 1 To nmatp
                        Msum = 0.0#
                        For K = 1 To nmatp
                            Msum = Msum + (Bmatrix(I, K) * Qmatrix(J, K))
                        Next K
                        Amatrix(I, J) = Msum
                    Next J
                Next I
                For I = 1 To nmatp
                    Amatrix(I, I) = Amatrix(I, I) + bpro
                Next I
                emax = Math.Abs(Amatrix(nmatp, nmatp - 1))
            End If

            'Convergence check

            If (Kiter > 1) Then
                ' The first iteration is never accepted as converged.
                If emax <= Epsa Then ic = 1
            End If

            Application.DoEvents()

        Loop Until (Kiter >= Kmax Or ic <> 0)
        Gbg1.Dispose()
        Gbg2.Dispose()
    End Sub

    ''' <summary>
    ''' Undoes the inversion made for KOrder -1. Example: 3 + 4i becomes (3 - 4i)/25 = 0.12 - 0.16i,
    ''' and a real 4 becomes 0.25.
    ''' </summary>
    Private Sub Reciprocal()

        'Rmyu1(),Rmyu2()にセットされた固有値の逆数をとる。

        Dim I, Ki As Integer
        Dim A, B, X As Double

        If KindEigen < 2 Then
            Ki = Mset
        Else
            Ki = 2 * Mset
        End If
        For I = 1 To Ki
            If Rmyu2(I) = 0.0# Then
                Rmyu1(I) = 1.0# / Rmyu1(I)
            Else
                A = Rmyu1(I)
                B = Rmyu2(I)
                X = (A * A) + (B * B)
                Rmyu1(I) = A / X
                Rmyu2(I) = -B / X
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Opens SwK on Fy and writes the run header, parameters, matrix maxima and then the eigenvalue
    ''' table. It must run before EVecCalc, which writes through the same writer.
    ''' </summary>
    Private Sub ResFileU()

        '計算結果の書き出し

        '固有値の書き出し

        Dim S, S2, S3 As String

        SwK = New System.IO.StreamWriter(Fy)

        If KindEigen = 0 Then
            S = "ＭＫ型"
            S2 = "数"
        Else
            S = "ＭＣＫ型"
            S2 = "対の数"
        End If
        S3 = "＜＜" + S + "固有値解析の結果＞＞"
        SwK.WriteLine(S3)
        SwK.WriteLine(Title)
        S3 = "［入力データファイル］," + Fm
        SwK.WriteLine(S3)
        Select Case KindCalc
            Case 0
                S3 = "ヤコビ法"
            Case 1
                S3 = "ランチョス法"
            Case 3
                S3 = "アーノルディ法"
        End Select
        S3 = "計算方法：" + S3
        SwK.WriteLine(S3)
        If KindOrder > 0 Then
            S3 = "固有値の大きい順の" + S2
        Else
            S3 = "固有値の小さい順の" + S2
        End If
        S3 = S3 + "," + Str(Mset)
        SwK.WriteLine(S3)
        S3 = "＜パラメーター条件＞"
        If KindAuto > 0 Then
            S3 = S3 + "自動設定"
        Else
            S3 = S3 + "ユーザー指定"
        End If
        SwK.WriteLine(S3)
        S3 = "バランス処理１回当りのループ回数," + Str(NBalance)
        SwK.WriteLine(S3)
        S3 = "初期のバランス処理の有無," + Str(KindBalance)
        SwK.WriteLine(S3)
        If KindCalc <> 1 Then
            S3 = "繰り返し計算の最大回数," + Str(Kmax)
            SwK.WriteLine(S3)
        End If
        S3 = "要素のゼロ消去の打切り誤差率," + Str(RateEps)
        SwK.WriteLine(S3)
        If KindEigen = 2 Then
            S3 = "消去計算実施の基準比率（対打切り誤差率）"
            S3 = S3 + "," + Str(RateExe)
            SwK.WriteLine(S3)
        End If
        If (KindCalc = 1) Or (KindCalc = 3) Then
            S3 = "小行列の最大次数," + Str(NumLmax)
            SwK.WriteLine(S3)
        End If
        If (KindCalc = 3) Then
            S3 = "小行列のバランス処理回数," + Str(KaddBalance)
            SwK.WriteLine(S3)
        End If
        If (KindCalc = 1) Then
            S3 = "ベクトル再直交化の基準比率," + Str(EpsT)
            SwK.WriteLine(S3)
        End If
        S = "-------------------------------------------------------"
        SwK.WriteLine(S)
        S3 = "Ｍ行列要素の最大値," + Str(RMmax)
        SwK.WriteLine(S3)
        If (KindEigen > 0) Then
            S3 = "Ｃ行列要素の最大値," + Str(Cmax)
            SwK.WriteLine(S3)
        End If
        S3 = "Ｋ行列要素の最大値," + Str(RKmax)
        SwK.WriteLine(S3)
        SwK.WriteLine(S)
        Call EigenOut()
        SwK.WriteLine(S)
    End Sub

    ''' <summary>
    ''' Factors the symmetric skyline matrix in TKmatb in place into Uᵀ·D·U. Diagonal positions end
    ''' up holding D, and off-diagonal positions the unit upper factor U. Column 1 needs no work,
    ''' and each column J is processed from the first row of its profile down to the diagonal.
    ''' </summary>
    Private Sub Solver1(ByVal nx As Integer)

        '----------------------------------------------------------------------

        '【機能】

        '  TKmatb() に設定したスカイライン形式の行列を
        '  ＬＤＬ分解する。

        '----------------------------------------------------------------------
        Dim S, S2 As String
        Dim J, IJK, Ijj, Jk, M, K, Iik As Integer
        Dim LK, MK, JK1, LKL, INBBR As Integer
        Dim Jbega, Jendd, Jst, IKOU As Integer
        Dim Kou1, Kou2 As Single
        Dim Akk As Double
        Dim Gbg As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        S2 = ""
        S = "ｿﾙﾊﾞｰ1 計算中   "
        Call TimCal(1, S2)
        S = S + S2

        Gbg.Clear(System.Drawing.Color.White)
        Gbg.DrawString(S, NgF, NgB, 1, 1)

        ' The progress text is redrawn about once per tenth of the columns.
        Kou1 = nx / 10 - 0.001
        Kou2 = Kou1

        Application.DoEvents()

        IKOU = 0

        For J = 2 To nx
            ' IJK = Idiag(J) - J maps row K of column J to position IJK + K, and Jendd is the
            ' first row stored in column J.
            IJK = Idiag(J) - J
            Jendd = Idiag(J - 1) - IJK + 1
            For K = Jendd To J
                Akk = 0.0#
                LK = Idiag(K) - K
                Jbega = 1
                ' Only rows present in both column J and column K contribute, so the inner sum
                ' starts at the later of their first rows.
                If K > 1 Then Jbega = Idiag(K - 1) - LK + 1
                Jst = Jendd
                If Jbega > Jst Then Jst = Jbega
                Iik = IJK + K
                INBBR = K - 1
                For MK = Jst To INBBR
                    If Jst <= INBBR Then
                        Jk = IJK + MK
                        M = Idiag(MK)
                        LKL = LK + MK
                        ' Adds U(MK, J)·D(MK)·U(MK, K) over the shared rows.
                        Akk = Akk + TKmatb(Jk) * TKmatb(M) * TKmatb(LKL)
                    End If
                Next MK
                ' Diagonal: D(J) = A(J, J) - Σ U²·D. Off-diagonal: U(K, J) = (A(K, J) - sum)/D(K).
                If K = J Then
                    Ijj = IJK + J
                    TKmatb(Ijj) = TKmatb(Ijj) - Akk
                Else
                    JK1 = Idiag(K)
                    TKmatb(Iik) = (TKmatb(Iik) - Akk) / TKmatb(JK1)
                End If
            Next K
            Kou2 = Kou2 - 1.0#
            If Kou2 <= 0.0# Then
                S = "ｿﾙﾊﾞｰ1  k=" + Str(MK) + "  "
                Call TimCal(1, S2)
                S = S + S2
                Gbg.Clear(System.Drawing.Color.White)
                Gbg.DrawString(S, NgF, NgB, 1, 1)
                Kou2 = Kou1
            End If
            If IKOU < 999 Then
                IKOU = IKOU + 1
            Else
                Application.DoEvents()
                IKOU = 0
            End If
        Next J
        Gbg.Dispose()
    End Sub

    ''' <summary>
    ''' Solves using the factors left by Solver1: forward substitution with Uᵀ, division by D, then
    ''' back substitution with U, all in place in buf. mh must be at least the tallest skyline
    ''' column, because back substitution looks no farther than mh - 1 columns to the right.
    ''' </summary>
    Private Sub Solver2(ByVal mh As Integer, ByVal nx As Integer, ByRef buf() As Double)

        '----------------------------------------------------------------------

        '【機能】

        '　　Solver1 で分解した行列を用いて前進消去と後退代入を行う。

        '----------------------------------------------------------------------
        'Arguments:
        '  buf()
        '  nx : 行列Ａの行数及び Buf() の添字の数
        '  mh : 行列Ａの半帯幅

        Dim S, S2 As String
        Dim I, J, Jk, K, MJ As Integer
        Dim IJ, IJ2, Jk10, IJER As Integer
        Dim JGG, IKOU As Integer
        Dim Akk As Double
        Dim Gbg As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg = Me.PictureBox2.CreateGraphics()
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        '【機能】　前進消去と後退代入の実行

        S2 = ""
        S = "ｿﾙﾊﾞｰ2 計算中   "
        Call TimCal(1, S2)
        S = S + S2
        Gbg.Clear(System.Drawing.Color.White)
        Gbg.DrawString(S, NgF, NgB, 1, 1)
        Application.DoEvents()

        'Forward Elimination Process

        For I = 2 To nx
            Akk = 0.0#
            IJ = Idiag(I) - I
            IJ2 = Idiag(I - 1) - IJ + 1
            Jk10 = I - 1
            If IJ2 <> I Then
                For J = IJ2 To Jk10
                    Jk = IJ + J
                    Akk = Akk + (TKmatb(Jk) * buf(J))
                Next J
            End If
            buf(I) = buf(I) - Akk
        Next I

        'Division by the diagonal elements

        For K = 1 To nx
            ' The diagonal positions hold D after Solver1.
            Jk10 = Idiag(K)
            buf(K) = buf(K) / TKmatb(Jk10)
        Next K

        'Backward Substitution Procedure

        For MJ = nx - 1 To 1 Step -1
            JGG = MJ + 1
            IJ = JGG + mh - 1
            If IJ > nx Then IJ = nx
            Akk = 0.0#
            For K = JGG To IJ
                ' IKOU is the first row stored in column K; row MJ contributes only if it lies
                ' inside that profile.
                IKOU = Idiag(K - 1) - Idiag(K) + K + 1
                If IKOU <= MJ Then
                    IJER = Idiag(K) - K + MJ
                    Akk = Akk + TKmatb(IJER) * buf(K)
                End If
            Next K

            buf(MJ) = buf(MJ) - Akk

        Next MJ
        Gbg.Dispose()

    End Sub

    ''' <summary>
    ''' Adds springs to the skyline stiffness. A spring to ground changes the three diagonal entries
    ''' of its node. A two-node spring adds Cspring·n·nᵀ to each end node's block and the opposite
    ''' sign on their coupling, where n is the unit direction between the nodes. As coded, diagonal
    ''' blocks are decreased and coupling terms increased.
    ''' </summary>
    Private Sub SpringSet1()

        '当面ラボ用に作られ、一般向きには対応していない。注意！

        '   Function; Set spring conditions to the stiffness matrix RKmatb().

        'Variables
        'IC3(3)    : direction cosines of the spring
        'IC1,IC2   : coordinates of both end points
        'Cosa,Cosb : spring data multiplied by the direction cosines

        Dim I, J, K, J1, J2, JP, IP1, IP2, ip, Iq, JJ As Integer
        Dim IC3(3), IC1(3), IC2(3), Cosa(3), Cosb(3) As Single

        For I = 1 To Nspring
            ' A second node number of 0 marks a spring to ground, whose three columns of Cspring
            ' act per direction.
            If KPspring(I, 2) = 0 Then

                '   Spring connected to the ground.

                JP = Ndim * (Kcomp(KPspring(I, 1)) - 1)
                For J = 1 To 3
                    JP = JP + 1
                    If Lcomp(JP) > 0 Then
                        JJ = Idiag(Lcomp(JP))
                        RKmatb(JJ) = RKmatb(JJ) - Cspring(I, J)
                    End If
                Next J
            Else

                '   Spring connecting two nodes.

                IP1 = KPspring(I, 1)
                IP2 = KPspring(I, 2)
                IC1(1) = Xdata(IP1)
                IC1(2) = Ydata(IP1)
                IC1(3) = Zdata(IP1)
                IC2(1) = Xdata(IP2)
                IC2(2) = Ydata(IP2)
                IC2(3) = Zdata(IP2)

                '   Make the direction cosines.

                Call CosCalc2(IC1, IC2, IC3)

                For J = 1 To 3
                    Cosa(J) = Cspring(I, 1) * IC3(J)
                    Cosb(J) = Fspring(I, 1) * IC3(J)
                Next J

                IP1 = Ndim * (Kcomp(IP1) - 1)
                IP2 = Ndim * (Kcomp(IP2) - 1)
                ' The coupling block is written only while processing the end with the lower
                ' equation numbers, so each coupling entry lands once, in the upper triangle.
                For K = 1 To 2
                    If K = 1 Then
                        JP = IP1
                    Else
                        JP = IP2
                    End If
                    For J = 1 To 3
                        JP = JP + 1
                        ip = Lcomp(JP)
                        If ip > 0 Then
                            JJ = Idiag(ip)
                            RKmatb(JJ) = RKmatb(JJ) - Cosa(J) * IC3(J)
                            If J < 3 Then
                                For J1 = J + 1 To 3
                                    J2 = JP + J1 - J
                                    Iq = Lcomp(J2)
                                    If Iq > 0 Then
                                        ' J1 > J within one node gives Iq > ip, so (ip, Iq) is an
                                        ' upper-triangle entry.
                                        JJ = Idiag(Iq) - Iq + ip
                                        RKmatb(JJ) = RKmatb(JJ) - (Cosa(J) * IC3(J1))
                                    End If
                                Next J1
                            End If

                            '   Coupling terms between both end points.

                            If (K = 1) And (IP1 < IP2) Then
                                For J1 = 1 To 3
                                    J2 = IP2 + J1
                                    Iq = Lcomp(J2)
                                    If Iq > 0 Then
                                        JJ = Idiag(Iq) - Iq + ip
                                        RKmatb(JJ) = RKmatb(JJ) + (Cosa(J) * IC3(J1))
                                    End If
                                Next J1

                            ElseIf (K = 2) And (IP2 < IP1) Then
                                For J1 = 1 To 3
                                    J2 = IP1 + J1
                                    Iq = Lcomp(J2)
                                    If Iq > 0 Then
                                        JJ = Idiag(Iq) - Iq + ip
                                        RKmatb(JJ) = RKmatb(JJ) + (Cosa(J) * IC3(J1))
                                    End If
                                Next J1

                            End If
                        End If
                    Next J
                Next K
            End If
        Next I

    End Sub

    ''' <summary>
    ''' Adds the upper triangle of Ek into RKmatb and skips fixed directions (NPrefer 0). The larger
    ''' equation number selects the skyline column, so a pair whose global order is reversed still
    ''' lands in the upper triangle.
    ''' </summary>
    Private Sub Store()

        '   Add the element stiffness matrix Ek to the total
        '   stiffness matrix RKmatb().

        Dim I As Integer
        Dim J As Integer
        Dim II As Integer
        Dim l As Integer
        Dim IJER As Integer

        For I = 1 To Nvar
            II = NPrefer(I)

            If II > 0 Then
                For J = I To Nvar
                    l = NPrefer(J)
                    If l > 0 Then
                        ' Example: equations 7 and 4 go to Idiag(7) - 7 + 4, row 4 of column 7.
                        If II > l Then
                            IJER = Idiag(II) - II + l
                        Else
                            IJER = Idiag(l) - l + II
                        End If
                        RKmatb(IJER) = RKmatb(IJER) + Ek(I, J)
                    End If
                Next J
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Checks the residual of the equation left out of the solve: row 1 of Amatrix times Evector,
    ''' divided by the largest magnitude in row 1. A ratio near zero means the vector also satisfies
    ''' that equation. The value is written and returned in z4.
    ''' </summary>
    Private Sub Verification(ByVal kk As Integer, ByVal nx As Integer, ByRef z4 As Single)

        Dim S As String
        Dim I, Mm As Integer
        Dim Sum, Amax, Aelem As Single

        Sum = 0.0
        Amax = 0.0
        For I = 1 To nx
            Aelem = Amatrix(1, I)
            Sum = Sum + (Aelem * Evector(I))
            Aelem = System.Math.Abs(Aelem)
            If (Aelem > Amax) Then Amax = Aelem
        Next I
        ' For proportional damping each mode stands for eigenvalues 2kk-1 and 2kk, so the label
        ' uses the first.
        If KindEigen = 1 Then
            Mm = 2 * kk - 1
        Else
            Mm = kk
        End If
        S = "＜固有ベクトル＞  No.," + Str(Mm)
        SwK.WriteLine(S)
        SwK.WriteLine("検証誤差比、基準要素絶対値")
        z4 = Sum / Amax
        S = Str(z4) + ","
        S = S + Space(15 - Len(S)) + Str(Amax)
        SwK.WriteLine(S)
    End Sub

    ''' <summary>
    ''' Runs the whole analysis when the form loads: assembly, eigenproblem setup, optional
    ''' intermediate file, optional balancing, the chosen eigenvalue method, the result file and
    ''' eigenvectors, then a summary, after which the form closes itself.
    ''' </summary>
    Private Sub FEM3VCal3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '　【機能】　固有値解析の計算を実行し、結果をファイルへ出力する。

        Dim S, S2 As String 'メッセージ、作業用
        Dim I As Integer '作業用
        Dim J As Integer '作業用
        Dim L As Integer '作業用
        Dim Neigen As Integer '求める固有値の数
        Dim NMem As Single '空きメモリー

        Dim Gbg1 As Graphics
        Dim Gbg2 As Graphics
        Dim NgF As Font
        Dim NgB As Brush

        Gbg1 = Me.PictureBox1.CreateGraphics()
        Gbg2 = Me.PictureBox2.CreateGraphics()

        '表示文字列属性の設定
        NgF = New Font("ＭＳ ゴシック", 9)
        NgB = New SolidBrush(System.Drawing.Color.Black)

        ' Shows the form first so the progress drawing is visible while the handler runs.
        MyBase.Show()

        CalcRes = ""
        S = ""
        ' TimCal is called with 0 here, before any stage, and with 1 for every later progress
        ' line.
        Call TimCal(0, S)
        S2 = "計算開始   " + S
        Gbg2.Clear(System.Drawing.Color.White)
        Gbg2.DrawString(S2, NgF, NgB, 1, 1)

        Me.Label1.Text = "計算実施中！"
        Me.Label2.Text = "しばらくお待ちください。"
        Me.Label3.Text = ""

        Call MatrixMake()        'M, C, K行列の作成

        ' InitialSet has to come before AmatSet and AmatSet2 because it sets KOrder and NN.
        Call InitialSet()        '行列の初期設定


        '----------------------- 固有値計算中

        If KindEigen < 2 Then
            I = Norder
            Neigen = Mset
            If KMidFile <> 1 Then Call AmatSet()
        Else
            I = NN
            Neigen = 2 * Mset
            If KMidFile <> 1 Then Call AmatSet2()
        End If
        ' KMidFile 1 reads A from FMid instead of building it; KMidFile 2 writes the newly built
        ' A.
        Select Case KMidFile
            Case 1        '中間ファイル:Ａ行列:読み込み
                Call AmatIn()
            Case 2        '中間ファイル:Ａ行列:書き出し
                Call AmatOut()
        End Select

        '      "NumMax" : 固有値の探索対象の最大数

        NumMax = 2 * Neigen
        ' NumMax is twice the wanted count, capped at the reduced order for Lanczos and Arnoldi
        ' and at the matrix order for Jacobi.
        If (KindCalc = 1 Or KindCalc = 3) Then
            If (NumMax > NumL) Then NumMax = NumL
        ElseIf (NumMax > I) Then
            NumMax = I
        End If

        ReDim Efreq(Neigen)

        ' BalanceS keeps the matrix symmetric for Jacobi and Lanczos; Balance2 works on the
        ' implicit first-order matrix.
        If KindBalance > 0 Then
            '      バランス処理
            If KindCalc < 2 Then
                Call BalanceS(I)
            Else
                Call Balance2(I)
            End If
        End If
        Application.DoEvents()
        Select Case KindCalc
            Case 0
                'ヤコビ法
                Call JacobiCalc(I)
                Call EigenSet(I)
            Case 1        'ランチョス法
                Call Lanczos(I)
                ' The tridiagonal matrix is small, so Jacobi gets a limit of 2·NumL² sweeps.
                Kmax = 2 * NumL * NumL
                Call JacobiCalc(NumL)
                Call EigenSet(NumL)
            Case 3        'アーノルディ法
                Call Arnordi2(I)

                'Note: NumL is the size of the reduced matrix A at this time.

                For L = 1 To KaddBalance - 1
                    ' There are KaddBalance rounds in total. Each round but the last rebalances
                    ' and repeats Arnoldi on the small matrix. The last rebalances and reduces to
                    ' Hessenberg form with Householder. With KaddBalance 0, DoubleQR takes the
                    ' Arnoldi matrix directly.
                    Call Balance(NumL)
                    Call Arnordi(NumL)
                Next L
                If KaddBalance > 0 Then
                    Call Balance(NumL)
                    Call Householder(NumL)
                End If
                Call DoubleQR()
        End Select

        ' The inversion in AmatSet or AmatSet2 turned the smallest eigenvalues into the largest;
        ' Reciprocal maps them back before output.
        If KOrder < 0 Then
            Call Reciprocal()

        End If


        '------------------------ 固有値の書き出し

        Call ResFileU()

        '------------------------ 固有ベクトル計算中

        ReDim ZError(Neigen)

        ' EVecCalc rebuilds Amatrix from the stiffness, damping and mass arrays, so the reduced
        ' matrices are no longer needed.
        Call EVecCalc(I)

        Call TimCal(1, S)
        ' FreeMemoryGet reports kilobytes, so dividing by 1000 gives megabytes.
        NMem = Int(FreeMemoryGet() / 1000.0#)

        S = "END   " + S + "   " + Str(NMem) + "MB free"
        SwK.WriteLine(S)
        SwK.Close()

        Me.Label1.Text = "計算終了！"
        Me.Label2.Text = "計算結果をファイルへ出力しました。"
        Me.Label3.Text = S


        Me.BringToFront()

        If KindBatch = 0 Then
            Dim S5, S6 As String

            S5 = vbCrLf
            S = "計算が終了しました。"
            S6 = "No.、固有振動数、検証誤差比"
            S = S + S5 + S6
            CalcRes = S6
            If KindEigen = 0 Then
                I = Mset
            Else
                I = 2 * Mset
            End If
            ' The summary shows at most 10 lines. For proportional damping the lines come in pairs
            ' sharing one mode: Int((I + 1)/2) maps 1 and 2 to 1, and 3 and 4 to 2.
            If I <= 10 Then
                L = I
            Else
                L = 10
            End If
            For I = 1 To L
                S6 = Str(I)
                If KindEigen = 1 Then
                    J = Int((I + 1) / 2)
                    S6 = S6 + ",   " + Str(Efreq(J))
                    S6 = S6 + ",   " + Str(ZError(J))
                Else
                    S6 = S6 + ",   " + Str(Efreq(I))
                    S6 = S6 + ",   " + Str(ZError(I))
                End If
                S = S + S5 + S6
                CalcRes = CalcRes + S5 + S6
            Next I
            MsgBox(S, , "計算確認")
        Else
            ' In batch mode no message box is shown; Kfinish is set instead.
            Kfinish = 1
        End If
        Gbg1.Dispose()
        Gbg2.Dispose()
        Me.Close()

    End Sub

End Class
