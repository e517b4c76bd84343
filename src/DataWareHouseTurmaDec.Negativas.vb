' Computes class-level grade statistics for one class, a period and a teaching type: counts of
' grades matching exam-type codes, per-student counts of negative subjects against thresholds,
' success and failure percentages, and averages. Nearly every public method starts from a student
' set supplied by the shared base helpers (DaAlunosTurma, DaAlunosAvaliadosTurma,
' DaAlunosTurmaGenero, DaAlunosTurmaGeneroComSituacaoMatricula or the habilitation filters), then
' filters each student's grades with LINQ. Percentages and ratios combine two counts from this
' file and pass them to Utils.Percent or Utils.Divid. Methods come in parallel variants that
' differ only in the student source (all class students versus assessed ones, by gender), in the
' threshold comparison (=, >= or >), or in counting only numeric grades.
Imports DW.Entities
Imports DW.Entities.Disciplines.Decorators
Imports DW.Entities.Escola
Imports DW.Enumerations
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Statistical

Partial Public Class DataWareHouseTurmaDec
    Inherits WareHouse

    ''' <summary>
    ''' Diferente da Escola aqui so conta os Submetidos ou Reavaliados positivamente
    ''' </summary>
    Public Function ContaNotasTurmaDisciplina(idTurma As String, disciplina As String,
                                             periodo As PeriodsEnum, notas As String(),
                                             tipo As TipoEnsino) As Integer
        ' Flattens every student's grades for the subject and period, then keeps a grade when it
        ' refers to any exam-type code in notas. An empty notas array gives 0, and a Nothing array
        ' makes Any throw. A student with two matching grades adds 2, so this counts grades, not
        ' students.
        Return DaAlunosTurma(idTurma, periodo, tipo).
            SelectMany(Function(x) x.DaNotas(periodo, disciplina)).
            Count(Function(n) notas.Any(Function(r) n.ReferentToTypeExam(r)))
    End Function

    ''' <summary>
    ''' Same grade count as ContaNotasTurmaDisciplina, but its student set comes from
    ''' DaAlunosAvaliadosTurma, so it pairs with ContaTotalNotasTurmaDisciplinaAlunosAvaliados as a
    ''' denominator.
    ''' </summary>
    Public Function ContaNotasTurmaDisciplinaAlunosAvaliados(idTurma As String,
                                                            disciplina As String,
                                                            periodo As PeriodsEnum,
                                                            notas As String(),
                                                            tipo As TipoEnsino) As Integer
        Return DaAlunosAvaliadosTurma(idTurma, periodo, tipo).
            SelectMany(Function(x) x.DaNotas(periodo, disciplina)).
            Count(Function(n) notas.Any(Function(r) n.ReferentToTypeExam(r)))
    End Function

    ''' <summary>
    ''' Counts only grades that are not absences, whose Classification passes IsNumeric, and that
    ''' match one of the exam-type codes; text grades and absences are excluded even if their exam
    ''' type matches.
    ''' </summary>
    Public Function ContaNotasNumericasTurmaDisciplina(idTurma As String,
                                               disciplina As String,
                                               periodo As PeriodsEnum,
                                               notas As String(),
                                               tipo As TipoEnsino) As Integer
        Return DaAlunosAvaliadosTurma(idTurma, periodo, tipo).
            SelectMany(Function(x) x.DaNotas(periodo, disciplina)).
            Count(Function(n) Not n.IsAbsent AndAlso IsNumeric(n.Classification) AndAlso notas.Any(Function(r) n.ReferentToTypeExam(r)))
    End Function

    ''' <summary>
    ''' Numerator and denominator both come from DaAlunosTurma, so the share is over all class
    ''' students' grades for the subject.
    ''' </summary>
    Public Function PercentagemNotasDisciplinaTurma(idTurma As String, disciplina As String,
                                                   periodo As PeriodsEnum, notas As String(),
                                                   tipo As TipoEnsino) As Double
        Return Utils.Percent(ContaNotasTurmaDisciplina(idTurma, disciplina, periodo, notas, tipo),
                             ContaTotalNotasTurmaDisciplina(idTurma, disciplina, periodo, tipo))
    End Function

    ''' <summary>
    ''' Both counts come from the assessed-students source, keeping numerator and denominator over
    ''' the same students.
    ''' </summary>
    Public Function PercentagemNotasDisciplinaTurmaAlunosAvaliados(idTurma As String, disciplina As String,
                                                    periodo As PeriodsEnum, notas As String(),
                                                    tipo As TipoEnsino) As Double
        Return Utils.Percent(ContaNotasTurmaDisciplinaAlunosAvaliados(idTurma, disciplina, periodo, notas, tipo),
                             ContaTotalNotasTurmaDisciplinaAlunosAvaliados(idTurma, disciplina, periodo, tipo))
    End Function

    ''' <summary>
    ''' The numerator counts only numeric, non-absent grades, but the denominator is the total for
    ''' assessed students, so with 20 grades of which 12 are numeric matches, Utils.Percent receives
    ''' 12 and 20.
    ''' </summary>
    Public Function PercentagemNotasNumericasDisciplinaTurmaAlunosAvaliados(idTurma As String, disciplina As String,
                                                    periodo As PeriodsEnum, notas As String(),
                                                    tipo As TipoEnsino) As Double
        Return Utils.Percent(ContaNotasNumericasTurmaDisciplina(idTurma, disciplina, periodo, notas, tipo),
                            ContaTotalNotasTurmaDisciplinaAlunosAvaliados(idTurma, disciplina, periodo, tipo))
    End Function

    ''' <summary>
    ''' Despite the average-style name this is a ratio of two counts: with 15 positive grades out of
    ''' 20, Utils.Divid receives 15 and 20.
    ''' </summary>
    Public Function MediaPositivasTurmaDisciplina(idTurma As String, disciplina As String,
                                                   periodo As PeriodsEnum, tipo As TipoEnsino) As Double
        Return Utils.Divid(ContaPositivasTurmaDisciplina(idTurma, disciplina, periodo, tipo),
                           ContaTotalNotasTurmaDisciplina(idTurma, disciplina, periodo, tipo)
                           )
    End Function

    ''' <summary>
    ''' Averages, across every subject of the period (DaNotas is called without a subject), the
    ''' scores of positive non-empty grades of the students whose habilitation is in h;
    ''' habilitacaoMaisAlta is passed unchanged to the student filter. Negative grades never enter
    ''' this mean.
    ''' </summary>
    Public Function MediaTurmaHabilitacao(idTurma As String,
                                          periodo As PeriodsEnum,
                                          h As HabEnum(),
                                          habilitacaoMaisAlta As Boolean,
                                          tipo As TipoEnsino) As Double
        Return DaAlunosComHabilitacaoTurma(idTurma, h, habilitacaoMaisAlta, periodo, tipo).SelectMany(
            Function(x) x.DaNotas(periodo).Where(Function(n) n.Positive And Not n.IsEmpty()).
                Select(Function(j) Utils.GetScoreFromString(j.Classification))
        ).Mean()
    End Function

    Public Function PercentagemSucessoTurmaHabilitacao(idTurma As String,
                                                       periodo As PeriodsEnum,
                                                       h As HabEnum(),
                                                       habilitacaoMaisAlta As Boolean,
                                                       tipo As TipoEnsino) As Double
        ' The student list is read once and reused for both passes below.
        Dim students As List(Of Student) = DaAlunosComHabilitacaoTurma(idTurma, h, habilitacaoMaisAlta, periodo, tipo)


        ' And evaluates both operands; only non-empty grades are counted, so empty grades affect
        ' neither count nor the denominator.
        Dim sucesso = students.SelectMany(Function(x) x.DaNotas(periodo).Where(Function(n) n.Positive And Not n.IsEmpty())).Count()

        Dim insucesso = students.SelectMany(Function(x) x.DaNotas(periodo).Where(Function(n) Not n.Positive And Not n.IsEmpty())).Count()

        ' Success share over non-empty grades only: with 18 positive and 6 negative, Utils.Percent
        ' receives 18 and 24.
        Return Utils.Percent(sucesso, sucesso + insucesso)

    End Function

    Public Function PercentagemInsucessoTurmaHabilitacao(idTurma As String,
                                                         periodo As PeriodsEnum,
                                                         h As HabEnum(),
                                                         habilitacaoMaisAlta As Boolean,
                                                         tipo As TipoEnsino) As Double

        ' The student set is read again for each count; both passes use the same filters as the
        ' success method so the two percentages share a denominator.
        Dim sucesso = DaAlunosComHabilitacaoTurma(idTurma, h, habilitacaoMaisAlta, periodo, tipo).
            SelectMany(Function(x) x.DaNotas(periodo).Where(Function(n) n.Positive And Not n.IsEmpty())).Count()
        Dim insucesso = DaAlunosComHabilitacaoTurma(idTurma, h, habilitacaoMaisAlta, periodo, tipo).
            SelectMany(Function(x) x.DaNotas(periodo).Where(Function(n) Not n.Positive And Not n.IsEmpty())).Count()
        ' Failures over the same total: with 18 positive and 6 negative, Utils.Percent receives 6
        ' and 24.
        Return Utils.Percent(insucesso, sucesso + insucesso)
    End Function

    Public Function ContaNegativasTurmaDisciplina(idTurma As String,
                                                  disciplina As String,
                                                  periodo As PeriodsEnum,
                                                  tipo As TipoEnsino) As Double
        ' Counts students, not grades: a student with a negative in the subject adds 1 whatever
        ' number of negative grades they have there.
        Return DaAlunosTurma(idTurma, periodo, tipo).
            Where(Function(a) a.TemNegativaDisciplina(periodo, disciplina)).
            Count()
    End Function

    Public Function ContaNegativasTurmaDisciplinaNivelAluno(idTurma As String,
                                                 disciplina As String,
                                                 periodo As PeriodsEnum,
                                                 tipo As TipoEnsino, nivel As LevelEnum) As Double
        ' Adds the level filter to the per-student negative check; both conditions must hold for a
        ' student to be counted.
        Return DaAlunosTurma(idTurma, periodo, tipo).
            Where(Function(a) a.TemNegativaDisciplina(periodo, disciplina) AndAlso a.EstaNoNivel(nivel)).
            Count()
    End Function

    Public Function ContaNegativasAlunosDisciplina(lPrcessos As List(Of String),
                                                   disciplina As String,
                                                   periodo As PeriodsEnum) As Double
        ' Works on the whole Students collection rather than a class, picking students whose
        ' Number appears in lPrcessos. Duplicate numbers in the list do not double-count, because
        ' the loop runs over students.
        Return Students.Where(Function(x) lPrcessos.Contains(x.Number)).
            Where(Function(x) x.TemNegativaDisciplina(periodo, disciplina)).
            Count()
    End Function

    Public Function GetDisciplinesNegativasTurmaDisciplina(idTurma As String,
                                                           periodo As PeriodsEnum,
                                                           numeroDeNegativas As Integer,
                                                           tipo As TipoEnsino
                                                           ) As List(Of Tuple(Of String, String, List(Of String)))
        ' Each tuple holds the student's Number, Nome and the names of subjects with a negative in
        ' the period.
        Dim lista As New List(Of Tuple(Of String, String, List(Of String)))

        For Each aluno In DaAlunosTurma(idTurma, periodo, tipo)
            Dim nomeNegativas As String() = aluno.GetDisciplinasComNegativa(periodo)
            ' Students with fewer negatives than the threshold are skipped; a threshold of 3 drops
            ' a student with 2, and a threshold of 0 or less keeps every student, including those
            ' with none.
            If nomeNegativas.Count < numeroDeNegativas Then
                Continue For
            End If
            lista.Add(New Tuple(Of String, String, List(Of String))(aluno.Number, aluno.Nome, nomeNegativas.ToList()))
        Next
        Return lista

    End Function
    ''' <summary>
    ''' Overload that passes disciplinas to GetDisciplinasComNegativa, so only negatives in those
    ''' subjects count toward the threshold and appear in the list.
    ''' </summary>
    Public Function GetDisciplinesNegativasTurmaDisciplina(idTurma As String,
                                                           periodo As PeriodsEnum,
                                                           numeroDeNegativas As Integer,
                                                           tipo As TipoEnsino,
                                                           disciplinas As String()) As List(Of Tuple(Of String, String, List(Of String)))
        Dim lista As New List(Of Tuple(Of String, String, List(Of String)))

        For Each aluno In DaAlunosTurma(idTurma, periodo, tipo)
            Dim nomeNegativas As String() = aluno.GetDisciplinasComNegativa(periodo, disciplinas)
            If nomeNegativas.Count < numeroDeNegativas Then
                Continue For
            End If
            lista.Add(New Tuple(Of String, String, List(Of String))(aluno.Number, aluno.Nome, nomeNegativas.ToList()))
        Next
        Return lista

    End Function

    Public Function ContaPositivasTurmaDisciplinaPorGenero(idTurma As String,
                                    disciplina As String,
                                    periodo As PeriodsEnum,
                                    g As GenderEnum, tipo As TipoEnsino) As Double
        ' The gender filter takes no period; periodo is used only when checking whether the
        ' student has a positive in the subject.
        Return DaAlunosTurmaGenero(idTurma, g, tipo).
            Where(Function(a) a.TemPositivaDisciplina(periodo, disciplina)).
            Count()
    End Function

    Public Function ContaNumeroNegativasSuperiorTurmaGenero(idTurma As String,
                                                    periodo As PeriodsEnum,
                                                    g As GenderEnum,
                                                    numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        ' Strict comparison: with numeroNegativas 2, a student with 3 negative subjects is counted
        ' and one with exactly 2 is not.
        Return DaAlunosTurmaGenero(idTurma, g, tipo).
            Where(Function(x) x.DisciplinasNegativa(periodo) > numeroNegativas).
            Count()
    End Function

    Public Function ContaNumeroNegativasNumericasSuperiorTurmaGenero(idTurma As String,
                                    periodo As PeriodsEnum,
                                    g As GenderEnum,
                                    numeroNegativas As Integer,
                                    tipo As TipoEnsino) As Integer

        ' Same strict threshold, but counting only negatives with numeric grades via
        ' DisciplinasNegativaNumerica.
        Return DaAlunosTurmaGenero(idTurma, g, tipo).
            Where(Function(x) x.DisciplinasNegativaNumerica(periodo) > numeroNegativas).
            Count()
    End Function

    Public Function ContaNumeroNegativasNumericasSuperiorTurmaGeneroAlunosAvaliados(idTurma As String,
                                    periodo As PeriodsEnum,
                                    g As GenderEnum,
                                    numeroNegativas As Integer,
                                    tipo As TipoEnsino) As Integer
        ' The student set here depends on the period, unlike the plain gender filter, which takes
        ' none.
        Return DaAlunosTurmaGeneroComSituacaoMatricula(idTurma, g, periodo, tipo).
                Where(Function(x) x.DisciplinasNegativaNumerica(periodo) > numeroNegativas).
                Count()
    End Function
    ''' <summary>
    ''' Conta o número total de alunos que estão avaliados e tem uma habilitação pretendia pelo encarregado de educação
    ''' </summary>
    Public Function ContaAlunosAvaliadosComHabilitacaoTurmaEncarregadoDeEducacao(idTurma As String, h As HabEnum(), p As PeriodsEnum, tipo As TipoEnsino) As Integer

        ' Restricts to assessed students first, then counts those whose guardian-chosen
        ' habilitation is in h.
        Return ContaAlunosComHabilitacaoTurmaEncarregadoDeEducacao(idTurma, DaAlunosAvaliadosTurma(idTurma, p, tipo), h, tipo)
    End Function

    Public Function MediaTurmaHabilitacaoEncarregadoDeEducacao(idTurma As String,
                 periodo As PeriodsEnum,
                 h As HabEnum(), tipo As TipoEnsino) As Double
        ' Mean score of positive non-empty grades across all subjects for students selected by the
        ' habilitation chosen by the guardian for this period.
        Return DaAlunosComHabilitacaoTurmaEncarregadoDeEducacao(idTurma, h, periodo, tipo).SelectMany(
          Function(x) x.DaNotas(periodo).Where(Function(n) n.Positive And Not n.IsEmpty()).
              Select(Function(j) Utils.GetScoreFromString(j.Classification))
      ).Mean()
    End Function

    Public Function PercentagenSucessoTurmaHabilitacaoEncarregadoDeEducacao(idTurma As String,
                                                 periodo As PeriodsEnum,
                                                 h As HabEnum(),
                                                 tipo As TipoEnsino) As Double
        ' The private helper returns a materialized list, so the two counting passes below do not
        ' repeat the student query.
        Dim alunos = DaAlunosComHabilitacaoTurmaEncarregadoDeEducacao(idTurma, h, periodo, tipo)

        Dim sucesso = alunos.SelectMany(Function(x) x.DaNotas(periodo).Where(Function(n) n.Positive And Not n.IsEmpty())).Count()
        Dim insucesso = alunos.SelectMany(Function(x) x.DaNotas(periodo).Where(Function(n) Not n.Positive And Not n.IsEmpty())).Count()

        ' Same success share as PercentagemSucessoTurmaHabilitacao, only the student selection
        ' differs.
        Return Utils.Percent(sucesso, sucesso + insucesso)
    End Function
    Private Function DaAlunosComHabilitacaoTurmaEncarregadoDeEducacao(idTurma As String, h As HabEnum(), p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        ' The habilitation is read for the requested period p from each student's enrolment.
        Return DaAlunosAvaliadosTurma(idTurma, p, tipo).
            Where(Function(x) h.Contains(x.Matricula.HabilitacaoPretendida(p))).ToList
    End Function
    ''' <summary>
    ''' Número de alunos avaliados com habilitação pretendida pelo encarregado de educação
    ''' </summary>
    Private Function ContaAlunosComHabilitacaoTurmaEncarregadoDeEducacao(idTurma As String, students As List(Of Student), h As HabEnum(), tipo As TipoEnsino) As Integer

        ' Unlike the helper above, the habilitation is read for the enrolment's current definitive
        ' period, and idTurma and tipo are not used in the filter. Distinct on Number makes a
        ' student listed twice count once.
        Return students.Where(Function(x) h.Contains(x.Matricula.HabilitacaoPretendida(x.Matricula.GetCurrentDefinitivePeriod))).
                    Select(Function(x) x.Number).Distinct().Count()
    End Function

    Public Function ContaNumeroNegativasTurmaGenero(idTurma As String,
                                                    periodo As PeriodsEnum,
                                                    g As GenderEnum,
                                                    numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        ' Inclusive comparison: with numeroNegativas 2, students with 2 or more negative subjects
        ' are counted.
        Return DaAlunosTurmaGenero(idTurma, g, tipo).
            Where(Function(x) x.DisciplinasNegativa(periodo) >= numeroNegativas).
            Count()
    End Function

    Public Function ContaNumeroNegativasTurmaGeneroNotasNumericas(idTurma As String,
                                                    periodo As PeriodsEnum,
                                                    g As GenderEnum,
                                                    numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        ' Inclusive threshold on numeric negatives; Distinct on Number counts each student once
        ' even if the source lists them twice.
        Return DaAlunosTurmaGenero(idTurma, g, tipo).
            Where(Function(x) x.DisciplinasNegativaNumerica(periodo) >= numeroNegativas).Select(Function(x) x.Number).Distinct().
            Count()
    End Function

    Public Function ContaNumeroNegativasTurmaGeneroNotasNumericasAlunosAvaliados(idTurma As String,
                                                    periodo As PeriodsEnum,
                                                    g As GenderEnum,
                                                    numeroNegativas As Integer, tipo As TipoEnsino) As Integer

        ' Same as the previous method but over the period-dependent gender source.
        Return DaAlunosTurmaGeneroComSituacaoMatricula(idTurma, g, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativaNumerica(periodo) >= numeroNegativas).Select(Function(x) x.Number).Distinct().
            Count()
    End Function


    Public Function ContaNumeroNegativasTurma(idTurma As String,
                                                    periodo As PeriodsEnum,
                                                    numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        ' Exact match: with numeroNegativas 0 this counts students with no negative subject, which
        ' lets callers build a distribution by number of negatives.
        Return DaAlunosTurma(idTurma, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativa(periodo) = numeroNegativas).
            Count()
    End Function

    Public Function ContaNumeroNegativasTurmaAlunosMatriculados(idTurma As String,
                                                    periodo As PeriodsEnum,
                                                    numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        ' Exact-match count over the assessed-students source.
        Return DaAlunosAvaliadosTurma(idTurma, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativa(periodo) = numeroNegativas).
            Count()
    End Function


    Public Function ContaNumeroNegativasTurmaNotasNumericas(idTurma As String,
                                                    periodo As PeriodsEnum,
                                                    numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        ' Exact match on the number of numeric negatives only.
        Return DaAlunosTurma(idTurma, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativaNumerica(periodo) = numeroNegativas).
            Count()
    End Function

    ''' <summary>
    ''' Exact match on numeric negatives, over assessed students.
    ''' </summary>
    Public Function ContaNumeroNegativasTurmaNotasNumericasAlunosAvaliados(idTurma As String,
                                                   periodo As PeriodsEnum,
                                                   numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        Return DaAlunosAvaliadosTurma(idTurma, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativaNumerica(periodo) = numeroNegativas).
            Count()
    End Function

    ''' <summary>
    ''' Strict threshold on numeric negatives for all class students.
    ''' </summary>
    Public Function ContaNumeroNegativasNumericasSuperiorTurma(idTurma As String, periodo As PeriodsEnum, numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        Return DaAlunosTurma(idTurma, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativaNumerica(periodo) > numeroNegativas).
            Count()
    End Function

    ''' <summary>
    ''' Strict threshold on numeric negatives for assessed students.
    ''' </summary>
    Public Function ContaNumeroNegativasNumericasSuperiorTurmaAlunosAvaliados(idTurma As String, periodo As PeriodsEnum, numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        Return DaAlunosAvaliadosTurma(idTurma, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativaNumerica(periodo) > numeroNegativas).
            Count()
    End Function


    ''' <summary>
    ''' Strict threshold counting all negatives, numeric or not.
    ''' </summary>
    Public Function ContaNumeroNegativasSuperiorTurma(idTurma As String, periodo As PeriodsEnum, numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        Return DaAlunosTurma(idTurma, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativa(periodo) > numeroNegativas).
            Count()
    End Function

    ''' <summary>
    ''' Strict threshold counting all negatives, drawn from the assessed-students source.
    ''' </summary>
    Public Function ContaNumeroNegativasSuperiorTurmaAlunosMatriculados(idTurma As String, periodo As PeriodsEnum, numeroNegativas As Integer, tipo As TipoEnsino) As Integer
        Return DaAlunosAvaliadosTurma(idTurma, periodo, tipo).
            Where(Function(x) x.DisciplinasNegativa(periodo) > numeroNegativas).
            Count()
    End Function
    Public Function ContaNegativasTurma(idTurma As String,
                                                  periodo As PeriodsEnum,
                                                  tipo As TipoEnsino) As Double
        ' Sums the per-student negative-subject counts: three students with 0, 2 and 1 negatives
        ' give 3.
        Return DaAlunosTurma(idTurma, periodo, tipo).Sum(Function(x) x.DisciplinasNegativa(periodo))
    End Function

    Public Function MediaNegativasTurmaDisciplina(idTurma As String,
                                                 disciplina As String,
                                                 periodo As PeriodsEnum,
                                                 tipo As TipoEnsino) As Double

        ' Walks every subject of every student, keeps negative ones named disciplina, builds a
        ' RateAnalize for the period and takes its Media. Only non-empty, non-positive averages
        ' that pass IsNumeric reach CDbl, which shields the conversion from text grades; CDbl
        ' parses with the current culture. The result is the mean of those values.
        Return DaAlunosTurma(idTurma, periodo, tipo).SelectMany(Function(x) x.Disciplinas).
            Where(Function(y) y.IsNegative And y.Nome = disciplina).
            Select(Function(z) New RateAnalize(z, periodo)).
            Select(Function(f) f.Media).
            Where(Function(a) Not a.IsEmpty AndAlso a.Positive = False AndAlso IsNumeric(a.Classification)).
            Select(Function(s) CDbl(s.Classification)).Mean()
    End Function

    ''' <summary>
    ''' Keeps the students whose CountRatesAluno for the period and the given grade codes is
    ''' non-zero, in the order DaAlunosTurma returns them.
    ''' </summary>
    Public Function DaAlunosComNota(idTurma As String, periodo As PeriodsEnum, nota As String(), tipo As TipoEnsino) As List(Of Student)
        Dim lista As New List(Of Student)
        For Each aluno In DaAlunosTurma(idTurma, periodo, tipo)
            If aluno.CountRatesAluno(periodo, nota) = 0 Then
                Continue For
            End If
            lista.Add(aluno)
        Next
        Return lista
    End Function

End Class
