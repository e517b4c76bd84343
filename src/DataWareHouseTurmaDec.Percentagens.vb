' Turns per-class grade counts into percentages, means and grouped lists for one class, keyed by
' class id, period and TipoEnsino. Count helpers pick students through DaAlunosTurma or
' DaAlunosAvaliadosTurma, filter them by enrolment data (computer and internet, ASE bracket,
' level), and sum the per-student counts from CountRatesAluno or CountRatesDiscNoClasse. The
' Percentagem methods combine one such numerator with one denominator through Percent. The level
' and subject lookups walk GetClasses or Turmas and work out membership from the evaluated
' students' enrolment Level.
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Statistical

Partial Public Class DataWareHouseTurmaDec
    Inherits WareHouse

#Region "TuRMA > ALUNOS x PERÌODO - PC/NET > % POSITIVAS/NEGATIVAS"

    Public Function ContaTotalNotasTurmaAlunosComPCInternet(ByVal idTurma As String, ByVal periodo As PeriodsEnum, ByVal nota As String(), ByVal tipo As TipoEnsino) As Integer
        Dim result As Integer = 0
        ' Only students whose enrolment has both a computer and internet are kept. Each one adds
        ' the count CountRatesAluno gives for the period and the requested grade values, so the
        ' result counts grades, not students.
        For Each aluno As Entities.Student In DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.Matricula.HasComputer AndAlso x.Matricula.HasInternet)
            result += aluno.CountRatesAluno(periodo, nota)
        Next
        Return result
    End Function

    ''' <summary>
    ''' This overload passes no grade filter to CountRatesAluno, so it sums every grade the period
    ''' holds for students with neither a computer nor internet.
    ''' </summary>
    Public Function ContaTotalNotasTurmaAlunosSemPCSemInternet(ByVal idTurma As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Integer
        Dim result As Integer = 0
        ' Both flags must be False. A student with only one of computer or internet falls outside
        ' this group and also outside the ComPCInternet group.
        For Each aluno As Entities.Student In DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.Matricula.HasComputer = False AndAlso x.Matricula.HasInternet = False)
            result += aluno.CountRatesAluno(periodo)
        Next
        Return result
    End Function
    ''' <summary>
    ''' Same student group as the overload above, but only grades matching the values in nota are
    ''' counted.
    ''' </summary>
    Public Function ContaTotalNotasTurmaAlunosSemPCSemInternet(ByVal idTurma As String, ByVal periodo As PeriodsEnum, ByVal nota As String(), ByVal tipo As TipoEnsino) As Integer
        Dim result As Integer = 0
        For Each aluno As Entities.Student In DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.Matricula.HasComputer = False AndAlso x.Matricula.HasInternet = False)
            result += aluno.CountRatesAluno(periodo, nota)
        Next
        Return result
    End Function

#End Region

    Public Function GetDocentesTurmaDisciplina(ByVal idTurma As String, ByVal disciplina As String, ByVal tipo As TipoEnsino) As List(Of String)
        ' Matches the class by ID and the subject by exact Nome, then merges the Teachers of every
        ' matching subject entry. Distinct by Nome lists a teacher once even when they appear
        ' under several matching entries.
        Return GetClasses().Where(Function(x) x.ID = idTurma).SelectMany(Function(x) x.Disciplinas).Where(Function(x) x.Nome = disciplina).SelectMany(Function(x) x.Teachers).Distinct(Function(x) x.Nome).ToList()
    End Function

#Region "TURMA > ALUNOS x DISCIPLINA - NEGATIVAS"


    Public Function PercentagemNegativasTurmaDisciplina(ByVal idTurma As String, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' The numerator counts failing grades in the subject and the denominator counts all grades
        ' in that subject, both for the same class, period and type.
        Return Percent(ContaNegativasTurmaDisciplina(idTurma, disciplina, periodo, tipo), ContaTotalNotasTurmaDisciplina(idTurma, disciplina, periodo, tipo))
    End Function

    Public Function PercentagemNegativasTurmaDisciplinaNivel(ByVal idTurma As String, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino, ByVal nivel As LevelEnum) As Double
        ' The numerator is limited to students at the given level. The denominator comes from
        ' ContaTotalNotasTurmaDisciplinaPrimeiroCiclo, called with that same level.
        Return Percent(ContaNegativasTurmaDisciplinaNivelAluno(idTurma, disciplina, periodo, tipo, nivel), ContaTotalNotasTurmaDisciplinaPrimeiroCiclo(idTurma, disciplina, periodo, tipo, nivel))
    End Function

    ''' <summary>
    ''' Builds a map from subject name to its failing percentage, keeping only subjects strictly
    ''' above the threshold. With percentagem = 30, a subject at exactly 30 is left out and one at
    ''' 31.5 is kept.
    ''' </summary>
    Public Function PercentagemNegativasTurmaDisciplinaSuperiorA(ByVal idTurma As String, ByVal disciplinas As String(), ByVal periodo As PeriodsEnum, ByVal percentagem As Double, ByVal tipo As TipoEnsino) As Dictionary(Of String, Double)
        Dim result As New Dictionary(Of String, Double)
        For Each nota In disciplinas
            Dim newPerc As Double = Percent(ContaNegativasTurmaDisciplina(idTurma, nota, periodo, tipo), ContaTotalNotasTurmaDisciplina(idTurma, nota, periodo, tipo))
            If newPerc > percentagem Then
                ' Assigning through the indexer, rather than calling Add, means a repeated subject
                ' name in disciplinas overwrites its own entry instead of throwing.
                result(nota) = newPerc
            End If
        Next
        Return result
    End Function


    Public Function PercentagemAlunosComNotaComComputadorTurma(ByVal idTurma As String, ByVal p As PeriodsEnum, ByVal nota As String(), ByVal tipo As TipoEnsino) As Double
        ' The numerator counts matching grades of students with a computer. The denominator counts
        ' matching grades of all evaluated students, so the result is the share of those grades
        ' held by that group.
        Return Percent(ContaTotalNotasTurmaAlunosComPC(idTurma, p, nota, tipo), ContaNotasTurmaAlunosAvaliados(idTurma, p, nota, tipo))
    End Function

    Public Function PercentagemAlunosComNotaComComputadorInternetTurma(ByVal idTurma As String, ByVal p As PeriodsEnum, ByVal nota As String(), ByVal tipo As TipoEnsino) As Double
        Return Percent(ContaTotalNotasTurmaAlunosComPCInternet(idTurma, p, nota, tipo), ContaNotasTurmaAlunosAvaliados(idTurma, p, nota, tipo))
    End Function

    Public Function PercentagemAlunosComNotaSemComputadorInternetTurma(ByVal idTurma As String, ByVal p As PeriodsEnum, ByVal nota As String(), ByVal tipo As TipoEnsino) As Double
        Return Percent(ContaTotalNotasTurmaAlunosSemPCSemInternet(idTurma, p, nota, tipo), ContaNotasTurmaAlunosAvaliados(idTurma, p, nota, tipo))
    End Function


    Public Function PercentagemAlunosNumeroNegativasTurmaMatriculados(ByVal idTurma As String, ByVal p As PeriodsEnum, ByVal numeroDeNegativas As Integer, ByVal tipo As TipoEnsino) As Double
        ' The denominator here is the number of evaluated students, not a number of grades. The
        ' result is therefore the share of students with the given count of failing grades.
        Return Percent(ContaNumeroNegativasTurmaAlunosMatriculados(idTurma, p, numeroDeNegativas, tipo), ContaAlunosAvaliadosTurma(idTurma, p, tipo))
    End Function

    Public Function PercentagemAlunosNumeroNegativasTurmaNotasNumericasAlunosAvaliados(ByVal idTurma As String, ByVal p As PeriodsEnum, ByVal numeroDeNegativas As Integer, ByVal tipo As TipoEnsino) As Double
        Return Percent(ContaNumeroNegativasTurmaNotasNumericasAlunosAvaliados(idTurma, p, numeroDeNegativas, tipo), ContaAlunosAvaliadosTurma(idTurma, p, tipo))
    End Function

    Public Function PercentagemAlunosNumeroNegativasSuperiorTurmaAlunosMatriculados(ByVal idTurma As String, ByVal p As PeriodsEnum, ByVal numeroDeNegativas As Integer, ByVal tipo As TipoEnsino) As Double
        ' Counts students whose failing grades pass the given number, against the same
        ' evaluated-student total.
        Return Percent(ContaNumeroNegativasSuperiorTurmaAlunosMatriculados(idTurma, p, numeroDeNegativas, tipo), ContaAlunosAvaliadosTurma(idTurma, p, tipo))
    End Function

    Public Function PercentagemnAlunosRetidosTurma(ByVal idTurma As String, ByVal tipo As TipoEnsino, ByVal p As PeriodsEnum) As Double
        ' Counts retained students against evaluated students. The parameter order (idTurma, tipo,
        ' p) differs from the sibling methods, so check the order when calling.
        Return Percent(DaAlunosRetidosTurma(idTurma, tipo, p).Count, ContaAlunosAvaliadosTurma(idTurma, p, tipo))
    End Function

#End Region

#Region "Turma ALUNOS x PERIODO - POSITIVAS/NEGATIVAS - SEXO"

    Public Function PercentagemPositivasTurma(ByVal idTurma As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' The denominator is the total of non-numeric grades from
        ' ContaTotalNotasTurmaNaoNumericas, not the total of all grades.
        Return Percent(ContaPositivasTurma(idTurma, periodo, tipo), ContaTotalNotasTurmaNaoNumericas(idTurma, periodo, tipo))
    End Function


    Public Function PercentagemPositivasTurmaDisciplina(ByVal idTurma As String, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        Return Percent(ContaPositivasTurmaDisciplina(idTurma, disciplina, periodo, tipo), ContaTotalNotasTurmaDisciplina(idTurma, disciplina, periodo, tipo))
    End Function

    Public Function PercentagemPositivasTurmaDisciplinaNivel(ByVal idTurma As String, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino, ByVal nivel As LevelEnum) As Double
        Return Percent(ContaPositivasTurmaDisciplinaNivelAluno(idTurma, disciplina, periodo, tipo, nivel), ContaTotalNotasTurmaDisciplinaPrimeiroCiclo(idTurma, disciplina, periodo, tipo, nivel))
    End Function


    Public Function PercentagemPositivasTurmaGenero(ByVal idTurma As String, ByVal periodo As PeriodsEnum, ByVal g As GenderEnum, ByVal tipo As TipoEnsino) As Double
        Return Percent(ContaPositivasTurmaGenero(idTurma, periodo, g, tipo), ContaNotasTurmaGenero(idTurma, periodo, g, tipo))
    End Function

    Public Function PercentagemNotaTurma(ByVal idTurma As String, ByVal nota As String(), ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' Uses the same numerator as PercentagemNotaNumericaTurmaAlunosAvaliados below. Only the
        ' denominator differs: here it is every grade of the class, there only numeric grades.
        Return Percent(ContaNotasTurmaAlunosAvaliados(idTurma, periodo, nota, tipo), ContaTotalNotasTurma(idTurma, periodo, tipo))
    End Function


    Public Function PercentagemNotaNumericaTurmaAlunosAvaliados(ByVal idTurma As String, ByVal nota As String(), ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        Return Percent(ContaNotasTurmaAlunosAvaliados(idTurma, periodo, nota, tipo), ContaTotalNotasNumericasTurma(idTurma, periodo, tipo))
    End Function

    Public Function PercentagemnotasTurmaComAseENota(ByVal idTurma As String, ByVal nota As String(), ByVal periodo As PeriodsEnum, ByVal escalaoAse As String, ByVal tipo As TipoEnsino) As Double
        ' Both the numerator and the denominator are limited to the same ASE bracket, so the
        ' percentage is taken inside that bracket only.
        Return Percent(ContaNotasTurmaComAseENota(idTurma, periodo, nota, escalaoAse, tipo), ContaNotasTurmaComAse(idTurma, periodo, escalaoAse, tipo))
    End Function


    Public Function DaAlunosTurmaComAse(ByVal idTurma As String, ByVal escalaoAse As String, ByVal p As PeriodsEnum, ByVal tipo As TipoEnsino) As List(Of Entities.Student)
        ' Starts from evaluated students only and keeps those whose enrolment EscalaoAse equals
        ' the given bracket string.
        Return DaAlunosAvaliadosTurma(idTurma, p, tipo).Where(Function(x) x.Matricula.EscalaoAse = escalaoAse).ToList()
    End Function
    Public Function MediaTurmaComAse(ByVal idTurma As String, ByVal periodo As PeriodsEnum, ByVal escalaoAse As String, ByVal p As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' Flattens every value GetValues returns for the period, across all students in the
        ' bracket, and averages them with Mean. Because the grades are pooled, a student with more
        ' grades weighs more than one with fewer.
        Return Mean(DaAlunosTurmaComAse(idTurma, escalaoAse, tipo).SelectMany(Function(x) x.GetValues(periodo)))
    End Function
    Public Function MediaTurma(ByVal idTurma As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' Same pooled mean as above, taken over every student DaAlunosTurma returns for the class
        ' and period.
        Return Mean(DaAlunosTurma(idTurma, periodo, tipo).SelectMany(Function(x) x.GetValues(periodo)))
    End Function
    Public Function PercentagemSucessoTurmaComAse(ByVal idTurma As String, ByVal periodo As PeriodsEnum, ByVal escalaoAse As String, ByVal p As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' The students are fetched once and reused for both counts below.
        Dim alunos = DaAlunosTurmaComAse(idTurma, escalaoAse, tipo)
        Dim positivas = alunos.SelectMany(Function(x) x.GetPositivas(periodo)).Count()
        Dim negativas = alunos.SelectMany(Function(x) x.GetNegativas(periodo)).Count()
        ' Only positives and negatives enter the denominator. For example, 12 positives and 4
        ' negatives give Percent(12, 16). A value returned by neither GetPositivas nor
        ' GetNegativas does not count at all.
        Return Percent(positivas, positivas + negativas)
    End Function
    Public Function DaEscaloesAse(ByVal idTurma As String, ByVal tipo As TipoEnsino) As List(Of String)
        ' Uses the DaAlunosTurma overload that takes no period, so the brackets come from all
        ' students of the class, not only the evaluated ones.
        Return DaAlunosTurma(idTurma, tipo).Select(Function(x) x.Matricula.EscalaoAse).Distinct().ToList
    End Function
    Private Function DaAlunosTurmaComAseENota(ByVal idTurma As String, ByVal p As PeriodsEnum, ByVal nota As String(), ByVal escalaoAse As String, ByVal tipo As TipoEnsino) As List(Of Entities.Student)
        Dim result As New List(Of Entities.Student)
        For Each aluno In DaAlunosTurmaComAse(idTurma, escalaoAse, tipo)
            ' A student is kept only if they have at least one grade in the period matching nota.
            If aluno.CountRatesAluno(p, nota) = 0 Then Continue For
            result.Add(aluno)
        Next
        Return result
    End Function

#End Region

#Region "TURMA/ALUNOS/ANO"

    Public Function GetAnosDaTurma(ByVal idTurma As String, ByVal tipo As TipoEnsino, ByVal p As PeriodsEnum) As List(Of LevelEnum)
        ' Distinct levels among the evaluated students only, so a level held only by students who
        ' were not evaluated is not returned.
        Return DaAlunosAvaliadosTurma(idTurma, p, tipo).Select(Function(x) x.Matricula.Level).Distinct.ToList()
    End Function

    Public Function GetTurmaDoAnoAluno(ByVal l As LevelEnum, ByVal tipo As TipoEnsino, ByVal p As PeriodsEnum) As List(Of Entities.Classe)
        Dim result As New List(Of Entities.Classe)
        For Each t In GetClasses()
            ' Levels are compared by ID, not by object equality.
            Dim ids = DaAlunosAvaliadosTurma(t.ID, p, tipo).Select(Function(x) x.Matricula.Level.ID)
            ' Each class is added at most once, no matter how many of its students are at the
            ' level.
            If ids.Contains(l.ID) Then
                result.Add(t)
            End If
        Next
        Return result
    End Function

    Public Function GetLevelsByNivel() As List(Of LevelEnum)
        Dim result As New List(Of LevelEnum)
        For Each t In Turmas
            ' The period is fixed to First and the type to Regular, whatever data later periods or
            ' other types hold.
            result.AddRange(DaAlunosAvaliadosTurma(t.ID, PeriodsEnum.First, TipoEnsino.Regular).Select(Function(x) x.Matricula.Level).Distinct())
        Next
        ' Each class contributes its own distinct levels, so the final Distinct removes levels
        ' shared across classes, using the default equality of LevelEnum.
        Return result.Distinct.ToList()
    End Function


    Public Function GetDisciplinasDoAnoAluno(ByVal l As LevelEnum, ByVal tipo As TipoEnsino, ByVal p As PeriodsEnum) As List(Of String)
        ' Starts from the classes that have evaluated students at level l, using the same ID
        ' comparison as GetTurmaDoAnoAluno.
        Dim turmasDoAno = GetTurmaDoAnoAluno(l, tipo, p)
        Dim result As New List(Of String)
        For Each t In turmasDoAno
            Dim ids = DaAlunosAvaliadosTurma(t.ID, p, tipo).Select(Function(x) x.Matricula.Level.ID)
            If ids.Contains(l.ID) Then

                ' Looks the class up again in Turmas by ID and deduplicates its subjects by Nome
                ' within that class.
                result.AddRange(Turmas.Where(Function(u) u.ID = t.ID).SelectMany(Function(y) y.Disciplinas).Distinct(Function(x) x.Nome).ToList())
            End If
        Next
        ' The final Distinct is applied to the merged list from all classes.
        Return result.Distinct.ToList()
    End Function


#End Region


#Region "TURMA - %POSITIVAS/NEGATIVAS X PERIODO X DISCIPLINA X NIVEL"



    Public Function PercentagemPositivasTurmaNivelDisciplina(ByVal idTurma As String, ByVal idAno As Integer, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' The numerator from ContaPositivasTurmaNivelDisciplina counts students, while the
        ' denominator from ContaTotalNotasTurmaNivelDisciplina sums grade counts. For the two to
        ' line up, each student should hold at most one grade in the subject.
        Return Percent(ContaPositivasTurmaNivelDisciplina(idTurma, idAno, disciplina, periodo, tipo), ContaTotalNotasTurmaNivelDisciplina(idTurma, idAno, disciplina, periodo, tipo))
    End Function

    Public Function ContaPositivasTurmaNivelDisciplina(ByVal idTurma As String, ByVal idAno As Integer, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' Filters students by Level.ID equal to idAno and counts those whose subject value passes
        ' Utils.FindNota, one per student.
        Return DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.Matricula.Level.ID = idAno).Where(Function(y) Utils.FindNota(y.GetValue(periodo, disciplina))).Count()
    End Function

    Public Function ContaTotalNotasTurmaNivelDisciplina(ByVal idTurma As String, ByVal idAno As Integer, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Integer
        ' Sums CountRatesDiscNoClasse for the subject over students at the level, so a student
        ' with several grades in the subject adds each one.
        Return DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.Matricula.Level.ID = idAno).Sum(Function(y) y.CountRatesDiscNoClasse(periodo, disciplina))
    End Function


    Public Function PercentagemNegativasTurmaNivelDisciplina(ByVal idTurma As String, ByVal idAno As Integer, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' Pairs the failing count with the same per-level grade total used by the positive
        ' percentage above.
        Return Percent(ContaNegativasTurmaNivelDisciplina(idTurma, idAno, disciplina, periodo, tipo), ContaTotalNotasTurmaNivelDisciplina(idTurma, idAno, disciplina, periodo, tipo))
    End Function

    ''' <summary>
    ''' Returns a Double although the value is always a whole count of students.
    ''' </summary>
    Public Function ContaNegativasTurmaNivelDisciplina(ByVal idTurma As String, ByVal idAno As Integer, ByVal disciplina As String, ByVal periodo As PeriodsEnum, ByVal tipo As TipoEnsino) As Double
        ' This counts students, once each, who have a grade in the subject and whose grade fails
        ' Utils.FindNota, among students at the given level.
        Return DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.Matricula.Level.ID = idAno).Select(Function(y) y.GetValue(periodo, disciplina)).Where(Function(n) n IsNot Nothing AndAlso Utils.FindNota(n) = False).Count()
    End Function

#End Region
End Class
