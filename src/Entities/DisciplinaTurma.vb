' Extends Disciplina with an exam flag, a teacher list that starts empty, and an integer code.
Namespace Entities
    Public Class DisciplinaTurma
        Inherits Disciplina

        Public Property HasExam As Boolean
        Public Property Teachers As List(Of Professor)
        Public Property CodigoMisi As Integer


        Public Sub New()
            Me.Teachers = New List(Of Professor)
        End Sub

    End Class
End Namespace
