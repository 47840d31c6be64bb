Public Class ResultTable

    ''' <summary>
    ''' Shows the rows of one sweep: Frequency and the columns of the checked channels, each header with
    ''' its unit, and the scan number in the title.
    ''' </summary>
    Public Sub New(ByVal Data As TableCollection, ByVal Channel1 As Boolean, ByVal Channel2 As Boolean, ByVal SweepUnit As String, ByVal Unit As String, ByVal Units As String(), ByVal Scan As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' A copy of the rows, since Form1 clears its table at the next sweep.
        Dim Rows As DataTable = Data.Tables("Distortion").Copy()
        ' Index 0 is the sweep column, 1 and 2 the channels.
        Dim Checked As Boolean() = {True, Channel1, Channel2}
        Dim SweepAndLevelUnits As String() = {SweepUnit, Units(1), Units(2)}
        For Each Column As DataColumn In Rows.Columns.Cast(Of DataColumn)().ToArray()
            Dim Channel As Integer = If(Column.ColumnName.StartsWith("1_"), 1, If(Column.ColumnName.StartsWith("2_"), 2, 0))
            If Not Checked(Channel) Then
                Rows.Columns.Remove(Column)
            ElseIf Channel = 0 OrElse Column.ColumnName.EndsWith("_Level") Then
                Column.ColumnName &= " [" & SweepAndLevelUnits(Channel) & "]"
            Else
                Column.ColumnName &= " [" & Unit & "]"
            End If
        Next
        ResultGrid.DataSource = Rows
        Me.Text = "THD Sweep Results - Scan " & Scan.ToString
    End Sub

End Class
