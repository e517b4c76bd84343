''' <summary>
''' Data holder pairing a discipline and module code with an integer maximum.
''' </summary>
Public Class LimitesFaltasDisciplinaModulo

    Public Property Disciplina As String
    Public Property CodModulo As String
    Public Property Max As Integer

End Class
