Imports PLAS
Imports PLAS.Kernel.ObjectModels
Imports Xunit

Public Class KernelTests
    ' x starts at 1 and is stepped at 0, 0.1, 0.2, 0.3 and 0.4.
    Shared Function Build(Expression As String, ParamArray Disturbs As Disturb()) As Model
        Return New Model With {.FinalTime = 0.45, .Vars = {New Var With {.Name = "x", .Value = 1}},
            .Channels = {New Equation With {.Name = "x", .Expression = Expression}}, .Disturbs = Disturbs}
    End Function

    Shared Function Column(Data As List(Of String()), i As Integer) As Double()
        ' Skips the header row and rounds to 9 places, so floating sums such as 0.1 + 0.2 compare
        ' as exact decimals.
        Return (From Row In Data.Skip(1) Select Math.Round(CDbl(Row(i)), 9)).ToArray()
    End Function

    <Fact> Sub RunsModelFile()
        ' A relative path, resolved from the directory the test runs in.
        Dim Data = Kernel.Kernel.Run("../../../../example/model.xml")
        Assert.Equal({"Time", "x", "y"}, Data(0))
        ' x' = x - 0.5 * y, then y' = 2 * x from the new x.
        Assert.Equal({1, 1.1, 1.199}, Column(Data, 1).Take(3))
        ' From x = 1, y = 0: x = 1 + 0.1 * (1 - 0) = 1.1 and y = 0.1 * 2 * 1.1 = 0.22. Then x =
        ' 1.1 + 0.1 * (1.1 - 0.11) = 1.199 and y = 0.22 + 0.2398 = 0.4598. The row at time 0 holds
        ' the starting values.
        Assert.Equal({0, 0.22, 0.4598}, Column(Data, 2).Take(3))
    End Sub

    <Fact> Sub RunsModelInCode()
        Dim Model = Build("-x")
        ' The time column has one row per step, starting at 0.
        Assert.Equal({0, 0.1, 0.2, 0.3, 0.4}, Column(Kernel.Kernel.Run(Model), 0))
        ' Run writes into the model's own Var objects. Five steps of x + 0.1 * -x multiply x by
        ' 0.9 each time, and 0.9^5 = 0.59049.
        Assert.Equal(0.59049, Model.Vars(0).Value, 9)
    End Sub

    <Fact> Sub StepsAndExports()
        Dim Kernel As New Kernel.Kernel, Path = IO.Path.GetTempFileName()
        Kernel.Load(Build("1"))
        Kernel.Run()
        Kernel.Export(Path)
        ' A derivative of 1 adds 0.1 per step. Each line is a row's cells joined by commas, as
        ' Save writes them.
        Assert.Equal({"Time,x", "0,1", "0.1,1.1"}, IO.File.ReadAllLines(Path).Take(3))
    End Sub

    <Fact> Sub KicksAfterStartForKicksTicks()
        Dim Kick As New Disturb With {.Name = "x", .Kicks = 2, .Value = 1}
        ' With x' = 0, only the kick moves x. The rows at 0.2 and 0.3 each gain 1, and x holds at
        ' 3 once both kicks are spent.
        Assert.Equal({1, 1, 2, 3, 3}, Column(Kernel.Kernel.Run(Build("0", Kick)), 1))
    End Sub

    ' x' = 2x; loading k again replaces it.
    <Theory, InlineData(3), InlineData(5)> Sub UsesFunctionsAndConstants(k As Double)
        Dim Model = Build("f(x, 2) + k")
        Model.Function = {New [Function] With {.Name = "f", .Declaration = "f(a, b) = a * b - k"}}
        Model.Constant = {New Constant With {.Name = "k", .Value = k}}
        ' f(x, 2) + k = 2x - k + k = 2x, so k cancels and both cases give 1, then 1 + 0.1 * 2 =
        ' 1.2, then 1.2 + 0.24 = 1.44.
        Assert.Equal({1, 1.2, 1.44}, Column(Kernel.Kernel.Run(Model), 1).Take(3))
    End Sub

    <Fact> Sub ScriptReadsTextLinesByIndex()
        Dim Script As New Script, Seen As New List(Of String)
        Script.TextLines.AddRange({"a", "b"})
        For Each Line In Script
            Script.TextLines(1) = "c"
            Seen.Add(Line)
        Next
        Assert.Equal({"a", "c"}, Seen)
    End Sub
End Class
