' Enumerations for the kinds of chat response, such as text, chart, table, error, export, report
' or scorecard, and for chart styles.
Namespace Chat
    Public Enum ChatResponseType
        Texto
        Grafico
        Tabela
        TextoComGrafico
        TextoComTabela
        Erro
        Exportacao
        Relatorio
        Scorecard
    End Enum

    Public Enum ChatGraficoTipo
        BarrasVerticais
        BarrasHorizontais
        Linhas
        Pizza
        Donut
        Area
    End Enum


End Namespace
