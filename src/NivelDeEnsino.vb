''' <summary>
''' Fixed set of education levels, built like LevelEnum: each level is one shared instance, and
''' Ordem gives their display order.
''' </summary>
Public Class NivelDeEnsino

    ''' <summary>
    ''' Ordem values run from 1 to 23 in the same order as these fields, with no gaps or repeats, so
    ''' sorting levels by Ordem gives this declaration order; a level added in between would need
    ''' the later numbers shifted.
    ''' </summary>
    Public Shared ReadOnly PreEscolar As New NivelDeEnsino(1)
    Public Shared ReadOnly PrimeiroCiclo As New NivelDeEnsino(2)
    Public Shared ReadOnly SegundoCiclo As New NivelDeEnsino(3)
    Public Shared ReadOnly TerceiroCiclo As New NivelDeEnsino(4)
    Public Shared ReadOnly Secundario As New NivelDeEnsino(5)
    Public Shared ReadOnly CEF_1A As New NivelDeEnsino(6)
    Public Shared ReadOnly CEF_1B As New NivelDeEnsino(7)
    Public Shared ReadOnly CEF_2 As New NivelDeEnsino(8)
    Public Shared ReadOnly CEF_3 As New NivelDeEnsino(9)
    Public Shared ReadOnly CEF_4 As New NivelDeEnsino(10)
    Public Shared ReadOnly CEF_5 As New NivelDeEnsino(11)
    Public Shared ReadOnly CEF_6 As New NivelDeEnsino(12)
    Public Shared ReadOnly Vocacional_2_Ciclo As New NivelDeEnsino(13)
    Public Shared ReadOnly Vocacional_3_Ciclo As New NivelDeEnsino(14)
    Public Shared ReadOnly Vocacional_2_Ciclo_2 As New NivelDeEnsino(15)
    Public Shared ReadOnly Vocacional_3_Ciclo_2 As New NivelDeEnsino(16)
    Public Shared ReadOnly Vocacional_3_Ciclo_3 As New NivelDeEnsino(17)
    Public Shared ReadOnly Vocacional_Sec_1 As New NivelDeEnsino(18)
    Public Shared ReadOnly Vocacional_Sec_2 As New NivelDeEnsino(19)
    Public Shared ReadOnly Vocacional_Sec_3 As New NivelDeEnsino(20)
    Public Shared ReadOnly Profissional As New NivelDeEnsino(21)
    Public Shared ReadOnly EFA As New NivelDeEnsino(22)
    Public Shared ReadOnly Recorrente As New NivelDeEnsino(23)

    ''' <summary>
    ''' Only the constructor sets Ordem, so a level's position cannot change after the shared fields
    ''' are created.
    ''' </summary>
    Public ReadOnly Property Ordem As Integer

    ''' <summary>
    ''' Being private, this constructor lets no outside code create a level, so the 23 shared fields
    ''' are the only instances and default reference equality identifies a level.
    ''' </summary>
    Private Sub New(ordem As Integer)
        ' VB names are case-insensitive, so the parameter hides the property here, and Me is what
        ' makes the assignment reach the property.
        Me.Ordem = ordem
    End Sub

End Class
