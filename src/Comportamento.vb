''' <summary>
''' Records a single dated behaviour entry marked as positive or not.
''' </summary>
Public Class Comportamento
    Public Property Day As DateTime
    Public Property Positivo As Boolean

    Public Sub New(day As DateTime, positivo As Boolean)
        Me.Day = day
        Me.Positivo = positivo
    End Sub

    Public Sub New()
    End Sub
End Class
