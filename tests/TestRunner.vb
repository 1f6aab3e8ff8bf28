Imports System.IO
Imports NUnit.Framework.Api
Imports NUnit.Framework.Interfaces
Imports NUnit.Framework.Internal

''' <summary>
''' Runs this assembly's tests on the main thread, so that the program's My.Application sees this
''' executable (beside CalsaVel.exe, SNM.sql and the stand-in libraries) as the entry assembly.
''' The tests run in a folder of their own (see ProgramTest.Expect). An argument selects tests by a
''' pattern of their full names. Ends with "N passed, N failed".
''' </summary>
Module TestRunner
    Public ReadOnly OpenedLog As String = Path.Combine(Path.GetTempPath(), "opened-" & Process.GetCurrentProcess().Id & ".txt")

    <STAThread>
    Function Main(args As String()) As Integer
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "run-" & Process.GetCurrentProcess().Id)).FullName

        Dim runner As New NUnitTestAssemblyRunner(New DefaultTestAssemblyBuilder())
        runner.Load(GetType(TestRunner).Assembly, New Dictionary(Of String, Object) From {{NUnit.FrameworkPackageSettings.RunOnMainThread, True}})
        Dim filter As TestFilter = TestFilter.Empty
        If args.Length > 0 Then filter = TestFilter.FromXml("<filter><test re=""1"">" & Security.SecurityElement.Escape(args(0)) & "</test></filter>")
        Dim result As ITestResult = runner.Run(TestListener.NULL, filter)
        Report(result)

        ' Forms left to the finalizers at exit would fail in Mono's GDI+, so they go now.
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            frm.Dispose()
        Next
        Console.WriteLine("{0} passed, {1} failed", result.PassCount, result.FailCount)
        Return If(result.FailCount = 0 And result.PassCount > 0, 0, 1)
    End Function

    Private Sub Report(ByVal result As ITestResult)
        If result.ResultState.Status = TestStatus.Failed AndAlso (Not result.Test.IsSuite Or result.ResultState.Site <> FailureSite.Child) Then
            Console.WriteLine("FAILED {0}{1}{2}{1}{3}", result.Test.FullName, vbLf, result.Message, result.StackTrace)
        ElseIf Not result.Test.IsSuite Then
            Console.WriteLine("{0} {1}", result.ResultState.Status, result.Test.FullName)
        End If
        For Each child As ITestResult In result.Children
            Report(child)
        Next
    End Sub
End Module
