Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class QdvConnectorClientTests

    ''' <summary>
    ''' The failure a connector call raises once QDV has been closed; it counts the times its
    ''' text is taken for a report.
    ''' </summary>
    Public Class QdvClosedException
        Inherits COMException

        Private ReadOnly reports As CountdownEvent

        Public Sub New(reports As CountdownEvent)
            MyBase.New("The RPC server is unavailable.")
            Me.reports = reports
        End Sub

        Public Overrides Function ToString() As String
            reports.Signal()
            Return MyBase.ToString()
        End Function
    End Class

    ''' <summary>
    ''' The test's own connector: it accepts the handler registrations, and each call into QDV
    ''' fails.
    ''' </summary>
    Public Class ClosedQdvConnector
        Public ReadOnly Reports As New CountdownEvent(3)

        Public Function [AddHandler](eventName As String, target As Object) As String
            Return Guid.NewGuid().ToString()
        End Function

        Public Sub RunCompiledMacro(compiledAssemblyPath As String)
            Throw New QdvClosedException(Reports)
        End Sub

        Public Sub SaveAndCompileMacroFromVisualStudio(projectFile As String)
            Throw New QdvClosedException(Reports)
        End Sub

        Public Sub SaveMacroFromVisualStudio(projectFile As String)
            Throw New QdvClosedException(Reports)
        End Sub
    End Class

    ''' <summary>
    ''' Left unhandled, the failure on the worker thread would end Visual Studio; the test host
    ''' survives it silently, so the test looks for the report instead.
    ''' </summary>
    <Fact>
    Public Sub FailedConnectorCallsAreReported()
        Dim connector As New ClosedQdvConnector()
        Dim client As QdvConnectorClient = CType(Activator.CreateInstance(GetType(QdvConnectorClient),
            BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {connector}, Nothing), QdvConnectorClient)

        client.RunMacroInQdv("Macro.dll")
        client.SaveAndCompileMacroInQdv("Macro.vbproj")
        client.SaveMacroInQdv("Macro.vbproj")

        Assert.True(connector.Reports.Wait(TimeSpan.FromSeconds(10)))
    End Sub
End Class
