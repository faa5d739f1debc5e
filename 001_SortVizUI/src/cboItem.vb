''' <summary>
''' An entry of a combo box: a layer (itemType 1) or standalone table (2), or a field with its
''' index as itemType. The box shows its name; two entries with the same name and itemType are equal.
''' </summary>
Public Class cboItem
    Public name As String
    Public itemType As Integer

    Public Overrides Function ToString() As String
        Return name
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other = TryCast(obj, cboItem)
        Return other IsNot Nothing AndAlso other.name = name AndAlso other.itemType = itemType
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return If(name, "").GetHashCode() Xor itemType
    End Function
End Class
