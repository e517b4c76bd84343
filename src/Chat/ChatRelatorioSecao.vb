' A report section combining title, text, one chart and one table.
Namespace Chat
Public Class ChatRelatorioSecao
    Public Property Titulo As String
    Public Property Texto As String
    Public Property Grafico As ChatGrafico
    Public Property Tabela As ChatTabela
End Class
End Namespace
