''' <summary>
''' Queries over the supports (apoios) of the students.
''' </summary>
Public Class DataWareHouseApoiosDec
    Inherits WareHouse

    Public Sub New(ByVal wareHouse As WareHouse)
        Students = wareHouse.Students
        Year = wareHouse.Year
        Turmas = wareHouse.Turmas
        Apoios = wareHouse.Apoios
    End Sub

    ''' <summary>
    ''' The students of the class and teaching type who have at least one support.
    ''' </summary>
    Public Function DaAlunosComApoios(idTurma As String, tipo As TipoEnsino) As List(Of Entities.Student)
        Return Me.GetAlunosComApoios(Students.Where(Function(x) x.Matricula.IDClasse = idTurma AndAlso x.Matricula.Tipo = tipo).ToList()).ToList()
    End Function

    ''' <summary>
    ''' The supports of the student with process number numeroAluno, compared as numbers, so "0715"
    ''' is 715; none without support data.
    ''' </summary>
    Public Function DaDisciplinasQueAlunoTemApoio(numeroAluno As Integer) As List(Of ApoiosWareHouse.Apoio)
        If Apoios Is Nothing Then Return New List(Of ApoiosWareHouse.Apoio)
        Return Apoios.Apoios.Where(Function(x) IsNumeric(x.NumeroProcesso) AndAlso Val(x.NumeroProcesso) = numeroAluno).ToList()
    End Function
End Class
