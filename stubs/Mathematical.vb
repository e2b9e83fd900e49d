' Stand-in for the outside math library: user functions, constants and expressions, evaluated by NCalc.
Namespace Global.Microsoft.VisualBasic.Mathematical

    Public Module Helpers
        Public ReadOnly [Function] As New Table, Constants As New Table

        Public Class Table : Inherits Dictionary(Of String, String)
            ''' <summary>
            ''' A name already in the table is overwritten here, whereas the inherited
            ''' Dictionary.Add would throw on a duplicate key.
            ''' </summary>
            Public Shadows Sub Add(Name As String, Value As String)
                Me(Name) = Value
            End Sub
        End Class

        Public Function Evaluate(Expression As String, Variables As Dictionary(Of String, Object)) As Double
            Dim E As New NCalc.Expression(Expression, New NCalc.ExpressionContext With {.Parameters = Variables})
            AddHandler E.EvaluateParameter, Sub(Name, Args) If Constants.ContainsKey(Name) Then Args.Result = Evaluate(Constants(Name), Variables)
            For Each Func In [Function]
                Dim Sides = Func.Value.Split("="c, 2), Params = Sides(0).Split("("c, ")"c)(1).Split(","c)
                E.Functions(Func.Key) = Function(Data)
                    Dim Bound As New Dictionary(Of String, Object)(Variables)
                    For i = 0 To Params.Length - 1
                        Bound(Params(i).Trim()) = Data.Evaluate(i)
                    Next
                    Return Evaluate(Sides(1), Bound)
                End Function
            Next
            Return E.Evaluate()
        End Function
    End Module
End Namespace
