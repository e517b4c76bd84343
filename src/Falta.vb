' Holds one absence record: its day, De and Ate strings, absence type and an optional Modulo, plus
' an integer Id.
Imports DW.Entities

Public Class Falta
    Public Property Id As Integer
    Public Property Day As Date
    Public Property De As String
    Public Property Ate As String
    Public Property Type As AbsenceTypeEnum
    Public Property Modulo As Modulo


    Public Sub New()
    End Sub

    Public Sub New(day As Date, de As String, ate As String, type As AbsenceTypeEnum)
        ' Chains to the full constructor with Id 0 and no Modulo, so records built this way carry
        ' neither.
        Me.New(0, day, de, ate, type, Nothing)
    End Sub

    Public Sub New(id As Integer, day As Date, de As String, ate As String, type As AbsenceTypeEnum, modulo As Modulo)
        Me.Id = id
        Me.Day = day
        Me.De = de
        Me.Ate = ate
        Me.Type = type
        Me.Modulo = modulo
    End Sub
End Class
