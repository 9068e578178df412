''' <summary>
''' Main menu form for a three-dimensional FEM program, which passes work to the other forms through
''' shared variables. On load it sets fixed defaults, reads the options and two six-entry
''' recent-file lists, and fills the two recent-file submenus. Each menu handler sets the shared
''' values the next form needs (Fstruct, Fm, InOut, KindVEqua, KindBatch or KindPost) before
''' creating and showing that form, so the order "assign, then Show" must be kept. Most handlers
''' that run, post-process or exit first go through DataStoreCheck and stop when it answers vbNo.
''' </summary>
Public Class FEM3VMenu
    Inherits System.Windows.Forms.Form

#Region "Windows フォーム デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Runs the message loop on the default instance of this form, so closing this menu ends the
    ''' application loop.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.FEM3VMenu)
    End Sub

#End Region

    ''' <summary>
    ''' Opens the structure-data form for recent-list entry i (1 to 6, matching the UseFileA items).
    ''' Fstruct and InOut are set before the form is created so that the new form sees them;
    ''' MenuFileA0 opens the same form without touching either value.
    ''' </summary>
    Private Sub UFileAOpen(ByVal i As Integer)
        Fstruct = UFileA(i)
        InOut = 0
        Dim Fem3DDatForm As New FEM3VDat6a
        Fem3DDatForm.Show()
    End Sub


    ''' <summary>
    ''' Rebuilds the six recent-structure-file menu items from UFileA(1) to UFileA(6). A non-empty
    ''' entry is enabled and labelled with its slot number, so UFileA(2) = "a.dat" shows "2: a.dat".
    ''' An empty entry is disabled and blanked, so stale text from an earlier build is cleared.
    ''' </summary>
    Private Sub UFileAtreat()
        If UFileA(1) <> "" Then
            UseFileA1.Enabled = True
            UseFileA1.Text = "1: " & UFileA(1)
        Else
            UseFileA1.Enabled = False
            UseFileA1.Text = ""
        End If

        If UFileA(2) <> "" Then
            UseFileA2.Enabled = True
            UseFileA2.Text = "2: " & UFileA(2)
        Else
            UseFileA2.Enabled = False
            UseFileA2.Text = ""
        End If

        If UFileA(3) <> "" Then
            UseFileA3.Enabled = True
            UseFileA3.Text = "3: " & UFileA(3)
        Else
            UseFileA3.Enabled = False
            UseFileA3.Text = ""
        End If

        If UFileA(4) <> "" Then
            UseFileA4.Enabled = True
            UseFileA4.Text = "4: " & UFileA(4)
        Else
            UseFileA4.Enabled = False
            UseFileA4.Text = ""
        End If

        If UFileA(5) <> "" Then
            UseFileA5.Enabled = True
            UseFileA5.Text = "5: " & UFileA(5)
        Else
            UseFileA5.Enabled = False
            UseFileA5.Text = ""
        End If

        If UFileA(6) <> "" Then
            UseFileA6.Enabled = True
            UseFileA6.Text = "6: " & UFileA(6)
        Else
            UseFileA6.Enabled = False
            UseFileA6.Text = ""
        End If
        ' Clearing the flag stops UseFileA_Popup from rebuilding the items again until something
        ' sets KnewUFileA above zero.
        KnewUFileA = 0

    End Sub
    ''' <summary>
    ''' Same pattern as UFileAOpen for the second list. The chosen path goes into Fm and AnalDat6
    ''' opens with InOut 0, the same state MenuFile0 uses after its save check; this path skips
    ''' DataStoreCheck.
    ''' </summary>
    Private Sub UFileBOpen(ByVal i As Integer)
        Fm = UFileB(i)
        InOut = 0
        Dim Fem3VDatForm As New AnalDat6
        Fem3VDatForm.Show()
    End Sub
    ''' <summary>
    ''' Mirror of UFileAtreat for UFileB and the UseFileB items, ending by clearing KnewUFileB.
    ''' </summary>
    Private Sub UFileBtreat()
        If UFileB(1) <> "" Then
            UseFileB1.Enabled = True
            UseFileB1.Text = "1: " & UFileB(1)
        Else
            UseFileB1.Enabled = False
            UseFileB1.Text = ""
        End If

        If UFileB(2) <> "" Then
            UseFileB2.Enabled = True
            UseFileB2.Text = "2: " & UFileB(2)
        Else
            UseFileB2.Enabled = False
            UseFileB2.Text = ""
        End If

        If UFileB(3) <> "" Then
            UseFileB3.Enabled = True
            UseFileB3.Text = "3: " & UFileB(3)
        Else
            UseFileB3.Enabled = False
            UseFileB3.Text = ""
        End If

        If UFileB(4) <> "" Then
            UseFileB4.Enabled = True
            UseFileB4.Text = "4: " & UFileB(4)
        Else
            UseFileB4.Enabled = False
            UseFileB4.Text = ""
        End If

        If UFileB(5) <> "" Then
            UseFileB5.Enabled = True
            UseFileB5.Text = "5: " & UFileB(5)
        Else
            UseFileB5.Enabled = False
            UseFileB5.Text = ""
        End If

        If UFileB(6) <> "" Then
            UseFileB6.Enabled = True
            UseFileB6.Text = "6: " & UFileB(6)
        Else
            UseFileB6.Enabled = False
            UseFileB6.Text = ""
        End If
        KnewUFileB = 0

    End Sub
    ''' <summary>
    ''' Order matters here. The defaults, including KdataBackup = 1, are set before OptFileIn so
    ''' that values read from the options can replace them, and the check mark is set only after
    ''' reading. The recent lists are read before each treat routine builds its submenu.
    ''' </summary>
    Private Sub FEM3VMenu_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DirOpen = Application.StartupPath
        Ndim = 3 : Mprop = 3 : Cr = vbCrLf : KdataBackup = 1
        OptFileIn()
        If KdataBackup > 0 Then MenuItem2.Checked = True

        UseFileAIn()
        UFileAtreat()
        UseFileBIn()
        UFileBtreat()

    End Sub


    ''' <summary>
    ''' Opens the structure-data form with whatever Fstruct and InOut currently hold.
    ''' </summary>
    Private Sub MenuFileA0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileA0.Click
        Dim Fem3DDatForm As New FEM3VDat6a
        Fem3DDatForm.Show()
    End Sub

    ''' <summary>
    ''' Refuses to open FEM3VDat3 until a structure file name is held in Fstruct. If Fstruct is
    ''' empty, it shows an error box and nothing opens.
    ''' </summary>
    Private Sub MenuFileA1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileA1.Click
        If Fstruct = "" Then
            MsgBox("構造デ－タファイルが読み込まれていません。", , "操作エラー")
            Exit Sub
        End If
        Dim MatrixDataForm As New FEM3VDat3
        MatrixDataForm.Show()
    End Sub

    ''' <summary>
    ''' Derives Fm from the structure file name: whatever FileName returns in Ff gets "V.dat"
    ''' appended, so an Ff of "beam" gives "beamV.dat". With an empty Fstruct, Fm keeps its previous
    ''' value. KindVEqua and InOut are set before AnalDat6 is created.
    ''' </summary>
    Private Sub MenuFileA2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileA2.Click
        Dim Ff As String = ""
        If Fstruct <> "" Then
            FileName(Fstruct, Ff)
            Fm = Ff & "V.dat"
        End If
        KindVEqua = 0
        InOut = 1
        Dim Fem3VDatForm As New AnalDat6
        Fem3VDatForm.Show()
    End Sub

    Private Sub MenuFile0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFile0.Click
        Dim EndCode As Integer
        ' When DataStoreCheck returns vbNo the action is dropped and no form is opened. The same
        ' guard precedes calculation, post-processing and exit.
        Call DataStoreCheck(EndCode) : If EndCode = vbNo Then Exit Sub
        InOut = 0
        Dim Fem3VDatForm As New AnalDat6
        Fem3VDatForm.Show()

    End Sub

    ''' <summary>
    ''' Unlike MenuFile0 and MenuFile2, this opens FEM3VDat1 without any save check or change to
    ''' shared state.
    ''' </summary>
    Private Sub MenuFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile1.Click
        Dim AnalDataForm As New FEM3VDat1
        AnalDataForm.Show()
    End Sub

    ''' <summary>
    ''' Opens AnalDat6 with InOut 1 but leaves Fm as it is, unlike MenuFileA2, which first derives
    ''' Fm from Fstruct.
    ''' </summary>
    Private Sub MenuFile2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile2.Click
        InOut = 1
        Dim Fem3VDatForm As New AnalDat6
        Fem3VDatForm.Show()

    End Sub
   
    ''' <summary>
    ''' KindBatch 0 separates this path from MenuCalB, which sets 1 and opens FEM3VCalB instead.
    ''' </summary>
    Private Sub MenuCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCal.Click
        Dim EndCode As Integer
        Call DataStoreCheck(EndCode) : If EndCode = vbNo Then Exit Sub
        KindBatch = 0
        Dim CalculForm As New FEM3VCalc
        CalculForm.Show()
    End Sub

    ''' <summary>
    ''' MenuDisp, MenuMidFile and MenuPostKD all open FEM3VPost and differ only in KindPost (1, 2 or
    ''' 3), which must be set before the form is shown.
    ''' </summary>
    Private Sub MenuDisp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDisp.Click
        Dim EndCode As Integer
        Call DataStoreCheck(EndCode) : If EndCode = vbNo Then Exit Sub
        KindPost = 1
        Dim PostProcesForm As New FEM3VPost
        PostProcesForm.Show()
    End Sub
    Private Sub MenuMidFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMidFile.Click
        Dim EndCode As Integer
        Call DataStoreCheck(EndCode) : If EndCode = vbNo Then Exit Sub
        KindPost = 2
        Dim PostProcesForm As New FEM3VPost
        PostProcesForm.Show()

    End Sub
    Private Sub MenuPostKD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPostKD.Click
        Dim EndCode As Integer
        Call DataStoreCheck(EndCode) : If EndCode = vbNo Then Exit Sub
        KindPost = 3
        Dim PostProcesForm As New FEM3VPost
        PostProcesForm.Show()

    End Sub

    ''' <summary>
    ''' The End statement stops the process at once, so other open forms are not closed through
    ''' their normal closing events.
    ''' </summary>
    Private Sub MenuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEnd.Click
        Dim EndCode As Integer
        Call DataStoreCheck(EndCode) : If EndCode = vbNo Then Exit Sub
        End
    End Sub

    Private Sub UseFileA1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA1.Click
        Call UFileAOpen(1)
    End Sub

    Private Sub UseFileA2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA2.Click
        Call UFileAOpen(2)
    End Sub

    Private Sub UseFileA3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA3.Click
        Call UFileAOpen(3)
    End Sub

    Private Sub UseFileA4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA4.Click
        Call UFileAOpen(4)
    End Sub

    Private Sub UseFileA5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA5.Click
        Call UFileAOpen(5)
    End Sub

    Private Sub UseFileA6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA6.Click
        Call UFileAOpen(6)
    End Sub


    Private Sub UseFileB1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB1.Click
        Call UFileBOpen(1)
    End Sub

    Private Sub UseFileB2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB2.Click
        Call UFileBOpen(2)
    End Sub

    Private Sub UseFileB3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB3.Click
        Call UFileBOpen(3)
    End Sub

    Private Sub UseFileB4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB4.Click
        Call UFileBOpen(4)
    End Sub

    Private Sub UseFileB5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB5.Click
        Call UFileBOpen(5)
    End Sub

    Private Sub UseFileB6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB6.Click
        Call UFileBOpen(6)
    End Sub

    ''' <summary>
    ''' Rebuilds the recent-structure items only when KnewUFileA was raised after the last build;
    ''' otherwise the submenu shows what was built last.
    ''' </summary>
    Private Sub UseFileA_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA.Popup
        If KnewUFileA > 0 Then Call UFileAtreat()
    End Sub
    Private Sub UseFileB_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileB.Popup
        If KnewUFileB > 0 Then Call UFileBtreat()
    End Sub

    ''' <summary>
    ''' Toggles the check mark and KdataBackup together so they stay in step, then writes the
    ''' options at once so the choice persists.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        If MenuItem2.Checked Then
            MenuItem2.Checked = False : KdataBackup = 0
        Else
            MenuItem2.Checked = True : KdataBackup = 1
        End If
        Call OptFileOut()
    End Sub

    ''' <summary>
    ''' Batch counterpart of MenuCal: after the same save check it sets KindBatch to 1 and shows
    ''' FEM3VCalB.
    ''' </summary>
    Private Sub MenuCalB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCalB.Click
        Dim EndCode As Integer
        Call DataStoreCheck(EndCode) : If EndCode = vbNo Then Exit Sub
        KindBatch = 1
        Dim CalBForm As New FEM3VCalB
        CalBForm.Show()
    End Sub

   
End Class
