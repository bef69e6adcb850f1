Imports System.Reflection

''' <summary>
''' Runs every public Sub whose name starts with Test, in the order written, on the UI thread.
''' </summary>
Module Runner
    ''' <summary>
    ''' Exit code for the process: 0 when every test passed, 1 when any failed, so a build script
    ''' can react to the result.
    ''' </summary>
    <STAThread>
    Function Main() As Integer
        Dim intPassed As Integer = 0
        Dim intFailed As Integer = 0
        Try
            StartServer()
            For Each objType In GetType(Runner).Assembly.GetTypes()
                ' Only public shared methods are seen, so private helpers are skipped; ordering by
                ' metadata token keeps each module's tests in declaration order.
                For Each objMethod In objType.GetMethods(BindingFlags.Public Or BindingFlags.Static).OrderBy(Function(m) m.MetadataToken)
                    If Not objMethod.Name.StartsWith("Test") Then Continue For
                    Try
                        ' Invoke wraps a test's exception in a TargetInvocationException, which is
                        ' why the failure message unwraps InnerException.
                        objMethod.Invoke(Nothing, Nothing)
                        intPassed += 1
                        Console.WriteLine("PASS " & objType.Name & "." & objMethod.Name)
                    Catch ex As Exception
                        intFailed += 1
                        Console.WriteLine("FAIL " & objType.Name & "." & objMethod.Name & ": " & If(ex.InnerException, ex).ToString)
                    Finally
                        ' Runs after a pass or a fail, so forms left open by one test cannot
                        ' affect the next.
                        CloseForms()
                    End Try
                Next
            Next
        Finally
            StopServer()
        End Try
        Console.WriteLine(intPassed & " passed, " & intFailed & " failed")
        Return If(intFailed = 0, 0, 1)
    End Function
End Module
