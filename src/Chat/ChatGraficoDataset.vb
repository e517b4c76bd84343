' One named series of numbers with a colour string, inside a chart.
Namespace Chat
Public Class ChatGraficoDataset
    Public Property Nome As String
    Public Property Dados As New List(Of Double)
    Public Property Cor As String
End Class
End Namespace
