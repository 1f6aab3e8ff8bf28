Imports NUnit.Framework.Api
Imports NUnit.Framework.Interfaces
Imports NUnit.Framework.Internal

''' <summary>
''' Runs this assembly's tests on the main thread, so that the program's My.Application sees this
''' executable (beside CalsaVel.exe, SNM.sql and the stand-in libraries) as the entry assembly.
''' Ends with the line "N passed, N failed".
''' </summary>
Module TestRunner
    Private Class Listener
        Implements ITestListener
        Public Sub TestStarted(test As ITest) Implements ITestListener.TestStarted
        End Sub
        Public Sub TestFinished(result As ITestResult) Implements ITestListener.TestFinished
            If Not result.Test.IsSuite Then
                Console.WriteLine("{0}  {1}", result.ResultState.Status, result.Test.FullName)
                If result.ResultState.Status = TestStatus.Failed Then Console.WriteLine(result.Message & vbLf & result.StackTrace)
            End If
        End Sub
        Public Sub TestOutput(output As TestOutput) Implements ITestListener.TestOutput
        End Sub
        Public Sub SendMessage(message As TestMessage) Implements ITestListener.SendMessage
        End Sub
    End Class

    <STAThread>
    Function Main(args As String()) As Integer
        Dim runner As New NUnitTestAssemblyRunner(New DefaultTestAssemblyBuilder())
        Dim settings As New Dictionary(Of String, Object) From {{FrameworkPackageSettings.RunOnMainThread, True}}
        runner.Load(GetType(TestRunner).Assembly, settings)
        Dim filter As TestFilter = TestFilter.Empty
        If args.Length > 0 Then filter = New NUnit.Framework.Internal.Filters.FullNameFilter(args(0)) With {.IsRegex = True}
        Dim result As ITestResult = runner.Run(New Listener(), filter)
        Console.WriteLine("{0} passed, {1} failed", result.PassCount, result.FailCount)
        Return If(result.FailCount = 0 And result.PassCount > 0, 0, 1)
    End Function
End Module
