' Stand-in for the analyzer's control library UPx, written for THD Sweep: it holds only the members
' the program calls and sends SCPI text lines over TCP to the firmware stand-in in stubs/UPVFirmware.

Public Interface Application
    Property Timeout As Integer
    Sub InitTCP(ByVal Host As String)
    Sub Write(ByVal Command As String)
    Function Read() As String
    Sub Close()
End Interface

Public Class ApplicationClass
    Implements Application

    ' The port the firmware stand-in listens on.
    Public Const Port As Integer = 5025

    Private Client As Net.Sockets.TcpClient
    Private Reader As IO.StreamReader
    Private Writer As IO.StreamWriter

    ' Bounds each Read in milliseconds; 0 waits without limit.
    Public Property Timeout As Integer Implements Application.Timeout

    Public Sub InitTCP(ByVal Host As String) Implements Application.InitTCP
        Client = New Net.Sockets.TcpClient(Host, Port) With {.NoDelay = True}
        Reader = New IO.StreamReader(Client.GetStream())
        Writer = New IO.StreamWriter(Client.GetStream())
        Writer.NewLine = vbLf
        Writer.AutoFlush = True
    End Sub

    ' Sends one line; throws while no connection is open.
    Public Sub Write(ByVal Command As String) Implements Application.Write
        If Client Is Nothing Then Throw New InvalidOperationException("No connection is open.")
        Writer.WriteLine(Command)
    End Sub

    ' Returns the next reply line; a read longer than Timeout throws IOException.
    Public Function Read() As String Implements Application.Read
        Client.GetStream().ReadTimeout = If(Timeout > 0, Timeout, Threading.Timeout.Infinite)
        Dim Reply As String = Reader.ReadLine()
        If Reply Is Nothing Then Throw New IO.IOException("Connection closed by the firmware.")
        Return Reply
    End Function

    Public Sub Close() Implements Application.Close
        If Client IsNot Nothing Then Client.Close()
        Client = Nothing
    End Sub
End Class
