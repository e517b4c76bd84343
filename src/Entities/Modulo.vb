Namespace Entities
    Public Class Modulo
        Public Property Codigo As String
        Public Property Descricao As String

        ''' <summary>
        ''' Modules are the same when their codes are equal.
        ''' </summary>
        Public Function IsEqual(other As Modulo) As Boolean
            Return other IsNot Nothing AndAlso Codigo = other.Codigo
        End Function
    End Class
End Namespace
