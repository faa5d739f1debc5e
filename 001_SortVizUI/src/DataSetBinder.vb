''' <summary>
''' The types that a configuration file may name when Load reads it: the DataSet that Save writes and
''' what that DataSet stores of itself. Any other type is refused before an object of it is made.
''' </summary>
Friend Class DataSetBinder
    Inherits Runtime.Serialization.SerializationBinder

    Private Shared ReadOnly allowed As Type() = {GetType(DataSet), GetType(PropertyCollection), GetType(SerializationFormat), _
                                                GetType(ArrayList), GetType(Hashtable), GetType(BitArray), GetType(Version)}

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        For Each t As Type In allowed
            If t.FullName = typeName Then Return t
        Next
        Throw New Runtime.Serialization.SerializationException(typeName)
    End Function
End Class
