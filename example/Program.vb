''' <summary>
''' Runs the model file named by the first argument and saves its results to the second.
''' </summary>
Module Program
    Sub Main(Args As String())
        Call PLAS.Kernel.Kernel.Run(Args(0)).Save(Args(1))
    End Sub
End Module
