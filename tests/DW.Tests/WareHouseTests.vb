Imports Xunit
Imports DW.Entities

Friend Module WareHouseTestsHelp
    ''' <summary>
    ''' Packs the three totals into a tuple so a single Assert.Equal compares them.
    ''' </summary>
    Function Totais(a As WareHouse.AulasPrevistasDadas) As (Integer, Integer, Integer)
        Return (a.Previstas, a.Dadas, a.LimiteDeFaltas)
    End Function

    ''' <summary>
    ''' Reduces levels to their IDs for comparison.
    ''' </summary>
    Function Ids(l As IEnumerable(Of LevelEnum)) As Integer()
        Return l.Select(Function(x) x.ID).ToArray()
    End Function
End Module

Public Class WareHouseCatalogueTests

    <Fact>
    Public Sub Catalogo_ListaTurmasNiveisEscolasEDisciplinas()
        Dim wh = Escola.Criar()
        ' GetClasses returns "10P" before "7A", the reverse of their IDs "2" and "1".
        Assert.Equal({"10P", "7A"}, wh.GetClasses().Select(Function(c) c.Nome))
        Assert.Equal("10P", wh.GetClasse("2").Nome)
        Assert.Equal({"10P"}, wh.GetClassesProfissional().Select(Function(c) c.Nome))
        Assert.Equal({"7A"}, wh.GetClasses(LevelEnum.Y7).Select(Function(c) c.Nome))
        ' GetLevels leaves out the professional level 101, and the ComProfissional variant adds
        ' it.
        Assert.Equal({11}, Ids(wh.GetLevels()))
        Assert.Equal({11, 101}, Ids(wh.GetLevelsComProfissional()))
        Assert.Equal({4, 21}, wh.GetNivelEnsino().Select(Function(n) n.Ordem))
        Assert.Equal({"EB Norte", "ES Sul"}, wh.GetEscolas())
        Dim pmi = {"Português", "Matemática", "Inglês"}
        ' GetDisciplines filters by class ID and teaching type, or by level.
        Assert.Equal(pmi, wh.GetDisciplines(1, TipoEnsino.Regular))
        Assert.Equal({"Programação"}, wh.GetDisciplines(2, TipoEnsino.Profissional))
        Assert.Equal(pmi, wh.GetDisciplinesRegular(1).Select(Function(d) d.Nome))
        Assert.Equal(pmi, wh.GetDisciplinesAno(LevelEnum.Y7).Select(Function(d) d.Nome))
        Assert.Equal(pmi, wh.GetDisciplinesAnoString(LevelEnum.Y7))
        Assert.Equal(pmi, wh.GetDisciplines(LevelEnum.Y7))
    End Sub

    <Fact>
    Public Sub Catalogo_DocentesEscaloesEMediasNacionais()
        Dim wh = Escola.Criar()
        Dim anos = {LevelEnum.Y7, LevelEnum.Y10Pro}
        ' Ana teaches in both classes and Rui only in 7A.
        Assert.Equal({"7A", "10P"}, wh.GetTurmasDocente("Ana", anos).Select(Function(c) c.Nome))
        Assert.Equal({"7A"}, wh.GetTurmasDocente("Rui", anos).Select(Function(c) c.Nome))
        ' Each pair is (subject name, acronym) for the subjects the teacher gives in that class.
        Assert.Equal({Tuple.Create("Português", "Por"), Tuple.Create("Inglês", "Ing")}, wh.GetNomeSiglasDisciplinasTurmasDocente("Ana", wh.GetClasse("1")))
        Assert.Equal({"Ana", "Rui"}, wh.GetDocentes(anos, ""))
        Assert.Equal({"A", "B"}, wh.GetEscaloesASEAno(LevelEnum.Y7))
        Assert.Equal({"A", "B"}, wh.GetEscaloesASETurma("1"))
        Dim sep = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ' The national mean comes back as a string in the current culture, so the expected text is
        ' built with that culture's decimal separator.
        Assert.Equal("11" & sep & "25", wh.GetMediaAnoDisciplina(11, "Matemática"))
    End Sub

    <Fact>
    Public Sub Catalogo_ProfissionaisFicamForaDasConsultasRegulares()
        Dim wh = Escola.Criar()
        ' Queries for regular teaching return nothing for the professional level or class, and the
        ' regular class returns nothing when professional is asked for.
        Assert.Empty(wh.GetClasses(LevelEnum.Y10Pro))
        Assert.Empty(wh.GetDisciplinesRegular(2))
        Assert.Empty(wh.GetDisciplines(LevelEnum.Y10Pro))
        Assert.Empty(wh.GetDisciplines(1, TipoEnsino.Profissional))
    End Sub

    <Fact>
    Public Sub Catalogo_FiltrosDeDocente_NomeExatoENifDaEscolaExcluido()
        Dim wh = Escola.Criar()
        ' The teacher name has to match case as well.
        Assert.Empty(wh.GetTurmasDocente("ana", {LevelEnum.Y7}))
        ' "101" as the second argument leaves out Rui and keeps Ana, while "" leaves out nobody.
        Assert.Equal({"Ana"}, wh.GetDocentes({LevelEnum.Y7}, "101"))
    End Sub

    <Fact>
    Public Sub Catalogo_IdOuDadoInexistente_DaVazio()
        Dim wh = Escola.Criar()
        ' A missing class gives Nothing, and a missing national mean gives an empty string.
        Assert.Null(wh.GetClasse("9"))
        Assert.Empty(wh.GetDisciplines(9, TipoEnsino.Regular))
        Assert.Empty(wh.GetEscaloesASETurma("2"))
        Assert.Equal("", wh.GetMediaAnoDisciplina(11, "Português"))
    End Sub

End Class

Public Class WareHousePeriodCalendarTests

    <Fact>
    Public Sub Calendario_DatasDeInicioEFimDosPeriodos()
        Dim wh = Escola.Criar()
        Dim o = TipoOrganizacao.Periodos
        Assert.Equal(New Date(2024, 12, 17), wh.DataPeriodoFim(PeriodsEnum.First, o))
        ' The ProximoFimAnoLetivo variant gives the day before the next period starts (2nd period
        ' from 6 Jan, 3rd from 22 Apr), and 31 Aug after the 3rd.
        Assert.Equal(New Date(2025, 1, 5), wh.DataPeriodoInicioProximoFimAnoLetivo(PeriodsEnum.First, o))
        Assert.Equal(New Date(2025, 4, 21), wh.DataPeriodoInicioProximoFimAnoLetivo(PeriodsEnum.Second, o))
        Assert.Equal(New Date(2025, 8, 31), wh.DataPeriodoInicioProximoFimAnoLetivo(PeriodsEnum.Third, o))
        ' The module is named to call the WareHouseExtensions version rather than the warehouse's
        ' own DataPeriodoFim.
        Assert.Equal(New Date(2025, 1, 6), WareHouseExtensions.DataPeriodoInicio(wh, PeriodsEnum.Second, o))
        Assert.Equal(New Date(2025, 3, 28), WareHouseExtensions.DataPeriodoFim(wh, PeriodsEnum.Second, o))
        Assert.Equal(New Date(2024, 9, 12), wh.DataInicio1Periodo())
    End Sub

    <Theory>
    <InlineData(TipoOrganizacao.Periodos, PeriodsEnum.First, PeriodsOrgEnum.First)>
    <InlineData(TipoOrganizacao.Semestres, PeriodsEnum.First, PeriodsOrgEnum.S1)>
    <InlineData(TipoOrganizacao.Trimestes, PeriodsEnum.First, PeriodsOrgEnum.T1)>
    <InlineData(TipoOrganizacao.Periodos, PeriodsEnum.Second, PeriodsOrgEnum.Second)>
    <InlineData(TipoOrganizacao.Semestres, PeriodsEnum.Second, PeriodsOrgEnum.None)>
    <InlineData(TipoOrganizacao.Trimestes, PeriodsEnum.Second, PeriodsOrgEnum.T2)>
    <InlineData(TipoOrganizacao.Periodos, PeriodsEnum.Third, PeriodsOrgEnum.Third)>
    <InlineData(TipoOrganizacao.Semestres, PeriodsEnum.Third, PeriodsOrgEnum.S2)>
    <InlineData(TipoOrganizacao.Trimestes, PeriodsEnum.Third, PeriodsOrgEnum.T4)>
    <InlineData(TipoOrganizacao.Periodos, PeriodsEnum.Fourth, PeriodsOrgEnum.None)>
    <InlineData(TipoOrganizacao.Semestres, PeriodsEnum.Fourth, PeriodsOrgEnum.None)>
    <InlineData(TipoOrganizacao.Trimestes, PeriodsEnum.Fourth, PeriodsOrgEnum.T3)>
    <InlineData(TipoOrganizacao.Periodos, PeriodsEnum.Exam, PeriodsOrgEnum.Exam)>
    Public Sub GetRealMomento_MapeiaOPeriodoPorOrganizacao(o As TipoOrganizacao, p As PeriodsEnum, esperado As PeriodsOrgEnum)
        ' Under semesters the 2nd period has no counterpart and the 3rd becomes S2. Under
        ' trimesters, Third maps to T4 and Fourth to T3.
        Assert.Equal(esperado, WareHouse.GetRealMomento(o, p))
    End Sub

    <Theory>
    <InlineData(PeriodsEnum.Third)>
    <InlineData(PeriodsEnum.Fourth)>
    Public Sub DataPeriodoFim_PeriodoAcimaDe3ContaComoTerceiro(p As PeriodsEnum)
        ' Under Periodos a 4th period takes the 3rd period's end, 20 Jun.
        Assert.Equal(New Date(2025, 6, 20), Escola.Criar().DataPeriodoFim(p, TipoOrganizacao.Periodos))
    End Sub

    <Fact>
    Public Sub Extensoes_ExameUsaTerceiroEPeriodoSemDatasUsaOMaisTardio()
        Dim wh = Escola.Criar()
        ' Exam takes the 3rd period's start, and CIF its end.
        Assert.Equal(New Date(2025, 4, 22), WareHouseExtensions.DataPeriodoInicio(wh, PeriodsEnum.Exam, TipoOrganizacao.Periodos))
        Assert.Equal(New Date(2025, 6, 20), WareHouseExtensions.DataPeriodoFim(wh, PeriodsEnum.CIF, TipoOrganizacao.Periodos))
        ' S1 has no dates: the latest Begin / Finish of all terms.
        Assert.Equal(New Date(2025, 4, 22), WareHouseExtensions.DataPeriodoInicio(wh, PeriodsEnum.First, TipoOrganizacao.Semestres))
        Assert.Equal(New Date(2025, 6, 20), WareHouseExtensions.DataPeriodoFim(wh, PeriodsEnum.First, TipoOrganizacao.Semestres))
    End Sub

    <Fact>
    Public Sub Extensoes_SemNenhumaData_Dao1900()
        Dim wh = Escola.Criar()
        wh.Year.PeriodDatesNew.Clear()
        ' With no dates at all, both extensions return 1 Jan 1900.
        Assert.Equal(New Date(1900, 1, 1), WareHouseExtensions.DataPeriodoInicio(wh, PeriodsEnum.First, TipoOrganizacao.Periodos))
        Assert.Equal(New Date(1900, 1, 1), WareHouseExtensions.DataPeriodoFim(wh, PeriodsEnum.First, TipoOrganizacao.Periodos))
    End Sub

    <Fact>
    Public Sub DataPeriodoFimDaTurma_UsaOrganizacaoDaTurma_TurmaDesconhecidaUsaPeriodos()
        Dim wh = Escola.Criar()
        wh.GetClasse("1").Organizacao = TipoOrganizacao.Semestres
        wh.Year.PeriodDatesNew(PeriodsOrgEnum.S1) = New AcademicYear.PeriodDate With {.Begin = Escola.InicioAno, .Finish = New Date(2025, 1, 31)}
        Dim dec As New DataWareHouseTurmaDec(wh)
        ' The class's semester organisation picks S1's 31 Jan end; an unknown class falls back to
        ' Periodos and 17 Dec.
        Assert.Equal(New Date(2025, 1, 31), dec.DataPeriodoFim(PeriodsEnum.First, "1"))
        Assert.Equal(New Date(2024, 12, 17), dec.DataPeriodoFim(PeriodsEnum.First, "99"))
    End Sub

    <Fact>
    Public Sub CheckDatesToNewStruture_SoConstroiQuandoNothing()
        Dim wh = Escola.Criar()
        Dim d1 As New AcademicYear.PeriodDate With {.Begin = New Date(2024, 9, 1), .Finish = New Date(2024, 12, 20)}
        Dim d2 As New AcademicYear.PeriodDate With {.Begin = New Date(2025, 1, 3), .Finish = New Date(2025, 6, 30)}
        wh.Year.PeriodDates.AddRange({d1, d2})
        Dim existente = wh.Year.PeriodDatesNew
        wh.CheckDatesToNewStruture()
        ' An existing dictionary is left as it is, both the same object and its 17 Dec end, even
        ' though PeriodDates now holds other dates.
        Assert.Same(existente, wh.Year.PeriodDatesNew)
        Assert.Equal(New Date(2024, 12, 17), wh.Year.PeriodDatesNew(PeriodsOrgEnum.First).Finish)

        wh.Year.PeriodDatesNew = Nothing
        wh.CheckDatesToNewStruture()
        ' Rebuilt from Nothing, the list entries are keyed First and Second in list order and kept
        ' as the same objects.
        Assert.Equal({PeriodsOrgEnum.First, PeriodsOrgEnum.Second}, wh.Year.PeriodDatesNew.Keys)
        Assert.Same(d2, wh.Year.PeriodDatesNew(PeriodsOrgEnum.Second))
    End Sub

End Class

Public Class WareHouseStudentsTests

    <Fact>
    Public Sub Alunos_DaTurmaEDoAno()
        Dim wh = Escola.Criar()
        Assert.Equal({"101", "102", "103", "104", "105"}, Nums(wh.GetAlunosDaTurma(wh.GetClasse("1"))))
        Assert.Equal({"201"}, Nums(wh.GetAlunosDaTurma(wh.GetClasse("2"))))
        ' Ordered by situation: the transferred student comes last.
        Assert.Equal({"101", "102", "103", "105", "104"}, Nums(wh.GetAlunosDoAno(LevelEnum.Y7)))
        ' With a date, Eva, enrolled 10 Jan, is left out.
        Assert.Equal({"101", "102", "103", "104"}, Nums(wh.GetAlunosDoAno(LevelEnum.Y7, New Date(2024, 12, 17))))
        Assert.Equal({"201"}, Nums(wh.GetAlunosDoAno(LevelEnum.Y10Pro)))
    End Sub

    <Theory>
    <InlineData(9, 4)>
    <InlineData(10, 5)>
    Public Sub AlunosDoAnoComData_MatriculaNoDiaDoFimConta(dia As Integer, total As Integer)
        ' An enrolment on the date itself counts here: 9 Jan gives 4 and 10 Jan gives 5. The class
        ' query is stricter, leaving out an enrolment on the closing day.
        Assert.Equal(total, Escola.Criar().GetAlunosDoAno(LevelEnum.Y7, New Date(2025, 1, dia)).Count)
    End Sub

    <Fact>
    Public Sub AlunosDoAnoComData_FicaAMatriculaMaisRecenteDeCadaNumero()
        Dim wh = Escola.Criar()
        wh.Students.Add(Escola.Aluno("104", "Duarte", GenderEnum.Male, "1", LevelEnum.Y7, TipoEnsino.Regular, New Date(2024, 11, 16),
                                     RegistrationSituationEnum.Registred, New Date(2024, 11, 16)))
        Dim r = wh.GetAlunosDoAno(LevelEnum.Y7, New Date(2024, 12, 17))
        ' With a date, only the latest enrolment of each number is kept: 104's 16 Nov registration
        ' replaces the 15 Nov transfer and comes first.
        Assert.Equal({"104", "101", "102", "103"}, Nums(r))
        Assert.Equal(RegistrationSituationEnum.Registred, r(0).Matricula.Situation)
    End Sub

    <Fact>
    Public Sub AlunosDoAno_Secundario_PorTurmaERepeteInscritosOuMelhoria()
        Dim wh = Escola.Criar()
        wh.Turmas.Add(New Classe With {.ID = "3", .Nome = "10A", .AnoID = LevelEnum.Y10.ID, .TipoEnsino = TipoEnsino.Regular, .Escola = "ES Sul"})
        Dim novo = Function(n As String, s As RegistrationSituationEnum) Escola.Aluno(n, "X", GenderEnum.Male, "3", LevelEnum.Y10, TipoEnsino.Regular,
                                                                                     Escola.InicioAno, s, Escola.InicioAno)
        wh.Students.AddRange({novo("301", RegistrationSituationEnum.Improvement), novo("302", RegistrationSituationEnum.Transfered),
                              novo("301", RegistrationSituationEnum.Registred), novo("302", RegistrationSituationEnum.Transfered)})
        Dim esperado = {"301", "302", "301"}
        ' For this secondary class a number appears again when one entry is Improvement or
        ' Registred (301 twice), while the two transferred 302 entries collapse to one. The date
        ' makes no difference.
        Assert.Equal(esperado, Nums(wh.GetAlunosDoAno(LevelEnum.Y10)))
        Assert.Equal(esperado, Nums(wh.GetAlunosDoAno(LevelEnum.Y10, New Date(2024, 12, 17))))
    End Sub

End Class

Public Class WareHouseSupportsTests

    <Fact>
    Public Sub Apoios_AlunosEDisciplinasComApoio()
        Dim wh = Escola.Criar()
        Assert.Equal({"103"}, Nums(wh.GetAlunosComApoios()))
        Dim carla = wh.Students.Single(Function(s) s.Number = "103")
        Assert.Equal({"Matemática"}, wh.GetDisciplinasDeApoioDoAluno(carla).Select(Function(a) a.Disciplina))
        Assert.Empty(wh.GetDisciplinasDeApoioDoAluno(wh.Students(0)))
        Dim r = New DataWareHouseTurmaDec(wh).ShowAlunosComRelatoriosDeApoio("1", PeriodsEnum.First, TipoEnsino.Regular)
        Assert.Equal(("103", "Carla"), (r.Single().Item1, r.Single().Item2))
        ' Each support is written as "group - subject".
        Assert.Equal({"Apoio ao Estudo - Matemática"}, r.Single().Item3)
        ' A process number written with a leading zero still finds its supports.
        wh.Students.Add(Novo("0715", RegistrationSituationEnum.Registred))
        wh.Apoios.Apoios.Add(New ApoiosWareHouse.Apoio With {.NumeroProcesso = "0715", .Grupo = "Apoio Educativo", .Disciplina = "Ciências Naturais"})
        r = New DataWareHouseTurmaDec(wh).ShowAlunosComRelatoriosDeApoio("1", PeriodsEnum.First, TipoEnsino.Regular)
        Assert.Equal({"Apoio Educativo - Ciências Naturais"}, r.Single(Function(t) t.Item1 = "0715").Item3)
    End Sub

    <Fact>
    Public Sub Apoios_SemDadosOuTurmaSemApoios_DaVazio()
        Dim wh = Escola.Criar()
        Assert.Empty(New DataWareHouseTurmaDec(wh).ShowAlunosComRelatoriosDeApoio("99", PeriodsEnum.First, TipoEnsino.Regular))
        wh.Apoios = Nothing
        ' Without support data the queries return empty lists rather than failing.
        Assert.Empty(wh.GetAlunosComApoios())
        Assert.Empty(wh.GetDisciplinasDeApoioDoAluno(wh.Students(2)))
    End Sub

End Class

Public Class WareHouseLessonsTests

    <Fact>
    Public Sub Aulas_PrevistasDadasELimitesDeFaltas()
        Dim wh = Escola.Criar()
        Dim l = wh.GetLimitesFaltasPorDisciplina("1", PeriodsEnum.First)
        ' Limits are keyed by subject in the order shown.
        Assert.Equal("Português=5 Matemática=8 Inglês=4", String.Join(" ", l.Select(Function(k) k.Key & "=" & k.Value)))
        Dim fs = {PeriodsEnum.First, PeriodsEnum.Second}
        Dim t = wh.GetAulasDadasByTurma("1", "Português", fs)
        ' The result's Periodo is the last period asked for.
        Assert.Equal((75, 66, 10), Totais(t))
        Assert.Equal(PeriodsEnum.Second, t.Periodo)
        ' Professional classes are read per module, here UFCD1.
        Assert.Equal((25, 24, 4), Totais(wh.GetAulasDadasByTurma("2", "Programação", TipoEnsino.Profissional, "UFCD1")))
        Assert.Equal((52, 50, 8), Totais(wh.GetAulasDadasByTurmas(New List(Of String) From {"1"}, "Matemática", {PeriodsEnum.First})))
        Assert.Equal((75, 66, 10), Totais(wh.GetAulasDadas(LevelEnum.Y7, "Português", fs)))
        Dim d = New DataWareHouseTurmaDec(wh).DaAulasDadas("1", "Português", fs)
        Assert.Equal((75, 66, 10), Totais(d))
        Assert.Equal(PeriodsEnum.Second, d.Periodo)
    End Sub

    <Fact>
    Public Sub AulasProfissional_ModuloEmBrancoSomaTodos_LimiteFicaOUltimo()
        Dim wh = Escola.Criar()
        ' A blank module sums every module: 25 + 50 = 75 planned, 24 + 20 = 44 given and 4 + 8 =
        ' 12 limit. GetLimitesFaltasPorDisciplina instead keeps the last module's limit of 8.
        Assert.Equal((75, 44, 12), Totais(wh.GetAulasDadasByTurma("2", "Programação", TipoEnsino.Profissional, "")))
        Assert.Equal((50, 20, 8), Totais(wh.GetAulasDadasByTurmas(New List(Of String) From {"2"}, "Programação", TipoEnsino.Profissional, "UFCD2")))
        Assert.Equal(8, wh.GetLimitesFaltasPorDisciplina("2", PeriodsEnum.First, TipoEnsino.Profissional)("Programação"))
    End Sub

    <Fact>
    Public Sub Aulas_SemLinhas_DaZero()
        Dim wh = Escola.Criar()
        ' With no matching rows all totals are zero, and an unknown class gives an empty limit
        ' dictionary.
        Assert.Equal((0, 0, 0), Totais(wh.GetAulasDadasByTurma("1", "Inglês", {PeriodsEnum.Third})))
        Assert.Equal((0, 0, 0), Totais(wh.GetAulasDadasByTurma("99", "Português", {PeriodsEnum.First})))
        Assert.Equal((0, 0, 0), Totais(New DataWareHouseTurmaDec(wh).DaAulasDadas("99", "Português", {PeriodsEnum.First})))
        Assert.Empty(wh.GetLimitesFaltasPorDisciplina("99", PeriodsEnum.First))
        ' Only regular classes of the level are summed.
        Assert.Equal((0, 0, 0), Totais(wh.GetAulasDadas(LevelEnum.Y10Pro, "Programação", {PeriodsEnum.First})))
        wh.ListaAulasPrevistasDadasProfissional = Nothing
        ' A Nothing professional list also gives zeros.
        Assert.Equal((0, 0, 0), Totais(wh.GetAulasDadasByTurma("2", "Programação", TipoEnsino.Profissional, "")))
    End Sub

End Class

Public Class WareHouseSchoolCountsTests

    <Fact>
    Public Sub Escola_ContagensDeAlunos()
        Dim dec As New DataWareHouseEscolaDec(Escola.Criar())
        Assert.Equal({"101", "102", "103", "104", "105"}, Nums(dec.DaAlunos("EB Norte")))
        Assert.Equal(5, dec.ContaAlunos("EB Norte"))
        Assert.Equal(5, dec.ContaAlunosSemMT("EB Norte"))
        Assert.Equal(3, dec.ContaAlunosGenero("EB Norte", GenderEnum.Female))
        Assert.Equal(1, dec.ContaAlunosGenero("ES Sul", GenderEnum.Male))
        ' The school's retained list for the 3rd period matches the class's final retained list.
        Assert.Equal({"101", "104"}, Nums(dec.DaAlunosRetidos("EB Norte", PeriodsEnum.Third)))
        Assert.Equal({"101", "103"}, Nums(dec.DaAlunosComAse("EB Norte")))
        Assert.Equal({"104"}, Nums(dec.DaAlunosComSituacao("EB Norte", RegistrationSituationEnum.Transfered)))
        ' The result follows the order of the student list, not the order of the numbers passed
        ' in.
        Assert.Equal({"103", "201"}, Nums(dec.DaAlunosProcesso(New List(Of String) From {"201", "103"})))
    End Sub

    <Fact>
    Public Sub Escola_ContaNumerosDistintos_SemMTExcluiMudancaDeTurma()
        Dim wh = Escola.Criar()
        wh.Students.Add(Escola.Aluno("104", "Duarte", GenderEnum.Male, "1", LevelEnum.Y7, TipoEnsino.Regular, Escola.InicioAno,
                                     RegistrationSituationEnum.Registred, Escola.InicioAno))
        wh.Students.Add(Escola.Aluno("106", "Gil", GenderEnum.Male, "1", LevelEnum.Y7, TipoEnsino.Regular, Escola.InicioAno,
                                     RegistrationSituationEnum.ChangedClass, Escola.InicioAno))
        Dim dec As New DataWareHouseEscolaDec(wh)
        ' DaAlunos keeps both 104 entries (7), ContaAlunos counts distinct numbers (6), and SemMT
        ' also drops the ChangedClass student 106 (5).
        Assert.Equal(7, dec.DaAlunos("EB Norte").Count)
        Assert.Equal(6, dec.ContaAlunos("EB Norte"))
        Assert.Equal(5, dec.ContaAlunosSemMT("EB Norte"))
    End Sub

    <Fact>
    Public Sub Escola_RetidosSoNoTerceiroPeriodo()
        ' Retentions are reported only for the 3rd period.
        Assert.Empty(New DataWareHouseEscolaDec(Escola.Criar()).DaAlunosRetidos("EB Norte", PeriodsEnum.First))
    End Sub

    <Fact>
    Public Sub Escola_EscolaDesconhecidaOuListaVazia_DaZero()
        Dim dec As New DataWareHouseEscolaDec(Escola.Criar())
        Assert.Empty(dec.DaAlunos("Outra"))
        Assert.Equal(0, dec.ContaAlunos("Outra"))
        ' An empty list of numbers gives an empty result.
        Assert.Empty(dec.DaAlunosProcesso(New List(Of String)))
    End Sub

End Class

Public Class WareHouseLevelsAndUtilsTests

    <Fact>
    Public Sub Niveis_ConsultasDoCatalogo()
        Assert.Equal("7.º Ano", LevelEnum.GetLevelByID(11).NomeLongo)
        Assert.Equal(101, LevelEnum.TryGetLevelByID(101).Value.ID)
        Assert.Equal(13, LevelEnum.GetLevelsBelow(LevelEnum.Y10).Count)
        ' Both bounds are included: IDs 5 to 8 for Y1 to Y4.
        Assert.Equal({5, 6, 7, 8}, Ids(LevelEnum.GetLevelsBetween(LevelEnum.Y1, LevelEnum.Y4)))
        Assert.Equal(LevelEnum.Y11Pro.ID, LevelEnum.GetLevelByOrderProfissional(15).ID)
        Dim copia = LevelEnum.Y7
        copia.NomeLongo = "outro"
        ' Equality holds after NomeLongo changes, and different levels compare unequal.
        Assert.True(copia = LevelEnum.Y7)
        Assert.False(LevelEnum.Y7 = LevelEnum.Y8)
    End Sub

    <Fact>
    Public Sub Niveis_LimitesEIdsDesconhecidos()
        Assert.Empty(LevelEnum.GetLevelsBelow(LevelEnum.P3))
        ' A reversed range is empty, and equal bounds give that single level.
        Assert.Empty(LevelEnum.GetLevelsBetween(LevelEnum.Y4, LevelEnum.Y1))
        Assert.Equal({11}, Ids(LevelEnum.GetLevelsBetween(LevelEnum.Y7, LevelEnum.Y7)))
        ' An unknown professional order gives a level with ID 0, and GetLevelByID throws for an
        ' unknown ID where TryGetLevelByID returns no value.
        Assert.Equal(0, LevelEnum.GetLevelByOrderProfissional(13).ID)
        Assert.Throws(Of KeyNotFoundException)(Function() LevelEnum.GetLevelByID(17))
    End Sub

    <Fact>
    Public Sub TryGetLevelByID_IdDesconhecido_NaoTemValor()
        Assert.False(LevelEnum.TryGetLevelByID(17).HasValue)
    End Sub

    <Fact>
    Public Sub Utils_RegrasDeCalculoEFormato()
        ' Percent is 3 / 12 × 100 = 25 and Divid is 1 / 4 = 0.25; both give 0 for a zero
        ' denominator.
        Assert.Equal(25.0, Utils.Percent(3, 12))
        Assert.Equal(0.0, Utils.Percent(3, 0))
        Assert.Equal(0.25, Utils.Divid(1, 4))
        Assert.Equal(0.0, Utils.Divid(1, 0))
        ' The format has as many decimal zeros as requested, and no point for zero.
        Assert.Equal("0.00", Utils.DecimalFormat(2))
        Assert.Equal("0", Utils.DecimalFormat(0))
        ' Spaces and leading zeros are ignored, but a letter makes the class different.
        Assert.True(Utils.ISSameClass(" 7 ", "7"))
        Assert.True(Utils.ISSameClass("07", "7"))
        Assert.False(Utils.ISSameClass("7A", "7"))
        ' Only a non-empty grade with the true flag counts; "0", the false flag and Nothing do
        ' not.
        Assert.True(Utils.FindNota(Escola.Nota(PeriodsEnum.First, "3", True)))
        Assert.False(Utils.FindNota(Escola.Nota(PeriodsEnum.First, "0", True)))
        Assert.False(Utils.FindNota(Escola.Nota(PeriodsEnum.First, "2", False)))
        Assert.False(Utils.FindNota(Nothing))
    End Sub

    <Theory>
    <InlineData(Nothing, True)>
    <InlineData("0.5", True)>
    <InlineData("1", False)>
    <InlineData("Empty", False)>
    Public Sub ISEmptyRate_ListaExataENumerosAbaixoDe1(v As String, vazio As Boolean)
        ' Nothing and numbers below 1 count as empty, while "1" and the word "Empty" do not.
        Assert.Equal(vazio, Utils.ISEmptyRate(v))
    End Sub

    <Theory>
    <InlineData(" ", True)>
    <InlineData("<S/D>", True)>
    <InlineData("10", True)>
    <InlineData("4", True)>
    <InlineData("b", False)>
    <InlineData("A ", False)>
    <InlineData("C" & vbLf, False)>
    Public Sub ISEmptyAse_MarcadoresEUltimaLetra(v As String, vazio As Boolean)
        ' Blanks, "<S/D>" and numbers count as empty, while a letter counts as an escalão even in
        ' lower case or followed by a space or line feed.
        Assert.Equal(vazio, Utils.ISEmptyAse(v))
    End Sub

    <Theory>
    <InlineData("14", 14.0)>
    <InlineData(" mb ", 5.0)>
    <InlineData("Bom", 4.0)>
    <InlineData("S", 3.0)>
    <InlineData("Insuficiente", 2.0)>
    <InlineData("Faltou", 0.0)>
    Public Sub GetScoreFromString_NumeroOuQualitativo(v As String, nota As Double)
        ' Numbers pass through as they are, and qualitative grades map to a score: mb (trimmed,
        ' any case) 5, Bom 4, S 3, Insuficiente 2, Faltou 0.
        Assert.Equal(nota, Utils.GetScoreFromString(v))
    End Sub

End Class
