''' <summary>
''' Queries over the students of one level (ano).
''' </summary>
Public Class DataWareHouseAnoDec
    Inherits WareHouse

    Public Sub New(ByVal wareHouse As WareHouse)
        Students = wareHouse.Students
        Year = wareHouse.Year
        Turmas = wareHouse.Turmas
        ListaAulasPrevistasDadas = wareHouse.ListaAulasPrevistasDadas
        Apoios = wareHouse.Apoios
    End Sub

    ''' <summary>
    ''' The students of the level, as GetAlunosDoAno lists them, who are assessed in period p.
    ''' </summary>
    Public Function DaAlunosAvaliados(level As LevelEnum, p As PeriodsEnum) As List(Of Entities.Student)
        Return Me.GetAlunosDoAno(level).Where(Function(x) x.IsEvaluated(p)).ToList()
    End Function
End Class
