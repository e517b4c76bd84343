' Describes a chart: title, type, category labels and datasets, with the legend on unless switched
' off.
Namespace Chat
Public Class ChatGrafico
    Public Property Titulo As String
    Public Property TipoGrafico As ChatGraficoTipo
    Public Property Labels As New List(Of String)
    Public Property Datasets As New List(Of ChatGraficoDataset)
    Public Property Legenda As Boolean = True
End Class
End Namespace
