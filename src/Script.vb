' Holds script text as a list of lines and yields them in index order, with the non-generic
' enumerator forwarding to the generic one.
Partial Public Class Script : Implements IEnumerable(Of String)

    Public Property TextLines As New List(Of String)

    Private Iterator Function GetEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator
        For i As Integer = 0 To TextLines.Count - 1
            Yield TextLines(i)
        Next
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
