' Records absence-limit hits: each AtingiuLimitesFaltas is one subject or module where a limit
' type was reached. AtingiuLimitesFaltasAluno groups these per student, and LimitesFaltas sorts
' them into three lists.
Imports DW.Entities
Public Class AtingiuLimitesFaltas
        Public Property Tipo As LimiteFaltasTipo
        Public Property Disciplina As String
        Public Property DisciplinaSigla As String
        Public Property Modulo As Modulo
        Public Property DescricaoFaltas As String

        Public Function DescricaoDisciplina() As String
            ' No separator is added, so any spacing comes from DescricaoFaltas.
            Return $"{Disciplina}{DescricaoFaltas}"
        End Function

        Public Function DescricaoModulo() As String
            ' Modulo must be set, or this throws.
            Return $"{Modulo.Codigo}{DescricaoFaltas}"
        End Function
    End Class
    Public Class AtingiuLimitesFaltasAluno
#Region "Propriedades"
        Public Property Aluno As Student
        Public Property Faltas As List(Of AtingiuLimitesFaltas)

        Public Function ToTupleDisciplina() As Tuple(Of String, String, List(Of String))
            ' Each hit becomes its subject description, in list order.
            Return Tuple.Create(Aluno.Number, Aluno.Nome, Faltas.Select(Function(x) x.DescricaoDisciplina).ToList)
        End Function

#End Region
    End Class



    Public Class LimitesFaltas
        Property Metade As List(Of AtingiuLimitesFaltas)
        Property Atingiu As List(Of AtingiuLimitesFaltas)
        Property Ultrapassou As List(Of AtingiuLimitesFaltas)
    End Class
