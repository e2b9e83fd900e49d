Imports Microsoft.VisualBasic.Mathematical

Namespace Kernel.ObjectModels

    Public Class Var
        Public Property Name As String
        Public Property Value As Double
    End Class

    Public Class Equation
        Public Property Name As String
        Public Property Expression As String
        Private Kernel As Kernel, Var As Var

        Public Sub [Set](Kernel As Kernel)
            Me.Kernel = Kernel
            ' Binds by name to the kernel's own Var object, so Elapsed writes straight into that
            ' variable. First throws if no variable has this name.
            Var = Kernel.Vars.First(Function(v) v.Name = Name)
        End Sub

        Public Function Elapsed() As Double
            ' One explicit Euler step of fixed size 0.1. It reads a fresh snapshot of all values
            ' at each call, so an equation evaluated later in the same step sees values already
            ' updated. For example, x = 1 with expression -x gives 1 + 0.1 * -1 = 0.9.
            Var.Value += 0.1 * Helpers.Evaluate(Expression, Kernel.Vars.ToDictionary(Function(v) v.Name, Function(v) CObj(v.Value)))
            Return Var.Value
        End Function
    End Class

    Public Class Disturb
        Public Property Name As String
        Public Property Start As Double
        Public Property Kicks As Integer
        Public Property Value As Double
        Private Var As Var

        Public Sub [Set](Kernel As Kernel)
            ' Unlike Equation, this keeps no Kernel, only the Var with the same name. First throws
            ' if none matches.
            Var = Kernel.Vars.First(Function(v) v.Name = Name)
        End Sub

        ''' <summary>
        ''' Checks neither Start nor Kicks, so every call adds Value and lowers Kicks, even below
        ''' zero.
        ''' </summary>
        Public Sub Tick()
            Var.Value += Value
            Kicks -= 1
        End Sub
    End Class

    Public Class [Function]
        Public Property Name As String
        ''' <summary>
        ''' Text such as "f(a, b) = a * b - k": the name and parameters sit left of the first =, and
        ''' the body sits right of it.
        ''' </summary>
        Public Property Declaration As String
    End Class

    Public Class Constant
        Public Property Name As String
        Public Property Value As Double
    End Class
End Namespace
