Namespace Entities
    ''' <summary>
    ''' One student's enrolment in a subject, with its grades, absences and behaviour records.
    ''' </summary>
    Public Class MatriculaDisciplina
        Inherits Disciplina

        Public Property Cod As String
        Public Property IDTurma As Integer
        Public Property Situation As RegistrationSituationEnum
        Public Property DataSituacao As DateTime
        Public Property Evaluations As New List(Of Nota)
        Public Property Faltas As New List(Of Falta)
        Public Property Comportamentos As New List(Of Comportamento)

        ''' <summary>
        ''' True when any non-empty grade of the subject is not positive.
        ''' </summary>
        Public ReadOnly Property IsNegative As Boolean
            Get
                Return Evaluations.Any(Function(n) Not n.IsEmpty() AndAlso Not n.Positive)
            End Get
        End Property
    End Class
End Namespace
