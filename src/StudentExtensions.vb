Imports System.Runtime.CompilerServices
Imports DW.Entities
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Statistical

''' <summary>
''' Extension methods over sequences of Student. Most filters return deferred queries, so their
''' arguments are read again every time the result is enumerated.
''' </summary>
Public Module StudentExtensions

    <Extension()>
    Public Function CountDistinct(students As IEnumerable(Of Student)) As Integer
        ' Students are identified by Number, so the same pupil listed twice, for example under two
        ' enrolments, counts once.
        Return students.Select(Function(x) x.Number).Distinct().Count()
    End Function

    <Extension()>
    Public Function DaTurma(students As IEnumerable(Of Student), idTurma As Integer, tipo As TipoEnsino) As IEnumerable(Of Student)
        ' idTurma is compared in its ToString() form. And does not short-circuit, so the type
        ' check is evaluated even when the class does not match.
        Return students.Where(Function(x) x.Matricula.IDClasse = idTurma.ToString() And x.Matricula.Tipo = tipo)
    End Function

    <Extension()>
    Public Function InscritosAte(students As IEnumerable(Of Student), dataMax As DateTime) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.Matricula.Data <= dataMax)
    End Function

    <Extension()>
    Public Function InscritosAteFimPeriodo(students As IEnumerable(Of Student), p As PeriodsEnum, dw As WareHouse) As IEnumerable(Of Student)
        ' Each student is compared against the period end of their own Organizacao, so one call
        ' can use different cut-off dates. The end date is looked up again for every student on
        ' each enumeration.
        Return students.Where(Function(x) x.Matricula.Data <= dw.DataPeriodoFim(p, x.Organizacao))
    End Function

    <Extension()>
    Public Function InscritosNoInicioPeriodo(students As IEnumerable(Of Student), inicioPeriodo As DateTime, fimPeriodo As DateTime) As IEnumerable(Of Student)
        ' Enrolled by the end of the period, and either in a situation that implies evaluation or
        ' with the situation dated on or after the start. A student who left before the period
        ' began is excluded.
        Return students.Where(Function(x) x.Matricula.Data <= fimPeriodo AndAlso
                                        (WareHouse.AlunosComSituacaoAvaliacao.Contains(x.Matricula.Situation) OrElse
                                        x.Matricula.SituationDate >= inicioPeriodo))
    End Function

    <Extension()>
    Public Function ComDataSituacaoPosteriorOuSituacaoMatricula(students As IEnumerable(Of Student), s As RegistrationSituationEnum(), dataFimPeriodo As DateTime) As IEnumerable(Of Student)
        ' Strictly after dataFimPeriodo: a situation dated on the period end falls to the
        ' s.Contains test.
        Return students.Where(Function(x) x.Matricula.SituationDate > dataFimPeriodo OrElse s.Contains(x.Matricula.Situation))
    End Function

    ''' <summary>
    ''' Verifica se o aluno para o período de avaliação especificado tem a situação de matrícula indicada.
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="s"></param>
    ''' <param name="dataFimPeriodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComSituacaoMatricula(students As IEnumerable(Of Student), s As RegistrationSituationEnum(), dataFimPeriodo As DateTime) As IEnumerable(Of Student)
        ' The opposite date test to ComDataSituacaoPosteriorOuSituacaoMatricula: the situation
        ' must already hold at the period end, that is, dated on or before it, and be one of s.
        Return students.Where(Function(x) dataFimPeriodo >= x.Matricula.SituationDate AndAlso s.Contains(x.Matricula.Situation))
    End Function

    <Extension()>
    Public Function TemSituacaoMatricula(student As Student, s As RegistrationSituationEnum(), dataFimPeriodo As DateTime) As Boolean
        Return dataFimPeriodo >= student.Matricula.SituationDate AndAlso s.Contains(student.Matricula.Situation)
    End Function

    ''' <summary>
    ''' Verifica se um aluno teve avaliação, isto é, não tem a situação de matrícula em que não foi avaliado.
    ''' Se, na data fim do período, a data em que a situação do aluno ocorreu é superior a data de fim do período
    ''' ou, se a data em que a situação do aluno ocorreu é inferior à data de fim do período, ele apenas foi avaliado se estiver numa das situações que implicam avaliação.
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <param name="dw"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComSituacaoMatriculaValida(students As IEnumerable(Of Student), p As PeriodsEnum, dw As WareHouse) As IEnumerable(Of Student)
        ' Inclusive here: a situation dated exactly on the period end still counts as evaluated,
        ' whereas ComDataSituacaoPosteriorOuSituacaoMatricula needs a strictly later date.
        Return students.Where(Function(x) x.Matricula.SituationDate >= dw.DataPeriodoFim(p, x.Organizacao) OrElse
                                            WareHouse.AlunosComSituacaoAvaliacao.Contains(x.Matricula.Situation))
    End Function

    ''' <summary>
    ''' Cria uma lista de tuplas com o número e nome e a data de situação do aluno
    ''' </summary>
    ''' <param name="students"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function AsTupleOfDataSituacao(students As IEnumerable(Of Student)) As List(Of Tuple(Of String, String, String))
        ' Materialised right away. Each tuple holds Number, Nome and the situation date formatted
        ' as text.
        Return students.Select(Function(x) New Tuple(Of String, String, String)(x.Number, x.Nome, x.Matricula.SituationDate.To_ddmmyyyy_ZeroPadded)).ToList
    End Function

    <Extension()>
    Public Function Retidos(students As IEnumerable(Of Student), p As PeriodsEnum) As IEnumerable(Of Student)
        ' Relies on the declaration order of PeriodsEnum: every period ordered before secondCiclo
        ' gives an empty list, whatever Aproved holds.
        If p < PeriodsEnum.secondCiclo Then
            Return New List(Of Student)
        Else
            ' Materialised with ToList, unlike most filters here, which stay deferred and re-run
            ' on every enumeration.
            Return students.Where(Function(x) Not x.Matricula.Aproved).ToList
        End If
    End Function

    <Extension()>
    Public Function DoQuadroDeMerito1Ciclo(students As IEnumerable(Of Student), p As PeriodsEnum) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.WasExcellentPrimeiroCiclo(p))
    End Function

    <Extension()>
    Public Function DoQuadroDeMerito1Ciclo(students As IEnumerable(Of Student), p As PeriodsEnum, moral As Boolean) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.WasExcellentPrimeiroCiclo(p, moral))
    End Function

    <Extension()>
    Public Function DoQuadroDeMerito1Ciclo(students As IEnumerable(Of Student), p As PeriodsEnum, disciplinasIgnore As String()) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.WasExcellentPrimeiroCiclo(p, disciplinasIgnore))
    End Function

    <Extension()>
    Public Function DoQuadroDeMerito(students As IEnumerable(Of Student), p As PeriodsEnum, nota As Double, moral As Boolean) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.WasExcellent(p, nota, moral))
    End Function

    <Extension()>
    Public Function DoQuadroDeMerito(students As IEnumerable(Of Student), p As PeriodsEnum, nota As Double, disciplinasIgnore As String()) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.WasExcellent(p, nota, disciplinasIgnore))
    End Function

    ''' <summary>
    ''' Esta função retorna todos os alunos que estão numa turma.
    ''' Só devem contar os alunos que estão numa certa turma e matriculados na disciplina.Daí o id da disciplina na situação de disciplina
    ''' e a situação de matricula ter que estar fora dos 3 tipos de transferências de turmas enquadrando assima as 12 pquando um aluno não é avaliado numa disciplina numa turma
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="idTurma"></param>
    ''' <param name="disciplina"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComSituacaoDisciplinaValida(students As IEnumerable(Of Student), idTurma As String, disciplina As String, maxDataSituacao As DateTime) As List(Of Student)
        Dim l As New List(Of Student)
        For Each s In students
            ' CInt(idTurma) runs for each discipline row. idTurma must be numeric text or the
            ' conversion throws, and the same applies to an empty collection of rows only if one
            ' is reached.
            Dim exists = s.Disciplinas.Where(Function(y) y.Nome = disciplina AndAlso
                                                 y.IDTurma = CInt(idTurma) AndAlso
                                                ((WareHouse.AlunosComSituacaoAvaliacao.Contains(y.Situation)) OrElse (y.DataSituacao > maxDataSituacao))
                                    ).Count > 0

            ' A student is added once, however many discipline rows match.
            If exists Then l.Add(s)
        Next
        Return l

    End Function

    ''' <summary>
    ''' Da mesma maneira que ComSituacaoDisciplinaValida, porém, retorna os alunos que mudaram de turma numa dada disciplina.
    ''' A subtile diferença é que neste está contemplada "a saída" do aluno e no anterior exclui/ignora a "saída quando ocorre um dos três tipos de transferência"
    ''' </summary>
    ''' <param name="idTurma"></param>
    ''' <param name="disciplina"></param>
    ''' <param name="s"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function DaDisciplinaETurma(students As IEnumerable(Of Student), idTurma As String, disciplina As String, s As RegistrationSituationEnum()) As List(Of Student)
        Dim l As New List(Of Student)
        For Each st In students
            ' idTurma must convert with CInt. Unlike ComSituacaoDisciplinaValida, only the
            ' situations in s qualify and the situation date is not looked at.
            Dim exists = st.Disciplinas.Where(Function(y) y.Nome = disciplina AndAlso
                                                y.IDTurma = CInt(idTurma) AndAlso
                                                s.Contains(y.Situation)
                              ).Count > 0

            ' A student is added at most once even when several rows for the discipline and class
            ' match.
            If exists Then l.Add(st)
        Next
        Return l

    End Function
    <Extension()>
    Public Function GetDisciplinasComNegativas(students As IEnumerable(Of Student), periodo As PeriodsEnum, numeroMinimoDeNegativas As Integer, disciplinas As String()) As List(Of Tuple(Of String, String, List(Of String)))
        Dim l As New List(Of Tuple(Of String, String, List(Of String)))

        For Each s In students
            Dim d = s.GetDisciplinasComNegativa(periodo, disciplinas)
            ' The minimum is inclusive. A value of 0 or less lets every student through, each with
            ' the possibly empty list of disciplines returned.
            If d.Count < numeroMinimoDeNegativas Then
                Continue For
            Else
                l.Add(New Tuple(Of String, String, List(Of String))(s.Number, s.Nome, d.ToList))
            End If
        Next
        Return l
    End Function

    ''' <summary>
    ''' Retorna uma lista com as disciplinas que têm notas numéricas no período indicado, ordenada
    ''' por Ordem.
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetDisciplinasComNotasNumericas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As List(Of String)
        ' The sort by Ordem runs before the names are reduced to distinct values; Ordem is not
        ' part of the result.
        Return students.SelectMany(Function(x) x.DaDisciplinasComNotasNumericasPeriodo(periodo)).OrderBy(Function(x) x.Ordem).Select(Function(x) x.Nome).Distinct().ToList()
    End Function

    ''' <summary>
    ''' Retorna uma lista com os nomes das disciplinas que têm uma das notas indicadas no período indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="notas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetNomesDisciplinasComNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String()) As List(Of String)
        Return GetDisciplinasComNotas(students, periodo, notas).Select(Function(x) x.Nome).Distinct.ToList
    End Function

    ''' <summary>
    ''' Retorna uma lista com as siglas das disciplinas que têm uma das notas indicadas no período indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="notas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetSiglasDisciplinasComNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String()) As List(Of String)
        Return GetDisciplinasComNotas(students, periodo, notas).Select(Function(x) x.Sigla).Distinct.ToList
    End Function

    ''' <summary>
    ''' Retorna uma lista com as MatriculasDisciplinas que têm uma das notas indicadas no período indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="notas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetDisciplinasComNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String()) As List(Of MatriculaDisciplina)
        ' One entry per student per matching discipline, so the same discipline repeats across
        ' students; the callers above remove duplicates.
        Return students.SelectMany(Function(x) x.DaDisciplinasComNotasPeriodo(periodo, notas)).OrderBy(Function(x) x.Ordem).ToList
    End Function

    ''' <summary>
    ''' Retorna uma lista com as Disciplinas que têm uma das notas indicadas no período indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="notas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetDisciplinasComNotasDistintas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String()) As List(Of Disciplina)
        Dim l As New List(Of Disciplina)
        ' No ordering is applied, unlike GetDisciplinasComNotas, so the output follows student
        ' order and then each student's discipline order.
        For Each md In students.SelectMany(Function(x) x.DaDisciplinasComNotasPeriodo(periodo, notas))
            ' Linear scan over what has been kept, using IsEqual; the first occurrence wins. Cost
            ' grows with the square of the number of matching rows.
            If Not l.Any(Function(x) x.IsEqual(md)) Then
                l.Add(md)
            Else
                Continue For
            End If
        Next
        Return l
    End Function

    <Extension()>
    Public Function GetDisciplinasEModulosComNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String()) As List(Of DisciplinaModulos)
        Dim l As New List(Of DisciplinaModulos)

        ' The sort by Disciplina.Ordem decides which entry for a discipline comes first; that
        ' entry becomes the one kept in the result.
        For Each dm In students.SelectMany(Function(x) x.DaDisciplinasModulosComNotas(periodo, notas)).OrderBy(Function(x) x.Disciplina.Ordem)
            ' The first DisciplinaModulos seen for a discipline, compared with IsEqual, is kept.
            ' Later ones for the same discipline only contribute modules.
            Dim exists = l.Find(Function(x) x.Disciplina.IsEqual(dm.Disciplina))
            If exists Is Nothing Then
                l.Add(dm)
            Else
                ' Only modules the kept entry does not already hold, by IsEqual, are appended, in
                ' Codigo order within each batch. A later batch is added after earlier ones, so
                ' the whole list is not guaranteed to be in Codigo order.
                For Each mOrigem In dm.Modulos.Where(Function(x) Not exists.Modulos.Any(Function(z) z.IsEqual(x))).OrderBy(Function(x) x.Codigo)
                    ' The kept entry's Modulos list is changed in place here; no new list is
                    ' built.
                    exists.Modulos.Add(mOrigem)
                Next
            End If
        Next

        Return l
    End Function

    <Extension()>
    Public Function ComComportamentos(students As IEnumerable(Of Student), dataMin As DateTime, dataMax As DateTime) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.CountComportamentos(dataMin, dataMax) > 0)
    End Function
    <Extension()>
    Public Function ComComportamentosPositivos(students As IEnumerable(Of Student), dataMin As DateTime, dataMax As DateTime) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.CountComportamentosPositivos(dataMin, dataMax) > 0)
    End Function
    <Extension()>
    Public Function ComComportamentosNegativos(students As IEnumerable(Of Student), dataMin As DateTime, dataMax As DateTime) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.CountComportamentosNegativos(dataMin, dataMax) > 0)
    End Function
    <Extension()>
    Public Function ComComportamentosPositivosAsTuple(students As IEnumerable(Of Student), dataMin As DateTime, dataMax As DateTime) As List(Of Tuple(Of String, String, List(Of String)))
        ' The filter and the list of disciplines use the same date range, so every tuple has at
        ' least the behaviour that made the student pass.
        Return ComComportamentosPositivos(students, dataMin, dataMax).Select(Function(s) AsTupleComportamentos(s, s.DaDisciplinasComComportamentosPositivos(dataMin, dataMax))).ToList
    End Function
    <Extension()>
    Public Function ComComportamentosNegativosAsTuple(students As IEnumerable(Of Student), dataMin As DateTime, dataMax As DateTime) As List(Of Tuple(Of String, String, List(Of String)))
        Return ComComportamentosNegativos(students, dataMin, dataMax).Select(Function(s) AsTupleComportamentos(s, s.DaDisciplinasComComportamentosNegativos(dataMin, dataMax))).ToList
    End Function
    <Extension()>
    Public Function ComComportamentosAsTuple(students As IEnumerable(Of Student), dataMin As DateTime, dataMax As DateTime) As List(Of Tuple(Of String, String, List(Of String)))
        Return ComComportamentos(students, dataMin, dataMax).Select(Function(s) AsTupleComportamentos(s, s.DaDisciplinasComComportamentos(dataMin, dataMax))).ToList
    End Function

    <Extension()>
    Public Function AsTupleComportamentos(student As Student, disciplinasComComportamentos As List(Of String)) As Tuple(Of String, String, List(Of String))
        ' Tuple order is (Number, Nome, disciplines), the same shape as the other tuple reports in
        ' this module.
        Return New Tuple(Of String, String, List(Of String))(student.Number, student.Nome, disciplinasComComportamentos)
    End Function

    ''' <summary>
    ''' Retorna os alunos da lista passada que têm notas numéricas, para um determinado período
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComNotasNumericas(students As IEnumerable(Of Student), p As PeriodsEnum) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.TenhoNotasQuantitativas(p))
    End Function
    <Extension()>
    Public Function ComNotasNumericas(students As IEnumerable(Of Student), p As PeriodsEnum, disciplina As String) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.TenhoNotasQuantitativas(p, disciplina))
    End Function

    <Extension()>
    Public Function ComNotas(students As IEnumerable(Of Student), p As PeriodsEnum, notas As String()) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.TenhoNotas(p, notas))
    End Function

    <Extension()>
    Public Function ComNotas(students As IEnumerable(Of Student), p As PeriodsEnum, disciplina As String, codModulo As String, notas As String()) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.TenhoNotas(p, disciplina, codModulo, notas))
    End Function

    <Extension()>
    Public Function SemNotas(students As IEnumerable(Of Student), p As PeriodsEnum, notas As String()) As IEnumerable(Of Student)
        ' The exact complement of ComNotas for the same period and notas.
        Return students.Where(Function(x) Not x.TenhoNotas(p, notas))
    End Function

    <Extension()>
    Public Function ComNotasSimultaneas(students As IEnumerable(Of Student), p As PeriodsEnum, disciplinas As String(), numeroDeDisciplinas As Integer, notas As String()) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.RatesDisciplinaCountEqualTo(disciplinas, p, numeroDeDisciplinas, notas))
    End Function

    <Extension()>
    Public Function ComASE(students As IEnumerable(Of Student), escalaoAse As String) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.Matricula.EscalaoAse = escalaoAse)
    End Function

    <Extension()>
    Public Function GetEscaloesASE(students As IEnumerable(Of Student)) As IEnumerable(Of String)
        ' Distinct values sorted textually. The result is a materialised list although it is
        ' declared as IEnumerable.
        Return students.Select(Function(x) x.Matricula.EscalaoAse).Distinct.OrderBy(Function(x) x).ToList
    End Function
    <Extension()>
    Public Function DoGenero(students As IEnumerable(Of Student), genero As GenderEnum) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.Sexo = genero)
    End Function
    <Extension()>
    Public Function ComHabilitacaoPais(students As IEnumerable(Of Student), h As HabEnum(), habilitacaoMaisAlta As Boolean) As IEnumerable(Of Student)
        ' habilitacaoMaisAlta picks which parent's level is tested against h: the higher one when
        ' True, the lower one when False.
        Return students.Where(Function(x)
                                  If habilitacaoMaisAlta Then
                                      Return h.Contains(x.DaHabilitacaoMaisAltaDosPais())
                                  Else
                                      Return h.Contains(x.DaHabilitacaoMaisBaixaDosPais())
                                  End If
                              End Function)
    End Function
    <Extension()>
    Public Function ComHabilitacaoEncarregadoDeEducacao(students As IEnumerable(Of Student), h As HabEnum()) As IEnumerable(Of Student)
        Return students.Where(Function(x) h.Contains(x.DaHabilitacaoEE()))
    End Function

    <Extension()>
    Public Function GetNotasToArray(students As IEnumerable(Of Student), p As PeriodsEnum, notas As String()) As String()
        ' Keeps every matching rate, duplicates included: one entry per rate per student.
        Return students.SelectMany(Function(x) x.RatesToStringArray(p)).Where(Function(x) notas.Contains(x)).ToArray
    End Function

    ''' <summary>
    ''' Retorna todas as notas disciplinares de uma determinada disciplina
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <param name="disciplina"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetNotasToArray(students As IEnumerable(Of Student), p As PeriodsEnum, disciplina As String) As String()
        Dim l As New List(Of String)
        For Each s In students
            ' One entry per student, in the order given, whatever the discipline rate string
            ' holds, so the array length equals the number of students.
            l.Add(s.GetDisciplineRateString(p, disciplina))
        Next
        Return l.ToArray
    End Function

    ''' <summary>
    ''' conta o número total de notas disciplinares
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="disciplina"></param>
    ''' <param name="notas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ContaTotalNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, disciplina As String, codModulo As String, notas As String()) As Integer
        ' Counts rates, not students: a student with several matching rates adds several.
        Return students.SelectMany(Function(x) x.GetRatesAlunoDisciplina(periodo, disciplina, codModulo)).Count(Function(x) notas.Contains(x))
    End Function
    <Extension()>
    Public Function ContaTotalNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, disciplina As String, notas As String()) As Integer
        Return students.SelectMany(Function(x) x.GetRatesAlunoDisciplina(periodo, disciplina)).Count(Function(x) notas.Contains(x))
    End Function

    <Extension()>
    Public Function ContaTotalNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, disciplinas As String(), notas As String()) As Integer
        Return students.SelectMany(Function(x) x.GetRatesAlunoDisciplinas(periodo, disciplinas)).Count(Function(x) notas.Contains(x))
    End Function

    <Extension()>
    Public Function ContaTotalNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Integer
        Return students.Sum(Function(x) x.CountRatesAluno(periodo))
    End Function

    <Extension()>
    Public Function ContaTotalNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String()) As Integer
        Return students.Sum(Function(x) x.CountRatesAluno(periodo, notas))
    End Function

    <Extension()>
    Public Function ContaTotalNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, disciplina As String) As Integer
        Return students.Sum(Function(x) x.ContaNotasDisciplina(periodo, disciplina))
    End Function

    <Extension()>
    Public Function ContaTotalNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String(), idTurma As String) As Integer
        Return students.Sum(Function(x) x.CountRatesAlunoTurma(periodo, notas, idTurma))
    End Function

    <Extension()>
    Public Function PercentagemNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String(), todasNotas As String(), disciplinas As String()) As Double
        ' Numerator and denominator are both limited to the same disciplines, so they count the
        ' same set of rates filtered by notas and by todasNotas.
        Return Utils.Percent(ContaTotalNotas(students, periodo, disciplinas, notas),
                             ContaTotalNotas(students, periodo, disciplinas, todasNotas))
    End Function
    ''' <summary>
    ''' Retorna um valor percentual com a taxa das notas dadas em relação a todas as notas possíveis
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="notas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String()) As Double
        ' The denominator is every rate of the period, with no filter by value.
        Return Utils.Percent(ContaTotalNotas(students, periodo, notas), ContaTotalNotas(students, periodo))
    End Function

    ''' <summary>
    ''' Retorna um valor percentual com a taxa de notas indicadas dadas em relação ás todasNotas indicadas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="notas"></param>
    ''' <param name="todasNotas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String(), todasNotas As String()) As Double
        ' The denominator counts only the rates listed in todasNotas, so rates outside it are left
        ' out of the base.
        Return Utils.Percent(ContaTotalNotas(students, periodo, notas), ContaTotalNotas(students, periodo, todasNotas))
    End Function

    <Extension()>
    Public Function PercentagemNotas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String(), todasNotas As String(), idTurma As String) As Double
        ' Both counts are limited to the class idTurma.
        Return Utils.Percent(ContaTotalNotas(students, periodo, notas, idTurma), ContaTotalNotas(students, periodo, todasNotas, idTurma))
    End Function

    <Extension()>
    Public Function PercentagemNotas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum, notas As String()) As Double
        Return Utils.Percent(ContaTotalNotas(students, periodo, disciplina, notas), ContaTotalNotas(students, periodo, disciplina))
    End Function

    ''' <summary>
    ''' Retorna o percentual de notas dadas em relação ás notas dadas possiveis, para um determinado módulo da disciplina
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="disciplina"></param>
    ''' <param name="codModulo"></param>
    ''' <param name="periodo"></param>
    ''' <param name="notas"></param>
    ''' <param name="todasNotas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemNotas(students As IEnumerable(Of Student), disciplina As String, codModulo As String, periodo As PeriodsEnum, notas As String(), todasNotas As String()) As Double
        Return Utils.Percent(ContaTotalNotas(students, periodo, disciplina, codModulo, notas), ContaTotalNotas(students, periodo, disciplina, codModulo, todasNotas))
    End Function

    <Extension()>
    Public Function PercentagemNotas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum, notas As String(), todasNotas As String()) As Double
        Return Utils.Percent(ContaTotalNotas(students, periodo, disciplina, notas), ContaTotalNotas(students, periodo, disciplina, todasNotas))
    End Function

    <Extension()> Public Function ComNotas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum, notas As String()) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.CountRatesAlunoDisciplina(periodo, notas, disciplina) > 0)
    End Function
    <Extension()>
    Public Function ComTotalNotasIgualA(students As IEnumerable(Of Student), periodo As PeriodsEnum, totalNotas As Integer, notas As String()) As IEnumerable(Of Student)
        ' Exact match: totalNotas = 0 selects students with none of notas in the period.
        Return students.Where(Function(x) x.CountRatesAluno(periodo, notas) = totalNotas)
    End Function

    ''' <summary>
    ''' Retorna os alunos que têm mais notas das indicadas do que o total indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="totalNotas"></param>
    ''' <param name="notas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComTotalNotasSuperiorA(students As IEnumerable(Of Student), periodo As PeriodsEnum, totalNotas As Integer, notas As String()) As IEnumerable(Of Student)
        ' Strictly greater than totalNotas.
        Return students.Where(Function(x) x.CountRatesAluno(periodo, notas) > totalNotas)
    End Function

    <Extension()>
    Public Function PercentagemNotasPositivas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As Double
        ' The numerator counts students for whom PositiveRate holds and the denominator counts
        ' rates. With 10 students holding 2 rates each in the discipline and 6 positive students,
        ' this is Percent(6, 20).
        Return Utils.Percent(students.Where(Function(x) x.PositiveRate(disciplina, periodo)).Count(), students.Sum(Function(x) x.ContaNotasDisciplina(periodo, disciplina)))
    End Function

    <Extension()>
    Public Function PercentagemNotasNegativas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As Double
        ' Same units as the positive version: students with a negative rate over the total number
        ' of discipline rates.
        Return Utils.Percent(students.Where(Function(x) x.NegativeRate(disciplina, periodo)).Count(), students.Sum(Function(x) x.ContaNotasDisciplina(periodo, disciplina)))
    End Function

    <Extension()>
    Public Function ContaNotasPositivasDisciplina(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As Double
        Return students.Where(Function(x) x.PositiveRate(disciplina, periodo)).Count()
    End Function
    <Extension()>
    Public Function ContaNotasNegativasDisciplina(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As Double
        Return students.Where(Function(x) x.NegativeRate(disciplina, periodo)).Count()
    End Function

    <Extension()>
    Public Function PercentagemComNotas(students As IEnumerable(Of Student), p As PeriodsEnum, notas As String()) As Double
        ' students is enumerated twice, once through ComNotas and once directly, so it has to be a
        ' sequence that can be read more than once. Both counts are by distinct Number.
        Return Utils.Percent(ComNotas(students, p, notas).CountDistinct, students.CountDistinct)
    End Function

    <Extension()>
    Public Function PercentagemComNotas(students As IEnumerable(Of Student), disciplina As String, p As PeriodsEnum, notas As String(), todasNotas As String()) As Double
        ' The denominator is distinct students with any of todasNotas in the discipline, not the
        ' whole list.
        Return Utils.Percent(ComNotas(students, disciplina, p, notas).CountDistinct, ComNotas(students, disciplina, p, todasNotas).CountDistinct)
    End Function
    <Extension()>
    Public Function PercentagemComNotasIgualA(students As IEnumerable(Of Student), p As PeriodsEnum, totalNotas As Integer, notas As String()) As Double
        ' The denominator is every distinct student passed in, including those with none of notas.
        Return Utils.Percent(ComTotalNotasIgualA(students, p, totalNotas, notas).CountDistinct,
                             students.CountDistinct)
    End Function

    <Extension()>
    Public Function PercentagemComNotasSuperiorA(students As IEnumerable(Of Student), p As PeriodsEnum, totalNotas As Integer, notas As String()) As Double
        Return Utils.Percent(ComTotalNotasSuperiorA(students, p, totalNotas, notas).CountDistinct,
                             students.CountDistinct)
    End Function
    ''' <summary>
    ''' Retorna as disciplinas cuja percentagem da disciplina x dada as notas indicadas seja superior à percentagem passada
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="disciplinas"></param>
    ''' <param name="periodo"></param>
    ''' <param name="percentagem"></param>
    ''' <param name="notas"></param>
    ''' <param name="todasNotas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemComNotasDisciplinaSuperiorA(students As IEnumerable(Of Student), disciplinas As String(), periodo As PeriodsEnum, percentagem As Double, notas As String(), todasNotas As String()) As Dictionary(Of String, Double)
        Dim d As New Dictionary(Of String, Double)

        For Each disciplina In disciplinas
            ' Like the Disciplina overload below, distinct students over distinct students: 12 with
            ' one of notas among 25 with one of todasNotas give Percent(12, 25), however many rates
            ' each holds.
            Dim percentDisciplina = Utils.Percent(ComNotas(students, disciplina, periodo, notas).CountDistinct,
                                            ComNotas(students, disciplina, periodo, todasNotas).CountDistinct)
            ' Strictly greater, so a discipline exactly at percentagem is left out. Indexer
            ' assignment means a repeated discipline name overwrites its entry instead of
            ' throwing.
            If percentDisciplina > percentagem Then
                d(disciplina) = percentDisciplina
            End If
        Next

        Return d
    End Function

    <Extension()>
    Public Function PercentagemComNotasDisciplinasSuperiorA(students As IEnumerable(Of Student), disciplinas As Disciplina(), periodo As PeriodsEnum, percentagem As Double, notas As String(), todasNotas As String()) As Dictionary(Of Disciplina, Double)
        Dim d As New Dictionary(Of Disciplina, Double)

        For Each disciplina In disciplinas
            ' Both sides count distinct students by Number: those with one of notas over those
            ' with any of todasNotas in the discipline.
            Dim percentDisciplina = Utils.Percent(ComNotas(students, disciplina.Nome, periodo, notas).CountDistinct,
                                            ComNotas(students, disciplina.Nome, periodo, todasNotas).CountDistinct)
            ' Strictly greater than percentagem. The Disciplina objects are the keys, so repeated
            ' disciplines collapse only if Disciplina's equality says they are the same.
            If percentDisciplina > percentagem Then
                d(disciplina) = percentDisciplina
            End If
        Next

        Return d
    End Function

    <Extension()>
    Public Function ContaFaltas(students As IEnumerable(Of Student), types As AbsenceTypeEnum(), dataInicio As DateTime, dataFim As DateTime, disciplina As String) As Integer
        ' The final argument to CountAbsences is always Nothing here.
        Return students.Sum(Function(x) x.CountAbsences(disciplina, dataInicio, dataFim, types, Nothing))
    End Function

    <Extension()>
    Public Function ContaFaltas(students As IEnumerable(Of Student), types As AbsenceTypeEnum(), dataInicio As DateTime, dataFim As DateTime, disciplina As String, codModulo As String) As Integer
        Return students.Sum(Function(x) x.CountAbsences(disciplina, codModulo, dataInicio, dataFim, types, Nothing))
    End Function
    ''' <summary>
    ''' Retorna o numero total de aulas dadas de uma disciplina e modulo, sem se preocupar o período
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplina"></param>
    ''' <param name="codModulo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ContaFaltas(students As IEnumerable(Of Student), types As AbsenceTypeEnum(), disciplina As String, codModulo As String) As Integer
        ' No date range is applied, so absences from any date are summed.
        Return students.Sum(Function(x) x.CountAbsences(disciplina, codModulo, types, Nothing))
    End Function

    ''' <summary>
    ''' Retorna uma lista de tuplos com as disciplinas e modulos e respectivos alunos
    ''' que atingiram limites de faltas para o período indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="limites"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplinasQueContam"></param>
    ''' <param name="idsFaltasIgnorar">Lista com códigos de faltas a ignorar, por serem maiores que a data fim do período ou então disciplinas duplicadas a ignorar que as faltas sejam computadas numa e não noutra</param>
    ''' <returns></returns>
    <Extension()>
    Public Function QueAtingiramLimiteDeFaltasAsTuple(students As IEnumerable(Of Student), limites As Dictionary(Of String, Integer), types As AbsenceTypeEnum(), disciplinasQueContam As String(), dataMin As DateTime, dataMax As DateTime, Optional idsFaltasIgnorar As List(Of Integer) = Nothing) As List(Of Tuple(Of String, String, List(Of String)))
        Return QueAtingiramLimiteDeFaltas(students, limites, types, disciplinasQueContam, dataMin, dataMax, idsFaltasIgnorar).Select(Function(x) x.ToTupleDisciplina).ToList
    End Function

    ''' <summary>
    ''' Retorna uma lista de tuplos com as disciplinas e módulos e respectivos alunos
    ''' que atingiram metade limites de faltas para o período indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="limites"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplinasQueContam"></param>
    ''' <param name="idsFaltasIgnorar">Lista com códigos de faltas a ignorar, por serem maiores que a data fim do período ou então disciplinas duplicadas a ignorar que as faltas sejam computadas numa e não noutra</param>
    ''' <returns></returns>
    <Extension()>
    Public Function QueAtingiramMetadeLimiteDeFaltasAsTuple(students As IEnumerable(Of Student), limites As Dictionary(Of String, Integer), types As AbsenceTypeEnum(), disciplinasQueContam As String(), dataMin As DateTime, dataMax As DateTime, Optional idsFaltasIgnorar As List(Of Integer) = Nothing) As List(Of Tuple(Of String, String, List(Of String)))
        Return QueAtingiramMetadeLimiteDeFaltas(students, limites, types, disciplinasQueContam, dataMin, dataMax, idsFaltasIgnorar).Select(Function(x) x.ToTupleDisciplina).ToList
    End Function

    ''' <summary>
    ''' retorna os alunos e respectivo limite de faltas com ua disciplina e módulo que ultrapassaram ou atingiram os limites
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="limites"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplinasQueContam"></param>
    ''' <param name="dataMin"></param>
    ''' <param name="dataMax"></param>
    ''' <param name="idsFaltasIgnorar">Lista com códigos de faltas a ignorar, por serem maiores que a data fim do período ou então disciplinas duplicadas a ignorar que as faltas sejam computadas numa e não noutra</param>
    ''' <returns></returns>
    <Extension()>
    Function QueAtingiramUltrapassaramLimitesDeFaltas(students As IEnumerable(Of Student), limites As Dictionary(Of String, Integer), types As AbsenceTypeEnum(), disciplinasQueContam As String(), dataMin As DateTime, dataMax As DateTime, Optional idsFaltasIgnorar As List(Of Integer) = Nothing) As List(Of AtingiuLimitesFaltasAluno)

        ' One entry per student, kept only when at least one discipline reached a limit.
        Return students.Select(Function(alu) New AtingiuLimitesFaltasAluno With {
                  .Aluno = alu,
                  .Faltas = alu.GetDisciplineLimitesAtingidos(dataMin, dataMax, types, limites, disciplinasQueContam, idsFaltasIgnorar)
                }).Where(Function(x) x.Faltas.Any).ToList
    End Function
    ''' <summary>
    ''' Retorna os alunos e respectivo limite de faltas com uma disciplina e módulo que atingiram ou ultrapassaram o limite máximo
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="limites"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplinasQueContam"></param>
    ''' <param name="dataMin"></param>
    ''' <param name="dataMax"></param>
    ''' <param name="idsFaltasIgnorar">Lista com códigos de faltas a ignorar, por serem maiores que a data fim do período ou então disciplinas duplicadas a ignorar que as faltas sejam computadas numa e não noutra</param>
    ''' <returns></returns>
    <Extension()>
    Public Function QueAtingiramLimiteDeFaltas(students As IEnumerable(Of Student), limites As Dictionary(Of String, Integer), types As AbsenceTypeEnum(), disciplinasQueContam As String(), dataMin As DateTime, dataMax As DateTime, Optional idsFaltasIgnorar As List(Of Integer) = Nothing) As List(Of AtingiuLimitesFaltasAluno)

        ' Shares its body with the half-limit variant and differs only in the LimiteFaltasTipo
        ' passed.
        Return QueAtingiramLimitesDeFaltas(students, LimiteFaltasTipo.AtingiuUltrapassouLimite, limites, types, disciplinasQueContam, dataMin, dataMax, idsFaltasIgnorar)
    End Function
    ''' <summary>
    ''' Retorna os alunos e respectivo limite de faltas com uma disciplina e módulo que atingiram metade do limite máximo
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="limites"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplinasQueContam"></param>
    ''' <param name="dataMin"></param>
    ''' <param name="dataMax"></param>
    ''' <param name="idsFaltasIgnorar">Lista com códigos de faltas a ignorar, por serem maiores que a data fim do período ou então disciplinas duplicadas a ignorar que as faltas sejam computadas numa e não noutra</param>
    ''' <returns></returns>
    <Extension()>
    Public Function QueAtingiramMetadeLimiteDeFaltas(students As IEnumerable(Of Student), limites As Dictionary(Of String, Integer), types As AbsenceTypeEnum(), disciplinasQueContam As String(), dataMin As DateTime, dataMax As DateTime, Optional idsFaltasIgnorar As List(Of Integer) = Nothing) As List(Of AtingiuLimitesFaltasAluno)

        Return QueAtingiramLimitesDeFaltas(students, LimiteFaltasTipo.AtingiuUltrapassouMetade, limites, types, disciplinasQueContam, dataMin, dataMax, idsFaltasIgnorar)
    End Function

    ''' <summary>
    ''' Retorna os alunos e respectivo limite de faltas com uma disciplina e módulo que atingiram ou ultrapassaram os limites
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="limites"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplinasQueContam"></param>
    ''' <param name="dataMin"></param>
    ''' <param name="dataMax"></param>
    ''' <param name="idsFaltasIgnorar">Lista com códigos de faltas a ignorar, por serem maiores que a data fim do período ou então disciplinas duplicadas a ignorar que as faltas sejam computadas numa e não noutra</param>
    ''' <returns></returns>
    <Extension()>
    Private Function QueAtingiramLimitesDeFaltas(students As IEnumerable(Of Student), tipo As LimiteFaltasTipo, limites As Dictionary(Of String, Integer), types As AbsenceTypeEnum(), disciplinasQueContam As String(), dataMin As DateTime, dataMax As DateTime, Optional idsFaltasIgnorar As List(Of Integer) = Nothing) As List(Of AtingiuLimitesFaltasAluno)
        ' Students with no discipline at the requested limit type are dropped, so an empty input
        ' or no hits gives an empty list.
        Return students.Select(Function(alu) New AtingiuLimitesFaltasAluno With {
                  .Aluno = alu,
                  .Faltas = alu.GetDisciplineLimite(tipo, dataMin, dataMax, types, limites, disciplinasQueContam, idsFaltasIgnorar)
                }).Where(Function(x) x.Faltas.Any).ToList
    End Function
    ''' <summary>
    ''' Retorna os alunos e respectivo limite de faltas com uma disciplina com o módulo que atingiram ou ultrapassaram o limite máximo
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="limites"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplinasQueContam"></param>
    ''' <param name="dataMin"></param>
    ''' <param name="dataMax"></param>
    ''' <param name="idsFaltasIgnorar">Lista com códigos de faltas a ignorar, por serem maiores que a data fim do período ou então disciplinas duplicadas a ignorar que as faltas sejam computadas numa e não noutra</param>
    ''' <returns></returns>
    <Extension()>
    Public Function QueAtingiramLimiteDeFaltasModulo(students As IEnumerable(Of Student), limites As List(Of LimitesFaltasDisciplinaModulo), types As AbsenceTypeEnum(), disciplinasQueContam As String(), dataMin As DateTime, dataMax As DateTime, Optional idsFaltasIgnorar As List(Of Integer) = Nothing) As List(Of AtingiuLimitesFaltasAluno)

        Return students.Select(Function(alu) New AtingiuLimitesFaltasAluno With {
                  .Aluno = alu,
                  .Faltas = alu.GetDisciplineModuloLimite(dataMin, dataMax, types, limites, disciplinasQueContam, idsFaltasIgnorar)
                }).Where(Function(x) x.Faltas.Any).ToList
    End Function
    ''' <summary>
    ''' Retorna os alunos e respectivo limite de faltas com uma disciplina com o módulo que atingiram metade do limite máximo
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="limites"></param>
    ''' <param name="types"></param>
    ''' <param name="disciplinasQueContam"></param>
    ''' <param name="dataMin"></param>
    ''' <param name="dataMax"></param>
    ''' <param name="idsFaltasIgnorar">Lista com códigos de faltas a ignorar, por serem maiores que a data fim do período ou então disciplinas duplicadas a ignorar que as faltas sejam computadas numa e não noutra</param>
    ''' <returns></returns>
    <Extension()>
    Public Function QueAtingiramMetadeLimiteDeFaltasModulo(students As IEnumerable(Of Student), limites As List(Of LimitesFaltasDisciplinaModulo), types As AbsenceTypeEnum(), disciplinasQueContam As String(), dataMin As DateTime, dataMax As DateTime, Optional idsFaltasIgnorar As List(Of Integer) = Nothing) As List(Of AtingiuLimitesFaltasAluno)

        Return students.Select(Function(alu) New AtingiuLimitesFaltasAluno With {
                  .Aluno = alu,
                  .Faltas = alu.GetDisciplineModuloMetadeLimite(dataMin, dataMax, types, limites, disciplinasQueContam, idsFaltasIgnorar)
                }).Where(Function(x) x.Faltas.Any).ToList
    End Function


    <Extension()>
    Public Function MediaNotasNumericas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum, notas As String()) As Double
        Dim cc = GetNotasNumericasToArray(students, periodo, disciplina, notas)
        ' This overload alone returns 0 when no rate is left after filtering. The other averages
        ' pass a possibly empty array straight to Mean.
        Return If(cc.Count = 0, 0, cc.Mean())
    End Function
    ''' <summary>
    ''' Retorna a média numéricas dos alunos para uma disciplina e período.
    ''' Se não foi passado o código do módulos, são contadas as notas de todos os módulos dessa disciplina,
    ''' isto é, estamos a considerar que um aluno matriculado em diferentes módulos vai ter apenas uma nota, 
    ''' agregando as suas notas em diferentes módulos.
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="disciplina"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function MediaNotasNumericas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As Double
        Return GetNotasNumericasToArray(students, periodo, disciplina).Mean()

    End Function

    ''' <summary>
    ''' Retorna a média numéricas dos alunos para uma disciplina, módulo e período.
    ''' Se não for passado o código do módulo, iremos contabilizar as notas de todos os módulos.
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="disciplina"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function MediaNotasNumericas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum, codModulo As String) As Double
        Return GetNotasNumericasToArray(students, periodo, disciplina, codModulo).Mean()

    End Function
    ''' <summary>
    ''' Retorna a media de todas disciplinas do periodo passado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function MediaNotasNumericas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Double
        Return GetNotasNumericasToArray(students, periodo).Mean()

    End Function
    ''' <summary>
    ''' Retorna a media de todas disciplinas do periodo passado para as notas numéricas passadas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function MediaNotasNumericas(students As IEnumerable(Of Student), periodo As PeriodsEnum, notas As String()) As Double
        Return GetNotasNumericasToArray(students, periodo, notas).Mean()
    End Function
    ''' <summary>
    ''' Retorna a media de todas disciplinas do periodo passado ignorando as disciplinas a ser ignoradas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function MediaNotasNumericasIgnoraDisciplinas(students As IEnumerable(Of Student), periodo As PeriodsEnum, disciplinasToIgnore As String()) As Double
        Return GetNotasNumericasIgnoraDisciplinasToArray(students, periodo, disciplinasToIgnore).Mean()

    End Function
    <Extension()>
    Public Function GetNotasNumericasToArray(students As IEnumerable(Of Student), p As PeriodsEnum, notas As String()) As Double()
        ' Each Double is matched through ToString(), which uses the current culture. 14.0 becomes
        ' "14" and so needs "14" in notas, not "14.0"; under a comma-decimal culture 14.5 becomes
        ' "14,5". The strings in notas must be written the same way or the rate is dropped.
        Return GetNotasNumericasToArray(students, p).Where(Function(x) notas.Contains(x.ToString)).ToArray
    End Function
    <Extension()>
    Public Function GetNotasNumericasToArray(students As IEnumerable(Of Student), p As PeriodsEnum) As Double()
        Return students.SelectMany(Function(x) x.RatesToDoubleArray(p, True)).ToArray
    End Function
    ''' <summary>
    ''' Retorna todas as notas numéricas de todas as disciplinas desse periodo ignorando as disciplinas desse período se existirem
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <param name="disciplinasToIgnore"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetNotasNumericasIgnoraDisciplinasToArray(students As IEnumerable(Of Student), p As PeriodsEnum, disciplinasToIgnore As String()) As Double()
        Return students.SelectMany(Function(x) x.RatesToDoubleArray(p, True, disciplinasToIgnore)).ToArray
    End Function

    ''' <summary>
    ''' Retorna todas as notas numericas de uma determinada disciplina desse período
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <param name="disciplina"></param>
    ''' <param name="codModulo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetNotasNumericasToArray(students As IEnumerable(Of Student), p As PeriodsEnum, disciplina As String, codModulo As String) As Double()
        Return students.SelectMany(Function(x) x.RatesToDoubleArray(p, disciplina, codModulo)).ToArray
    End Function

    ''' <summary>
    ''' Retorna todas as notas numéricas de uma determinada disciplina desse período, independemente do módulo
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <param name="disciplina"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetNotasNumericasToArray(students As IEnumerable(Of Student), p As PeriodsEnum, disciplina As String) As Double()
        Return GetNotasNumericasToArray(students, p, disciplina, "")
    End Function

    ''' <summary>
    ''' Retorna as notas numéricas de uma determinada disciplina desse período que constam das notas indicadas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <param name="disciplina"></param>
    ''' <param name="notas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function GetNotasNumericasToArray(students As IEnumerable(Of Student), p As PeriodsEnum, disciplina As String, notas As String()) As Double()
        ' Matches through Double.ToString() under the current culture, as the period-wide overload
        ' does, so the entries in notas must be written the way that formatting produces them.
        Return GetNotasNumericasToArray(students, p, disciplina).Where(Function(x) notas.Contains(x.ToString)).ToArray
    End Function

    <Extension()>
    Public Function GetMinMaxNotasNumericas(students As IEnumerable(Of Student), p As PeriodsEnum) As Tuple(Of Double, Double)
        ' Every numeric rate of the period from every student is gathered before min and max are
        ' taken.
        Dim l As List(Of Double) = students.SelectMany(Function(x) x.RatesToDoubleArray(p, True)).ToList
        If Not l.Any Then
            ' With no rates the result is (0, 0), so a 0 minimum cannot by itself tell "no rates"
            ' apart from a real 0.
            Return Tuple.Create(0.0, 0.0)
        Else
            Return Tuple.Create(l.Min(), l.Max)
        End If
    End Function

    ''' <summary>
    ''' Retorna o percentual de notas positivas num período
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemNotasPositivas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Double
        ' Positive rates over every rate of the period, both counted as rates.
        Return Utils.Percent(SomaTotalNotasPositivas(students, periodo), ContaTotalNotas(students, periodo))
    End Function

    ''' <summary>
    ''' Retorna o percentual de alunos com notas positivas num período
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemComPositivas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Double
        ' Both sides count distinct students: those with a positive rate over those with any rate
        ' in the period. With 20 students holding 8 rates each, 15 of them with a positive rate:
        ' Percent(15, 20).
        Return Utils.Percent(TotalAlunosComNotasPositivas(students, periodo), students.Where(Function(x) x.CountRatesAluno(periodo) > 0).CountDistinct)
    End Function
    <Extension()>
    Public Function PercentagemComPositivas(students As IEnumerable(Of Student), periodo As PeriodsEnum, disciplina As String) As Double
        ' Distinct students with a positive rate in the discipline over distinct students with any
        ' rate in it, so a student with several module rates counts once on each side.
        Return Utils.Percent(TotalAlunosComNotasPositivas(students, disciplina, periodo), students.Where(Function(x) x.ContaNotasDisciplina(periodo, disciplina) > 0).CountDistinct)
    End Function

    ''' <summary>
    ''' Retorna o total das notas positivas num periodo
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function SomaTotalNotasPositivas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Integer
        ' The count for the period is read with a plain index on periodo. Unlike the Try(periodo,
        ' 0) lookups further down, no default is supplied if that period is absent from the
        ' result.
        Return students.Sum(Function(x) x.CountPositivesRates({periodo})(periodo))
    End Function

    <Extension()>
    Public Function ComPositivas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.PositiveRate(disciplina, periodo))
    End Function
    ''' <summary>
    ''' Retorna os alunos com notas positivas num período
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComPositivas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.PositiveRate(periodo))
    End Function

    ''' <summary>
    ''' retorna o número de alunos com notas positivas num período
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function TotalAlunosComNotasPositivas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Double
        Return ComPositivas(students, periodo).CountDistinct
    End Function
    <Extension()>
    Public Function TotalAlunosComNotasPositivas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As Double
        Return ComPositivas(students, disciplina, periodo).CountDistinct
    End Function

    <Extension()>
    Public Function PercentagemSucesso(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Double
        ' Each discipline with a positive rate counts once, over every rate the student has in the
        ' period.
        Dim totalPositivas = students.SelectMany(Function(x) x.GetDisciplinasComPositiva(periodo)).Count
        Dim total = students.SelectMany(Function(x) x.GetRatesAluno(periodo)).Count
        Return Utils.Percent(totalPositivas, total)
    End Function

    ''' <summary>
    ''' Retorna o total das notas negativas de um periodo
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function SomaTotalNotasNegativas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Integer
        ' Direct index on periodo with no default, in contrast to the Try(periodo, 0) reads used
        ' by the ComTotalNegativas filters.
        Return students.Sum(Function(x) x.CountNegativeRates({periodo})(periodo))
    End Function

    ''' <summary>
    ''' Retorna o percentual de notas negativas num dado periodo
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemNotasNegativas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Double
        Return Utils.Percent(SomaTotalNotasNegativas(students, periodo), ContaTotalNotas(students, periodo))
    End Function

    <Extension()>
    Public Function PercentagemNegativasDisciplinaSuperiorA(students As IEnumerable(Of Student), disciplinas As String(), periodo As PeriodsEnum, percentagem As Double) As Dictionary(Of String, Double)
        Dim d As New Dictionary(Of String, Double)

        For Each disciplina In disciplinas
            ' Distinct students with a negative in the discipline over distinct students with a
            ' rate in it, so a student with two rates counts once on each side.
            Dim percentDisciplina = Utils.Percent(TotalComNegativas(students, disciplina, periodo),
                                            students.Where(Function(x) x.ContaNotasDisciplina(periodo, disciplina) > 0).CountDistinct)
            ' Strictly greater; a discipline exactly at percentagem is not reported, and a
            ' repeated name overwrites its entry.
            If percentDisciplina > percentagem Then
                d(disciplina) = percentDisciplina
            End If
        Next

        Return d
    End Function
    ''' <summary>
    ''' Retorna a percentagem de alunos que tiveram exatamente um determinado número de negativas no período
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemComNegativas(students As IEnumerable(Of Student), p As PeriodsEnum, numeroNegativas As Integer) As Double
        ' Exact number of negatives per student, over all distinct students passed in; 0 gives the
        ' share with no negatives.
        Return Utils.Percent(ComTotalNegativasIgual(students, p, numeroNegativas).CountDistinct,
                             students.CountDistinct)
    End Function

    ''' <summary>
    ''' Retorna a percentagem de alunos que têm mais do que o número de negativas indicadas 
    ''' durante o período indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <param name="numeroNegativas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function PercentagemComNegativasSuperiorA(students As IEnumerable(Of Student), p As PeriodsEnum, numeroNegativas As Integer) As Double
        ' Strictly greater than numeroNegativas, over all distinct students.
        Return Utils.Percent(ComTotalNegativasSuperiorA(students, p, numeroNegativas).CountDistinct,
                             students.CountDistinct)
    End Function

    <Extension()>
    Public Function ComNegativas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.NegativeRate(disciplina, periodo))
    End Function

    ''' <summary>
    ''' Retorna todos os alunos com pelo menos uma nota negativa
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComNegativas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.ComNegativas(periodo))
    End Function

    ''' <summary>
    ''' Retorna todos os alunos sem notas negativas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function SemNegativas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.SemNegativas(periodo))
    End Function
    ''' <summary>
    ''' Retorna o total de alunos sem notas negativas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function TotalSemNegativas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Integer
        Return SemNegativas(students, periodo).CountDistinct()
    End Function

    <Extension()>
    Public Function TotalComNegativas(students As IEnumerable(Of Student), disciplina As String, periodo As PeriodsEnum) As Integer
        Return ComNegativas(students, disciplina, periodo).CountDistinct()
    End Function

    <Extension()>
    Public Function TotalComNegativas(students As IEnumerable(Of Student), periodo As PeriodsEnum) As Integer
        Return ComNegativas(students, periodo).CountDistinct()
    End Function

    ''' <summary>
    ''' Retorna todos os alunos que tiveram simultaneamente negativas em determinados disciplinas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="p"></param>
    ''' <param name="disciplinas"></param>
    ''' <param name="numeroDeDisciplinas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComNegativasSimultaneas(students As IEnumerable(Of Student), p As PeriodsEnum, disciplinas As String(), numeroDeDisciplinas As Integer) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.NegtiveRates(disciplinas, p, numeroDeDisciplinas))
    End Function

    ''' <summary>
    ''' Retorna todos os alunos que tiveram um determinado número de notas negativas e numéricas em num período para as disciplinas especificadas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="numeroNegativas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComTotalNegativasNumericasIgualA(students As IEnumerable(Of Student), periodo As PeriodsEnum, numeroNegativas As Integer, disciplinas As String()) As IEnumerable(Of Student)
        ' Try(periodo, 0) treats a student with no entry for the period as having zero, so
        ' numeroNegativas = 0 also selects students with no rates at all in the period.
        Return students.Where(Function(x) x.CountNegativeRatesAndNumericRates(disciplinas, {periodo}).[Try](periodo, 0) = numeroNegativas)
    End Function

    ''' <summary>
    ''' Retorna todos os alunos que tiveram um determinado número de notas negativas e numéricas
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="numeroNegativas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComTotalNegativasNumericasIgualA(students As IEnumerable(Of Student), periodo As PeriodsEnum, numeroNegativas As Integer) As IEnumerable(Of Student)
        Return students.Where(Function(x) x.CountNegativeRatesAndNumericRates({periodo}).[Try](periodo, 0) = numeroNegativas)
    End Function
    ''' <summary>
    ''' Retorna os alunos que têm negativas e numéricas no período indicado na quantidade superior especificada
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="numeroNegativas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComTotalNegativasNumericasSuperiorA(students As IEnumerable(Of Student), periodo As PeriodsEnum, numeroNegativas As Integer) As IEnumerable(Of Student)
        ' Strictly greater than numeroNegativas; a missing period reads as 0.
        Return students.Where(Function(x) x.CountNegativeRatesAndNumericRates({periodo}).[Try](periodo, 0) > numeroNegativas)
    End Function
    <Extension()>
    Public Function ComTotalNegativasIgual(students As IEnumerable(Of Student), periodo As PeriodsEnum, numeroNegativas As Integer) As IEnumerable(Of Student)
        ' Exact match with a 0 default. Asking for 0 returns every student whose count for the
        ' period is 0 or missing.
        Return students.Where(Function(x) x.CountNegativeRates({periodo}).[Try](periodo, 0) = numeroNegativas)
    End Function

    ''' <summary>
    ''' Retorna os alunos que têm mais negativas do que o número indicado, no período indicado
    ''' </summary>
    ''' <param name="students"></param>
    ''' <param name="periodo"></param>
    ''' <param name="numeroNegativas"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ComTotalNegativasSuperiorA(students As IEnumerable(Of Student), periodo As PeriodsEnum, numeroNegativas As Integer) As IEnumerable(Of Student)
        ' Strictly greater. A student with no entry for the period counts as 0 and is selected
        ' only when numeroNegativas is negative.
        Return students.Where(Function(x) x.CountNegativeRates({periodo}).[Try](periodo, 0) > numeroNegativas)
    End Function

    <Extension()>
    Public Function MergeNotas(students As IEnumerable(Of Student), periodos As PeriodsEnum()) As Dictionary(Of String, List(Of String))
        Dim notasComMerge As New Dictionary(Of String, List(Of String))
        For Each p In periodos
            ' Distinct runs before empty rates are removed, and the sort is textual. "10" orders
            ' before "9" because the comparison is character by character.
            Dim l = students.SelectMany(Function(x) x.GetRatesAluno(p)).Distinct.Where(Function(x) Not Utils.ISEmptyRate(x)).OrderBy(Function(x) x).ToList
            For Each z In l
                ' The key is the rate itself, so the contains check only stops the same rate being
                ' added twice when it recurs in a later period.
                If notasComMerge.ContainsKey(z) Then
                    If Not notasComMerge(z).Contains(z) Then notasComMerge(z).Add(z)
                Else
                    ' The result maps every distinct non-empty rate found in any of the periods to
                    ' a one-item list holding that same rate.
                    notasComMerge(z) = New String() {z}.ToList
                End If
            Next
        Next
        Return notasComMerge
    End Function

End Module
