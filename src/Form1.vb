''' <summary>
''' Drives a measuring instrument over a TCP connection to run a stepped distortion sweep one point
''' at a time, then shows the results in a table window and on the instrument's four sweep graphs.
''' Form1_Load connects and empties the instrument's error queue, and loading a setup file enables
''' the sweep button. Each sweep sets channels and units and steps the generator through values
''' computed from Start, Stop and Points. At every point it reads distortion, level and THD into
''' arrays and into one row of the shared "Distortion" table. After the loop the arrays go back to
''' the instrument as graph traces with a matching X axis, and a ResultTable window opens; every
''' command and query passes through UPVCommand or UPVQuery, which check the error queue after each
''' call.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Connection object created with the form, connected in Form1_Load and closed in
    ''' Form1_Closing; every command, query and error-queue read goes through it.
    ''' </summary>
    Private UPV As UPx.Application = New UPx.ApplicationClass
    ''' <summary>
    ''' Holds the "Distortion" table, which is cleared at the start of each sweep, filled with one
    ''' row per point and handed to each ResultTable window.
    ''' </summary>
    Private ResultData As TableCollection = New TableCollection
    ''' <summary>
    ''' Distortion unit text of the latest sweep, "%" or "dB", passed to ResultTable with the
    ''' results.
    ''' </summary>
    Private Unit As String
    ''' <summary>
    ''' Raised at the start of every sweep attempt, even one that later fails, and passed to
    ''' ResultTable as the sweep's number.
    ''' </summary>
    Private ScanCount As Integer = 0

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' One sweep point's distortion reply; Element index k-1 holds harmonic k, so Element(1) is D2
    ''' and Element(8) is D9, which is how the row loop and ExtractTrace read it.
    ''' </summary>
    Private Structure SweepCollection
        Dim Element As Double()
    End Structure

    Private Sub UPVCommand(ByVal CommandString As String)
        ' Sends a UPx Command to UPx
        UPV.Write(CommandString)
        ' Each command is followed by an error-queue read. A reply not starting with "0" shows the
        ' error and closes the form, but Me.Close() returns here, so the caller carries on. The
        ' connection is closed then and a sweep fails at its next command; once the form is
        ' disposed, callers show no further message and send no last "*GTL".
        UPV.Write("Syst:Err?")
        Dim ErrorString As String = UPV.Read()
        If Not ErrorString.StartsWith("0") Then
            MessageBox.Show("UPV Error" & vbCrLf & ErrorString, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Same error check as UPVCommand, but the query's reply is read before the error queue, and
    ''' that reply is still returned after an error has closed the form.
    ''' </summary>
    Private Function UPVQuery(ByVal QueryString As String) As String
        ' Queries UPx, returns Result
        UPV.Write(QueryString)
        Dim QueryResult As String = UPV.Read()
        UPV.Write("Syst:Err?")
        Dim ErrorString As String = UPV.Read()
        If Not ErrorString.StartsWith("0") Then
            MessageBox.Show("UPV Error" & vbCrLf & ErrorString, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Me.Close()
        End If
        Return QueryResult
    End Function

    ''' <summary>
    ''' Reads the error queue until a reply starts with "0", emptying errors left from before the
    ''' connection; it has no count limit, so it ends only when such a reply arrives.
    ''' </summary>
    Private Sub FlushErrorQueue()
        ' Flushes error queue
        Dim ErrorString As String
        Do
            UPV.Write("Syst:Err?")
            ErrorString = UPV.Read()
        Loop Until ErrorString.StartsWith("0")
    End Sub

    ''' <summary>
    ''' Channel 1 reads the A trace and 2 the B trace; any other number falls outside ChannelsAscii
    ''' and throws. The comma-separated reply becomes one Double per field.
    ''' </summary>
    Private Function GetDistortion(ByVal Channel As Byte) As Double()
        ' Loads distortion data
        ' Returns result in an array of double
        Dim ChannelsAscii As Char() = {"A"c, "B"c}
        Dim AllValues As String = UPVQuery("TRACE:BAR:LOAD:" & ChannelsAscii(Channel - 1) & "Y?")
        Return ToValField(AllValues)
    End Function

    ''' <summary>
    ''' Val reads only the leading number, so a reply such as "0.5 V" gives 0.5; an empty or
    ''' non-numeric reply gives 0.
    ''' </summary>
    Private Function GetRMS(ByVal Channel As Byte) As Double
        ' Returns RMS value in double
        Dim AllValues As String = UPVQuery("SENSE6:DATA" & Channel.ToString & "?")
        Return Val(AllValues)
    End Function

    ''' <summary>
    ''' Sends the same query as GetRMS and returns the text after the first space, e.g. "V" from
    ''' "0.5 V"; a reply without a space leaves no index 1 after the split and throws.
    ''' </summary>
    Private Function GetRMSUnit(ByVal Channel As Byte) As String
        ' Queries unit and returns unit in string
        Dim AllValues As String = UPVQuery("SENSE6:DATA" & Channel.ToString & "?")
        Return AllValues.Split(" "c)(1)
    End Function

    ''' <summary>
    ''' Reads from SENSE where GetRMS reads SENSE6, and parses the reply with Val in the same way.
    ''' </summary>
    Private Function GetTHD(ByVal Channel As Byte) As Double
        Dim AllValues As String = UPVQuery("SENSE:DATA" & Channel.ToString & "?")
        Return Val(AllValues)
    End Function

    ''' <summary>
    ''' Stores a Y trace without selecting a scan first, so it lands in whatever scan the graph
    ''' currently points to; the sweep uses this overload only for the level graph.
    ''' </summary>
    Private Sub WriteTrace(ByVal SweepGraph As Byte, ByVal Channel As Byte, ByVal YValues As Double())
        ' Stores trace data into UPx
        Dim ChannelsAscii As Char() = {"A"c, "B"c}
        Dim AllValues As String = Assemble(YValues, YValues.Length)
        UPVCommand("TRAC:SWE" & SweepGraph.ToString & ":STORE:" & ChannelsAscii(Channel - 1) & "Y " & AllValues)
    End Sub

    Private Sub WriteTrace(ByVal SweepGraph As Byte, ByVal Channel As Byte, ByVal Scan As Integer, ByVal YValues As Double())
        ' Stores trace data into UPx
        Dim ChannelsAscii As Char() = {"A"c, "B"c}
        ' The scan is selected first so the STORE that follows writes into that scan.
        UPVCommand("DISP:SWE" & SweepGraph.ToString & ":SCAN " & Scan.ToString)
        Dim AllValues As String = Assemble(YValues, YValues.Length)
        UPVCommand("TRAC:SWE" & SweepGraph.ToString & ":STORE:" & ChannelsAscii(Channel - 1) & "Y " & AllValues)
    End Sub

    Private Sub SetXAxis(ByVal SweepGraph As Byte, ByVal Channel As Byte, ByVal XValues As Double())
        ' Sets UPx Sweep Grap X-Axis
        Dim ChannelsAscii As Char() = {"A"c, "B"c}
        Dim LeftValue As Double
        Dim RightValue As Double
        ' Orders the limits so the smaller is left; Start 10000 and Stop 100 give left 100, right
        ' 10000, so a falling sweep still gets an ascending axis. The boxes stay disabled until
        ' the traces are written, so these are the values the sweep used.
        If StopNumericUpDown.Value > StartNumericUpDown.Value Then
            LeftValue = Convert.ToDouble(StartNumericUpDown.Value)
            RightValue = Convert.ToDouble(StopNumericUpDown.Value)
        Else
            LeftValue = Convert.ToDouble(StopNumericUpDown.Value)
            RightValue = Convert.ToDouble(StartNumericUpDown.Value)
        End If

        ' Manual source and scale make the graph use the limits and X values sent here rather than
        ' its own.
        UPVCommand("DISP:SWE" & SweepGraph.ToString & ":X:SOUR MAN")
        UPVCommand("DISP:SWE" & SweepGraph.ToString & ":X:SCAL MAN")
        If FrequencySweepRadioButton.Checked Then
            If LogRadioButton.Checked Then
                UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:SPACing LOG")
            Else
                UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:SPACing LIN")
            End If
            UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:AXIS FREQ")
            UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:UNIT HZ")
            UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:LEFT " & LeftValue.ToString(Globalization.CultureInfo.InvariantCulture) & " HZ")
            UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:RIGHT " & RightValue.ToString(Globalization.CultureInfo.InvariantCulture) & " HZ")
        Else
            ' Voltage axes always get linear spacing; Lin/Log picks only the unit, V or dBV.
            UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:AXIS VOLT")
            UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:SPACing LIN")
            ' Write x-axis data to UPx
            If LinRadioButton.Checked Then
                UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:UNIT V")
                UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:LEFT " & LeftValue.ToString(Globalization.CultureInfo.InvariantCulture) & " V")
                UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:RIGHT " & RightValue.ToString(Globalization.CultureInfo.InvariantCulture) & " V")
            Else
                UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:UNIT DBV")
                UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:LEFT " & LeftValue.ToString(Globalization.CultureInfo.InvariantCulture) & " DBV")
                UPVCommand("DISPlay:SWEep" & SweepGraph.ToString & ":X:RIGHT " & RightValue.ToString(Globalization.CultureInfo.InvariantCulture) & " DBV")
            End If
        End If

        ' The X values go to the A or B X trace of the given channel, pairing point by point with
        ' the Y traces stored by WriteTrace.
        UPVCommand("TRAC:SWE" & SweepGraph.ToString & ":STORE:" & ChannelsAscii(Channel - 1) & "X " & Assemble(XValues, XValues.Length))
    End Sub

    ''' <summary>
    ''' Val always takes "." as the decimal point whatever the culture; an empty reply splits into
    ''' one empty field and so gives a single 0.
    ''' </summary>
    Private Function ToValField(ByVal AllValues As String) As Double()
        Dim Values As String() = AllValues.Split(","c)
        Dim i As Integer
        Dim MultiVals(Values.Length - 1) As Double
        For i = 0 To Values.Length - 1
            MultiVals(i) = Val(Values(i))
        Next i
        Return MultiVals
    End Function

    ''' <summary>
    ''' Writes ValueArray(0), then indexes 1 to MaxInd that lie inside the array, each after a
    ''' comma. Callers pass the length, so every element appears once; {1.5, 2, 3E9} gives
    ''' "1.5,2,3.000000E+009". An empty array makes index 0 throw, and the Catch returns an empty
    ''' string.
    ''' </summary>
    Private Function Assemble(ByVal ValueArray() As Double, ByVal MaxInd As Integer) As String
        ' Prepares ValueArray for sending 
        ' Returns comma separated string or string.empty on failure
        Dim Parameters As String = String.Empty
        Dim Ind As Integer
        Try
            Parameters = ValueArray(0).ToString(Globalization.CultureInfo.InvariantCulture)
            For Ind = 1 To MaxInd
                If Ind < ValueArray.Length Then
                    ' Values below 1e9, which includes all negative dB values, are written like the
                    ' first value, so small ones such as micro-volt levels keep their digits. Larger
                    ' values are written in exponent format. Both use "." whatever the culture.
                    If ValueArray(Ind) < 1000000000 Then
                        Parameters = Parameters & "," & ValueArray(Ind).ToString(Globalization.CultureInfo.InvariantCulture)
                    Else
                        Parameters = Parameters & "," & ValueArray(Ind).ToString("E", Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
            Next Ind
            Return Parameters
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Takes element SelectedIndex from each point, in point order: index 1 yields the D2 trace and
    ''' 2 the D3 trace. Every point's Element must be set, so it is called only for a channel that
    ''' was measured.
    ''' </summary>
    Private Function ExtractTrace(ByVal AllResults() As SweepCollection, ByVal SelectedIndex As Integer) As Double()
        ' Extracts a row of values from array of sweep results
        Dim Ind As Integer
        Dim OneTrace(AllResults.Length - 1) As Double
        For Ind = 0 To AllResults.Length - 1
            OneTrace(Ind) = AllResults(Ind).Element(SelectedIndex)
        Next Ind
        Return OneTrace
    End Function

    Private Sub EnableControls(ByVal Enable As Boolean)
        ' Used to disable sweep settings while sweeping
        ExitButton.Enabled = Enable
        StartNumericUpDown.Enabled = Enable
        StopNumericUpDown.Enabled = Enable
        PointsNumericUpDown.Enabled = Enable
        FrequencySweepRadioButton.Enabled = Enable
        VoltageSweepRadioButton.Enabled = Enable
        LinRadioButton.Enabled = Enable
        LogRadioButton.Enabled = Enable
        PctRadioButton.Enabled = Enable
        DbRadioButton.Enabled = Enable
        Channel1CheckBox.Enabled = Enable
        Channel2CheckBox.Enabled = Enable
    End Sub

#Region "Form Load And Close"

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Seeds the setup folder with three sweep setups, copying each only when its source exists
        ' and no file of that name is in the target, so files already there are never overwritten.
        Try
            ' Copy initial setups to UPx setup folder if no other setup is present
            If IO.File.Exists("C:\Program Files\Bellefen&Prisator\1GA56\THD_Swp.set") AndAlso Not IO.File.Exists("D:\UPV\Setups\THD_Swp.set") Then
                IO.File.Copy("C:\Program Files\Bellefen&Prisator\1GA56\THD_Swp.set", "D:\UPV\Setups\THD_Swp.set")
            End If
            If IO.File.Exists("C:\Program Files\Bellefen&Prisator\1GA56\THD_Swp_dB.set") AndAlso Not IO.File.Exists("D:\UPV\Setups\THD_Swp_dB.set") Then
                IO.File.Copy("C:\Program Files\Bellefen&Prisator\1GA56\THD_Swp_dB.set", "D:\UPV\Setups\THD_Swp_dB.set")
            End If
            If IO.File.Exists("C:\Program Files\Bellefen&Prisator\1GA56\THD_Swp_Pct.set") AndAlso Not IO.File.Exists("D:\UPV\Setups\THD_Swp_Pct.set") Then
                IO.File.Copy("C:\Program Files\Bellefen&Prisator\1GA56\THD_Swp_Pct.set", "D:\UPV\Setups\THD_Swp_Pct.set")
            End If
            ' Connects to firmware on the same machine; a failure here or in the steps below jumps
            ' to the Catch, which closes the form.
            UPV.InitTCP("localhost")
            ' Applies to every Read, including the error-queue read after each command.
            UPV.Timeout = 20000
            FlushErrorQueue()
            ' The same "*GTL" is sent after every command sequence in this form: at the end of a
            ' sweep, after a setup load and on closing.
            UPV.Write("*GTL")
        Catch ex As Exception
            MessageBox.Show("Connect to UPV firmware failed." & vbCrLf & "Please check whether firmware is running!", "UPV Sample Application", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Me.Close()
        End Try
    End Sub

#End Region

    Private Sub StartSweepButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartSweepButton.Click
        Dim Ind As Integer
        Dim ChA As String() = {"1_THD", "1_D2", "1_D3", "1_D4", "1_D5", "1_D6", "1_D7", "1_D8", "1_D9", "1_Level"}
        Dim ChB As String() = {"2_THD", "2_D2", "2_D3", "2_D4", "2_D5", "2_D6", "2_D7", "2_D8", "2_D9", "2_Level"}
        ' Every result array has one slot per point, indexes 0 to Points-1.
        Dim MySweepValues(Convert.ToInt32(PointsNumericUpDown.Value - 1)) As Double
        Dim MyADist(Convert.ToInt32(PointsNumericUpDown.Value - 1)) As SweepCollection
        Dim MyBDist(Convert.ToInt32(PointsNumericUpDown.Value - 1)) As SweepCollection
        Dim MyARMS(Convert.ToInt32(PointsNumericUpDown.Value - 1)) As Double
        Dim MyBRMS(Convert.ToInt32(PointsNumericUpDown.Value - 1)) As Double
        Dim MyATHD(Convert.ToInt32(PointsNumericUpDown.Value - 1)) As Double
        Dim MyBTHD(Convert.ToInt32(PointsNumericUpDown.Value - 1)) As Double
        ' Set at each point to "Hz", "V" or "dBV"; it stays Nothing if the loop never runs.
        Dim MySweepUnit As String = Nothing
        ' Only indexes 1 and 2 are filled, with the level units of channels 1 and 2.
        Dim MyUnits(2) As String

        Try
            EnableControls(False)
            ' Counted before anything that can fail, so failed sweeps also use up a number.
            ScanCount += 1
            ' Both boxes select CH2I. Channel 1 alone switches off the B traces of all four
            ' graphs, and every other case, including neither box checked, takes the channel-2
            ' branch and switches off the A traces.
            If Channel1CheckBox.Checked Then
                If Channel2CheckBox.Checked Then
                    ' Channel 1 + 2 selected
                    UPVCommand("INPut:CHANnel CH2I")
                    UPVCommand("OUTPut:CHANnel CH2I")
                Else
                    ' Channel 1 selected
                    UPVCommand("INPut:CHANnel CH1")
                    UPVCommand("OutPut:CHANnel CH1")
                    UPVCommand("DISPlay:SWEep:B:YSOurce OFF")
                    UPVCommand("DISPlay:SWEep2:B:YSOurce OFF")
                    UPVCommand("DISPlay:SWEep3:B:YSOurce OFF")
                    UPVCommand("DISPlay:SWEep4:B:YSOurce OFF")
                End If
            Else
                ' Channel 2 selected
                UPVCommand("INPut:CHANnel CH2")
                UPVCommand("OutPut:CHANnel CH2")
                UPVCommand("DISPlay:SWEep:A:YSOurce OFF")
                UPVCommand("DISPlay:SWEep2:A:YSOurce OFF")
                UPVCommand("DISPlay:SWEep3:A:YSOurce OFF")
                UPVCommand("DISPlay:SWEep4:A:YSOurce OFF")
            End If

            ' Set unit
            If PctRadioButton.Checked Then
                Unit = "%"
                If Channel1CheckBox.Checked Then
                    UPVCommand("SENSe:UNIT PCT")
                End If
                If Channel2CheckBox.Checked Then
                    UPVCommand("SENSe:UNIT2 PCT")
                End If
            Else
                Unit = "dB"
                If Channel1CheckBox.Checked Then
                    UPVCommand("SENSe:UNIT DB")
                End If
                If Channel2CheckBox.Checked Then
                    UPVCommand("SENSe:UNIT2 DB")
                End If
            End If
            ' Clear tables
            ResultData.Tables("Distortion").Clear()
            ' The bar runs from 0 to Points and advances after each row is added.
            SweepProgressBar.Maximum = Convert.ToInt32(PointsNumericUpDown.Value)
            For Ind = 0 To Convert.ToInt32(PointsNumericUpDown.Value - 1)
                ' Set up new sweep values
                If FrequencySweepRadioButton.Checked Then
                    MySweepUnit = "Hz"
                    If LinRadioButton.Checked Then
                        ' Linear step Start + Ind·(Stop−Start)/(Points−1), in Decimal; 100 to
                        ' 10000 Hz in 5 points gives 100, 2575, 5050, 7525, 10000. With one point
                        ' the divisor is zero, so Decimal division throws and the Catch below
                        ' reports it.
                        MySweepValues(Ind) = Convert.ToDouble(StartNumericUpDown.Value + Ind * (StopNumericUpDown.Value - StartNumericUpDown.Value) / (PointsNumericUpDown.Value - 1))
                    Else
                        ' Logarithmic step Start·(Stop/Start)^(Ind/(Points−1)), giving equal
                        ' ratios; 100 to 10000 Hz in 5 points gives 100, 316.23, 1000, 3162.28,
                        ' 10000.
                        MySweepValues(Ind) = Convert.ToDouble(StartNumericUpDown.Value) * Convert.ToDouble(StopNumericUpDown.Value / StartNumericUpDown.Value) ^ Convert.ToDouble(Ind / (PointsNumericUpDown.Value - 1))
                    End If
                    ' The instrument gets the value rounded to two decimals, with "." whatever the
                    ' culture, while MySweepValues keeps the unrounded value for the table and the X
                    ' axis.
                    UPVCommand("SOURce:FREQuency " & MySweepValues(Ind).ToString("0.00", Globalization.CultureInfo.InvariantCulture) & " HZ")
                Else
                    ' Voltage points always use the linear formula; in dBV, even steps already
                    ' mean equal ratios in volts.
                    MySweepValues(Ind) = Convert.ToDouble(StartNumericUpDown.Value + Ind * (StopNumericUpDown.Value - StartNumericUpDown.Value) / (PointsNumericUpDown.Value - 1))
                    If LinRadioButton.Checked Then
                        MySweepUnit = "V"
                        ' Volts keep the six decimals the Start and Stop boxes allow.
                        UPVCommand("SOURce:VOLTage " & MySweepValues(Ind).ToString("0.######", Globalization.CultureInfo.InvariantCulture) & " V")
                    Else
                        MySweepUnit = "dBV"
                        UPVCommand("SOURce:VOLTage " & MySweepValues(Ind).ToString("0.00", Globalization.CultureInfo.InvariantCulture) & " DBV")
                    End If
                End If
                ' Print Frequency
                FrequencyTextBox.Text = MySweepValues(Ind).ToString("0.######")
                ' Print step
                StepTextBox.Text = (Ind + 1).ToString
                ' Update screen
                Application.DoEvents()

                ' *WAI makes the instrument finish pending operations before it takes the next
                ' command, and the error-queue read blocks until it replies. The reads below
                ' therefore see results for the value just set.
                UPVCommand("INIT:CONT OFF;*WAI")

                ' One row per point; the "Frequency" column holds the sweep value even for voltage
                ' sweeps.
                Dim MyRow As DataRow = ResultData.Tables("Distortion").NewRow
                MyRow.Item("Frequency") = MySweepValues(Ind)

                If Channel1CheckBox.Checked Then
                    ' Get data from UPx
                    MyADist(Ind).Element = GetDistortion(1)
                    ' Write row data
                    For Cnt As Integer = 2 To 9
                        ' Columns 1_D2 to 1_D9 take Element(1) to Element(8); ChA(0) and ChA(9)
                        ' are filled from the THD and level reads instead.
                        MyRow.Item(ChA(Cnt - 1)) = MyADist(Ind).Element(Cnt - 1)
                    Next Cnt
                    MyARMS(Ind) = GetRMS(1)
                    MyATHD(Ind) = GetTHD(1)
                    MyRow.Item("1_Level") = MyARMS(Ind)
                    MyRow.Item("1_THD") = MyATHD(Ind)
                End If
                If Channel2CheckBox.Checked Then
                    ' Get data from UPx
                    MyBDist(Ind).Element = GetDistortion(2)
                    ' Write row data
                    For Cnt As Integer = 2 To 9
                        ' Same mapping as channel 1: 2_D2 to 2_D9 come from Element(1) to
                        ' Element(8).
                        MyRow.Item(ChB(Cnt - 1)) = MyBDist(Ind).Element(Cnt - 1)
                    Next Cnt
                    MyBRMS(Ind) = GetRMS(2)
                    MyBTHD(Ind) = GetTHD(2)
                    MyRow.Item("2_Level") = MyBRMS(Ind)
                    MyRow.Item("2_THD") = MyBTHD(Ind)
                End If
                ' The row is added even when neither box was checked, holding only the sweep
                ' value.
                ResultData.Tables("Distortion").Rows.Add(MyRow)
                SweepProgressBar.Value = Ind + 1
            Next Ind

            ' Both level units are queried whether or not each channel was measured; a failing
            ' query or a reply without a space throws into the Catch.
            MyUnits(1) = GetRMSUnit(1)
            MyUnits(2) = GetRMSUnit(2)

            ' Restart Firmware sweep
            UPV.Write("INIT:CONT ON")
            UPVCommand("INIT:FORCE STOP")

            ' Update Sweep Graph
            If Channel1CheckBox.Checked Then
                ' Graph 1 gets THD, graph 2 level, graph 3 the D2 trace and graph 4 the D3 trace.
                ' Each X axis is set before its Y data, with the same X values on all four.
                SetXAxis(1, 1, MySweepValues)
                SetXAxis(2, 1, MySweepValues)
                SetXAxis(3, 1, MySweepValues)
                SetXAxis(4, 1, MySweepValues)

                WriteTrace(1, 1, 0, MyATHD)
                WriteTrace(2, 1, MyARMS)
                WriteTrace(3, 1, 0, ExtractTrace(MyADist, 1))
                WriteTrace(4, 1, 0, ExtractTrace(MyADist, 2))
            End If
            If Channel2CheckBox.Checked Then
                SetXAxis(1, 2, MySweepValues)
                SetXAxis(2, 2, MySweepValues)
                SetXAxis(3, 2, MySweepValues)
                SetXAxis(4, 2, MySweepValues)

                WriteTrace(1, 2, 0, MyBTHD)
                WriteTrace(2, 2, MyBRMS)
                WriteTrace(3, 2, 0, ExtractTrace(MyBDist, 1))
                WriteTrace(4, 2, 0, ExtractTrace(MyBDist, 2))
            End If

            SweepProgressBar.Value = 0

            ' Display Sweep Results
            Dim MyTable As ResultTable
            ' Passes the channel flags, sweep and distortion units, level units and sweep number.
            ' The local reference is dropped after Show, and the window stays open on its own.
            MyTable = New ResultTable(ResultData, Channel1CheckBox.Checked, Channel2CheckBox.Checked, MySweepUnit, Unit, MyUnits, ScanCount)
            MyTable.Show()
            MyTable = Nothing
        Catch ex As Exception
            ' Every exception from the steps above gets this same message, and rows already added
            ' stay in the table.
            If Not IsDisposed Then MessageBox.Show("Unspecified Error.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            SweepProgressBar.Value = 0
        End Try

        ' Runs after both success and failure, so the settings are always enabled again.
        EnableControls(True)
        If Not IsDisposed Then UPV.Write("*GTL")
    End Sub

    Private Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitButton.Click
        Me.Close()
    End Sub

    Private Sub SetupLoadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetupLoadButton.Click
        If IO.File.Exists(SetupTextBox.Text) Then
            ' Only an existing file is sent. The path goes inside a single-quoted string with each
            ' inner quote doubled, so a name containing "'" stays one argument.
            UPVCommand("MMEMory:LOAD:STATe '" & SetupTextBox.Text.Replace("'", "''") & "'")
            If Not IsDisposed Then UPV.Write("*GTL")
            StartSweepButton.Enabled = True
        Else
            MessageBox.Show("Setup file not found.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub SetupBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetupBrowseButton.Click
        With OpenFileDialog1
            ' Opens the dialog in the setup folder that Form1_Load seeds, with the first seeded
            ' setup preselected.
            .InitialDirectory = "D:\UPV\Setups"
            .FileName = "THD_Swp.set"
            .Filter = "Setup Files (*.set)|*.set|Actual Setup Files (*.sac)|*.sac | All Files | *.*"
            If .ShowDialog() = DialogResult.OK Then
                SetupTextBox.Text = .FileName
            End If
        End With
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' "*GTL" is tried before the connection is closed.
            UPV.Write("*GTL")
        Catch ex As Exception
            ' No connection: connecting failed at load.
        End Try
        UPV.Close()
    End Sub

    Private Sub VoltageSweepRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VoltageSweepRadioButton.CheckedChanged
        ' Runs on both check and uncheck, so unchecking leads to the frequency branch. Ranges are
        ' set before Value, so a value left outside a new range is clamped first and then replaced
        ' by the default.
        If VoltageSweepRadioButton.Checked Then
            If LogRadioButton.Checked Then
                ' Change to log dBv
                Label4.Text = "Voltage"
                Label5.Text = "dBV"
                Label6.Text = "dBV"
                Label8.Text = "dBV"
                StartNumericUpDown.Maximum = 26
                StartNumericUpDown.Minimum = -240
                StartNumericUpDown.Increment = 1
                StartNumericUpDown.DecimalPlaces = 2
                StartNumericUpDown.Value = -80
                StopNumericUpDown.Maximum = 26
                StopNumericUpDown.Increment = 1
                StopNumericUpDown.DecimalPlaces = 2
                StopNumericUpDown.Minimum = -240
                StopNumericUpDown.Value = 0
            Else
                ' Change to lin Volt
                Label4.Text = "Voltage"
                Label5.Text = "V"
                Label6.Text = "V"
                Label8.Text = "V"
                StartNumericUpDown.Maximum = 20
                StartNumericUpDown.Minimum = 0
                StartNumericUpDown.Increment = 0.01D
                StartNumericUpDown.DecimalPlaces = 6
                StartNumericUpDown.Value = 0.01D
                StopNumericUpDown.Maximum = 20
                StopNumericUpDown.Minimum = 0
                StopNumericUpDown.Increment = 0.01D
                StopNumericUpDown.DecimalPlaces = 6
                StopNumericUpDown.Value = 1
            End If
        Else
            ' Change to Frequency
            Label4.Text = "Frequency"
            Label5.Text = "Hz"
            Label6.Text = "Hz"
            Label8.Text = "Hz"
            ' Frequency ranges do not depend on Lin/Log, because LogRadioButton_CheckedChanged
            ' acts only while a voltage sweep is selected.
            StartNumericUpDown.Maximum = 21750
            StartNumericUpDown.Minimum = 0.01D
            StartNumericUpDown.Increment = 1
            StartNumericUpDown.DecimalPlaces = 2
            StartNumericUpDown.Value = 100
            StopNumericUpDown.Maximum = 21750
            StopNumericUpDown.Minimum = 0.01D
            StopNumericUpDown.Increment = 1
            StopNumericUpDown.DecimalPlaces = 2
            StopNumericUpDown.Value = 10000
        End If
    End Sub

    Private Sub LogRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogRadioButton.CheckedChanged
        ' Converts Start and Stop between volts and dBV so the sweep span is kept when the scale
        ' changes; in frequency mode only the axis spacing changes, so nothing is done here.
        If VoltageSweepRadioButton.Checked Then
            Dim StartValue, StopValue As Double
            If LogRadioButton.Checked Then
                ' Change to log dBv
                If StartNumericUpDown.Value > 0 Then
                    ' dBV = 20·log10(V), so 1 V gives 0 dBV and 0.01 V gives -40 dBV. Zero volts
                    ' has no logarithm and maps to the -240 floor. Both values are computed before
                    ' the ranges change, because changing Minimum or Maximum clamps Value. Above
                    ' 19.95 V the result passes the 26 dBV maximum (20 V gives 26.02), so it is
                    ' capped at the box's maximum.
                    StartValue = 20 * Math.Log10(Convert.ToDouble(StartNumericUpDown.Value))
                Else
                    StartValue = -240
                End If
                If StopNumericUpDown.Value > 0 Then
                    StopValue = 20 * Math.Log10(Convert.ToDouble(StopNumericUpDown.Value))
                Else
                    StopValue = -240
                End If
                Label5.Text = "dBV"
                Label6.Text = "dBV"
                Label8.Text = "dBV"
                StartNumericUpDown.Maximum = 26
                StartNumericUpDown.Minimum = -240
                StartNumericUpDown.Increment = 1
                StartNumericUpDown.DecimalPlaces = 2
                StartNumericUpDown.Value = New Decimal(Math.Min(StartValue, StartNumericUpDown.Maximum))
                StopNumericUpDown.Maximum = 26
                StopNumericUpDown.Increment = 1
                StopNumericUpDown.Minimum = -240
                StopNumericUpDown.DecimalPlaces = 2
                StopNumericUpDown.Value = New Decimal(Math.Min(StopValue, StopNumericUpDown.Maximum))
            Else
                ' Change to lin Volt
                If StartNumericUpDown.Value > -240 Then
                    StartValue = 10 ^ (Convert.ToDouble(StartNumericUpDown.Value / 20))
                Else
                    StartValue = 0
                End If
                If StopNumericUpDown.Value > -240 Then
                    StopValue = 10 ^ (Convert.ToDouble(StopNumericUpDown.Value / 20))
                Else
                    StopValue = 0
                End If
                Label5.Text = "V"
                Label6.Text = "V"
                Label8.Text = "V"
                StartNumericUpDown.Maximum = 20
                StartNumericUpDown.Minimum = 0
                StartNumericUpDown.Increment = 0.01D
                StartNumericUpDown.DecimalPlaces = 6
                StartNumericUpDown.Value = New Decimal(StartValue)
                StopNumericUpDown.Maximum = 20
                StopNumericUpDown.Minimum = 0
                StopNumericUpDown.Increment = 0.01D
                StopNumericUpDown.DecimalPlaces = 6
                StopNumericUpDown.Value = New Decimal(StopValue)
            End If
        End If
    End Sub

End Class
