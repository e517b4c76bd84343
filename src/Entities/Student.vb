Namespace Entities
    ''' <summary>
    ''' A student's enrolment for the school year. Grades (Nota), absences (Falta) and behaviour
    ''' records (Comportamento) belong to the subject enrolments in Disciplinas. A grade counts as a
    ''' rate when it is not empty (Utils.ISEmptyRate); it is negative when it is not Positive.
    ''' </summary>
    Public Class Student
        Inherits Person

        Private _matricula As Registration

        ''' <summary>
        ''' The process number: it identifies the student and must parse as an integer.
        ''' </summary>
        Public Property Number As String
        Public Property Disciplinas As New List(Of MatriculaDisciplina)
        Public Property Organizacao As TipoOrganizacao
        Public Property Pais As New List(Of Parents.Parent)
        Public Property EncarregadoEducacao As Parents.Parent

        ''' <summary>
        ''' Assigning an enrolment ties it to this student, so its grade counters read this
        ''' student's grades.
        ''' </summary>
        Public Property Matricula As Registration
            Get
                Return _matricula
            End Get
            Set(value As Registration)
                _matricula = value
                If value IsNot Nothing Then value.Aluno = Me
            End Set
        End Property

        Public ReadOnly Property Nivel As LevelEnum
            Get
                Return Matricula.Level
            End Get
        End Property

        Public ReadOnly Property IDAno As Integer
            Get
                Return Matricula.LevelID
            End Get
        End Property

#Region "Enrolment"

        ''' <summary>
        ''' Assessed in p: the enrolment situation implies assessment
        ''' (WareHouse.AlunosComSituacaoAvaliacao), or the student has a grade in p.
        ''' </summary>
        Public Function IsEvaluated(p As PeriodsEnum) As Boolean
            Return WareHouse.AlunosComSituacaoAvaliacao.Contains(Matricula.Situation) OrElse CountRatesAluno(p) > 0
        End Function

        Public Function EstaNoNivel(nivel As LevelEnum) As Boolean
            Return Matricula.Level.ID = nivel.ID
        End Function

        Public Function Contaok(lAlunos As List(Of String)) As Boolean
            Return lAlunos.Contains(Number)
        End Function

#End Region

#Region "Grades"

        ''' <summary>
        ''' Every grade of the period, empty ones included, across all subjects.
        ''' </summary>
        Public Function DaNotas(periodo As PeriodsEnum) As IEnumerable(Of Nota)
            Return Disciplinas.SelectMany(Function(d) d.Evaluations).Where(Function(n) n.Period = periodo)
        End Function

        Public Function DaNotas(periodo As PeriodsEnum, disciplina As String) As IEnumerable(Of Nota)
            Return DaNotas(periodo, {disciplina})
        End Function

        Private Function DaNotas(periodo As PeriodsEnum, disciplinas As IEnumerable(Of String)) As IEnumerable(Of Nota)
            Return Me.Disciplinas.Where(Function(d) disciplinas.Contains(d.Nome)).SelectMany(Function(d) d.Evaluations).Where(Function(n) n.Period = periodo)
        End Function

        ''' <summary>
        ''' The rates (non-empty grades) of the period, of all subjects or of those named.
        ''' </summary>
        Private Function Rates(periodo As PeriodsEnum, Optional disciplinas As IEnumerable(Of String) = Nothing) As IEnumerable(Of Nota)
            Return If(disciplinas Is Nothing, DaNotas(periodo), DaNotas(periodo, disciplinas)).Where(Function(n) Not n.IsEmpty())
        End Function

        Public Function GetPositivas(periodo As PeriodsEnum) As IEnumerable(Of Nota)
            Return Rates(periodo).Where(Function(n) n.Positive)
        End Function

        Public Function GetNegativas(periodo As PeriodsEnum) As IEnumerable(Of Nota)
            Return Rates(periodo).Where(Function(n) Not n.Positive)
        End Function

        ''' <summary>
        ''' The subject's first rate of the period, as stored; Utils.EMPTY when it has none.
        ''' </summary>
        Public Function GetDisciplineRateString(periodo As PeriodsEnum, disciplina As String) As String
            Return If(GetValue(periodo, disciplina)?.Classification, Utils.EMPTY)
        End Function

        ''' <summary>
        ''' The subject's first rate of the period; Nothing when it has none.
        ''' </summary>
        Public Function GetValue(periodo As PeriodsEnum, disciplina As String) As Nota
            Return Rates(periodo, {disciplina}).FirstOrDefault()
        End Function

        ''' <summary>
        ''' The values of the period's numeric rates.
        ''' </summary>
        Public Function GetValues(periodo As PeriodsEnum) As IEnumerable(Of Double)
            Return Rates(periodo).Where(Function(n) IsNumeric(n.Classification)).Select(Function(n) CDbl(n.Classification))
        End Function

        ''' <summary>
        ''' The rates of the period as text. The teaching type is the enrolment's own.
        ''' </summary>
        Public Function GetRates(periodo As PeriodsEnum, tipo As TipoEnsino) As IEnumerable(Of String)
            Return GetRatesAluno(periodo)
        End Function

        ''' <summary>
        ''' The rates of the period as text, when the student is assessed in it; none otherwise.
        ''' </summary>
        Public Function GetRatesEvaluated(periodo As PeriodsEnum, tipo As TipoEnsino) As IEnumerable(Of String)
            Return If(IsEvaluated(periodo), GetRatesAluno(periodo), Enumerable.Empty(Of String)())
        End Function

        Public Function GetRatesAluno(periodo As PeriodsEnum) As IEnumerable(Of String)
            Return Rates(periodo).Select(Function(n) n.Classification)
        End Function

        Public Function GetRatesAlunoDisciplina(periodo As PeriodsEnum, disciplina As String) As IEnumerable(Of String)
            Return GetRatesAlunoDisciplinas(periodo, {disciplina})
        End Function

        ''' <summary>
        ''' The subject's rates of the period in the module codModulo; a blank code takes every module.
        ''' </summary>
        Public Function GetRatesAlunoDisciplina(periodo As PeriodsEnum, disciplina As String, codModulo As String) As IEnumerable(Of String)
            Return Rates(periodo, {disciplina}).Where(Function(n) n.IsEqual(periodo, codModulo)).Select(Function(n) n.Classification)
        End Function

        Public Function GetRatesAlunoDisciplinas(periodo As PeriodsEnum, disciplinas As String()) As IEnumerable(Of String)
            Return Rates(periodo, disciplinas).Select(Function(n) n.Classification)
        End Function

        Public Function GetSuccessRates(periodo As PeriodsEnum) As IEnumerable(Of String)
            Return GetPositivas(periodo).Select(Function(n) n.Classification)
        End Function

        Public Function GetSuccessRatesEval(periodo As PeriodsEnum) As IEnumerable(Of String)
            Return GetRatesAluno(periodo)
        End Function

        Public Function RatesToStringArray(p As PeriodsEnum) As String()
            Return GetRatesAluno(p).ToArray()
        End Function

        ''' <summary>
        ''' The values of the period's numeric rates. ignorarMoral leaves out the moral subjects
        ''' (Utils.NomeDisciplinasMoral), and disciplinasIgnorar the subjects named there.
        ''' </summary>
        Public Function RatesToDoubleArray(p As PeriodsEnum, Optional ignorarMoral As Boolean = True, Optional disciplinasIgnorar As String() = Nothing) As Double()
            Dim ignorar = If(disciplinasIgnorar, {}).Concat(If(ignorarMoral, Utils.NomeDisciplinasMoral(), New List(Of String)))
            Dim nomes = Disciplinas.Select(Function(d) d.Nome).Where(Function(n) Not ignorar.Contains(n))
            Return Rates(p, nomes).Where(Function(n) IsNumeric(n.Classification)).Select(Function(n) CDbl(n.Classification)).ToArray()
        End Function

        ''' <summary>
        ''' The values of the subject's numeric rates in the module codModulo; a blank code takes
        ''' every module.
        ''' </summary>
        Public Function RatesToDoubleArray(p As PeriodsEnum, disciplina As String, codModulo As String) As Double()
            Return GetRatesAlunoDisciplina(p, disciplina, codModulo).Where(Function(x) IsNumeric(x)).Select(Function(x) CDbl(x)).ToArray()
        End Function

#End Region

#Region "Subjects"

        Public Function DaDisciplinasComNotasPeriodo(periodo As PeriodsEnum) As IEnumerable(Of MatriculaDisciplina)
            Return DaDisciplinasCom(periodo, Function(n) True)
        End Function

        ''' <summary>
        ''' The subjects with a rate of the period that is one of notas.
        ''' </summary>
        Public Function DaDisciplinasComNotasPeriodo(periodo As PeriodsEnum, notas As String()) As IEnumerable(Of MatriculaDisciplina)
            Return DaDisciplinasCom(periodo, Function(n) notas.Contains(n.Classification))
        End Function

        Public Function DaDisciplinasComNotasNumericasPeriodo(periodo As PeriodsEnum) As IEnumerable(Of MatriculaDisciplina)
            Return DaDisciplinasCom(periodo, Function(n) IsNumeric(n.Classification))
        End Function

        ''' <summary>
        ''' The subject enrolments with at least one rate of the period that satisfies condicao.
        ''' </summary>
        Private Function DaDisciplinasCom(periodo As PeriodsEnum, condicao As Func(Of Nota, Boolean)) As IEnumerable(Of MatriculaDisciplina)
            Return Disciplinas.Where(Function(d) d.Evaluations.Any(Function(n) n.Period = periodo AndAlso Not n.IsEmpty() AndAlso condicao(n)))
        End Function

        ''' <summary>
        ''' For each subject with a rate of the period in notas, the modules of those rates, once
        ''' each.
        ''' </summary>
        Public Function DaDisciplinasModulosComNotas(periodo As PeriodsEnum, notas As String()) As IEnumerable(Of DisciplinaModulos)
            Return DaDisciplinasComNotasPeriodo(periodo, notas).Select(Function(d) New DisciplinaModulos With {
                .Disciplina = d,
                .Modulos = d.Evaluations.Where(Function(n) n.Period = periodo AndAlso n.Modulo IsNot Nothing AndAlso notas.Contains(n.Classification)).
                    Select(Function(n) n.Modulo).GroupBy(Function(m) m.Codigo).Select(Function(g) g.First()).ToList()
            })
        End Function

        ''' <summary>
        ''' The names of the subjects with a negative rate in the period, once each.
        ''' </summary>
        Public Function GetDisciplinasComNegativa(periodo As PeriodsEnum) As String()
            Return DaDisciplinasComNegativa(periodo, Nothing).Select(Function(d) d.Nome).Distinct().ToArray()
        End Function

        ''' <summary>
        ''' The same, looking only at the subjects in disciplinas.
        ''' </summary>
        Public Function GetDisciplinasComNegativa(periodo As PeriodsEnum, disciplinas As String()) As String()
            Return DaDisciplinasComNegativa(periodo, disciplinas).Select(Function(d) d.Nome).Distinct().ToArray()
        End Function

        Private Function DaDisciplinasComNegativa(periodo As PeriodsEnum, disciplinas As String()) As IEnumerable(Of MatriculaDisciplina)
            Return DaDisciplinasCom(periodo, Function(n) Not n.Positive).Where(Function(d) disciplinas Is Nothing OrElse disciplinas.Contains(d.Nome))
        End Function

        Public Function GetDisciplinasComPositiva(periodo As PeriodsEnum) As String()
            Return DaDisciplinasCom(periodo, Function(n) n.Positive).Select(Function(d) d.Nome).Distinct().ToArray()
        End Function

        ''' <summary>
        ''' The number of subjects with a negative rate in the period.
        ''' </summary>
        Public Function DisciplinasNegativa(periodo As PeriodsEnum) As Integer
            Return GetDisciplinasComNegativa(periodo).Length
        End Function

        ''' <summary>
        ''' The number of subjects with a negative numeric rate in the period.
        ''' </summary>
        Public Function DisciplinasNegativaNumerica(periodo As PeriodsEnum) As Integer
            Return DaDisciplinasCom(periodo, Function(n) Not n.Positive AndAlso IsNumeric(n.Classification)).Select(Function(d) d.Nome).Distinct().Count()
        End Function

#End Region

#Region "Counts"

        Public Function CountRatesAluno(periodo As PeriodsEnum) As Integer
            Return Rates(periodo).Count()
        End Function

        ''' <summary>
        ''' The number of the period's rates that are one of notas.
        ''' </summary>
        Public Function CountRatesAluno(periodo As PeriodsEnum, notas As String()) As Integer
            Return GetRatesAluno(periodo).Count(Function(x) notas.Contains(x))
        End Function

        ''' <summary>
        ''' The same count, over the subject enrolments of the class idTurma.
        ''' </summary>
        Public Function CountRatesAlunoTurma(periodo As PeriodsEnum, notas As String(), idTurma As String) As Integer
            Return Disciplinas.Where(Function(d) Utils.ISSameClass(d.IDTurma.ToString(), idTurma)).SelectMany(Function(d) d.Evaluations).
                Count(Function(n) n.Period = periodo AndAlso Not n.IsEmpty() AndAlso notas.Contains(n.Classification))
        End Function

        Public Function CountRatesAlunoDisciplina(periodo As PeriodsEnum, notas As String(), disciplina As String) As Integer
            Return GetRatesAlunoDisciplina(periodo, disciplina).Count(Function(x) notas.Contains(x))
        End Function

        ''' <summary>
        ''' The number of the subject's rates of the period in the student's own class.
        ''' </summary>
        Public Function CountRatesDiscNoClasse(periodo As PeriodsEnum, disciplina As String) As Integer
            Return Disciplinas.Where(Function(d) d.Nome = disciplina AndAlso Utils.ISSameClass(d.IDTurma.ToString(), Matricula.IDClasse)).SelectMany(Function(d) d.Evaluations).
                Count(Function(n) n.Period = periodo AndAlso Not n.IsEmpty())
        End Function

        ''' <summary>
        ''' The number of the subject's rates of the period.
        ''' </summary>
        Public Function RatesCount(periodo As PeriodsEnum, disciplina As String) As Integer
            Return Rates(periodo, {disciplina}).Count()
        End Function

        Public Function ContaNotas(periodo As PeriodsEnum, notas As String()) As Integer
            Return CountRatesAluno(periodo, notas)
        End Function

        Public Function ContaNotas(periodo As PeriodsEnum, disciplina As String) As Integer
            Return RatesCount(periodo, disciplina)
        End Function

        Public Function ContaNotasDisciplina(periodo As PeriodsEnum, disciplina As String) As Integer
            Return RatesCount(periodo, disciplina)
        End Function

        Public Function ContaTotalNotas(periodo As PeriodsEnum) As Integer
            Return CountRatesAluno(periodo)
        End Function

        Public Function ContaTotalNotas(periodo As PeriodsEnum, notas As String()) As Integer
            Return CountRatesAluno(periodo, notas)
        End Function

        Public Function GetNumberPositiveRates(periodo As PeriodsEnum) As Integer
            Return GetPositivas(periodo).Count()
        End Function

        ''' <summary>
        ''' The number of positive rates in each period asked for, 0 included.
        ''' </summary>
        Public Function CountPositivesRates(periodos As PeriodsEnum()) As Dictionary(Of PeriodsEnum, Integer)
            Return periodos.Distinct().ToDictionary(Function(p) p, Function(p) GetPositivas(p).Count())
        End Function

        Public Function CountNegativeRates(periodos As PeriodsEnum()) As Dictionary(Of PeriodsEnum, Integer)
            Return periodos.Distinct().ToDictionary(Function(p) p, Function(p) GetNegativas(p).Count())
        End Function

        ''' <summary>
        ''' The number of negative numeric rates in each period asked for, 0 included.
        ''' </summary>
        Public Function CountNegativeRatesAndNumericRates(periodos As PeriodsEnum()) As Dictionary(Of PeriodsEnum, Integer)
            Return CountNegativeRatesAndNumericRates(Nothing, periodos)
        End Function

        ''' <summary>
        ''' The same, over the subjects in disciplinas only; Nothing takes every subject.
        ''' </summary>
        Public Function CountNegativeRatesAndNumericRates(disciplinas As String(), periodos As PeriodsEnum()) As Dictionary(Of PeriodsEnum, Integer)
            Return periodos.Distinct().ToDictionary(Function(p) p, Function(p) Rates(p, disciplinas).Count(Function(n) Not n.Positive AndAlso IsNumeric(n.Classification)))
        End Function

#End Region

#Region "Positives and negatives"

        Public Function TemNegativaDisciplina(periodo As PeriodsEnum, disciplina As String) As Boolean
            Return Rates(periodo, {disciplina}).Any(Function(n) Not n.Positive)
        End Function

        Public Function TemPositivaDisciplina(periodo As PeriodsEnum, disciplina As String) As Boolean
            Return Rates(periodo, {disciplina}).Any(Function(n) n.Positive)
        End Function

        Public Function PositiveRate(periodo As PeriodsEnum) As Boolean
            Return GetPositivas(periodo).Any()
        End Function

        Public Function PositiveRate(disciplina As String, periodo As PeriodsEnum) As Boolean
            Return TemPositivaDisciplina(periodo, disciplina)
        End Function

        Public Function NegativeRate(disciplina As String, periodo As PeriodsEnum) As Boolean
            Return TemNegativaDisciplina(periodo, disciplina)
        End Function

        Public Function IsPositiveRate(periodo As PeriodsEnum, disciplina As String) As Boolean
            Return TemPositivaDisciplina(periodo, disciplina)
        End Function

        Public Function IsPositiveRate(periodo As PeriodsEnum, disciplina As String, nivel As LevelEnum) As Boolean
            Return EstaNoNivel(nivel) AndAlso TemPositivaDisciplina(periodo, disciplina)
        End Function

        Public Function ComNegativas(periodo As PeriodsEnum) As Boolean
            Return GetNegativas(periodo).Any()
        End Function

        Public Function SemNegativas(periodo As PeriodsEnum) As Boolean
            Return Not ComNegativas(periodo)
        End Function

        ''' <summary>
        ''' True when at least numeroDeDisciplinas of the subjects in disciplinas have a negative
        ''' rate in p.
        ''' </summary>
        Public Function NegtiveRates(disciplinas As String(), p As PeriodsEnum, numeroDeDisciplinas As Integer) As Boolean
            Return GetDisciplinasComNegativa(p, disciplinas).Length >= numeroDeDisciplinas
        End Function

        ''' <summary>
        ''' True when exactly numeroDeDisciplinas of the subjects in disciplinas have a rate of p
        ''' that is one of notas.
        ''' </summary>
        Public Function RatesDisciplinaCountEqualTo(disciplinas As String(), p As PeriodsEnum, numeroDeDisciplinas As Integer, notas As String()) As Boolean
            Return DaDisciplinasComNotasPeriodo(p, notas).Where(Function(d) disciplinas.Contains(d.Nome)).Select(Function(d) d.Nome).Distinct().Count() = numeroDeDisciplinas
        End Function

        Public Function TenhoNotas(p As PeriodsEnum, notas As String()) As Boolean
            Return CountRatesAluno(p, notas) > 0
        End Function

        Public Function TenhoNotas(p As PeriodsEnum, disciplina As String, codModulo As String, notas As String()) As Boolean
            Return GetRatesAlunoDisciplina(p, disciplina, codModulo).Any(Function(x) notas.Contains(x))
        End Function

        Public Function TenhoNotasQuantitativas(p As PeriodsEnum) As Boolean
            Return GetValues(p).Any()
        End Function

        Public Function TenhoNotasQuantitativas(p As PeriodsEnum, disciplina As String) As Boolean
            Return GetRatesAlunoDisciplina(p, disciplina).Any(Function(x) IsNumeric(x))
        End Function

        ''' <summary>
        ''' At the level, with a rate of the period that is one of nota.
        ''' </summary>
        Public Function ComNota(periodo As PeriodsEnum, level As LevelEnum, nota As String()) As Boolean
            Return EstaNoNivel(level) AndAlso TenhoNotas(periodo, nota)
        End Function

        ''' <summary>
        ''' At the level, with any rate in the period.
        ''' </summary>
        Public Function ComNotas(periodo As PeriodsEnum, level As LevelEnum) As Boolean
            Return EstaNoNivel(level) AndAlso CountRatesAluno(periodo) > 0
        End Function

#End Region

#Region "Merit board"

        ''' <summary>
        ''' On the merit board for p: no negative rate, and the mean of the numeric rates reaches
        ''' the level's MinimoNotaMerito.
        ''' </summary>
        Public Function WasExcellent(p As PeriodsEnum) As Boolean
            Return WasExcellent(p, Matricula.Level.MinimoNotaMerito, True)
        End Function

        ''' <summary>
        ''' The same with the grade limit nota; when moral is False the moral subjects
        ''' (Utils.NomeDisciplinasMoral) are left out.
        ''' </summary>
        Public Function WasExcellent(p As PeriodsEnum, nota As Double, moral As Boolean) As Boolean
            Return WasExcellent(p, nota, If(moral, {}, Utils.NomeDisciplinasMoral().ToArray()))
        End Function

        Public Function WasExcellent(p As PeriodsEnum, nota As Double, disciplinasIgnore As String()) As Boolean
            Return Merito(p, nota, disciplinasIgnore, Function(n) If(IsNumeric(n.Classification), CDbl(n.Classification), New Double?()))
        End Function

        ''' <summary>
        ''' The 1.º ciclo rule: no negative rate, and the mean of every rate read as a score
        ''' (Utils.GetScoreFromString) reaches the level's MinimoNotaMerito.
        ''' </summary>
        Public Function WasExcellentPrimeiroCiclo(p As PeriodsEnum) As Boolean
            Return WasExcellentPrimeiroCiclo(p, True)
        End Function

        Public Function WasExcellentPrimeiroCiclo(p As PeriodsEnum, moral As Boolean) As Boolean
            Return WasExcellentPrimeiroCiclo(p, If(moral, {}, Utils.NomeDisciplinasMoral().ToArray()))
        End Function

        Public Function WasExcellentPrimeiroCiclo(p As PeriodsEnum, disciplinasIgnore As String()) As Boolean
            Return Merito(p, Matricula.Level.MinimoNotaMerito, disciplinasIgnore, Function(n) Utils.GetScoreFromString(n.Classification))
        End Function

        ''' <summary>
        ''' Rates of p outside disciplinasIgnore: at least one, none negative, and the mean of the
        ''' values that valor gives (Nothing leaves a rate out) at least minimo.
        ''' </summary>
        Private Function Merito(p As PeriodsEnum, minimo As Double, disciplinasIgnore As String(), valor As Func(Of Nota, Double?)) As Boolean
            Dim notas = Rates(p, Disciplinas.Select(Function(d) d.Nome).Where(Function(n) Not disciplinasIgnore.Contains(n))).ToList()
            If notas.Any(Function(n) Not n.Positive) Then Return False
            Dim valores = notas.Select(valor).Where(Function(v) v.HasValue).Select(Function(v) v.Value).ToList()
            Return valores.Any() AndAlso valores.Average() >= minimo
        End Function

#End Region

#Region "Parents"

        Public Function ISInHabilitacoes(h As HabEnum(), habilitacaoMaisAlta As Boolean) As Boolean
            Return h.Contains(If(habilitacaoMaisAlta, DaHabilitacaoMaisAltaDosPais(), DaHabilitacaoMaisBaixaDosPais()))
        End Function

        ''' <summary>
        ''' The higher qualification of the parents: HabEnum numbers run backwards, so it is the
        ''' smallest known one (1 to 10). When none is known, Outra if a parent has Outra, else
        ''' FormacaoDesconhecida.
        ''' </summary>
        Public Function DaHabilitacaoMaisAltaDosPais() As HabEnum
            Return HabilitacoesConhecidas().DefaultIfEmpty(HabilitacaoNaoConhecida()).Min()
        End Function

        Public Function DaHabilitacaoMaisBaixaDosPais() As HabEnum
            Return HabilitacoesConhecidas().DefaultIfEmpty(HabilitacaoNaoConhecida()).Max()
        End Function

        Private Function HabilitacaoNaoConhecida() As HabEnum
            Return If(Pais.Any(Function(x) x.Habilitacao = HabEnum.Outra), HabEnum.Outra, HabEnum.FormacaoDesconhecida)
        End Function

        Private Function HabilitacoesConhecidas() As IEnumerable(Of HabEnum)
            Return Pais.Select(Function(x) x.Habilitacao).Where(Function(h) h >= HabEnum.Doutoramento AndAlso h <= HabEnum.SemHabilitacoes)
        End Function

        ''' <summary>
        ''' The guardian's qualification; FormacaoDesconhecida without a guardian.
        ''' </summary>
        Public Function DaHabilitacaoEE() As HabEnum
            Return If(EncarregadoEducacao?.Habilitacao, HabEnum.FormacaoDesconhecida)
        End Function

#End Region

#Region "Behaviour"

        ''' <summary>
        ''' Behaviour records with Day between dataMin and dataMax inclusive, of the given kind
        ''' (Nothing for both), each with its subject.
        ''' </summary>
        Private Function Comportamentos(dataMin As DateTime, dataMax As DateTime, positivo As Boolean?) As IEnumerable(Of Tuple(Of MatriculaDisciplina, Comportamento))
            Return Disciplinas.SelectMany(Function(d) d.Comportamentos.Select(Function(c) Tuple.Create(d, c))).
                Where(Function(x) x.Item2.Day >= dataMin AndAlso x.Item2.Day <= dataMax AndAlso (Not positivo.HasValue OrElse x.Item2.Positivo = positivo.Value))
        End Function

        Public Function CountComportamentos(dataMin As DateTime, dataMax As DateTime) As Integer
            Return Comportamentos(dataMin, dataMax, Nothing).Count()
        End Function

        Public Function CountComportamentosPositivos(dataMin As DateTime, dataMax As DateTime) As Integer
            Return Comportamentos(dataMin, dataMax, True).Count()
        End Function

        Public Function CountComportamentosNegativos(dataMin As DateTime, dataMax As DateTime) As Integer
            Return Comportamentos(dataMin, dataMax, False).Count()
        End Function

        Public Function DaDisciplinasComComportamentos(dataMin As DateTime, dataMax As DateTime) As List(Of String)
            Return Comportamentos(dataMin, dataMax, Nothing).Select(Function(x) x.Item1.Nome).Distinct().ToList()
        End Function

        Public Function DaDisciplinasComComportamentosPositivos(dataMin As DateTime, dataMax As DateTime) As List(Of String)
            Return Comportamentos(dataMin, dataMax, True).Select(Function(x) x.Item1.Nome).Distinct().ToList()
        End Function

        Public Function DaDisciplinasComComportamentosNegativos(dataMin As DateTime, dataMax As DateTime) As List(Of String)
            Return Comportamentos(dataMin, dataMax, False).Select(Function(x) x.Item1.Nome).Distinct().ToList()
        End Function

#End Region

#Region "Absences"

        Public Function CountAbsences(disciplina As String, codModulo As String, types As AbsenceTypeEnum(), idsFaltasIgnorar As List(Of Integer)) As Integer
            Return CountAbsences(disciplina, codModulo, DateTime.MinValue, DateTime.MaxValue, types, idsFaltasIgnorar)
        End Function

        Public Function CountAbsences(disciplina As String, dataInicio As DateTime, dataFim As DateTime, types As AbsenceTypeEnum(), idsFaltasIgnorar As List(Of Integer)) As Integer
            Return CountAbsences(disciplina, "", dataInicio, dataFim, types, idsFaltasIgnorar)
        End Function

        ''' <summary>
        ''' The absences of the given types in the subject, between dataInicio and dataFim
        ''' inclusive, in the module codModulo (a blank code takes every module), leaving out those
        ''' whose Id is in idsFaltasIgnorar.
        ''' </summary>
        Public Function CountAbsences(disciplina As String, codModulo As String, dataInicio As DateTime, dataFim As DateTime, types As AbsenceTypeEnum(), idsFaltasIgnorar As List(Of Integer)) As Integer
            Return Disciplinas.Where(Function(d) d.Nome = disciplina).SelectMany(Function(d) d.Faltas).
                Count(Function(f) f.Day >= dataInicio AndAlso f.Day <= dataFim AndAlso types.Contains(f.Type) AndAlso
                          (String.IsNullOrWhiteSpace(codModulo) OrElse (f.Modulo IsNot Nothing AndAlso f.Modulo.Codigo = codModulo)) AndAlso
                          (idsFaltasIgnorar Is Nothing OrElse Not idsFaltasIgnorar.Contains(f.Id)))
        End Function

        ''' <summary>
        ''' The subjects whose absences reached or passed their limit.
        ''' </summary>
        Public Function GetDisciplineLimitesAtingidos(dataMin As DateTime, dataMax As DateTime, types As AbsenceTypeEnum(), limites As Dictionary(Of String, Integer), disciplinasQueContam As String(), idsFaltasIgnorar As List(Of Integer)) As List(Of AtingiuLimitesFaltas)
            Return GetDisciplineLimite(LimiteFaltasTipo.AtingiuUltrapassouLimite, dataMin, dataMax, types, limites, disciplinasQueContam, idsFaltasIgnorar)
        End Function

        ''' <summary>
        ''' The student's subjects, among disciplinasQueContam (Nothing or empty takes all), whose
        ''' absences reached or passed their limit in limites, or half of it for the Metade types.
        ''' An exact type (AtingiuMetade, UltrapassouMetade, AtingiuLimite, UltrapassouLimite)
        ''' keeps only the entries of that Tipo.
        ''' </summary>
        Public Function GetDisciplineLimite(tipo As LimiteFaltasTipo, dataMin As DateTime, dataMax As DateTime, types As AbsenceTypeEnum(), limites As Dictionary(Of String, Integer), disciplinasQueContam As String(), idsFaltasIgnorar As List(Of Integer)) As List(Of AtingiuLimitesFaltas)
            Dim metade = {LimiteFaltasTipo.AtingiuMetade, LimiteFaltasTipo.UltrapassouMetade, LimiteFaltasTipo.AtingiuUltrapassouMetade}.Contains(tipo)
            Dim exato = {LimiteFaltasTipo.AtingiuMetade, LimiteFaltasTipo.UltrapassouMetade, LimiteFaltasTipo.AtingiuLimite, LimiteFaltasTipo.UltrapassouLimite}.Contains(tipo)
            Return Disciplinas.Where(Function(d) limites.ContainsKey(d.Nome) AndAlso (disciplinasQueContam Is Nothing OrElse Not disciplinasQueContam.Any() OrElse disciplinasQueContam.Contains(d.Nome))).
                GroupBy(Function(d) d.Nome).Select(Function(g) LimiteAtingido(g.First(), Nothing, CountAbsences(g.Key, dataMin, dataMax, types, idsFaltasIgnorar), limites(g.Key), metade)).
                Where(Function(x) x IsNot Nothing AndAlso (Not exato OrElse x.Tipo = tipo)).ToList()
        End Function

        ''' <summary>
        ''' The subject and module pairs whose absences reached or passed Max.
        ''' </summary>
        Public Function GetDisciplineModuloLimite(dataMin As DateTime, dataMax As DateTime, types As AbsenceTypeEnum(), limites As List(Of LimitesFaltasDisciplinaModulo), disciplinasQueContam As String(), idsFaltasIgnorar As List(Of Integer)) As List(Of AtingiuLimitesFaltas)
            Return GetDisciplineModuloLimite(dataMin, dataMax, types, limites, disciplinasQueContam, idsFaltasIgnorar, False)
        End Function

        ''' <summary>
        ''' The subject and module pairs whose absences reached or passed half of Max.
        ''' </summary>
        Public Function GetDisciplineModuloMetadeLimite(dataMin As DateTime, dataMax As DateTime, types As AbsenceTypeEnum(), limites As List(Of LimitesFaltasDisciplinaModulo), disciplinasQueContam As String(), idsFaltasIgnorar As List(Of Integer)) As List(Of AtingiuLimitesFaltas)
            Return GetDisciplineModuloLimite(dataMin, dataMax, types, limites, disciplinasQueContam, idsFaltasIgnorar, True)
        End Function

        Private Function GetDisciplineModuloLimite(dataMin As DateTime, dataMax As DateTime, types As AbsenceTypeEnum(), limites As List(Of LimitesFaltasDisciplinaModulo), disciplinasQueContam As String(), idsFaltasIgnorar As List(Of Integer), metade As Boolean) As List(Of AtingiuLimitesFaltas)
            Dim result As New List(Of AtingiuLimitesFaltas)
            For Each l In limites.Where(Function(x) disciplinasQueContam Is Nothing OrElse Not disciplinasQueContam.Any() OrElse disciplinasQueContam.Contains(x.Disciplina))
                Dim d = Disciplinas.FirstOrDefault(Function(x) x.Nome = l.Disciplina)
                If d Is Nothing Then Continue For
                Dim atingiu = LimiteAtingido(d, New Modulo With {.Codigo = l.CodModulo}, CountAbsences(l.Disciplina, l.CodModulo, dataMin, dataMax, types, idsFaltasIgnorar), l.Max, metade)
                If atingiu IsNot Nothing Then result.Add(atingiu)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The entry for a subject (and module) whose faltas reached the limite, or half of it when
        ''' metade; Nothing below it or when the limit is not positive. Tipo tells whether the mark
        ''' was reached exactly or passed, and DescricaoFaltas reads " (faltas/limite)".
        ''' </summary>
        Private Function LimiteAtingido(d As MatriculaDisciplina, modulo As Modulo, faltas As Integer, limite As Integer, metade As Boolean) As AtingiuLimitesFaltas
            Dim marca = If(metade, limite / 2, limite)
            If limite <= 0 OrElse faltas < marca Then Return Nothing
            Dim tipo As LimiteFaltasTipo
            If metade Then
                tipo = If(faltas = marca, LimiteFaltasTipo.AtingiuMetade, LimiteFaltasTipo.UltrapassouMetade)
            Else
                tipo = If(faltas = marca, LimiteFaltasTipo.AtingiuLimite, LimiteFaltasTipo.UltrapassouLimite)
            End If
            Return New AtingiuLimitesFaltas With {
                .Tipo = tipo,
                .Disciplina = d.Nome,
                .DisciplinaSigla = d.Sigla,
                .Modulo = modulo,
                .DescricaoFaltas = $" ({faltas}/{limite})"
            }
        End Function

#End Region

    End Class
End Namespace
