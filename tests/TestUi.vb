Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection

''' <summary>
''' Test helpers: the main window as Sub Main opens it, a fresh folder for the program's .tmp files,
''' and a Windows Forms Timer that answers each message box the program shows and keeps its text.
''' </summary>
Public Module TestUi
    Public Messages As New List(Of String)     '表示されたメッセージ（タイトル|本文）
    Private Answers As New Queue(Of DialogResult)
    Private WithEvents Ticker As Timer

    ''' <summary>
    ''' Path of a file of tests/data, as copied beside the test assembly.
    ''' </summary>
    Public Function DataFile(ByVal name As String) As String
        Return Path.Combine(Application.StartupPath, "data", name)
    End Function

    ''' <summary>
    ''' A new empty folder for the files a test writes.
    ''' </summary>
    Public Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "fem3vib-test", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' Closes every open form, clears the file names and the data in memory, and opens the main
    ''' window; its Load runs as at the program's start, then DirOpen is moved to a new folder.
    ''' </summary>
    Public Function StartMenu() As FEM3VMenu
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            f.Close()
        Next
        Messages.Clear() : Answers.Clear()
        Fm = "" : Fy = "" : Fstruct = "" : FMid = "" : Title = ""
        Npoint = 0 : Nelem = 0 : Nmat = 0 : Norder = 0
        KindVEqua = 0 : KindDamp = 0 : Ndamp = 0 : KdataChange = 0
        For i As Integer = 0 To 6
            UFileA(i) = "" : UFileB(i) = ""
        Next
        Dim menu As New FEM3VMenu
        menu.Show()
        DirOpen = NewDir()
        Application.DoEvents()
        Return menu
    End Function

    ''' <summary>
    ''' Runs act; each message box shown meanwhile takes the next of answers (OK when none is
    ''' left). Returns the messages shown during act.
    ''' </summary>
    Public Function Run(ByVal act As Action, ByVal ParamArray answers() As DialogResult) As List(Of String)
        Dim first As Integer = Messages.Count
        TestUi.Answers.Clear()
        For Each a As DialogResult In answers
            TestUi.Answers.Enqueue(a)
        Next
        If Ticker Is Nothing Then
            Ticker = New Timer()
            Ticker.Interval = 50
        End If
        Ticker.Start()
        Try
            act()
            Application.DoEvents()
        Finally
            Ticker.Stop()
        End Try
        Return Messages.GetRange(first, Messages.Count - first)
    End Function

    ''' <summary>
    ''' The open form of type T, or Nothing. On Mono a form closed in its Load stays in OpenForms, disposed.
    ''' </summary>
    Public Function Opened(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) Not f.IsDisposed)
    End Function

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If f.GetType().Name <> "MessageBoxForm" Then Continue For
            If Not f.Visible Then Continue For
            Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim body As String = If(fi Is Nothing, "", CStr(fi.GetValue(f)))
            Messages.Add(f.Text & "|" & body)
            f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            f.Close()
        Next
    End Sub
End Module
