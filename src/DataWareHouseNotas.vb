' Answers grade-statistics queries over a student list handed in at construction. It returns
' counts and averages of numeric grades filtered by gender, support tier, or parent or guardian
' qualification, plus a list of students failing enough subjects. Each query chains filter
' extension methods on the list and ends in a distinct count, an average for a period or a
' flattened array. One count works on a caller-supplied list instead of the stored one.
Imports DW.Entities
Imports MilaLia.Core
Imports System.Xml.Serialization

Public Class DataWareHouseNotas
    ''' <summary>
    ''' The constructor keeps the caller's list reference, so later changes to that list show up in
    ''' every query.
    ''' </summary>
    Private _students As List(Of Entities.Student)
    Private _notasPossiveis As List(Of String)

    Public Sub New(students As List(Of Entities.Student), notasPossiveis As List(Of String))
        _students = students
    End Sub
    ''' <summary>
    ''' Builds one tuple (number, name, failed subjects) per student with at least
    ''' minNumeroDeNegativas failed subjects among disciplinas. For example, with 2, a student
    ''' failing one subject is skipped and a student failing three is added. Results follow the list
    ''' order.
    ''' </summary>
    Public Function GetDisciplinasComNegativas(periodo As PeriodsEnum, minNumeroDeNegativas As Integer, disciplinas As String()) As List(Of Tuple(Of String, String, List(Of String)))
        Dim results = New List(Of Tuple(Of String, String, List(Of String)))()
        For Each s In _students
            Dim neg = s.GetDisciplinasComNegativa(periodo, disciplinas)
            If neg.Count < minNumeroDeNegativas Then
                Continue For
            End If
            ' ToList gives each tuple its own list of subjects.
            results.Add(New Tuple(Of String, String, List(Of String))(s.Number, s.Nome, neg.ToList))
        Next
        Return results
    End Function

    Public Function TotalComNegativasNumericas(periodo As PeriodsEnum, g As GenderEnum, numeroNegativas As Integer, ByVal disciplinas As String()) As Integer
        Return _students.DoGenero(g).ComTotalNegativasNumericasIgualA(periodo, numeroNegativas, disciplinas).CountDistinct()
    End Function
    Public Function TotalComNegativas(periodo As PeriodsEnum, g As GenderEnum, numeroNegativas As Integer) As Integer
        Return _students.DoGenero(g).ComTotalNegativasIgual(periodo, numeroNegativas).CountDistinct()
    End Function
    Public Function MediaComAse(periodo As PeriodsEnum, escalaoAse As String) As Double
        Return _students.ComASE(escalaoAse).MediaNotasNumericas(periodo)
    End Function
    ''' <summary>
    ''' Each distinct tier value appears once. A missing value counts as one more entry if present.
    ''' </summary>
    Public Function GetEscaloesAse() As List(Of String)
        Return _students.Select(Function(x) x.Matricula.EscalaoAse).Distinct.ToList()
    End Function
    Public Function TotalAlunos() As Integer
        Return _students.CountDistinct()
    End Function
    Public Function TotalAlunos(genero As GenderEnum) As Integer
        Return _students.DoGenero(genero).CountDistinct()
    End Function
    Public Function MediaAvaliacaoPorGenero(periodo As PeriodsEnum, g As GenderEnum) As Double
        Return _students.DoGenero(g).MediaNotasNumericas(periodo)
    End Function
    Private Function TotalComHabilitacao(idTurma As String, h As HabEnum(), habilitacaoMaisAlta As Boolean) As Integer
        Return _students.ComHabilitacaoPais(h, habilitacaoMaisAlta).CountDistinct()
    End Function
    Public Function MediaAvaliacaoPorHabilitacao(periodo As PeriodsEnum, h As HabEnum(), habilitacaoMaisAlta As Boolean, tipo As TipoEnsino) As Double
        Return _students.ComHabilitacaoPais(h, habilitacaoMaisAlta).MediaNotasNumericas(periodo)
    End Function

    ''' <summary>
    ''' Counts within the list passed in, not the stored list, so a caller can use a subset.
    ''' </summary>
    Public Function TotalComHabilitacaoEncarregadoDeEducacao(students As List(Of Student), h As HabEnum()) As Integer
        Return students.ComHabilitacaoEncarregadoDeEducacao(h).CountDistinct()
    End Function
    Public Function MediaHabilitacaoEncarregadoDeEducacao(periodo As PeriodsEnum, h As HabEnum()) As Double
        Return _students.ComHabilitacaoEncarregadoDeEducacao(h).MediaNotasNumericas(periodo)
    End Function

    ''' <summary>
    ''' Flattens every student's period values into one array, keeping only entries IsNumeric
    ''' accepts. For example, {12, 15} and {9} give {12, 15, 9}.
    ''' </summary>
    Public Function NotasToDoubleArray(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As Double()
        Return (From x In _students From y In x.RatesToDoubleArray(p, True) Where IsNumeric(y) Select y).ToArray()
    End Function


End Class
