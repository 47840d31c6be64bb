''' <summary>
''' Runs the firmware stand-in for one test and gathers the lines it prints.
''' </summary>
Public Class Firmware
    Implements IDisposable

    Private ReadOnly Process As Process
    Private ReadOnly Printed As New List(Of String)

    Public Sub New()
        Dim Start As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UPVFirmware.exe") & """")
        Start.UseShellExecute = False
        Start.RedirectStandardOutput = True
        Start.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        Process = New Process With {.StartInfo = Start}
        AddHandler Process.OutputDataReceived, Sub(Sender, e)
                                                   If e.Data IsNot Nothing Then SyncLock Printed : Printed.Add(e.Data) : End SyncLock
                                               End Sub
        Process.Start()
        Process.BeginOutputReadLine()
        WaitFor(Function(Line) Line.Contains("listening"))
    End Sub

    ''' <summary>
    ''' Every line printed so far: each command received, and each reply behind "-> ".
    ''' </summary>
    Public Function Lines() As String()
        SyncLock Printed
            Return Printed.ToArray()
        End SyncLock
    End Function

    ''' <summary>
    ''' Waits up to ten seconds for a printed line that fits, and returns it.
    ''' </summary>
    Public Function WaitFor(ByVal Fits As Func(Of String, Boolean)) As String
        Dim Deadline As Date = Date.Now.AddSeconds(10)
        Do
            Dim Found As String = Lines().FirstOrDefault(Fits)
            If Found IsNot Nothing OrElse Date.Now > Deadline Then Return Found
            Threading.Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>
    ''' Whether the firmware printed this line within ten seconds.
    ''' </summary>
    Public Function Saw(ByVal Line As String) As Boolean
        Return WaitFor(Function(Printed) Printed = Line) IsNot Nothing
    End Function

    ''' <summary>
    ''' The replies the firmware gave to this query, in order.
    ''' </summary>
    Public Function Replies(ByVal Query As String) As String()
        Dim All As String() = Lines()
        Return Enumerable.Range(0, All.Length - 1).Where(Function(i) All(i) = Query).Select(Function(i) All(i + 1).Substring(3)).ToArray()
    End Function

    ''' <summary>
    ''' The values of the last command received with this header.
    ''' </summary>
    Public Function Values(ByVal Header As String) As Double()
        Dim Command As String = Lines().Last(Function(Line) Line.StartsWith(Header & " "))
        Return Command.Substring(Header.Length + 1).Split(","c).Select(Function(Value) Val(Value)).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Kill()
        Process.WaitForExit()
        Process.Dispose()
    End Sub

End Class
