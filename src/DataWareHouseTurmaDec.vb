' Answers class-level statistics questions for a school warehouse by filtering the inherited
' Students collection and counting, listing or taking percentages of the result. Nearly every
' query starts from one of two DaAlunosTurma overloads, which match class and teaching type, or
' from DaAlunosAvaliadosTurma. One DaAlunosTurma overload also keeps only students enrolled before
' the end of a period. Gender, ASE escalão, discipline, enrolment situation and approval filters
' are then layered on top. Counts of people use distinct student numbers where noted, while grade
' counts add up per-student values from the enrolment.
Imports DW.Entities
Imports DW.Matriculas
Imports DW.Mysql
Imports DW.Utils
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Collections


Partial Public Class DataWareHouseTurmaDec
    Inherits WareHouse
    ''' <summary>
    ''' Only these five collections and values are taken from the given warehouse, so the queries
    ''' below run over its students and classes.
    ''' </summary>
    Public Sub New(ByVal wareHouse As WareHouse)
        Students = wareHouse.Students
        Year = wareHouse.Year
        Turmas = wareHouse.Turmas
        ListaAulasPrevistasDadas = wareHouse.ListaAulasPrevistasDadas
        Apoios = wareHouse.Apoios
    End Sub

    ''' <summary>
    ''' Lists the seven enrolment situations kept by the "SemMT" queries; any student whose
    ''' situation is not listed is left out of them. A new list is built on every call, including
    ''' once per student inside those filters.
    ''' </summary>
    Public Function GetSituacoes() As List(Of RegistrationSituationEnum)
        Return {RegistrationSituationEnum.Registred, RegistrationSituationEnum.Transfered,
                       RegistrationSituationEnum.AnnulledRegistration, RegistrationSituationEnum.AdmittedToExam,
                       RegistrationSituationEnum.Improvement,
                       RegistrationSituationEnum.ExcludedForAbsences, RegistrationSituationEnum.Assistant}.ToList()
    End Function

    ''' <summary>
    ''' Counts distinct student numbers, so a student who appears more than once in the class list
    ''' is counted only once.
    ''' </summary>
    Public Function ContaAlunosTurma(ByVal idTurma As String, ByVal tipoEnsino As TipoEnsino) As Integer
        Return DaAlunosTurma(idTurma, tipoEnsino).Select(Function(x) x.Number).Distinct.Count()
    End Function

    ''' <summary>
    ''' A discipline qualifies when at least one student has at least one Exam-period evaluation for
    ''' it whose classification is not empty under ISEmptyRate. Names gathered across all students
    ''' are de-duplicated before returning.
    ''' </summary>
    Public Function GetDisciplinesTurmaComExame(idClasse As Integer, tipo As TipoEnsino) As List(Of String)
        Dim disciplinas = New List(Of String)
        For Each student In DaAlunosTurma(idClasse.ToString, tipo)
            disciplinas.AddRange(student.Disciplinas.Where(Function(x) x.Evaluations.
                Where(Function(y) y.Period = PeriodsEnum.Exam AndAlso _
                                                    Not ISEmptyRate(y.Classification)).Count > 0).Select(
                Function(x) x.Nome))
        Next

        Return disciplinas.Distinct.ToList
    End Function

    ''' <summary>
    ''' Same distinct-number count as ContaAlunosTurma, restricted to students whose enrolment
    ''' situation is in GetSituacoes.
    ''' </summary>
    Public Function ContaAlunosTurmaSemMT(ByVal idTurma As String, ByVal tipoEnsino As TipoEnsino) As Integer
        Return DaAlunosTurma(idTurma, tipoEnsino).Where(
                    Function(x) GetSituacoes().Contains(x.Matricula.Situation)).Select(Function(x) x.Number).Distinct.Count()
    End Function

    Public Function DaAlunosTurmaSemMT(ByVal idTurma As String, ByVal tipoEnsino As TipoEnsino) As List(Of Student)

        Return (DaAlunosTurma(idTurma, tipoEnsino).Where(Function(x) GetSituacoes().Contains(x.Matricula.Situation))).ToList
    End Function


    ''' <summary>
    ''' Uses the period-aware DaAlunosTurma, so only students enrolled before the period's end date
    ''' are checked for a discipline with that exact name.
    ''' </summary>
    Public Function DaAlunosTurmaComDisciplina(ByVal idTurma As String, disciplina As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        Dim students As New List(Of Student)
        For Each student In DaAlunosTurma(idTurma, p, tipo)
            If (student.Disciplinas.Where(Function(x) x.Nome = disciplina).Count > 0) Then students.Add(student)
        Next
        Return students
    End Function


    ''' <summary>
    ''' Counts matching discipline entries, not students, across the students returned above. A
    ''' student holding two entries with the same name adds 2.
    ''' </summary>
    Public Function ContaAlunosTurmaComDisciplina(ByVal idTurma As String, disciplina As String, p As PeriodsEnum, tipo As TipoEnsino) As Integer
        Dim students = DaAlunosTurmaComDisciplina(idTurma, disciplina, p, tipo)
        Return students.SelectMany(Function(x) x.Disciplinas).Count(Function(x) x.Nome = disciplina)
    End Function

    ''' <summary>
    ''' Distinct student numbers of one gender in the class, ignoring enrolment date and situation.
    ''' </summary>
    Public Function ContaAlunosTurmaGenero(ByVal idTurma As String, ByVal genero As GenderEnum, ByVal tipo As TipoEnsino) As Integer
        Return DaAlunosTurmaGenero(idTurma, genero, tipo).Select(Function(x) x.Number).Distinct.Count()
    End Function

    Public Function ContaAlunosTurmaGeneroSemMT(ByVal idTurma As String, ByVal genero As GenderEnum, ByVal tipo As TipoEnsino) As Integer
        Return DaAlunosTurmaGenero(idTurma, genero, tipo).Where(
                    Function(x) GetSituacoes().Contains(x.Matricula.Situation)).Select(Function(x) x.Number).Distinct.Count()
    End Function

    ''' <summary>
    ''' Numerator and denominator are both distinct-number counts without a period filter; for
    ''' example, 12 girls in a class of 25 gives Percent(12, 25).
    ''' </summary>
    Public Function PercentagemAlunosTurmaGenero(ByVal idTurma As String, ByVal genero As GenderEnum, ByVal tipo As TipoEnsino) As Double
        Return Percent(ContaAlunosTurmaGenero(idTurma, genero, tipo), ContaAlunosTurma(idTurma, tipo))
    End Function

    ''' <summary>
    ''' Evaluated students of the given gender for the period, counted by distinct student number.
    ''' </summary>
    Public Function ContaAlunoAvaliadosTurmaGenero(ByVal idTurma As String, ByVal genero As GenderEnum, p As PeriodsEnum,
                                                   tipo As TipoEnsino) As Integer
        Return DaAlunosTurmaGeneroComSituacaoMatricula(idTurma, genero, p, tipo).Select(Function(x) x.Number).
            Distinct.Count()
    End Function


    ''' <summary>
    '''  Gets Students who are rated with positive or negative assessments
    ''' </summary>
    ''' <param name="idTurma"></param>
    ''' <param name="genero"></param>
    ''' <param name="p">1st 2nd 3rd Final or exams</param>
    ''' <param name="tipo"></param>
    ''' <returns></returns>
    Public Function PercentagemAlunoAvaliadosTurmaGenero(ByVal idTurma As String, ByVal genero As GenderEnum, p As PeriodsEnum,
                                                         tipo As TipoEnsino) As Double
        ' The numerator is a distinct-number count for one gender, while the denominator is the
        ' Count of the whole evaluated list for the period.
        Return Percent(ContaAlunoAvaliadosTurmaGenero(idTurma, genero, p, tipo), ContaAlunosAvaliadosTurma(idTurma, p, tipo))
    End Function

    ''' <summary>
    ''' Adds up each evaluated student's GetNegativaNumber value for the period.
    ''' </summary>
    Private Function ContaTotalNotasNumericasTurma(ByVal idTurma As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return DaAlunosAvaliadosTurma(idTurma, periodo, tipo).Sum(Function(x) x.Matricula.GetNegativaNumber(periodo))
    End Function

    ''' <summary>
    ''' Sums GetNegativaNumber over all students of the gender in the class, with no period-date or
    ''' evaluation filter on who is included.
    ''' </summary>
    Private Function ContaNotasTurmaGenero(ByVal idTurma As String, ByVal periodo As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Integer
        Return DaAlunosTurmaGenero(idTurma, g, tipo).Sum(
            Function(x) x.Matricula.GetNegativaNumber(periodo))
    End Function

    ''' <summary>
    ''' Same student set as ContaNotasTurmaGenero, but it adds GetPositivaNumber instead.
    ''' </summary>
    Private Function ContaPositivasTurmaGenero(ByVal idTurma As String, ByVal periodo As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Integer
        Return DaAlunosTurmaGenero(idTurma, g, tipo).Sum(
            Function(x) x.Matricula.GetPositivaNumber(periodo))
    End Function

    ''' <summary>
    ''' Uses the period-aware student list and adds up GetNegativaString for each enrolment.
    ''' </summary>
    Private Function ContaTotalNotasTurmaNaoNumericas(ByVal idTurma As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return DaAlunosTurma(idTurma, periodo, tipo).Sum(Function(x) x.Matricula.GetNegativaString(periodo))
    End Function

    ''' <summary>
    ''' Adds GetNegativaNumber for the students returned by DaAlunosTurmaComAseENota for the given
    ''' grades and escalão.
    ''' </summary>
    Private Function ContaNotasTurmaComAseENota(ByVal idTurma As String, p As PeriodsEnum, nota As String(), escalaoAse As String, tipo As TipoEnsino) As Integer
        Return DaAlunosTurmaComAseENota(idTurma, p, nota, escalaoAse, tipo).Sum(
            Function(x) x.Matricula.GetNegativaNumber(p))
    End Function

    Private Function ContaNotasTurmaComAse(ByVal idTurma As String, p As PeriodsEnum, escalaoAse As String, tipo As TipoEnsino) As Integer
        Return DaAlunosTurmaComAse(idTurma, escalaoAse, tipo).Sum(Function(x) x.Matricula.GetNegativaNumber(p))
    End Function

    ''' <summary>
    ''' Selects students by ASE escalão through DaAlunosTurmaComAse and sums GetNegativaNumber; the
    ''' body is identical to ContaNotasTurmaComAse.
    ''' </summary>
    Private Function ContaNotasTurmaComApoio(ByVal idTurma As String, p As PeriodsEnum, escalaoAse As String, tipo As TipoEnsino) As Integer
        Return DaAlunosTurmaComAse(idTurma, escalaoAse, tipo).Sum(
                Function(x) x.Matricula.GetNegativaNumber(p))
    End Function


    ''' <summary>
    '''  Gets Students who are rated with positive or negative assessments.exclude MT
    ''' </summary>
    ''' <param name="idTurma"></param>
    ''' <param name="p">1st 2nd 3rd Final or exams</param>
    ''' <returns></returns>
    Public Function ContaAlunosAvaliadosTurma(ByVal idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As Integer
        ' Counts list entries, not distinct student numbers.
        Return DaAlunosAvaliadosTurma(idTurma, p, tipo).Count
    End Function

    Public Function ContaAlunosNaoAvaliadosTurma(ByVal idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return DaAlunosNaoAvaliadosTurma(idTurma, p, tipo).Count
    End Function

    ''' <summary>
    ''' Filters the non-evaluated students of the period by gender.
    ''' </summary>
    Public Function ContaAlunosNaoAvaliadosTurmaGenero(ByVal idTurma As String, p As PeriodsEnum, tipo As TipoEnsino, g As GenderEnum) As Integer
        Return DaAlunosNaoAvaliadosTurma(idTurma, p, tipo).Where(Function(x) x.Sexo = g).Count()
    End Function

    ''' <summary>
    ''' Gives the share of one gender among the non-evaluated students; for example, 3 of 5 gives
    ''' Percent(3, 5).
    ''' </summary>
    Public Function PercentagemAlunosNaoAvaliadosTurmaGenero(ByVal idTurma As String, p As PeriodsEnum, tipo As TipoEnsino, g As GenderEnum) As Double
        Dim count = ContaAlunosNaoAvaliadosTurmaGenero(idTurma, p, tipo, g)
        Dim total = ContaAlunosNaoAvaliadosTurma(idTurma, p, tipo)
        Return Utils.Percent(count, total)
    End Function

    ''' <summary>
    ''' Base query: class membership is decided by ISSameClass, and the teaching type must match
    ''' exactly. Enrolment date and situation are not checked.
    ''' </summary>
    Public Function DaAlunosTurma(ByVal idTurma As String, tipo As TipoEnsino) As List(Of Student)
        Return Students.Where(Function(student) ISSameClass(student.Matricula.IDClasse, idTurma)) _
            .Where(Function(x) x.Matricula.Tipo = tipo) _
            .ToList
    End Function


    '2018.05.22
    Public Function DaAlunosTurma(ByVal idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        ' The period end date is computed once, before filtering, rather than once per student.
        Dim dataFim = DataPeriodoFim(p, idTurma)
        ' The comparison is strict, so a student whose enrolment date equals the period end date
        ' is excluded from this period.
        Return Students.Where(Function(student) ISSameClass(student.Matricula.IDClasse, idTurma) _
                                                            AndAlso student.Matricula.Tipo = tipo _
                                                            AndAlso student.Matricula.Data < dataFim) _
            .ToList
    End Function


    ''' <summary>
    '''  Gets Students who are rated with positive or negative assessments
    ''' </summary>
    ''' <param name="idTurma"></param>
    ''' <param name="p">1st 2nd 3rd Final or exams</param>
    ''' <param name="tipo"></param>
    ''' <returns></returns>
    Private Function DaAlunosRetidosTurma(ByVal idTurma As String, tipo As TipoEnsino, p As PeriodsEnum) As List(Of Student)

        ' Starts from the evaluated students of the period and keeps those whose enrolment is not
        ' approved. Unlike DaAlunosTurmaRetidos, it applies to any period.
        Dim listaCandidatos = DaAlunosAvaliadosTurma(idTurma, p, tipo)
        Return listaCandidatos.Where(Function(x) Not x.Matricula.Aproved).ToList()
    End Function

    ''' <summary>
    ''' Gender filter on top of the undated class list.
    ''' </summary>
    Private Function DaAlunosTurmaGenero(ByVal idTurma As String, ByVal genero As GenderEnum, tipo As TipoEnsino) As List(Of Student)
        Return DaAlunosTurma(idTurma, tipo).Where(Function(student) student.Sexo = genero).ToList()
    End Function

    Public Function DaAlunosTurmaGeneroComSituacaoMatricula(ByVal idTurma As String, ByVal genero As GenderEnum, p As PeriodsEnum,
                                                            tipo As TipoEnsino) As List(Of Student)
        Return DaAlunosAvaliadosTurma(idTurma, p, tipo).Where(
            Function(student) student.Sexo = genero).ToList()
    End Function


    ''' <summary>
    ''' Keeps evaluated students for whom ISInHabilitacoes accepts the given qualifications; the
    ''' boolean flag is passed through unchanged.
    ''' </summary>
    Private Function DaAlunosComHabilitacaoTurma(ByVal idTurma As String, h As HabEnum(), habilitacaoMaisAlta As Boolean, p As PeriodsEnum,
                                                 tipo As TipoEnsino) As List(Of Student)
        Return DaAlunosAvaliadosTurma(idTurma, p, tipo).Where(
            Function(student) student.ISInHabilitacoes(h, habilitacaoMaisAlta)).ToList()
    End Function

    ''' <summary>
    ''' Returns each student number once, in the order it first appears.
    ''' </summary>
    Public Function DaNumerosAlunosTurma(ByVal idTurma As String, turmasRegular As TipoEnsino) As List(Of String)
        Return DaAlunosTurma(idTurma, turmasRegular).Select(Function(x) x.Number).Distinct.ToList
    End Function

    ''' <summary>
    ''' Keeps students enrolled before the period end for whom NegtiveRates returns True for the
    ''' given disciplines and number of disciplines. The empty Then branch means only True adds the
    ''' student.
    ''' </summary>
    Public Function DaAlunosComNegativasSimultaneas(ByVal idTurma As String, p As PeriodsEnum,
                                                    disciplinas As String(), numeroDeDisciplinas As Integer,
                                                    tipo As TipoEnsino) As List(Of Student)
        Dim aux As New List(Of Student)
        For Each student In DaAlunosTurma(idTurma, p, tipo)
            If student.NegtiveRates(disciplinas, p, numeroDeDisciplinas) = False Then
            Else
                aux.Add(student)
            End If
        Next

        Return aux
    End Function

    ''' <summary>
    ''' Returns an empty list for any period ordered before Final in the enum, because approval is
    ''' only checked from Final onward.
    ''' </summary>
    Public Function DaAlunosTurmaRetidos(idTurma As String, tipo As TipoEnsino, p As PeriodsEnum) As List(Of Student)
        Dim aux As New List(Of Student)
        If p < PeriodsEnum.Final Then Return aux

        ' Unlike DaAlunosRetidosTurma, this loop uses all students enrolled before the period end,
        ' not only the evaluated ones.
        For Each student In DaAlunosTurma(idTurma, p, tipo)
            If student.Matricula.Aproved = False Then
                aux.Add(student)
            End If
        Next

        Return aux

    End Function

    ''' <summary>
    ''' Keeps students whose ASE escalão is not empty according to ISEmptyAse.
    ''' </summary>
    Public Function DaAlunosTurmaComAse(ByVal idTurma As String, tipo As TipoEnsino) As List(Of Student)
        Dim aux As New List(Of Student)
        For Each student In DaAlunosTurma(idTurma, tipo)
            If Utils.ISEmptyAse(student.Matricula.EscalaoAse) = False Then
                aux.Add(student)
            End If
        Next

        Return aux
    End Function

    ''' <summary>
    ''' Requires a non-empty escalão and exact string equality with the requested escalão.
    ''' </summary>
    Public Function DaAlunosTurmaComAse(ByVal idTurma As String, escalao As String, tipo As TipoEnsino) As List(Of Student)
        Dim aux As New List(Of Student)
        For Each student In DaAlunosTurma(idTurma, tipo)
            If Utils.ISEmptyAse(student.Matricula.EscalaoAse) = False AndAlso student.Matricula.EscalaoAse = escalao Then
                aux.Add(student)
            End If
        Next

        Return aux
    End Function


    ''' <summary>
    ''' Starts from the evaluated students and keeps those with an empty escalão. It also requires
    ''' IDClasse to equal idTurma as a plain string, on top of the ISSameClass match applied
    ''' upstream.
    ''' </summary>
    Public Function DaAlunosTurmaSemAse(ByVal idTurma As String, tipo As TipoEnsino, p As PeriodsEnum) As List(Of Student)
        Dim aux As New List(Of Student)
        For Each student In DaAlunosAvaliadosTurma(idTurma, p, tipo)
            If Utils.ISEmptyAse(student.Matricula.EscalaoAse) AndAlso student.Matricula.IDClasse = idTurma Then
                aux.Add(student)
            End If
        Next

        Return aux
    End Function

    ''' <summary>
    ''' Builds a frequency table from grade text to number of students for one discipline and
    ''' period, skipping empty grades. For example, grades "3", "4" and "3" give {"3": 2, "4": 1}.
    ''' </summary>
    Public Function ContaNotasNumericasTurmaDisciplinaDicionario(ByVal idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Dictionary(Of String, Integer)
        Dim aux As New Dictionary(Of String, Integer)
        For Each student In DaAlunosTurma(idTurma, periodo, tipo)
            Dim rate = student.GetDisciplineRateString(periodo, disciplina)
            If Utils.ISEmptyRate(rate) Then
            Else
                ' Try returns the current count, or 0 the first time a grade appears, so each
                ' student adds exactly one to that grade.
                aux(rate) = aux.Try(rate, 0) + 1
            End If
        Next

        Return aux
    End Function

    ''' <summary>
    ''' Same frequency table as above, restricted to students whose enrolment level equals nivel.
    ''' </summary>
    Public Function ContaNotasNumericasTurmaDisciplinaDicionarioNivelAluno(ByVal idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino, nivel As LevelEnum) As Dictionary(Of String, Integer)
        Dim aux As New Dictionary(Of String, Integer)
        For Each student In DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.Matricula.Level = nivel)
            Dim rate = student.GetDisciplineRateString(periodo, disciplina)
            If Utils.ISEmptyRate(rate) Then
            Else
                aux(rate) = aux.Try(rate, 0) + 1
            End If
        Next

        Return aux
    End Function

End Class
