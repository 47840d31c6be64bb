' Stand-in for the UPV analyzer's firmware (a device, not rebuilt), written for THD Sweep. It listens on
' 127.0.0.1 for one connection after another, prints each command it receives and each reply it gives,
' and answers the SCPI commands THD Sweep sends from a small distortion model of two channels.

Module Firmware

    Const Port As Integer = 5025

    Private ReadOnly Errors As New Queue(Of String)
    Private Frequency As Double = 1000
    ' Generator level in V.
    Private Voltage As Double = 1
    ' Result unit of channel 1 and 2, "PCT" or "DB"; index 0 is not used.
    Private ReadOnly Units As String() = {Nothing, "DB", "DB"}
    Private InputChannel As String = "CH2I"
    Private OutputChannel As String = "CH2I"

    Sub Main()
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("UPV firmware stand-in listening on 127.0.0.1:" & Port.ToString)
        Do
            Using Client As Net.Sockets.TcpClient = Listener.AcceptTcpClient()
                Console.WriteLine("Connection opened")
                Try
                    Dim Reader As New IO.StreamReader(Client.GetStream())
                    Dim Writer As New IO.StreamWriter(Client.GetStream()) With {.NewLine = vbLf, .AutoFlush = True}
                    Dim Line As String = Reader.ReadLine()
                    Do Until Line Is Nothing
                        For Each Part As String In Line.Split(";"c)
                            Console.WriteLine(Part.Trim())
                            Dim Reply As String = Execute(Part.Trim())
                            If Reply IsNot Nothing Then
                                Console.WriteLine("-> " & Reply)
                                Writer.WriteLine(Reply)
                            End If
                        Next
                        Line = Reader.ReadLine()
                    Loop
                Catch ex As IO.IOException
                End Try
                Console.WriteLine("Connection closed")
            End Using
        Loop
    End Sub

    ' Carries out one command and returns its reply, or Nothing for a command without one.
    Private Function Execute(ByVal Command As String) As String
        Dim Space As Integer = Command.IndexOf(" "c)
        Dim Header As String = If(Space < 0, Command, Command.Substring(0, Space)).ToUpperInvariant()
        Dim Argument As String = If(Space < 0, String.Empty, Command.Substring(Space + 1).Trim())
        Dim Channel As Integer = If(Header.EndsWith("2?") OrElse Header.EndsWith("BY?"), 2, 1)
        Select Case Header
            Case "SYST:ERR?"
                Return If(Errors.Count > 0, Errors.Dequeue(), "0,""No error""")
            Case "TRACE:BAR:LOAD:AY?", "TRACE:BAR:LOAD:BY?"
                ' Element 0 is the fundamental, elements 1 to 8 the harmonics D2 to D9.
                Dim Values(8) As String
                Values(0) = Number(InUnit(1, Channel))
                For Harmonic As Integer = 2 To 9
                    Values(Harmonic - 1) = Number(InUnit(Ratio(Channel, Harmonic), Channel))
                Next
                Return String.Join(",", Values)
            Case "SENSE6:DATA1?", "SENSE6:DATA2?"
                Return Number(Level(Channel)) & " V"
            Case "SENSE:DATA1?", "SENSE:DATA2?"
                Dim Sum As Double = 0
                For Harmonic As Integer = 2 To 9
                    Sum += Ratio(Channel, Harmonic) ^ 2
                Next
                Return Number(InUnit(Math.Sqrt(Sum), Channel))
            Case "SOURCE:FREQUENCY"
                Frequency = Val(Argument)
            Case "SOURCE:VOLTAGE"
                Voltage = Val(Argument)
                If Argument.ToUpperInvariant().EndsWith("DBV") Then Voltage = 10 ^ (Voltage / 20)
            Case "SENSE:UNIT", "SENSE:UNIT2"
                Units(If(Header.EndsWith("2"), 2, 1)) = Argument.ToUpperInvariant()
            Case "INPUT:CHANNEL"
                InputChannel = Argument.ToUpperInvariant()
            Case "OUTPUT:CHANNEL"
                OutputChannel = Argument.ToUpperInvariant()
            Case "MMEMORY:LOAD:STATE"
                ' The path stands in single quotes, with quotes inside it doubled.
                Dim Path As String = Argument.Substring(1, Argument.Length - 2).Replace("''", "'")
                If Not IO.File.Exists(Path) Then Errors.Enqueue("-256,""File name not found;" & Path & """")
            Case "*WAI", "*GTL"
            Case Else
                If Header.EndsWith("?") OrElse Not (Header.StartsWith("DISP") OrElse Header.StartsWith("TRAC") OrElse Header.StartsWith("INIT")) Then
                    Errors.Enqueue("-113,""Undefined header""")
                End If
        End Select
        Return Nothing
    End Function

    ' Harmonic to fundamental ratio: grows with frequency and level, falls with the harmonic's order,
    ' and channel 2 distorts more than channel 1.
    Private Function Ratio(ByVal Channel As Integer, ByVal Harmonic As Integer) As Double
        Return 0.0005 * Channel * (1 + Frequency / 10000) * (0.1 + Voltage) / (Harmonic - 1) ^ 2
    End Function

    ' RMS level in V: the generator level, when the generator drives the channel and it is an input,
    ' falling slightly with frequency.
    Private Function Level(ByVal Channel As Integer) As Double
        Dim Other As String = "CH" & (3 - Channel).ToString
        If InputChannel = Other OrElse OutputChannel = Other Then Return 0
        Return Voltage * (1 - Channel * Frequency / 1000000)
    End Function

    Private Function InUnit(ByVal Ratio As Double, ByVal Channel As Integer) As Double
        Return If(Units(Channel) = "PCT", 100 * Ratio, 20 * Math.Log10(Ratio))
    End Function

    Private Function Number(ByVal Value As Double) As String
        Return Value.ToString("R", Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
