Namespace Entities
    ''' <summary>
    ''' Pairs a subject with modules; Student.DaDisciplinasModulosComNotas keeps one module per
    ''' code.
    ''' </summary>
    Public Class DisciplinaModulos
        Public Property Disciplina As Disciplina
        ''' <summary>
        ''' Starts as an empty list, never Nothing, unless reassigned.
        ''' </summary>
        Public Property Modulos As New List(Of Modulo)
    End Class
End Namespace
