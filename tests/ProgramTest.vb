Imports System.IO
Imports System.Reflection
Imports C1.Win.C1FlexGrid
Imports Microsoft.Win32

''' <summary>
''' Ground shared by the tests: each test starts on a database made anew from SNM.sql; the
''' program's main window is shown as its start shows it, with its timers held so that the licence
''' check does not close it; a step's modal windows are answered; presses and drags are made with
''' the real pointer of the test display (xdotool), since a drag waits for a real button release;
''' the addresses the program opens are read from the log of the runner's xdg-open.
''' </summary>
Public MustInherit Class ProgramTest
    ''' <summary>The program's My.Forms, which holds the default instance of each form.</summary>
    Private Shared ReadOnly Forms As Object = GetType(frmMain).Assembly.GetType("CalsaVel.My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    <SetUp>
    Public Sub NewDatabase()
        RunSQL("DROP TABLE IF EXISTS Bookmarks; DROP TABLE IF EXISTS PrimeFolders;")
        CreateDatabase()
        clsPrimeFolderManager.Instance.Release()
        If Forms.m_frmMain IsNot Nothing AndAlso Not Forms.m_frmMain.IsDisposed Then MainWindow().LoadPrimes()
        File.WriteAllText(TestRunner.OpenedLog, "")
    End Sub

    ''' <summary>The main window, shown through its Load as the start shows it.</summary>
    Protected Shared Function MainWindow() As frmMain
        Dim frm As frmMain = Forms.frmMain
        If Not frm.Visible Then
            ' Windows closes the popups with the main window that owns them; Mono keeps them, out of sight.
            If frmTree.Instance.IsDisposed Or frmTree.Instance.Owner IsNot frm Then frmTree.Instance.Release()
            If frmPrimeFolderSettings.Instance.IsDisposed Or frmPrimeFolderSettings.Instance.Owner IsNot frm Then frmPrimeFolderSettings.Instance.Release()
            frm.Show()
        End If
        frm.Timer1.Enabled = False
        frm.Timer2.Enabled = False
        Return frm
    End Function

    Protected Shared ReadOnly Property Tree As frmTree
        Get
            Return frmTree.Instance
        End Get
    End Property

    Protected Shared ReadOnly Property FolderSettings As frmPrimeFolderSettings
        Get
            Return frmPrimeFolderSettings.Instance
        End Get
    End Property

    ''' <summary>Calls a non-public method of the program, such as an event handler.</summary>
    Protected Shared Function Invoke(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Hidden).Invoke(target, args)
    End Function

    Protected Shared Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, Hidden).GetValue(target)
    End Function

    Protected Shared Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, Hidden).SetValue(target, value)
    End Sub

    ''' <summary>Lets the program handle its messages for the given time.</summary>
    Protected Shared Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Runs xdotool commands on the test display while the program handles its messages, so that
    ''' presses, moves and releases reach it as a person's would.
    ''' </summary>
    Protected Shared Sub Pointer(ByVal commands As String)
        Using xdo As Process = Process.Start("xdotool", commands)
            While Not xdo.WaitForExit(10)
                Application.DoEvents()
            End While
        End Using
        Pump(300)
    End Sub

    ''' <summary>Clicks the middle of the control with the test display's pointer.</summary>
    Protected Shared Sub Press(ByVal ctl As Control)
        Pointer("mousemove --sync " & Place(ctl, New Point(ctl.Width \ 2, ctl.Height \ 2)) & " click 1")
    End Sub

    ''' <summary>"X Y" on the screen, inside the given cell of a grid.</summary>
    Protected Shared Function CellAt(ByVal grid As C1FlexGrid, ByVal row As Integer, ByVal column As Integer) As String
        For y As Integer = 0 To grid.Height - 1 Step 2
            For x As Integer = 0 To grid.Width - 1 Step 2
                Dim hit As HitTestInfo = grid.HitTest(New Point(x, y))
                If hit.Row = row And hit.Column = column Then Return Place(grid, New Point(x + 6, y + 6))
            Next
        Next
        Throw New ArgumentException("No such cell on screen.")
    End Function

    Protected Shared Function Place(ByVal ctl As Control, ByVal pt As Point) As String
        Dim screen As Point = ctl.PointToScreen(pt)
        Return screen.X & " " & screen.Y
    End Function

    ''' <summary>Presses at one place, moves to another and releases there.</summary>
    Protected Shared Sub Drag(ByVal fromPlace As String, ByVal toPlace As String)
        Pointer("mousemove --sync " & fromPlace & " sleep 0.2 mousedown 1 sleep 0.3 mousemove " & toPlace & " sleep 0.3 mousemove_relative 2 2 sleep 0.3 mouseup 1")
    End Sub

    ''' <summary>
    ''' Runs a step and hands each modal window it opens to the next answer, which returns the
    ''' result that closes it (Cancel once the answers run out; None leaves it to close itself).
    ''' Returns each window's message, or its caption when it is not a message box.
    ''' </summary>
    Protected Shared Function Answering(ByVal stepAction As Action, ParamArray answers() As Func(Of Form, DialogResult)) As List(Of String)
        Dim seen As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Dim poll As New Timer With {.Interval = 50}
        AddHandler poll.Tick,
            Sub()
                For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If frm.Modal AndAlso frm.Visible AndAlso handled.Add(frm) Then
                        Dim message As FieldInfo = frm.GetType().GetField("msgbox_text", Hidden)
                        seen.Add(If(message Is Nothing, frm.Text, CStr(message.GetValue(frm))))
                        Dim result As DialogResult = If(seen.Count <= answers.Length, answers(seen.Count - 1)(frm), DialogResult.Cancel)
                        If result <> DialogResult.None Then frm.DialogResult = result
                    End If
                Next
            End Sub
        poll.Start()
        Try
            stepAction()
        Finally
            poll.Dispose()
        End Try
        Return seen
    End Function

    Protected Shared Function Reply(ByVal result As DialogResult) As Func(Of Form, DialogResult)
        Return Function(frm) result
    End Function

    ''' <summary>Clicks the window's button of that text with the test display's pointer.</summary>
    Protected Shared Function Clicking(ByVal text As String) As Func(Of Form, DialogResult)
        Return Function(frm)
                   Dim button As Control = frm.Controls.Cast(Of Control).Single(Function(c) c.Text.Replace("&", "") = text)
                   Process.Start("xdotool", "sleep 0.3 mousemove --sync " & Place(button, New Point(button.Width \ 2, button.Height \ 2)) & " click 1").Dispose()
                   Return DialogResult.None
               End Function
    End Function

    ''' <summary>Types the text into frmInputForm and presses OK.</summary>
    Protected Shared Function Typing(ByVal text As String) As Func(Of Form, DialogResult)
        Return Function(frm)
                   CType(frm, frmInputForm).Input = text
                   Return DialogResult.OK
               End Function
    End Function

    ''' <summary>
    ''' Prepares for the program to open these addresses. Mono 6.8 never hands an address to
    ''' xdg-open (it finds it, then gives up), so Process.Start(address) succeeds only where a
    ''' program of that name exists; Mono looks first in the current folder, where this puts one for
    ''' each address that writes it to the log. An address not expected makes Process.Start fail.
    ''' </summary>
    Protected Shared Sub Expect(ParamArray addresses() As String)
        For Each address As String In addresses
            Dim opener As String = Path.Combine(Environment.CurrentDirectory, address)
            Directory.CreateDirectory(Path.GetDirectoryName(opener))
            File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo '" & address & "' >> " & TestRunner.OpenedLog & vbLf)
            Process.Start("chmod", "+x """ & opener & """").WaitForExit()
        Next
    End Sub

    ''' <summary>The addresses opened so far, waiting up to five seconds for count.</summary>
    Protected Shared Function OpenedAddresses(ByVal count As Integer) As String()
        Dim lines() As String = {}
        For i As Integer = 1 To 100
            lines = File.ReadAllLines(TestRunner.OpenedLog)
            If lines.Length >= count Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return lines
    End Function

    ''' <summary>
    ''' The program's registry key: the one key under HKCU\SOFTWARE of the runner's fresh home
    ''' folder, which the main window creates when it first shows the strip.
    ''' </summary>
    Protected Shared Function ProgramKey() As RegistryKey
        MainWindow()
        Dim software As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
        Return software.OpenSubKey(software.GetSubKeyNames().Single(), True)
    End Function

    <TearDown>
    Public Sub ClearSettings()
        Dim key As RegistryKey = ProgramKey()
        For Each name As String In key.GetValueNames()
            key.DeleteValue(name)
        Next
        Registry.LocalMachine.DeleteSubKeyTree("Software\Mozilla", False)
        Environment.SetEnvironmentVariable("AppData", Nothing)
    End Sub

    ''' <summary>
    ''' A Firefox profile where clsImportFF.FFPath looks for it: the registry's CurrentVersion key,
    ''' AppData\Mozilla\Firefox\profiles.ini naming the profile folder, which is returned.
    ''' </summary>
    Protected Shared Function FirefoxProfile() As String
        Dim appData As String = Path.Combine(Path.GetTempPath(), "appdata-" & Guid.NewGuid().ToString("N"))
        Dim profile As String = Path.Combine(appData, "Mozilla", "Firefox", "Profiles", "test.default")
        Directory.CreateDirectory(profile)
        File.WriteAllText(Path.Combine(appData, "Mozilla", "Firefox", "profiles.ini"), "[Profile0]" & vbLf & "Name=default" & vbLf & "Path=Profiles/test.default" & vbLf)
        Environment.SetEnvironmentVariable("AppData", appData)
        ' Flushed now: Mono would write it a few seconds later, after the teardown removed it.
        Using firefox As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Mozilla\Mozilla Firefox")
            firefox.SetValue("CurrentVersion", "3.6")
            firefox.Flush()
        End Using
        Return profile
    End Function

    Protected Shared Function Bookmark(ByVal title As String, ByVal url As String, ByVal primeId As Integer, Optional ByVal parentId As Integer = 0) As clsBookmark
        Dim bm As New clsBookmark With {.Title = title, .Url = url, .PrimeFolderId = primeId, .ParentId = parentId}
        bm.Type = If(url Is Nothing, clsBookmark.BookmarkTypes.Folder, clsBookmark.BookmarkTypes.Bookmark)
        clsBookmarkManager.Instance.AddBookmark(bm, False)
        Return bm
    End Function

    Protected Shared Function UserFolder(ByVal name As String, ByVal row As Integer, ByVal column As Integer) As clsPrimeFolder
        Dim folder As New clsPrimeFolder With {.FolderName = name, .FolderType = clsPrimeFolder.FolderTypes.User, .Row = row, .Column = column}
        clsPrimeFolderManager.Instance.AddFolder(folder, row, column)
        MainWindow().LoadPrime(row, column)
        Return folder
    End Function

    ''' <summary>Titles of a prime folder's top-level items, in the order the tree shows them.</summary>
    Protected Shared Function TreeTitles(ByVal nodes As TreeNodeCollection) As String
        Return String.Join(",", nodes.Cast(Of TreeNode).Select(Function(n) n.Text & If(n.Nodes.Count > 0, "(" & TreeTitles(n.Nodes) & ")", "")))
    End Function
End Class
