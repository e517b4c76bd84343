' A titled scorecard holding a list of KPI entries.
Namespace Chat
Public Class ChatScorecard
    Public Property Titulo As String
    Public Property Kpis As New List(Of ChatScorecardKpi)
End Class
End Namespace
