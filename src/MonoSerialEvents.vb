Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading

' Stands in, under Mono only, for the SerialPort.DataReceived event, which Mono never raises: a worker
' thread raises SerialPort1's DataReceived through SerialPort's own internal OnDataReceived whenever
' bytes wait to be read on the open port, so SerialPort1_DataReceived runs unchanged, on a worker
' thread as on Windows.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private MonoRaiseDataReceived As MethodInfo
    Private MonoDataReceivedArgs As Object

    ' Started once the form shows, so after FormMain_Load has probed the ports.
    Private Sub MonoSerialEvents_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub

        MonoRaiseDataReceived = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(SerialDataReceivedEventArgs)}, Nothing)
        MonoDataReceivedArgs = GetType(SerialDataReceivedEventArgs).GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(SerialData)}, Nothing).Invoke(New Object() {SerialData.Chars})
        Dim Worker As New Thread(AddressOf MonoSerialEventsWorker)
        Worker.IsBackground = True
        Worker.Start()
    End Sub

    Private Sub MonoSerialEventsWorker()
        Dim Raised As Boolean
        Do Until IsDisposed
            Raised = False
            Try
                If SerialPort1.IsOpen AndAlso SerialPort1.BytesToRead > 0 Then
                    MonoRaiseDataReceived.Invoke(SerialPort1, New Object() {MonoDataReceivedArgs})
                    Raised = True
                End If
            Catch ex As Exception
                ' The port can be closed while the handler reads.
            End Try
            If Not Raised Then Thread.Sleep(5)
        Loop
    End Sub

End Class
