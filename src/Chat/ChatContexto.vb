Namespace Chat
Public Class ChatContexto
    Public Property AnoLetivo As Integer
    Public Property TotalAlunos As Integer
    Public Property TotalTurmas As Integer
    Public Property Disciplinas As New List(Of String)
    Public Property Turmas As New List(Of String)
    Public Property PeriodosDisponiveis As New List(Of String)

    ' Comparativo com o ano anterior (populado na camada de serviço, opcional)
    Public Property AnoLetivoAnterior As Integer
    ''' <summary>
    ''' These integers default to 0 when unset, so check AnoAnteriorDisponivel before reading
    ''' previous-year values.
    ''' </summary>
    Public Property TotalAlunosAnterior As Integer
    Public Property AnoAnteriorDisponivel As Boolean
End Class
End Namespace
