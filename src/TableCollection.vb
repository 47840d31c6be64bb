''' <summary>
''' The results of one sweep: the table "Distortion" with a row for each sweep point.
''' </summary>
Public Class TableCollection
    Inherits DataSet

    Public Sub New()
        MyBase.New()
        Dim Distortion As DataTable = Tables.Add("Distortion")
        Distortion.Columns.Add("Frequency", GetType(Double))
        For Each Channel As String In New String() {"1", "2"}
            For Each Result As String In New String() {"THD", "D2", "D3", "D4", "D5", "D6", "D7", "D8", "D9", "Level"}
                Distortion.Columns.Add(Channel & "_" & Result, GetType(Double))
            Next
        Next
    End Sub

End Class
