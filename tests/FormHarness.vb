Imports System.Reflection
Imports System.Threading

' Only one window at a time: every test that shows FormMain runs alone.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shows a FormMain on its own STA thread with a message loop, as the program runs it, and lets a
''' test act on it through Invoke. FormMain_Load opens every serial port the machine lists, so the
''' harness refuses to start where /dev holds the machine's ttyS ports: run the tests inside
''' stubs/with-unit (and Xvfb).
''' </summary>
Public Class FormHarness
    Implements IDisposable

    Public ReadOnly Window As FormMain
    Private ReadOnly UiThread As Thread

    Public Sub New()
        If IO.Directory.Exists("/dev") AndAlso IO.Directory.GetFiles("/dev", "ttyS*").Length > 0 Then
            Throw New InvalidOperationException("FormMain opens every serial port: run the tests inside stubs/with-unit")
        End If
        Dim shown As New ManualResetEvent(False)
        Dim failure As Exception = Nothing
        Dim made As FormMain = Nothing
        UiThread = New Thread(Sub()
                                  Try
                                      made = New FormMain
                                      AddHandler made.Shown, Sub() shown.Set()
                                      Application.Run(made)
                                  Catch ex As Exception
                                      failure = ex
                                      shown.Set()
                                  End Try
                              End Sub)
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.IsBackground = True
        UiThread.Start()
        If Not shown.WaitOne(30000) Then Throw New TimeoutException("FormMain was not shown")
        If failure IsNot Nothing Then Throw New InvalidOperationException("FormMain failed", failure)
        Window = made
    End Sub

    ''' <summary>Runs the action on the UI thread.</summary>
    Public Sub Run(ByVal action As Action)
        Window.Invoke(action)
    End Sub

    ''' <summary>Evaluates the function on the UI thread.</summary>
    Public Function [Get](Of T)(ByVal f As Func(Of T)) As T
        Return CType(Window.Invoke(f), T)
    End Function

    ''' <summary>Polls the condition on the UI thread until it holds (True) or the time is up (False).</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal timeoutMs As Integer = 10000) As Boolean
        Dim watch = Diagnostics.Stopwatch.StartNew
        Do
            If [Get](condition) Then Return True
            If watch.ElapsedMilliseconds > timeoutMs Then Return False
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>
    ''' Waits for another shown window of the program (a dialog or message box, modal or not) with a button
    ''' of this text, clicks it and returns the window; without such a button text, just returns it.
    ''' </summary>
    Public Function OtherWindow(Optional ByVal buttonText As String = Nothing, Optional ByVal timeoutMs As Integer = 10000) As Form
        Dim found As Form = Nothing
        WaitFor(Function()
                    For Each f As Form In Application.OpenForms
                        If f IsNot Window AndAlso f.Visible AndAlso (buttonText Is Nothing OrElse FindButton(f, buttonText) IsNot Nothing) Then found = f
                    Next
                    Return found IsNot Nothing
                End Function, timeoutMs)
        If found Is Nothing Then Throw New TimeoutException("No window with a button """ & buttonText & """")
        If buttonText IsNot Nothing Then Run(Sub() FindButton(found, buttonText).PerformClick())
        Return found
    End Function

    Private Shared Function FindButton(ByVal parent As Control, ByVal text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then Return CType(c, Button)
            Dim inner = FindButton(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Reads a field, private or not, of the form or of another object, on the UI thread.</summary>
    Public Function Field(ByVal name As String, Optional ByVal target As Object = Nothing) As Object
        target = If(target, Window)
        Return [Get](Function() target.GetType.GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(target))
    End Function

    ''' <summary>Calls a method, private or protected, of the form or of another object, on the UI thread.</summary>
    Public Function CallMethod(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        target = If(target, Window)
        Return [Get](Function() target.GetType.GetMethod(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(target, args))
    End Function

    ''' <summary>Closes the window as the user would and waits for its thread to end.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not Window.IsDisposed Then Window.Invoke(Sub()
                                                           Window.Close()
                                                           Application.ExitThread()
                                                       End Sub)
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
        UiThread.Join(10000)
    End Sub
End Class
