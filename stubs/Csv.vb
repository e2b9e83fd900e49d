' Stand-in for the outside library's CSV file: a list of rows, saved as comma-joined cells.
Namespace Global.Microsoft.VisualBasic.DataVisualization.Csv

    Public Class File : Inherits List(Of String())

        Public Sub Save(Path As String)
            Call IO.File.WriteAllLines(Path, From Row In Me Select String.Join(",", Row))
        End Sub
    End Class
End Namespace
