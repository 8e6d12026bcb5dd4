Public Class InstanceAliasComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Throw New NotImplementedException()
    End Function

End Class
