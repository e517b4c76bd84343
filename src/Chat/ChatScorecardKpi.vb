' One KPI: label, value and change as text, plus colour and icon.
Namespace Chat
Public Class ChatScorecardKpi
    Public Property Label As String
    Public Property Valor As String
    Public Property Variacao As String
    Public Property Cor As String = "#3498DB"
    Public Property Icone As String
End Class
End Namespace
