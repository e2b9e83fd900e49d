Imports PLAS.Kernel.ObjectModels

Public Class Model
    Public Property FinalTime As Double
    Public Property Vars As Var()
    Public Property Channels As Equation()
    ''' <summary>
    ''' These start empty, so a model built in code need not set them. Vars and Channels have no
    ''' default and stay Nothing.
    ''' </summary>
    Public Property Disturbs As Disturb() = {}
    Public Property [Function] As [Function]() = {}
    Public Property Constant As Constant() = {}

    Public Shared Function Load(Path As String) As Model
        Using Stream = IO.File.OpenRead(Path)
            ' Deserialize returns Object, which is converted to Model implicitly on return.
            Return New Xml.Serialization.XmlSerializer(GetType(Model)).Deserialize(Stream)
        End Using
    End Function
End Class
