Namespace Entities
    ''' <summary>
    ''' A subject: the base of DisciplinaTurma (as taught in a class) and MatriculaDisciplina (one
    ''' student's enrolment in it).
    ''' </summary>
    Public Class Disciplina
        Public Property Nome As String
        Public Property Sigla As String
        Public Property Ordem As Integer

        ''' <summary>
        ''' Subjects are the same when their names are equal.
        ''' </summary>
        Public Function IsEqual(other As Disciplina) As Boolean
            Return other IsNot Nothing AndAlso Nome = other.Nome
        End Function
    End Class
End Namespace
