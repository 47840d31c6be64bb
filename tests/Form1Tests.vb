''' <summary>
''' Drives Form1 as a user does, against the firmware stand-in.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Runs the action, closes the message box it opens and returns that box's text (Nothing if none).
    ''' </summary>
    Private Shared Function AnswerMessageBox(ByVal Action As Action) As String
        ' Stays Nothing unless the timer finds a message box, so a Null result means the action
        ' opened no box.
        Dim Text As String = Nothing
        ' A Windows Forms timer ticks on the UI thread, and a modal message box keeps pumping
        ' messages, so the tick can run while Action is still blocked inside the box.
        Dim Timer As New Timer With {.Interval = 100}
        AddHandler Timer.Tick, Sub()
                                   ' Boxes are matched by runtime type name, because Mono's
                                   ' message box class is not public.
                                   Dim Box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(Open) Open.GetType().Name = "MessageBoxForm")
                                   ' With no box open yet, the tick does nothing, and the check
                                   ' repeats 100 ms later.
                                   If Box Is Nothing Then Return
                                   ' The message text of Mono's message box.
                                   Text = CStr(Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
                                   ' Closing the box lets the modal call inside Action return, so
                                   ' Action() below can finish.
                                   Box.Close()
                               End Sub
        Timer.Start()
        Action()
        ' Disposing stops the timer, so it cannot close a box opened later by another step of the
        ' test.
        Timer.Dispose()
        Return Text
    End Function

    ''' <summary>
    ''' Shows the window and loads a setup file whose name holds a single quote; returns its path.
    ''' </summary>
    Private Shared Function ShowAndLoad(ByVal Window As THD_Sweep.Form1) As String
        ' The single quote in the name checks that the path is sent with its quote doubled, e.g.
        ' THD_Swp's.set goes out as 'THD_Swp''s.set'. The firmware then strips the outer quotes
        ' and undoes the doubling.
        Dim Setup As String = IO.Path.Combine(IO.Path.GetTempPath(), "THD_Swp's.set")
        ' An empty file is enough, since the firmware only checks whether the path exists.
        IO.File.WriteAllText(Setup, String.Empty)
        Window.Show()
        Window.SetupTextBox.Text = Setup
        Assert.Null(AnswerMessageBox(AddressOf Window.SetupLoadButton.PerformClick))
        Return Setup
    End Function

    ''' <summary>
    ''' Starts a sweep and returns the result window it opens.
    ''' </summary>
    Private Shared Function Sweep(ByVal Window As THD_Sweep.Form1) As THD_Sweep.ResultTable
        Assert.Null(AnswerMessageBox(AddressOf Window.StartSweepButton.PerformClick))
        ' Takes the last ResultTable in OpenForms as the window this sweep just opened.
        Return Application.OpenForms.OfType(Of THD_Sweep.ResultTable)().Last()
    End Function

    ''' <summary>
    ''' The header texts come from the DataTable column names that ResultTable renames, e.g. "1_THD
    ''' [dB]".
    ''' </summary>
    Private Shared Function Headers(ByVal Results As THD_Sweep.ResultTable) As String()
        Return Results.ResultGrid.Columns.Cast(Of DataGridViewColumn)().Select(Function(Column) Column.HeaderText).ToArray()
    End Function

    ''' <summary>
    ''' Flattens the cells row by row, so the contents of two windows can be compared as one array.
    ''' </summary>
    Private Shared Function Cells(ByVal Results As THD_Sweep.ResultTable) As Object()
        Return Results.ResultGrid.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(Row) Row.Cells.Cast(Of DataGridViewCell)().Select(Function(Cell) Cell.Value)).ToArray()
    End Function

    <Fact>
    Public Sub StartConnectsAndFlushesErrorQueue()
        ' The firmware process is created first, so it is already listening when Show connects.
        ' Disposal runs in reverse: the window closes before the process is killed.
        Using Firmware As New Firmware(), Window As New THD_Sweep.Form1()
            Window.Show()
            Assert.True(Window.Visible)
            ' The firmware prints each command exactly as received and upper-cases it only for
            ' matching, so the text must match Form1's own spelling.
            Assert.True(Firmware.Saw("Syst:Err?"))
            Assert.True(Firmware.Saw("*GTL"))
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutFirmwareShowsConnectFailedAndCloses()
        Using Window As New THD_Sweep.Form1()
            ' No firmware process runs in this test, so nothing listens on the port and the
            ' connection fails.
            Assert.StartsWith("Connect to UPV firmware failed.", AnswerMessageBox(AddressOf Window.Show))
            Assert.False(Window.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub LoadSendsSetupPathAndEnablesStartSweep()
        Using Firmware As New Firmware(), Window As New THD_Sweep.Form1()
            Dim Setup As String = ShowAndLoad(Window)
            Assert.True(Firmware.Saw("MMEMory:LOAD:STATe '" & Setup.Replace("'", "''") & "'"))
            Assert.True(Window.StartSweepButton.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub LoadOfNoFileWarnsAndKeepsStartSweepDisabled()
        Using Firmware As New Firmware(), Window As New THD_Sweep.Form1()
            Window.Show()
            Window.SetupTextBox.Text = IO.Path.Combine(IO.Path.GetTempPath(), "no such setup.set")
            Assert.Equal("Setup file not found.", AnswerMessageBox(AddressOf Window.SetupLoadButton.PerformClick))
            Assert.False(Window.StartSweepButton.Enabled)
            ' No MMEMory line means the missing file was caught before any command was sent.
            Assert.Null(Firmware.Lines().FirstOrDefault(Function(Line) Line.StartsWith("MMEMory")))
        End Using
    End Sub

    <Fact>
    Public Sub SetupTheFirmwareCannotFindShowsUpvErrorAndCloses()
        ' A relative path names a file in the program's folder, and none in the firmware's.
        Dim Folder As IO.DirectoryInfo = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName()))
        IO.File.WriteAllText(IO.Path.Combine(Folder.FullName, "THD_Swp.set"), String.Empty)
        Dim Before As String = Environment.CurrentDirectory
        ' Form1 resolves the relative name in this folder. The firmware process runs in the test
        ' binaries folder, so its File.Exists fails and it queues error -256.
        Environment.CurrentDirectory = Folder.FullName
        Try
            Using Firmware As New Firmware(), Window As New THD_Sweep.Form1()
                Window.Show()
                Window.SetupTextBox.Text = "THD_Swp.set"
                ' The text after the header is the firmware's queued entry, "-256,..." followed by
                ' the path.
                Assert.StartsWith("UPV Error" & vbCrLf & "-256", AnswerMessageBox(AddressOf Window.SetupLoadButton.PerformClick))
                Assert.False(Window.Visible)
                ' The firmware prints this line only once the client has disconnected.
                Assert.True(Firmware.Saw("Connection closed"))
            End Using
        Finally
            ' Restored in Finally, so that a failed assertion does not change the directory for
            ' later tests.
            Environment.CurrentDirectory = Before
        End Try
    End Sub

    <Fact>
    Public Sub VoltageModeSwitchesUnitsAndConvertsBetweenVAndDbv()
        Using Firmware As New Firmware(), Window As New THD_Sweep.Form1()
            Window.Show()
            Window.VoltageSweepRadioButton.PerformClick()
            ' Logarithmic is checked from the start.
            Assert.Equal({"Voltage", "dBV", "dBV", "dBV"}, {Window.Label4.Text, Window.Label5.Text, Window.Label6.Text, Window.Label8.Text})
            ' The limits are -240 dBV at the bottom and 26 dBV at the top. The defaults are -80
            ' dBV, which is 0.0001 V, and 0 dBV, which is 1 V; the linear values asserted below
            ' match these.
            Assert.Equal({-240D, 26D, -80D, 0D}, {Window.StartNumericUpDown.Minimum, Window.StopNumericUpDown.Maximum, Window.StartNumericUpDown.Value, Window.StopNumericUpDown.Value})
            Window.LinRadioButton.PerformClick()
            Assert.Equal({"V", "V", "V"}, {Window.Label5.Text, Window.Label6.Text, Window.Label8.Text})
            Assert.Equal({0D, 20D, 0.0001D, 1D}, {Window.StartNumericUpDown.Minimum, Window.StopNumericUpDown.Maximum, Window.StartNumericUpDown.Value, Window.StopNumericUpDown.Value})
            Window.StartNumericUpDown.Value = 0.01D
            Window.LogRadioButton.PerformClick()
            ' Switching back to dB converts with 20·log10: 0.01 V gives -40 dBV, and 1 V gives 0
            ' dBV.
            Assert.Equal({-40D, 0D}, {Window.StartNumericUpDown.Value, Window.StopNumericUpDown.Value})
            ' 20 V is 26.02 dBV, above the 26 dBV maximum.
            Window.LinRadioButton.PerformClick()
            Window.StopNumericUpDown.Value = 20
            Window.LogRadioButton.PerformClick()
            Assert.Equal(26D, Window.StopNumericUpDown.Value)
            Window.FrequencySweepRadioButton.PerformClick()
            Assert.Equal({"Frequency", "Hz", "Hz", "Hz"}, {Window.Label4.Text, Window.Label5.Text, Window.Label6.Text, Window.Label8.Text})
            ' Returning to frequency mode expects the 100 Hz and 10000 Hz values, not the voltages
            ' set before.
            Assert.Equal({100D, 10000D}, {Window.StartNumericUpDown.Value, Window.StopNumericUpDown.Value})
        End Using
    End Sub

    <Fact>
    Public Sub SweepReadsBothChannelsAndStoresGraphs()
        ' A culture with a decimal comma must not change the numbers sent.
        Dim Culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        ' With a decimal comma, culture-dependent formatting would send "1000,00"; the assertion
        ' below needs a point.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Using Firmware As New Firmware(), Window As New THD_Sweep.Form1()
                ShowAndLoad(Window)
                Window.Channel2CheckBox.Checked = True
                Window.PointsNumericUpDown.Value = 3
                Sweep(Window).Close()
                Assert.True(Firmware.Saw("SOURce:FREQuency 1000.00 HZ"))
                ' Reads Form1's non-public ResultData field to check the stored rows directly
                ' rather than the grid.
                Dim Rows As DataRow() = CType(GetType(THD_Sweep.Form1).GetField("ResultData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Window), DataSet).Tables("Distortion").Select()
                ' Rounding to 6 places absorbs floating error in the computed points: three points
                ' from 100 Hz to 10000 Hz, one decade apart.
                Assert.Equal({100.0, 1000.0, 10000.0}, Rows.Select(Function(Row) Math.Round(CDbl(Row("Frequency")), 6)))
                For Channel As Integer = 1 To 2
                    Dim Letter As String = If(Channel = 1, "A", "B")
                    ' Replies pairs each printed query with the next printed line, dropping its
                    ' "-> " prefix, so there is one trace per sweep point.
                    Dim Traces As String() = Firmware.Replies("TRACE:BAR:LOAD:" & Letter & "Y?")
                    For Point As Integer = 0 To 2
                        Dim Trace As String() = Traces(Point).Split(","c)
                        For Harmonic As Integer = 2 To 9
                            Assert.Equal(Val(Trace(Harmonic - 1)), Rows(Point)(Channel & "_D" & Harmonic))
                        Next
                        ' Val always parses with a decimal point, whatever the culture. It stops
                        ' at the " V" of SENSE6 replies, so "0.99 V" gives 0.99.
                        Assert.Equal(Val(Firmware.Replies("SENSE:DATA" & Channel & "?")(Point)), Rows(Point)(Channel & "_THD"))
                        Assert.Equal(Val(Firmware.Replies("SENSE6:DATA" & Channel & "?")(Point)), Rows(Point)(Channel & "_Level"))
                    Next
                    ' Graphs 1 to 4 hold THD, level, D2 and D3 over the sweep points.
                    Dim Columns As String() = {"THD", "Level", "D2", "D3"}
                    For Graph As Integer = 1 To 4
                        ' Values reads the last command that begins with this header and a space,
                        ' and splits its comma-separated arguments.
                        Dim Stored As Double() = Firmware.Values("TRAC:SWE" & Graph & ":STORE:" & Letter & "Y")
                        Dim Axis As Double() = Firmware.Values("TRAC:SWE" & Graph & ":STORE:" & Letter & "X")
                        For Point As Integer = 0 To 2
                            ' The 1e-5 tolerance covers rounding in the text that carried the
                            ' stored values.
                            Assert.Equal(CDbl(Rows(Point)(Channel & "_" & Columns(Graph - 1))), Stored(Point), 0.00001)
                            Assert.Equal(CDbl(Rows(Point)("Frequency")), Axis(Point), 0.00001)
                        Next
                    Next
                Next
            End Using
        Finally
            ' Restores the culture even when an assertion fails, since CurrentCulture outlives
            ' this test.
            Globalization.CultureInfo.CurrentCulture = Culture
        End Try
    End Sub

    <Fact>
    Public Sub EachSweepOpensItsOwnResultWindow()
        Using Firmware As New Firmware(), Window As New THD_Sweep.Form1()
            ShowAndLoad(Window)
            Window.PointsNumericUpDown.Value = 2
            Dim First As THD_Sweep.ResultTable = Sweep(Window)
            ' Captured now and compared after the second sweep, to show this window keeps its own
            ' copy of the rows.
            Dim FirstCells As Object() = Cells(First)
            Assert.Contains("Scan 1", First.Text)
            ' Channel 2 is unchecked, so its columns are removed. Results default to dB, the sweep
            ' column takes Hz, and the level takes V.
            Assert.Equal({"Frequency [Hz]", "1_THD [dB]", "1_D2 [dB]", "1_D3 [dB]", "1_D4 [dB]", "1_D5 [dB]", "1_D6 [dB]", "1_D7 [dB]", "1_D8 [dB]", "1_D9 [dB]", "1_Level [V]"}, Headers(First))
            Assert.Equal(2, First.ResultGrid.Rows.Count)

            Window.Channel1CheckBox.Checked = False
            Window.Channel2CheckBox.Checked = True
            Window.PctRadioButton.PerformClick()
            Window.VoltageSweepRadioButton.PerformClick()
            Window.LinRadioButton.PerformClick()
            Window.PointsNumericUpDown.Value = 3
            Dim Second As THD_Sweep.ResultTable = Sweep(Window)
            Assert.Contains("Scan 2", Second.Text)
            ' The sweep column keeps the name Frequency but takes the sweep unit, V in linear
            ' voltage mode. Only channel 2 columns remain, in percent.
            Assert.Equal({"Frequency [V]", "2_THD [%]", "2_D2 [%]", "2_D3 [%]", "2_D4 [%]", "2_D5 [%]", "2_D6 [%]", "2_D7 [%]", "2_D8 [%]", "2_D9 [%]", "2_Level [V]"}, Headers(Second))
            Assert.Equal(3, Second.ResultGrid.Rows.Count)
            ' Unchanged cells show the first window does not depend on Form1's table, which the
            ' second sweep refills.
            Assert.Equal(FirstCells, Cells(First))
            First.Close()
            Second.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ExitReturnsToLocalAndClosesConnection()
        Using Firmware As New Firmware(), Window As New THD_Sweep.Form1()
            Window.Show()
            Assert.True(Firmware.Saw("*GTL"))
            Window.ExitButton.PerformClick()
            Assert.True(Firmware.Saw("Connection closed"))
            ' Two *GTL lines are expected: one sent at start-up and one sent on exit.
            Assert.Equal(2, Firmware.Lines().Count(Function(Line) Line = "*GTL"))
        End Using
    End Sub

End Class
