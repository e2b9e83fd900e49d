' Runs a time-stepped simulation of a Model. Load binds the model's variables, channels and
' disturbances to this kernel and registers its functions and constants with Helpers. Run then
' steps RtTime from 0 to FinalTime by 0.1, and each Tick records data, updates disturbances
' through Kicks, then advances every channel. The shared Run overloads chain load, run and return
' of the acquired data.
Imports Microsoft.VisualBasic.DataVisualization.Csv
Imports Microsoft.VisualBasic.Mathematical
Imports PLAS.Kernel.ObjectModels

Namespace Kernel

    Public Class Kernel

        Friend RtTime As Double
        Friend Model As Model
        Private DataAcquisition As New DataAcquisition
        Public Kicks As Kicks

        Public Vars As Var()
        Public Channels As Equation()

        Public Sub Tick()
            ' The query is deferred, so no Elapsed is read until ToArray below, after acquisition
            ' and kicks have run for this step.
            Dim ChannelsAct = (From Channel As Equation In Channels Select Channel.Elapsed)
            Call DataAcquisition.Tick()
            Call Kicks.Tick()

            Call ChannelsAct.ToArray()
        End Sub

        Public Sub Run()
            ' RtTime itself is the loop variable, so Kicks reads the current time from this field.
            For RtTime = 0 To Model.FinalTime Step 0.1
                ' Resetting the cursor overwrites the previous time on the console.
                Call Console.SetCursorPosition(0, 0)
                Call Console.Write(RtTime)
                Call Tick()
            Next
        End Sub

        Public Sub Export(Path As String)
            Call DataAcquisition.Save(Path)
        End Sub

        Public Sub Load(DataModel As Model)
            Model = DataModel
            Vars = DataModel.Vars
            Channels = DataModel.Channels

            For i As Integer = 0 To Channels.Length - 1
                Call Channels(i).Set(Me)
            Next

            ' Kicks = Me invokes the widening CType operator, which reads Model.Disturbs, so Model
            ' must already be assigned.
            Kicks = Me
            Call DataAcquisition.Set(Me)

            For Each Func In DataModel.Function
                Call Helpers.Function.Add(Func.Name, Func.Declaration)
            Next
            For Each [Const] In DataModel.Constant
                ' Constant values are stored as text through CStr.
                Call Helpers.Constants.Add([Const].Name, CStr([Const].Value))
            Next
        End Sub

        Public Shared Function Run(Path As String) As File
            Return Run(PLAS.Model.Load(Path))
        End Function

        Public Shared Function Run(Model As Model) As File
            Dim Kernel As New PLAS.Kernel.Kernel

            Call Kernel.Load(Model)
            Call Kernel.Run()

            Return DataAcquisition.Get(Kernel.DataAcquisition)
        End Function
    End Class

    Public Class Kicks
        <Xml.Serialization.XmlIgnore>
        Friend PendingKicks As List(Of Disturb)
        <Xml.Serialization.XmlIgnore>
        Friend RunningKicks As List(Of Disturb)

        Friend Kernel As PLAS.Kernel.Kernel

        Public Sub Tick()
            If PendingKicks.Count = 0 AndAlso
                RunningKicks.Count = 0 Then
                Return
            End If

            ' The comparison is strict, so a kick with Start 0 first moves to running at RtTime
            ' 0.1, not 0.
            Dim NewKicks = (From Kick In PendingKicks Where Kick.Start < Kernel.RtTime Select Kick).ToArray()
            Call RunningKicks.AddRange(NewKicks)

            For i As Integer = 0 To NewKicks.Count - 1
                Call PendingKicks.Remove(NewKicks(i))
            Next
            For i As Integer = 0 To RunningKicks.Count - 1
                Call RunningKicks(i).Tick()
            Next

            ' Kicks are removed once their Kicks field is 0 after this step's Tick.
            Dim FinishedKicks As Disturb() =
                (From Kick In RunningKicks Where Kick.Kicks = 0 Select Kick).ToArray()

            For Each Kick As Disturb In FinishedKicks
                Call RunningKicks.Remove(Kick)
            Next
        End Sub

        Public Shared Widening Operator CType(Kernel As PLAS.Kernel.Kernel) As Kicks
            Dim Kicks As New Kicks

            Kicks.PendingKicks = Kernel.Model.Disturbs.ToList
            Kicks.Kernel = Kernel
            Kicks.RunningKicks = New List(Of Disturb)

            For i As Integer = 0 To Kicks.PendingKicks.Count - 1
                Call Kicks.PendingKicks(i).Set(Kernel)
            Next

            Return Kicks
        End Operator
    End Class
End Namespace
