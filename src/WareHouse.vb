' Holds one school year's students, classes (Turmas), lesson counts and national exam averages,
' and answers report queries over them. The period date helpers turn a generic period and an
' organisation type (periods, semesters, trimesters) into a PeriodsOrgEnum key through
' GetRealMomento, then read Year.PeriodDatesNew. CheckDatesToNewStruture must have filled that
' dictionary before any date helper runs. Most class queries start from GetClasses, which sorts
' Turmas by name, and then filter by teaching type, level or class id. The grade-based discipline
' queries hand the work to a DataWareHouseTurmaDec or DataWareHouseAnoDec built over this same
' instance.
Imports DW.Entities

Partial Public Class WareHouse
    Inherits AbstractWareHouse

    ''' <summary>
    ''' Shared, so every WareHouse instance reads the same three-element array of registration
    ''' situations.
    ''' </summary>
    Shared Property AlunosComSituacaoAvaliacao() As RegistrationSituationEnum() = New RegistrationSituationEnum() {
        RegistrationSituationEnum.Registred, RegistrationSituationEnum.AdmittedToExam, RegistrationSituationEnum.Improvement
        }

    ''' <summary>
    ''' Starts with empty student, lesson-count and national-average lists, so AddStudent and
    ''' GetMediaAnoDisciplina work before any data is loaded.
    ''' </summary>
    Public Sub New()

        Me.Students = New List(Of Student)()
        Me.ListaAulasPrevistasDadas = New List(Of AulasPrevistasDadas)()
        Me.MediasNacionais = New List(Of MediasExames)()
    End Sub


    ''' <summary>
    ''' Translates the period with GetRealMomento and reads Begin for that key. Unlike
    ''' DataPeriodoFim it does not clamp, so a combination that maps to a key missing from
    ''' PeriodDatesNew makes the dictionary indexer throw KeyNotFoundException.
    ''' </summary>
    Private Function DataPeriodoInicio(p As PeriodsEnum, o As TipoOrganizacao) As Date

        Dim st = GetRealMomento(o, p)
        Return Year.PeriodDatesNew(st).Begin

    End Function
    Public Function DataPeriodoFim(p As PeriodsEnum, o As TipoOrganizacao) As Date
        ' Clamps later periods to Third. For example, Fourth under Periodos would otherwise map to
        ' PeriodsOrgEnum.None, but after the clamp it maps to PeriodsOrgEnum.Third and returns
        ' that moment's Finish.
        If p > PeriodsEnum.Third Then
            p = PeriodsEnum.Third
        End If

        Dim st = GetRealMomento(o, p)
        Return Year.PeriodDatesNew(st).Finish

    End Function
    
    ''' <summary>
    ''' Gives the last day before the next moment starts. For the final period that is the 31st of
    ''' August of the year after Year.Year; otherwise it is one day before the Begin of the next
    ''' moment.
    ''' </summary>
    Public Function DataPeriodoInicioProximoFimAnoLetivo(p As PeriodsEnum, o As TipoOrganizacao) As Date

        If p > PeriodsEnum.Third Then
            p = PeriodsEnum.Third
        End If
        Dim dt As Date
        Dim st = GetRealMomento(o, p)
        If p = PeriodsEnum.Third Then
            dt = New Date(Year.Year + 1, 8, 31)
        Else
            ' st + 1 steps to the next PeriodsOrgEnum value by number, so the result depends on
            ' that numeric neighbour existing as a key in PeriodDatesNew.
            dt = Year.PeriodDatesNew(st + 1).Begin.AddDays(-1)
        End If
        Return dt

    End Function

    ''' <summary>
    ''' One national exam average, identified by year id and discipline name, as read by
    ''' GetMediaAnoDisciplina.
    ''' </summary>
    Public Class MediasExames
        Public Sub New()
        End Sub
        Public Property IDAno As Integer
        Public Property Disciplina As String
        Public Property Media As Double
    End Class

    ''' <summary>
    ''' Copies the positional PeriodDates list into the keyed PeriodDatesNew dictionary, but only
    ''' once. If the dictionary already exists the method returns at once, so repeated calls keep
    ''' any entries added later.
    ''' </summary>
    Public Sub CheckDatesToNewStruture()
        If Year.PeriodDatesNew IsNot Nothing Then
            Exit Sub
        End If
        ' The dictionary is created even when PeriodDates is empty, so an empty source still
        ' leaves a non-Nothing dictionary and later calls do not retry.
        Year.PeriodDatesNew = New Dictionary(Of PeriodsOrgEnum, Entities.AcademicYear.PeriodDate)
        ' Only the first three list positions are copied, into First, Second and Third. Any
        ' further entries are ignored, and no semester or trimester keys are filled here.
        If Year.PeriodDates.Any Then
            Year.PeriodDatesNew(PeriodsOrgEnum.First) = Year.PeriodDates(0)
        End If

        If Year.PeriodDates.Count > 1 Then
            Year.PeriodDatesNew(PeriodsOrgEnum.Second) = Year.PeriodDates(1)
        End If

        If Year.PeriodDates.Count > 2 Then
            Year.PeriodDatesNew(PeriodsOrgEnum.Third) = Year.PeriodDates(2)
        End If

    End Sub

    ''' <summary>
    ''' Takes the first average matching both year and discipline and formats it with two decimals
    ''' in the current culture, for example 12.5 gives "12.50". It returns an empty string when
    ''' nothing matches.
    ''' </summary>
    Public Function GetMediaAnoDisciplina(idAno As Integer, disciplina As String) As String
        Dim md = MediasNacionais.FirstOrDefault(Function(x) x.IDAno = idAno AndAlso x.Disciplina = disciplina)
        If md Is Nothing Then
            Return ""
        End If
        Return md.Media.ToString("0.00")
    End Function


    ''' <summary>
    ''' Keeps a reference to the caller's list rather than a copy, so students added through
    ''' AddStudent also appear in that list.
    ''' </summary>
    Public Sub New(students As List(Of Student), schoolYear As Integer)

        Me.Students = students
        Me.ListaAulasPrevistasDadas = New List(Of AulasPrevistasDadas)()
    End Sub
    ''' <summary>
    ''' Appends without checking for duplicates.
    ''' </summary>
    Public Sub AddStudent(student As Student)
        Students.Add(student)

    End Sub

    ''' <summary>
    ''' Returns a new list sorted by Nome. Most class queries build on it, so their results come out
    ''' in name order, and changing the returned list leaves Turmas untouched.
    ''' </summary>
    Public Function GetClasses() As List(Of Classe)
        Return Turmas.OrderBy(Function(x) x.Nome).ToList()
    End Function

    Public Function GetClasse(id As String) As Classe
        Return Turmas.FirstOrDefault(Function(t) t.ID = id)
    End Function


    Public Function GetClassesProfissional() As List(Of Classe)
        ' Keeps only classes whose TipoEnsino is Profissional.
        Return GetClasses.Where(Function(x) x.TipoEnsino = TipoEnsino.Profissional).OrderBy(Function(y) y.Nome).ToList()
    End Function
    Public Function GetALLClasses() As List(Of Classe)
        Return GetClasses()
    End Function


    ''' <summary>
    ''' Keeps only Regular classes whose Level is one of idsAno. An empty idsAno gives an empty
    ''' list.
    ''' </summary>
    Public Function GetClasses(idsAno As IEnumerable(Of LevelEnum)) As List(Of Classe)
        Return GetClasses().Where(Function(x) idsAno.Contains(x.Level) And x.TipoEnsino = TipoEnsino.Regular).OrderBy(Function(x) x.Nome).ToList()
    End Function

    ''' <summary>
    ''' Wraps the single level in an array and calls the multi-level overload.
    ''' </summary>
    Public Function GetClasses(idAno As LevelEnum) As List(Of Classe)
        Return GetClasses(New LevelEnum() {idAno})
    End Function
    Public Function GetLevels() As List(Of LevelEnum)
        ' Returns distinct levels of Regular classes in the order they appear in Turmas, not
        ' sorted.
        Return Turmas.Where(Function(x) x.TipoEnsino = TipoEnsino.Regular).[Select](Function(x) x.Level).Distinct().ToList()
    End Function

    Public Function GetLevelsComProfissional() As List(Of LevelEnum)
        ' Same as GetLevels but includes classes of every teaching type.
        Return Turmas.Select(Function(x) x.Level).Distinct().ToList()
    End Function

    ''' <summary>
    ''' Collects each distinct NivelDeEnsino found among the students' enrolment levels, comparing
    ''' with List.Contains, and returns them ordered by Ordem. With no students the result is empty.
    ''' </summary>
    Public Function GetNivelEnsino() As IOrderedEnumerable(Of NivelDeEnsino)
        Dim result As List(Of NivelDeEnsino) = New List(Of NivelDeEnsino)()

        For Each student As Student In Students
            If (result.Contains(student.Matricula.Level.NivelDeEnsino)) Then
            Else
                result.Add(student.Matricula.Level.NivelDeEnsino)
            End If
        Next

        Return result.OrderBy(Function(x) x.Ordem)
    End Function

    Public Function GetEscolas() As List(Of String)
        ' Distinct school names taken from all classes, in Turmas order.
        Return Turmas.[Select](Function(x) x.Escola).Distinct().ToList()
    End Function

    Public Function GetDisciplines(idClasse As Integer, tipo As TipoEnsino) As List(Of String)
        ' The TipoEnsino test runs first, so CInt(x.ID) is evaluated only for classes of the
        ' requested type. Names are ordered by discipline Ordem before duplicates are removed.
        Return GetClasses().Where(Function(x) x.TipoEnsino = tipo AndAlso idClasse = CInt(x.ID)).SelectMany(Function(x) x.Disciplinas).OrderBy(Function(x) x.Ordem).[Select](Function(x) x.Nome).Distinct().ToList()
    End Function
    ''' <summary>
    ''' Keeps the first DisciplinaTurma seen for each name and only then sorts by Ordem. For
    ''' example, if a class lists "Math" with Ordem 3 before "Math" with Ordem 1, the Ordem 3 entry
    ''' is the one kept.
    ''' </summary>
    Public Function GetDisciplinesRegular(idClasse As Integer) As List(Of DisciplinaTurma)
        Dim result As List(Of DisciplinaTurma) = New List(Of DisciplinaTurma)()
        Dim nomes As New List(Of String)()

        For Each d As DisciplinaTurma In GetClasses().Where(Function(x) CInt(x.ID) = idClasse AndAlso x.TipoEnsino = TipoEnsino.Regular).SelectMany(Function(x) x.Disciplinas)
            If (nomes.Contains(d.Nome)) Then
            Else
                result.Add(d)
                nomes.Add(d.Nome)
            End If
        Next

        Return result.OrderBy(Function(x) x.Ordem).ToList()
    End Function

    ''' <summary>
    ''' Returns an empty string when no class of that type has the given numeric id.
    ''' </summary>
    Public Function GetNomeTurma(idClasse As Integer, tipoEnsino As TipoEnsino) As String
        Dim t = GetClasses().FirstOrDefault(Function(x) CInt(x.ID) = idClasse AndAlso x.TipoEnsino = tipoEnsino)
        If t Is Nothing Then
            Return ""
        End If
        Return t.Nome

    End Function
    Public Function GetNomeTurmaComAno(idClasse As Integer, tipoEnsino As TipoEnsino) As String
        Dim t = GetClasses().FirstOrDefault(Function(x) CInt(x.ID) = idClasse AndAlso x.TipoEnsino = tipoEnsino)
        If t Is Nothing Then
            Return ""
        End If
        ' Prefixes the class name with the short name of the level found through AnoID, separated
        ' by one space.
        Return LevelEnum.GetLevelByID(t.AnoID).NomeReduzido + " " + t.Nome

    End Function
    Public Function GetDisciplinesAnoString(level As LevelEnum) As List(Of String)
        ' Orders the per-level disciplines by Ordem and returns their distinct names.
        Return GetDisciplinesAno(level).OrderBy(Function(x) x.Ordem).[Select](Function(x) x.Nome).Distinct().ToList()

    End Function
    ''' <summary>
    ''' Returns classes at the given levels where at least one discipline has a teacher whose Nome
    ''' equals docente, in Turmas order.
    ''' </summary>
    Public Function GetTurmasDocente(docente As String, l As LevelEnum()) As List(Of Classe)
        Dim idsTurmas As New List(Of Integer)
        Dim resultado As New List(Of Classe)
        Dim turmasAnoSelecionado = Turmas.Where(Function(x) l.Contains(x.Level))
        ' The Where reads idsTurmas each time it advances, so a class whose ID was already added
        ' is skipped if Turmas holds the same ID again.
        For Each turma In turmasAnoSelecionado.Where(Function(x) Not idsTurmas.Contains(x.ID))
            For Each disciplina In turma.Disciplinas
                Dim teacher = disciplina.Teachers

                If teacher.Where(Function(x) x.Nome = docente).Count > 0 Then
                    resultado.Add(turma)
                    idsTurmas.Add(turma.ID)
                    ' Leaves only the discipline loop, so a class is added once however many of
                    ' its disciplines the teacher has.
                    Exit For
                End If
            Next
        Next

        Return resultado

    End Function

    Public Function GetDisciplinasTurmasDocente(docente As String, turma As Classe) As List(Of String)
        ' Returns class names, not discipline names: a one-item list with turma.Nome if the
        ' teacher has a class of that name at the class's level, otherwise an empty list.
        Return GetTurmasDocente(docente, {turma.Level}).Where(Function(x) x.Nome = turma.Nome).[Select](Function(x) x.Nome).Distinct().ToList()
    End Function

    Public Function GetNomeSiglasDisciplinasTurmasDocente(docente As String, turma As Classe) As List(Of Tuple(Of String, String))
        ' Returns (Nome, Sigla) pairs for the disciplines of the class with turma's ID that have
        ' docente among their teachers, ordered by Ordem. Tuple compares by value, so Distinct
        ' removes repeated pairs.
        Return GetClasses().Where(Function(x) x.ID = turma.ID).SelectMany(Function(x) x.Disciplinas).OrderBy(Function(x) x.Ordem).Where(Function(x) x.Teachers.Where(Function(y) y.Nome = docente).Count > 0).[Select](Function(x) Tuple.Create(x.Nome, x.Sigla)).Distinct().ToList()
    End Function
    ''' <summary>
    ''' Builds the list from student enrolments rather than from classes. It takes Regular students
    ''' whose level ID equals ano.ID and gives discipline names in first-seen order.
    ''' </summary>
    Public Function GetDisciplines(ano As LevelEnum) As List(Of String)
        Dim result As New List(Of String)()


        For Each A As Student In Students
            If (A.Matricula.Level.ID = ano.ID) And A.Matricula.Tipo = TipoEnsino.Regular Then

                For Each d As MatriculaDisciplina In A.Disciplinas

                    If result.Contains(d.Nome) Then
                    Else
                        result.Add(d.Nome)
                    End If
                Next

            End If


        Next

        Return result.Distinct().ToList()
    End Function

    Public Function GetClassesAnodisciplina(idAno As Integer, disciplina As String) As List(Of Classe)
        ' Filters by level ID alone, across every teaching type, and keeps name order.
        Return GetClasses().Where(Function(x) x.Level.ID = idAno).ToList()
    End Function

    Public Function GetDisciplines() As List(Of String)
        ' Every distinct discipline name across all classes, whatever their type or level.
        Return GetClasses().SelectMany(Function(x) x.Disciplinas).Select(Function(x) x.Nome).Distinct().ToList()
    End Function
    ''' <summary>
    ''' Keeps the first DisciplinaTurma per name across Regular classes, in class-name then
    ''' discipline order. Unlike the per-class overload, it does not re-sort by Ordem.
    ''' </summary>
    Public Function GetDisciplinesRegular() As List(Of DisciplinaTurma)
        Dim result As List(Of DisciplinaTurma) = New List(Of DisciplinaTurma)()
        Dim nomes As New List(Of String)()


        For Each d As DisciplinaTurma In GetClasses.Where(Function(x) x.TipoEnsino = TipoEnsino.Regular).SelectMany(Function(x) x.Disciplinas)
            If (nomes.Contains(d.Nome)) Then
            Else
                result.Add(d)
                nomes.Add(d.Nome)
            End If


        Next

        Return result
    End Function
    Public Function GetDisciplinesAno(level As LevelEnum) As List(Of DisciplinaTurma)
        ' Grouping by Nome keeps the first discipline per name in class-name order. Each group has
        ' at least one item, so FirstOrDefault never yields Nothing here.
        Return GetClasses(level).SelectMany(Function(x) x.Disciplinas).GroupBy(Function(x) x.Nome).[Select](Function(x) x.FirstOrDefault()).ToList()
    End Function

    Public Function GetEscaloesASEAno(level As LevelEnum) As List(Of String)
        ' Distinct ASE escalões of students at the level, skipping entries equal to Utils.EMPTY.
        Return Students.Where(Function(z) z.Matricula.LevelID = level.ID AndAlso z.Matricula.EscalaoAse <> Utils.EMPTY).[Select](Function(x) x.Matricula.EscalaoAse).Distinct().ToList()
    End Function
    Public Function GetEscaloesASETurma(idTurma As String) As List(Of String)
        ' Same as the per-level version but matches the enrolment's class id.
        Return Students.Where(Function(z) z.Matricula.IDClasse = idTurma AndAlso z.Matricula.EscalaoAse <> Utils.EMPTY).[Select](Function(x) x.Matricula.EscalaoAse).Distinct().ToList()
    End Function
    Public Function GetDocentes(anos As LevelEnum(), nifEscola As String) As List(Of String)
        ' Teacher names across classes of the given levels, leaving out any teacher whose NIF
        ' equals nifEscola.
        Return Turmas.Where(Function(x) anos.Contains(x.Level)).SelectMany(Function(x) x.Disciplinas).SelectMany(Function(x) x.Teachers).Where(Function(x) x.NIF <> nifEscola).[Select](Function(x) x.Nome).Distinct().ToList()
    End Function
    Public Function GetDisciplinesComNotaTurmaPeriodoAlunosAvaliados(idTurma As Integer, period As PeriodsEnum, turmasRegular As TipoEnsino) As List(Of String)
        ' Each call builds a new DataWareHouseTurmaDec over this warehouse and passes the class id
        ' as a string. It returns distinct names of disciplines graded in the period among the
        ' assessed students of that class.
        Dim dw = New DataWareHouseTurmaDec(Me)
        Return dw.DaAlunosAvaliadosTurma(idTurma.ToString(), period, turmasRegular).SelectMany(Function(x) x.DaDisciplinasComNotasPeriodo(period)).[Select](Function(x) x.Nome).Distinct().ToList()

    End Function
    Public Function GetDisciplinesComNotaTurmaPeriodoAlunosAvaliadosSigla(idTurma As Integer, period As PeriodsEnum, turmasRegular As TipoEnsino) As List(Of String)
        ' Same query as the previous method, but returns discipline Sigla values instead of names.
        Dim dw = New DataWareHouseTurmaDec(Me)
        Return dw.DaAlunosAvaliadosTurma(idTurma.ToString(), period, turmasRegular).SelectMany(Function(x) x.DaDisciplinasComNotasPeriodo(period)).[Select](Function(x) x.Sigla).Distinct().ToList()

    End Function
    Public Function GetDisciplinesComNotaNumericaTurmaPeriodoAlunosAvaliados(idTurma As Integer, period As PeriodsEnum, turmasRegular As TipoEnsino) As List(Of String)
        ' Limits the query to disciplines with numeric grades in the period and returns their
        ' names.
        Dim dw = New DataWareHouseTurmaDec(Me)
        Return dw.DaAlunosAvaliadosTurma(idTurma.ToString(), period, turmasRegular).SelectMany(Function(x) x.DaDisciplinasComNotasNumericasPeriodo(period)).[Select](Function(x) x.Nome).Distinct().ToList()

    End Function
    Public Function GetSiglaDisciplinesComNotaNumericaTurmaPeriodoAlunosAvaliados(idTurma As Integer, period As PeriodsEnum, turmasRegular As TipoEnsino) As List(Of String)
        ' Numeric-grade variant that returns Sigla values.
        Dim dw = New DataWareHouseTurmaDec(Me)
        Return dw.DaAlunosAvaliadosTurma(idTurma.ToString(), period, turmasRegular).SelectMany(Function(x) x.DaDisciplinasComNotasNumericasPeriodo(period)).[Select](Function(x) x.Sigla).Distinct().ToList()

    End Function
    Public Function GetDisciplinesComNotaNumericaAnoPeriodoAlunosAvaliados(idAno As Integer, period As PeriodsEnum) As List(Of String)
        ' Year-level version: looks up the level by idAno and asks a DataWareHouseAnoDec for
        ' assessed students and their numerically graded disciplines.
        Dim dw = New DataWareHouseAnoDec(Me)
        Return dw.DaAlunosAvaliados(LevelEnum.GetLevelByID(idAno), period).SelectMany(Function(x) x.DaDisciplinasComNotasNumericasPeriodo(period)).[Select](Function(x) x.Nome).Distinct().ToList()

    End Function

    ''' <summary>
    ''' Maps a generic period to the key for the organisation type. For example, (Second, Semestres)
    ''' gives None, (Third, Trimestes) gives T4 and (Fourth, Trimestes) gives T3. Combinations not
    ''' listed fall through and return p converted to PeriodsOrgEnum by its numeric value.
    ''' </summary>
    Public Shared Function GetRealMomento(org As TipoOrganizacao, p As PeriodsEnum) As PeriodsOrgEnum

        Select Case p
            Case PeriodsEnum.First
                If org = TipoOrganizacao.Periodos Then
                    Return PeriodsOrgEnum.First
                ElseIf org = TipoOrganizacao.Semestres Then
                    Return PeriodsOrgEnum.S1
                ElseIf org = TipoOrganizacao.Trimestes Then
                    Return PeriodsOrgEnum.T1

                End If
            Case PeriodsEnum.Second
                If org = TipoOrganizacao.Semestres Then
                    Return PeriodsOrgEnum.None
                ElseIf org = TipoOrganizacao.Periodos Then
                    Return PeriodsOrgEnum.Second

                ElseIf org = TipoOrganizacao.Trimestes Then
                    Return PeriodsOrgEnum.T2

                End If
            Case PeriodsEnum.Third
                If org = TipoOrganizacao.Periodos Then
                    Return PeriodsOrgEnum.Third
                ElseIf org = TipoOrganizacao.Trimestes Then
                    Return PeriodsOrgEnum.T4
                ElseIf org = TipoOrganizacao.Semestres Then
                    Return PeriodsOrgEnum.S2
                End If
            Case PeriodsEnum.Fourth
                If org = TipoOrganizacao.Semestres Then
                    Return PeriodsOrgEnum.None
                ElseIf org = TipoOrganizacao.Periodos Then
                    Return PeriodsOrgEnum.None
                ElseIf org = TipoOrganizacao.Trimestes Then
                    Return PeriodsOrgEnum.T3
                End If

        End Select
        Return p
    End Function

    ''' <summary>
    ''' Returns its input unchanged for every value.
    ''' </summary>
    Public Shared Function GetNextRealMomento(p As PeriodsOrgEnum) As PeriodsOrgEnum


        Select Case p
            Case Else
                Return p
        End Select

    End Function
    ''' <summary>
    ''' Plain given/planned lesson pair. The constructor takes the planned count first: New(30, 28)
    ''' sets Previstas to 30 and Dadas to 28.
    ''' </summary>
    Public Class Aulas
        Public Property Dadas As Integer
        Public Property Previstas As Integer
        Public Sub New(aulasPrevistas As Integer, aulasDadas As Integer)

            Dadas = aulasDadas
            Previstas = aulasPrevistas
        End Sub
        Public Sub New()


        End Sub
    End Class

    ''' <summary>
    ''' Planned and given lessons and the absence limit for one class, discipline and period,
    ''' optionally tied to a module.
    ''' </summary>
    Public Class AulasPrevistasDadas
        Public Sub New()
        End Sub
        Public Property IDTurma As Integer
        Public Property Disciplina As String
        Public Property Periodo As PeriodsEnum
        Public Property Dadas As Integer
        Public Property Previstas As Integer
        Public Property LimiteDeFaltas As Integer
        Public Property Modulo As Modulo
        Public Sub New(idTurma As Integer, disciplina As String, periodo As PeriodsEnum, aulasPrevistas As Integer, aulasDadas As Integer, limiteDeFaltas As Integer)
            ' Delegates with empty module description and code.
            Me.New(idTurma, disciplina, periodo, aulasPrevistas, aulasDadas, limiteDeFaltas, "", "")
        End Sub

        ''' <summary>
        ''' The module description comes before its code in the parameters, while the Modulo is
        ''' built with Codigo first. Both are copied into a new Modulo.
        ''' </summary>
        Public Sub New(idTurma As Integer, disciplina As String, periodo As PeriodsEnum, aulasPrevistas As Integer, aulasDadas As Integer, limiteDeFaltas As Integer, moduloDescr As String, moduloCod As String)


            Me.IDTurma = idTurma
            Me.Disciplina = disciplina
            Me.Periodo = periodo
            Dadas = aulasDadas
            Previstas = aulasPrevistas
            Me.LimiteDeFaltas = limiteDeFaltas
            Modulo = New Modulo() With {
                .Codigo = moduloCod,
                .Descricao = moduloDescr
            }

        End Sub


    End Class

    ''' <summary>
    ''' Data holder for the total support lessons per discipline, teacher id and group.
    ''' </summary>
    Public Class AulasApoio
        Public Property Total As Integer
        Public Property Disciplina As String
        Public Property IDProfessor As Integer
        Public Property Grupo As String
        Public Sub New()
        End Sub
    End Class

End Class
