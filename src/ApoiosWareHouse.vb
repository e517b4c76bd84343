''' <summary>
''' The supports (apoios) given in the school year, one entry per student and subject.
''' </summary>
Public Class ApoiosWareHouse
    Public Property Apoios As New List(Of Apoio)

    Public Class Apoio
        Public Property NumeroProcesso As String
        Public Property Grupo As String
        Public Property Disciplina As String
    End Class
End Class
