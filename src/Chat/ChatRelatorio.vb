' Plain data holder for a chat report and its sections.
Namespace Chat

    Public Class ChatRelatorio
        Public Property Titulo As String
        Public Property Descricao As String
        Public Property Periodo As String
        ''' <summary>
        ''' Defaults to local time at construction.
        ''' </summary>
        Public Property GeradoEm As DateTime = DateTime.Now
        Public Property Secoes As New List(Of ChatRelatorioSecao)
    End Class
End Namespace
