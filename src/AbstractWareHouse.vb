' Holds, for subclasses only since it cannot be instantiated, one school grouping's data for an
' academic year: students, classes, lesson counts, supports and national exam averages.
Imports DW.Entities
Imports DW.WareHouse

Public MustInherit Class AbstractWareHouse

    Private Const VERSAO As String = "1.0"

    Public Property NifAgrupamento As String
    Public Property Students As List(Of Student)
    Public Property Turmas As List(Of Classe)
    Public Property Year As AcademicYear

    Public Property ListaAulasPrevistasDadas As List(Of AulasPrevistasDadas)
    Public Property ListaAulasPrevistasDadasProfissional As List(Of AulasPrevistasDadas)
    Public Property Apoios As ApoiosWareHouse
    Public Property MediasNacionais As List(Of MediasExames)
    Public Property DataRecalculo As String

End Class
