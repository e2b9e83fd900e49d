Imports Microsoft.VisualBasic.DataVisualization.Csv

Namespace Kernel

    Public Class DataAcquisition
        Private Kernel As Kernel, Data As New File

        Public Sub [Set](Kernel As Kernel)
            Me.Kernel = Kernel
            ' The header row is Time, then each variable name. Tick walks Vars in the same way, so
            ' its cells line up under these names.
            Call Data.Add({"Time"}.Concat(From v In Kernel.Vars Select v.Name).ToArray())
        End Sub

        Public Sub Tick()
            ' Set must run first, or Kernel is Nothing and this throws.
            Call Data.Add({CStr(Kernel.RtTime)}.Concat(From v In Kernel.Vars Select CStr(v.Value)).ToArray())
        End Sub

        Public Sub Save(Path As String)
            Call Data.Save(Path)
        End Sub

        Public Shared Function [Get](DataAcquisition As DataAcquisition) As File
            Return DataAcquisition.Data
        End Function
    End Class
End Namespace
