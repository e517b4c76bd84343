Imports DW.Chat

Namespace Chat
Public Class ChatRequest
    Public Property Mensagem As String
    ''' <summary>
    ''' Historico starts as an empty list, so a request with no earlier turns still has a non-null
    ''' history.
    ''' </summary>
    Public Property Historico As New List(Of ChatMensagem)
    Public Property AnoLetivo As Integer

    ''' <summary>
    ''' Filtro opcional: "todas" ou nome/sigla específica da turma selecionada no cliente.
    ''' </summary>
    Public Property FiltroTurma As String

    ''' <summary>
    ''' Filtro opcional: "todos" ou nome/sigla específica da disciplina selecionada no cliente.
    ''' </summary>
    Public Property FiltroDisciplina As String

    ''' <summary>
    ''' Filtro opcional por ano de escolaridade (7 a 12). 0 = todos.
    ''' </summary>
    Public Property FiltroAno As Integer
End Class
End Namespace
