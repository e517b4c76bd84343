' Computes, for one class, year, subject and period, each grade's or grade group's share of
' students: grades are counted per grade string, then each count becomes a percentage of all
' counted grades.
Imports DW.Entities
Imports DW.Entities.Decorators
Imports DW.Entities.Disciplines
Imports DW.Entities.Disciplines.Decorators
Imports MilaLia.Core.Extensions.Collections.Dictionaries
Imports MilaLia.Core.Extensions.DoubleExt

Partial Public Class DataWareHouseTurmaDec
    Inherits WareHouse

    Public Function PercentagemNotaTurmaNivelDisciplinaDicionario(idTurma As String, idAno As Integer, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino, notasPorGupo As Dictionary(Of String, List(Of String))) As Dictionary(Of String, Double)
        Dim nrAlunos = 0

        ' Students are fetched with the period capped at Third, but grades are still read below
        ' with the requested period.
        Dim avals = Me.DaAlunosAvaliadosTurma(idTurma, If(periodo > PeriodsEnum.Third, PeriodsEnum.Third, periodo), tipo).Where(Function(a) a.IDAno = idAno)
        Dim notas As New Dictionary(Of String, Integer)
        Dim percentagens As New Dictionary(Of String, Double)

        For Each a In avals
            Dim n As String = a.GetDisciplineRateString(periodo, disciplina)
            If Utils.ISEmptyRate(n) Then
                Continue For
            Else
                notas(n) = notas.Try(n, 0) + 1
            End If
        Next

        ' The denominator counts only students with a non-empty grade.
        nrAlunos = notas.Sum(Function(x) x.Value)

        ' Each group sums the counts of its listed grades, e.g. counts {"3":2,"4":1,"5":1} and
        ' group {"4","5"} give Percent(2, 4); ungrouped grades still count in the denominator.
        If notasPorGupo.Count > 0 Then
            For Each k In notasPorGupo
                Dim nr = notas.Where(Function(x) k.Value.Contains(x.Key)).Sum(Function(x) x.Value)
                percentagens(k.Key) = Utils.Percent(nr, nrAlunos)
            Next
        Else
            For Each nota In notas
                percentagens(nota.Key) = Utils.Percent(nota.Value, nrAlunos)
            Next
        End If
        Return percentagens
    End Function

End Class
