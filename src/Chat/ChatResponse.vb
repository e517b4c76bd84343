' Carries a chat reply: a response type, answer text, optional chart, table, scorecard, file and
' report payloads, suggestions, error text and warnings.
Imports DW.Chat

Namespace Chat
Public Class ChatResponse
    Public Property Tipo As ChatResponseType
    Public Property TextoResposta As String
    Public Property DadosGrafico As ChatGrafico
    Public Property DadosTabela As ChatTabela
    Public Property DadosScorecard As ChatScorecard
    Public Property FicheiroExportacao As ChatFicheiro
    Public Property DadosRelatorio As ChatRelatorio
    Public Property Sugestoes As New List(Of String)
    Public Property Erro As String

    Public Property Truncado As Boolean
    Public Property TruncadoDesde As Integer?

    Public Property Avisos As New List(Of String)

    ''' <summary>
    ''' Token counts and the model call count are plain integers, so they stay zero unless set.
    ''' </summary>
    Public Property TokensPrompt As Integer
    Public Property TokensResposta As Integer
    Public Property ChamadasModelo As Integer
End Class
End Namespace
