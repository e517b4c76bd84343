' Extension methods on WareHouse that pick out students of a class or year level, students with
' support (Apoios) records, period start and end dates, and totals of planned and given lessons.
' The student queries filter warehouse.Students by each student's Matricula. All lesson totals go
' through the private GetPrevistasDadas, which chooses the professional or regular list and
' applies a predicate. The multi-class overloads call GetAulasDadasByTurma once per class ID and
' add up its three counters. When Apoios or a lesson list is Nothing, the methods return empty
' results instead of failing.
Imports System.Runtime.CompilerServices

Public Module WareHouseExtensions
	<Extension()>
	Function GetAlunosDaTurma(warehouse As WareHouse, turma As DW.Entities.Classe) As IEnumerable(Of Entities.Student)
		' A student matches only when both the class ID and the teaching type equal the class's.
		' The query is lazy, so it runs again on each enumeration.
		Return warehouse.Students.Where(Function(x) x.Matricula.IDClasse = turma.ID And x.Matricula.Tipo = turma.TipoEnsino)
	End Function

    <Extension>
    Function GetAlunosDoAno(warehouse As WareHouse, level As LevelEnum, dataFimPeriodo As Date) As List(Of DW.Entities.Student)
        Dim result As New List(Of DW.Entities.Student)
        ' Holds the numbers of students already taken. Membership in this list decides whether a
        ' later enrolment of the same number is skipped or added.
        Dim alreadyAddeds As New List(Of String)
        If (level.NivelDeEnsino.Equals(NivelDeEnsino.Secundario)) Then
            Dim turmas = warehouse.Turmas.Where(Function(x) x.AnoID = level.ID)
            ' The result holds enrolments in any class of the year, sorted by Situation ascending.
            ' Turmas is a lazy query, so it is evaluated again inside Any for every student.
            Dim students = warehouse.Students.Where(Function(z) turmas.Any(Function(x) x.ID = z.Matricula.IDClasse AndAlso x.TipoEnsino = z.Matricula.Tipo)).OrderBy(Function(x) x.Matricula.Situation)
            For Each item In students
                ' For secondary level, the first enrolment of a number is always kept. Later ones
                ' are kept only when they are Improvement or Registred, so a student can appear
                ' several times in the result.
                If alreadyAddeds.Contains(item.Number) Then
                    If ({RegistrationSituationEnum.Improvement, RegistrationSituationEnum.Registred}).Contains(item.Matricula.Situation) Then
                        result.Add(item)
                    End If
                Else
                    result.Add(item)
                    alreadyAddeds.Add(item.Number)
                End If
            Next
            Return result
        Else
            ' For other levels, only enrolments dated on or before dataFimPeriodo count, newest
            ' first. Each number then keeps only its latest one: enrolments on day 10 and day 40
            ' with an end on day 50 keep day 40; with an end on day 30 only day 10 passes.
            Dim students = warehouse.Students.Where(Function(z) z.Matricula.LevelID = level.ID AndAlso z.Matricula.Data <= dataFimPeriodo).OrderByDescending(Function(x) x.Matricula.Data)
            For Each item In students
                ' The empty branch skips every repeated number, so each student appears once here.
                If alreadyAddeds.Contains(item.Number) Then
                Else
                    result.Add(item)
                    alreadyAddeds.Add(item.Number)
                End If
            Next
            Return result
        End If

    End Function

    <Extension>
    Function GetAlunosDoAno(warehouse As WareHouse, level As LevelEnum) As List(Of DW.Entities.Student)
        Dim result As New List(Of DW.Entities.Student)
        Dim alreadyAddeds As New List(Of String)
        If (level.NivelDeEnsino.Equals(NivelDeEnsino.Secundario)) Then
            Dim turmas = warehouse.Turmas.Where(Function(x) x.AnoID = level.ID)
            Dim students = warehouse.Students.Where(Function(z) turmas.Any(Function(x) x.ID = z.Matricula.IDClasse AndAlso x.TipoEnsino = z.Matricula.Tipo)).OrderBy(Function(x) x.Matricula.Situation)
            For Each item In students
                If alreadyAddeds.Contains(item.Number) Then
                    If ({RegistrationSituationEnum.Improvement, RegistrationSituationEnum.Registred}).Contains(item.Matricula.Situation) Then
                        result.Add(item)
                    End If
                Else
                    result.Add(item)
                    alreadyAddeds.Add(item.Number)
                End If
            Next
            Return result
        Else
            ' Unlike the dated overload, this one has no date limit and sorts by Situation. Each
            ' number keeps the enrolment whose Situation sorts first.
            Dim students = warehouse.Students.Where(Function(z) z.Matricula.LevelID = level.ID).OrderBy(Function(x) x.Matricula.Situation)
            For Each item In students
                If alreadyAddeds.Contains(item.Number) Then
                Else
                    result.Add(item)
                    alreadyAddeds.Add(item.Number)
                End If
            Next
            Return result
        End If

    End Function

    <Extension>
    Function GetAlunosComApoios(warehouse As WareHouse) As IEnumerable(Of DW.Entities.Student)
        ' Uses every student in the warehouse as the candidate list.
        Return warehouse.GetAlunosComApoios(warehouse.Students)
    End Function

    <Extension>
    Function GetAlunosComApoios(warehouse As WareHouse, alunos As List(Of DW.Entities.Student)) As IEnumerable(Of DW.Entities.Student)
        If warehouse.Apoios Is Nothing Then
            Return New List(Of DW.Entities.Student)
        End If

        ' Collects each distinct NumeroProcesso among the support records. A student matches when
        ' its Number is one of them, and the result is evaluated lazily.
        Dim processos = InovarMais.Core.Extensions.Collections.Lists.Distinct(warehouse.Apoios.Apoios, Function(x) x.NumeroProcesso)
        Return alunos.Where(Function(x) processos.Contains(x.Number))
    End Function

    <Extension>
    Function GetDisciplinasDeApoioDoAluno(warehouse As WareHouse, aluno As DW.Entities.Student) As IEnumerable(Of ApoiosWareHouse.Apoio)
        If warehouse.Apoios Is Nothing Then
            Return New List(Of ApoiosWareHouse.Apoio)
        End If
        ' Support entries are tied to a student by NumeroProcesso equal to the student's Number.
        ' The result can be an empty list.
        Dim result = warehouse.Apoios.Apoios.Where(Function(d) d.NumeroProcesso = aluno.Number).ToList()
        If result Is Nothing Then
            Return New List(Of ApoiosWareHouse.Apoio)
        End If
        Return result
    End Function

    <Extension>
    Public Function DataPeriodoInicio(wh As WareHouse, p As PeriodsEnum, o As TipoOrganizacao) As Date
        Dim periodoPesquisa As PeriodsEnum = p
        ' Exam, Exam2, CIF and CFD have no dates of their own here, so they take the dates of the
        ' Third period.
        If ({PeriodsEnum.Exam, PeriodsEnum.Exam2, PeriodsEnum.CIF, PeriodsEnum.CFD}).Contains(periodoPesquisa) Then
            periodoPesquisa = PeriodsEnum.Third
        End If

        ' The dictionary key depends on both the organisation type and the period, as resolved by
        ' GetRealMomento.
        Dim key As PeriodsOrgEnum = WareHouse.GetRealMomento(o, periodoPesquisa)
        If wh.Year.PeriodDatesNew.ContainsKey(key) Then
            Return wh.Year.PeriodDatesNew(key).Begin
        ElseIf wh.Year.PeriodDatesNew.Values.Any() Then
            Return wh.Year.PeriodDatesNew.Values.Max(Function(x) x.Begin)
        End If
        Return New Date(1900, 1, 1)
    End Function

    <Extension>
    Public Function DataPeriodoFim(wh As WareHouse, p As PeriodsEnum, o As TipoOrganizacao) As Date
        Dim periodoPesquisa As PeriodsEnum = p
        If ({PeriodsEnum.Exam, PeriodsEnum.Exam2, PeriodsEnum.CIF, PeriodsEnum.CFD}).Contains(periodoPesquisa) Then
            periodoPesquisa = PeriodsEnum.Third
        End If

        Dim key As PeriodsOrgEnum = WareHouse.GetRealMomento(o, periodoPesquisa)
        If wh.Year.PeriodDatesNew.ContainsKey(key) Then
            Return wh.Year.PeriodDatesNew(key).Finish
        ElseIf wh.Year.PeriodDatesNew.Values.Any() Then
            Return wh.Year.PeriodDatesNew.Values.Max(Function(x) x.Finish)
        End If
        Return New Date(1900, 1, 1)
    End Function

    <Extension>
    Public Function DataInicio1Periodo(warehouse As WareHouse) As Date
        ' Needs at least one period date, because Min over an empty Date sequence throws
        ' InvalidOperationException.
        Return warehouse.Year.PeriodDatesNew.Values.Select(Function(x) x.Begin).Min
    End Function

    ''' <summary>
    ''' Calcula o limite de faltas por disciplina de uma turma consultando as aulas previstas/dadas.
    ''' </summary>
    <Extension>
    Public Function GetLimitesFaltasPorDisciplina(warehouse As WareHouse, idTurma As String, p As PeriodsEnum, Optional tipoEnsino As TipoEnsino = TipoEnsino.Regular) As Dictionary(Of String, Integer)
        Dim result As New Dictionary(Of String, Integer)
        ' Class IDs are compared as text. If two rows share a discipline, the later row overwrites
        ' the earlier limit.
        For Each item In warehouse.GetPrevistasDadas(tipoEnsino, Function(x) x.IDTurma.ToString() = idTurma AndAlso x.Periodo = p)
            result(item.Disciplina) = item.LimiteDeFaltas
        Next
        Return result
    End Function

    <Extension>
    Public Function GetAulasDadasByTurma(warehouse As WareHouse, idTurma As String, disciplina As String, p() As PeriodsEnum, Optional tipoEnsino As TipoEnsino = TipoEnsino.Regular) As WareHouse.AulasPrevistasDadas
        Dim list As New List(Of WareHouse.AulasPrevistasDadas)
        ' Starts from zero counts tagged with the highest requested period, and is returned
        ' unchanged when no row matches. CInt throws if idTurma is not numeric.
        Dim result As New WareHouse.AulasPrevistasDadas(CInt(idTurma), disciplina, p.Max(), 0, 0, 0)
        For Each item In p
            ' Only the first row for each period is used. Periods with no row are left out of the
            ' sums.
            Dim previstasDadas As WareHouse.AulasPrevistasDadas = warehouse.GetPrevistasDadas(tipoEnsino, Function(x) x.IDTurma = CInt(idTurma) AndAlso x.Disciplina = disciplina AndAlso x.Periodo = item).FirstOrDefault()
            If previstasDadas IsNot Nothing Then
                list.Add(previstasDadas)
            End If
        Next
        If list.Count = 0 Then Return result
        ' Sums across the requested periods. For example, First with 10 given and Second with 12
        ' gives Dadas = 22, with Periodo set to Second if it is the larger enum value.
        result.Dadas = list.Sum(Function(x) x.Dadas)
        result.Previstas = list.Sum(Function(x) x.Previstas)
        result.LimiteDeFaltas = list.Sum(Function(x) x.LimiteDeFaltas)
        Return result
    End Function

    ''' <summary>
    ''' UFCD Prof
    ''' </summary>
    <Extension>
    Public Function GetAulasDadasByTurma(warehouse As WareHouse, idTurma As String, disciplina As String, tipoEnsino As TipoEnsino, codModulo As String) As WareHouse.AulasPrevistasDadas
        Dim result As New WareHouse.AulasPrevistasDadas(CInt(idTurma), disciplina, PeriodsEnum.First, 0, 0, 0)
        ' Has no period filter, so rows from every period of this class and discipline are summed.
        Dim list = warehouse.GetPrevistasDadas(tipoEnsino, Function(x) x.IDTurma = CInt(idTurma) AndAlso x.Disciplina = disciplina)
        If (Not String.IsNullOrWhiteSpace(codModulo)) Then
            ' A non-blank codModulo narrows the rows to one module. Rows without a Modulo are
            ' dropped rather than causing an error.
            list = list.Where(Function(x) x.Modulo IsNot Nothing AndAlso x.Modulo.Codigo = codModulo)
        End If
        ' Sum over no rows gives 0, so a class with no matching module yields all-zero counts
        ' tagged with the First period.
        result.Dadas = list.Sum(Function(x) x.Dadas)
        result.Previstas = list.Sum(Function(x) x.Previstas)
        result.LimiteDeFaltas = list.Sum(Function(x) x.LimiteDeFaltas)
        Return result
    End Function

    <Extension>
    Public Function GetAulasDadas(warehouse As WareHouse, level As LevelEnum, disciplina As String, p() As PeriodsEnum) As WareHouse.AulasPrevistasDadas
        ' Takes the distinct class IDs of the level, so no class is counted twice.
        Dim idsTurmas = InovarMais.Core.Extensions.Collections.Lists.Distinct(warehouse.GetClasses(level), Function(x) x.ID).ToList()
        Return GetAulasDadasByTurmas(warehouse, idsTurmas, disciplina, p)
    End Function

    <Extension>
    Public Function GetAulasDadasByTurmas(warehouse As WareHouse, idsTurmas As List(Of String), disciplina As String, p() As PeriodsEnum) As WareHouse.AulasPrevistasDadas
        Dim previstas As Integer
        Dim dadas As Integer
        Dim limiteFaltas As Integer
        For Each item In idsTurmas
            ' Always queries the regular list, whatever the classes' real teaching type.
            Dim result = GetAulasDadasByTurma(warehouse, item, disciplina, p, TipoEnsino.Regular)
            previstas += result.Previstas
            dadas += result.Dadas
            limiteFaltas += result.LimiteDeFaltas
        Next
        ' The class ID is 0 because the totals span several classes.
        Return New WareHouse.AulasPrevistasDadas(0, disciplina, p.Max(), previstas, dadas, limiteFaltas)
    End Function

    ''' <summary>
    ''' UFCD Prof
    ''' </summary>
    <Extension>
    Public Function GetAulasDadasByTurmas(warehouse As WareHouse, idsTurmas As List(Of String), disciplina As String, tipoEnsino As TipoEnsino, codModulo As String) As WareHouse.AulasPrevistasDadas
        Dim previstas As Integer
        Dim dadas As Integer
        Dim limiteFaltas As Integer
        For Each item In idsTurmas
            ' Each class is filtered by the same teaching type and module code before its counts
            ' are added.
            Dim result = GetAulasDadasByTurma(warehouse, item, disciplina, tipoEnsino, codModulo)
            previstas += result.Previstas
            dadas += result.Dadas
            limiteFaltas += result.LimiteDeFaltas
        Next
        Return New WareHouse.AulasPrevistasDadas(0, disciplina, PeriodsEnum.First, previstas, dadas, limiteFaltas)
    End Function

    <Extension>
    Private Function GetPrevistasDadas(warehouse As WareHouse, tipoEnsino As TipoEnsino, pred As Func(Of WareHouse.AulasPrevistasDadas, Boolean)) As IEnumerable(Of WareHouse.AulasPrevistasDadas)
        ' Profissional reads the professional list; every other teaching type reads the regular
        ' list.
        Dim list = If(tipoEnsino = TipoEnsino.Profissional, warehouse.ListaAulasPrevistasDadasProfissional, warehouse.ListaAulasPrevistasDadas)
        If list IsNot Nothing Then
            Return list.Where(pred)
        End If
        Return New List(Of WareHouse.AulasPrevistasDadas)
    End Function

End Module
