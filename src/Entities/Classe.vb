Namespace Entities
    Public Class Classe
        Public Property ID As String
        Public Property Nome As String
        Public Property TipoEnsino As TipoEnsino
        Public Property AnoID As Integer
        Public Property Escola As String
        Public Property Organizacao As TipoOrganizacao
        Public Property Disciplinas As New List(Of DisciplinaTurma)

        ''' <summary>
        ''' Worked out from AnoID, the way Registration.Level is worked out from LevelID.
        ''' </summary>
        Public ReadOnly Property Level As LevelEnum
            Get
                Return LevelEnum.GetLevelByID(AnoID)
            End Get
        End Property
    End Class
End Namespace
