Imports Xunit
Imports DW.Entities

''' <summary>
''' Shared values for the absence and enrolment tests. FimP1 is the same date as the first-term
''' Finish in Escola.Criar, so the range InicioAno to FimP1 spans the first term. SoI keeps only
''' unjustified (I) absences and IeJ also counts justified (J) ones.
''' </summary>
Friend Module AlunosAux
    Public ReadOnly FimP1 As Date = #2024-12-17#
    Public ReadOnly SoI As AbsenceTypeEnum() = {AbsenceTypeEnum.I}
    Public ReadOnly IeJ As AbsenceTypeEnum() = {AbsenceTypeEnum.I, AbsenceTypeEnum.J}

    ''' <summary>
    ''' Builds a limit map with one subject, so each absence report below has a single subject to
    ''' weigh.
    ''' </summary>
    Public Function Lim(disciplina As String, max As Integer) As Dictionary(Of String, Integer)
        Return New Dictionary(Of String, Integer) From {{disciplina, max}}
    End Function
End Module

' Year and level views.
Public Class AlunosAnoENivelTests

    ''' <summary>
    ''' Adds four 8.º ano students in class 21 to the fixture, then checks subject lists, class
    ''' lists and grade percentages per class, level and subject.
    ''' </summary>
    <Fact> Public Sub VistasDoAnoEDoNivel()
        Dim wh = Escola.Criar()
        ' Class 21, 8.º ano Matemática, 1st term: 2-, 4, an empty grade, and a student without the subject.
        For Each n In {Nota(F, "2", False), Nota(F, "4", True), Nota(F, Utils.EMPTY, False), Nothing}
            ' The process numbers come from the current count, so the four students are 306, 307,
            ' 308 and 309 after the six fixture students. When n is Nothing, that student gets
            ' only Inglês, so class 21 has three Matemática entries and one of them is empty.
            wh.Students.Add(Aluno("30" & wh.Students.Count, "Aluno", GenderEnum.Male, "21", LevelEnum.Y8, TipoEnsino.Regular, InicioAno, RegistrationSituationEnum.Registred, InicioAno,
                If(n Is Nothing, Disciplina("Inglês", 21, Nota(F, "3", True)), Disciplina("Matemática", 21, n))))
        Next
        ' The 7.º ano subjects come back in the order of class 1's subjects. Adding class 21 does
        ' not change this list.
        Assert.Equal({"Português", "Matemática", "Inglês"}, wh.GetDisciplinesComNotaNumericaAnoPeriodoAlunosAvaliados(LevelEnum.Y7.ID, F))
        ' The professional 10.º ano has only Programação.
        Assert.Equal({"Programação"}, wh.GetDisciplinesComNotaNumericaAnoPeriodoAlunosAvaliados(LevelEnum.Y10Pro.ID, F))

        ' The wrapper reads the warehouse built above, so it sees the class 21 students as well.
        Dim dw As New DataWareHouseTurmaDec(wh)
        ' Class "1" in regular teaching holds 7.º ano students only, so one level ID comes back.
        Assert.Equal({LevelEnum.Y7.ID}, dw.GetAnosDaTurma("1", TipoEnsino.Regular, F).Select(Function(l) l.ID))
        ' Class names are read from wh.Turmas: level and teaching type pick "7A" here and "10P" on
        ' the next line.
        Assert.Equal({"7A"}, dw.GetTurmaDoAnoAluno(LevelEnum.Y7, TipoEnsino.Regular, F).Select(Function(t) t.Nome))
        Assert.Equal({"10P"}, dw.GetTurmaDoAnoAluno(LevelEnum.Y10Pro, TipoEnsino.Profissional, F).Select(Function(t) t.Nome))

        ' Português, 1st term: 4, 5, 2-, 3 (Eva enrolled later).
        Assert.Equal(75.0, dw.PercentagemPositivasTurmaNivelDisciplina("1", 11, "Português", F, TipoEnsino.Regular))
        ' One negative among four graded students gives 25. Eva has no first-term Português grade,
        ' so she is not in the count.
        Assert.Equal(25.0, dw.PercentagemNegativasTurmaNivelDisciplina("1", 11, "Português", F, TipoEnsino.Regular))
        ' Filipe is judged once, on his first Programação grade (14), over his two grades.
        Assert.Equal(50.0, dw.PercentagemPositivasTurmaNivelDisciplina("2", 101, "Programação", F, TipoEnsino.Profissional))
        ' Filipe is judged on his 14, so no negative is counted, while the denominator still holds
        ' his two grades: 1 of 2 is 50 positive and 0 of 2 is 0 negative.
        Assert.Equal(0.0, dw.PercentagemNegativasTurmaNivelDisciplina("2", 101, "Programação", F, TipoEnsino.Profissional))
        ' In class 21 Matemática, only the grade 2 is negative. The empty grade is not a rate.
        Assert.Equal(1.0, dw.ContaNegativasTurmaNivelDisciplina("21", LevelEnum.Y8.ID, "Matemática", F, TipoEnsino.Regular))
        ' One negative over the two real rates (2 and 4) gives 50. The empty grade and the student
        ' without Matemática are not in the denominator.
        Assert.Equal(50.0, dw.PercentagemNegativasTurmaNivelDisciplina("21", LevelEnum.Y8.ID, "Matemática", F, TipoEnsino.Regular))
        ' The 4 is the only positive, so the result is again 1 of 2.
        Assert.Equal(50.0, dw.PercentagemPositivasTurmaNivelDisciplina("21", LevelEnum.Y8.ID, "Matemática", F, TipoEnsino.Regular))

        ' Inglês, 1st term: 3, 4, 3, Bom.
        Dim d = dw.PercentagemNotaTurmaNivelDisciplinaDicionario("1", 11, "Inglês", F, TipoEnsino.Regular, New Dictionary(Of String, List(Of String)))
        ' With no groups, each distinct rate is its own key: "3", "4" and "Bom".
        Assert.Equal(3, d.Count)
        ' "3" comes from students 101 and 103, so 2 of 4 is 50. "4" and "Bom" have one each, so
        ' 25.
        Assert.Equal({50.0, 25.0, 25.0}, {d("3"), d("4"), d("Bom")})
        ' A group maps its label to the rates it gathers. Rates outside every group get no key.
        Dim grupos As New Dictionary(Of String, List(Of String)) From {{"3 a 5", New List(Of String) From {"3", "4", "5"}}}
        Dim g = dw.PercentagemNotaTurmaNivelDisciplinaDicionario("1", 11, "Inglês", F, TipoEnsino.Regular, grupos)
        ' "3", "3" and "4" fall in "3 a 5", which is 3 of 4 = 75. Single() shows that "Bom"
        ' produced no entry of its own.
        Assert.Equal(75.0, g.Single().Value)
    End Sub

    ''' <summary>
    ''' A student counts as assessed when their situation allows it, or when they have grades in
    ''' that term.
    ''' </summary>
    <Fact> Public Sub AvaliadoPelaSituacaoOuPorTerNotas()
        Dim ano As New DataWareHouseAnoDec(Escola.Criar())
        ' Transferred Duarte is assessed in the 1st term through his grades, not in the 2nd.
        Assert.Equal({"101", "102", "103", "105", "104"}, Nums(ano.DaAlunosAvaliados(LevelEnum.Y7, F)))
        ' In the second term, 104 has no grades and the transfer stands, so he drops out.
        Assert.Equal({"101", "102", "103", "105"}, Nums(ano.DaAlunosAvaliados(LevelEnum.Y7, S)))
    End Sub
End Class

' Students by process-number list.
Public Class AlunosPorProcessoTests

    ''' <summary>
    ''' The DataWareHouseTurmaDec methods here limit their counts to a given list of process
    ''' numbers.
    ''' </summary>
    <Fact> Public Sub ContagensEPercentagensPorListaDeProcessos()
        Dim dw As New DataWareHouseTurmaDec(Escola.Criar())
        Dim lista As New List(Of String) From {"101", "102", "103", "105", "201"}
        ' 105 has no 1st-term grade, 201 is not in the 7.º ano.
        Assert.Equal(3, dw.ComNotas(LevelEnum.Y7, F, lista))
        ' Only 102 has a "5". The "14" belongs to 201, who is outside the 7.º ano.
        Assert.Equal(1, dw.ComNota(LevelEnum.Y7, F, {"5", "14"}, lista))
        ' One student with a "5" out of three graded gives 100/3. The last argument is the number
        ' of decimal places the comparison checks.
        Assert.Equal(100.0 / 3, dw.PercentagemNota(LevelEnum.Y7, F, lista, {"5"}), 9)
        ' Matemática: 101 and 103 fail, 3 grades.
        Assert.Equal(200.0 / 3, dw.PercentagemNegativasAlunos(F, lista, "Matemática"), 9)
        ' Programação: Filipe fails a module and counts once over his two module grades.
        Assert.Equal(100.0, dw.PercentagemNegativasAlunos(F, lista, "Programação"))
    End Sub
End Class

' Student-list analytics in StudentExtensions.
Public Class AlunosListaTests

    ''' <summary>
    ''' The cases cover class and teaching type, enrolment date, period start, situation date and
    ''' retention.
    ''' </summary>
    <Fact> Public Sub FiltrosDeMatriculaESituacao()
        Dim wh = Escola.Criar()
        Dim al = wh.Students
        ' Class 1 includes the transferred 104 and the late 105. The order follows the order of
        ' wh.Students.
        Assert.Equal({"101", "102", "103", "104", "105"}, Nums(al.DaTurma(1, TipoEnsino.Regular)))
        ' The only class 2 student is professional, so the regular filter finds no one.
        Assert.Empty(al.DaTurma(2, TipoEnsino.Regular))
        ' Eva (105), enrolled on 10 Jan, is missing by 17 Dec.
        Assert.Equal({"101", "102", "103", "104", "201"}, Nums(al.InscritosAte(FimP1)))
        ' For the second term (6 Jan to 28 Mar), Duarte's 15 Nov transfer removes him. Eva,
        ' enrolled inside the range, is kept.
        Assert.Equal({"101", "102", "103", "105", "201"}, Nums(al.InscritosNoInicioPeriodo(#2025-01-06#, #2025-03-28#)))
        ' With no situations given, the only match is a situation date after FimP1. That is Eva's
        ' 10 Jan.
        Assert.Equal({"105"}, Nums(al.ComDataSituacaoPosteriorOuSituacaoMatricula(New RegistrationSituationEnum() {}, FimP1)))
        ' Duarte's transfer date of 15 Nov falls on or before FimP1.
        Assert.Equal({"104"}, Nums(al.ComSituacaoMatricula({RegistrationSituationEnum.Transfered}, FimP1)))
        Assert.Equal({"101", "102", "103", "105", "201"}, Nums(al.ComSituacaoMatriculaValida(F, wh)))
        ' No one is retained in the first term. In the third term, the retained students are 101
        ' and 104, whose Aproved flag is False.
        Assert.Empty(al.Retidos(F))
        Assert.Equal({"101", "104"}, Nums(al.Retidos(PeriodsEnum.Third)))
    End Sub

    <Fact> Public Sub FiltrosDeNotas()
        Dim al = Escola.Criar().Students
        ' Only Bruno has a "5" in the first term (Português and Matemática).
        Assert.Equal({"102"}, Nums(al.ComNotas(F, {"5"})))
        ' SemNotas is the complement of ComNotas. It includes 105, who has no first-term grades at
        ' all.
        Assert.Equal({"101", "103", "104", "105", "201"}, Nums(al.SemNotas(F, {"5"})))
        ' 104 counts because his Português and Matemática grades are numeric. 105 has nothing in
        ' the first term.
        Assert.Equal({"101", "102", "103", "104", "201"}, Nums(al.ComNotasNumericas(F)))
        ' 101 has Matemática 2, 103 has Português 2 and Matemática 1, and 201 has UFCD2 8.
        Assert.Equal({"101", "103", "201"}, Nums(al.ComNegativas(F)))
        Assert.Equal({"102", "104", "105"}, Nums(al.SemNegativas(F)))
        ' In the first term only 103 has exactly two negatives. 101 and 201 have one each.
        Assert.Equal({"103"}, Nums(al.ComTotalNegativasIgual(F, 2)))
        ' In the second term, 101 fails Matemática and Inglês (two), while 103 fails only
        ' Matemática.
        Assert.Equal({"101"}, Nums(al.ComTotalNegativasIgual(S, 2)))
    End Sub

    <Fact> Public Sub Percentagens()
        Dim al = Escola.Criar().Students
        Dim escala = {"1", "2", "3", "4", "5"}
        ' 14 rates in the 1st term: two "5", 11 on the 1 to 5 scale, 10 positive, 4 negative.
        Assert.Equal(200.0 / 14, al.PercentagemNotas(F, {"5"}), 9)
        Assert.Equal(200.0 / 11, al.PercentagemNotas(F, {"5"}, escala), 9)
        ' Restricted to Matemática, the rates are 2, 5, 1 and 3. One "5" among four gives 25.
        Assert.Equal(25.0, al.PercentagemNotas(F, {"5"}, escala, {"Matemática"}))
        ' One student (102) out of all six students gives 100/6.
        Assert.Equal(100.0 / 6, al.PercentagemComNotas(F, {"5"}), 9)
        ' The 10 positives are 101 P and I, 102's three, 103 I, 104's three and 201's 14, out of
        ' 14 rates.
        Assert.Equal(1000.0 / 14, al.PercentagemNotasPositivas(F), 9)
        ' The 4 negatives are 101 M, 103 P and M, and 201's 8.
        Assert.Equal(400.0 / 14, al.PercentagemNotasNegativas(F), 9)
        ' Students over grades: Filipe counts once over his two module grades.
        Assert.Equal(50.0, al.PercentagemNotasPositivas("Programação", F))
        Assert.Equal(50.0, al.PercentagemNotasNegativas("Programação", F))
        ' Students with a positive over students with a grade: the five graded in the 1st term, and Filipe once.
        Assert.Equal(100.0, al.PercentagemComPositivas(F))
        ' Restricted to Programação, 201 is the one graded student and has a positive 14.
        Assert.Equal(100.0, al.PercentagemComPositivas(F, "Programação"))
        ' 201, the only Programação student, has a "14", so the subject's value is 100 against the
        ' 60 given.
        Assert.Equal(New Dictionary(Of String, Double) From {{"Programação", 100.0}},
                     al.PercentagemComNotasDisciplinaSuperiorA({"Programação"}, F, 60, {"14"}, {"14", "8"}))
        ' 201 has a negative (8) in Programação, so its value is also 100.
        Assert.Equal(New Dictionary(Of String, Double) From {{"Programação", 100.0}},
                     al.PercentagemNegativasDisciplinaSuperiorA({"Programação"}, F, 60))
    End Sub

    <Fact> Public Sub MediasMinimoEMaximo()
        Dim al = Escola.Criar().Students
        ' Class 1 in regular teaching: students 101 to 105.
        Dim turma = al.DaTurma(1, TipoEnsino.Regular)
        ' Class 1, 1st term: 4 2 3 5 5 4 2 1 3 3 3; "Bom" is not numeric.
        Assert.Equal(35.0 / 11, turma.MediaNotasNumericas(F), 9)
        ' First-term Matemática: (2 + 5 + 1 + 3) / 4 = 2.75. 105 has no first-term grade.
        Assert.Equal(2.75, al.MediaNotasNumericas("Matemática", F))
        ' The module filter keeps only 201's UFCD1 grade of 14.
        Assert.Equal(14.0, al.MediaNotasNumericas("Programação", F, "UFCD1"))
        ' In class 1 the lowest rate is 103's Matemática 1 and the highest is the 5s.
        Assert.Equal(Tuple.Create(1.0, 5.0), turma.GetMinMaxNotasNumericas(F))
        ' Over all students, the maximum is 201's 14 on the 0 to 20 scale, because scales are not
        ' separated here.
        Assert.Equal(Tuple.Create(1.0, 14.0), al.GetMinMaxNotasNumericas(F))
        ' 105 has no first-term grades, so both ends are 0.
        Assert.Equal(Tuple.Create(0.0, 0.0), al.Where(Function(x) x.Number = "105").GetMinMaxNotasNumericas(F))
    End Sub

    <Fact> Public Sub MergeQuadroDeMeritoEContagem()
        Dim al = Escola.Criar().Students
        ' Merges the rates of both terms into a map from each rate to its list.
        Dim m = al.MergeNotas({F, S})
        ' Keys are ordered as strings, so "14" sorts between "1" and "2".
        Assert.Equal({"1", "14", "2", "3", "4", "5", "8", "Bom"}, m.Keys)
        Assert.Equal({"3"}, m("3")) ' present in both terms, listed once
        ' In the first term, 102 (5, 5, 4) is the only student who reaches the minimum of 4 here.
        Assert.Equal({"102"}, Nums(al.DoQuadroDeMerito(F, 4, True)))
        ' Without Matemática, Eva's 4 and 4 reach the limit; Ana still fails Inglês.
        Assert.Equal({"102", "105"}, Nums(al.DoQuadroDeMerito(S, 4, {"Matemática"})))
        ' Duarte: 3, 3 and Bom (4) average 3.33, below the 7.º ano minimum of 4.
        Assert.Equal({"102"}, Nums(al.DoQuadroDeMerito1Ciclo(F)))
        ' Adding the first two students again gives 8 items, but only 6 distinct students.
        Assert.Equal(6, al.Concat(al.Take(2)).CountDistinct())
    End Sub

    ''' <summary>
    ''' A second professional student is added, so one subject's modules come from two students.
    ''' </summary>
    <Fact> Public Sub DisciplinasEModulosJuntamOsModulosDeVariosAlunos()
        Dim al = Escola.Criar().Students
        ' Gil (202) shares UFCD1 with 201 and adds UFCD3.
        al.Add(Escola.Aluno("202", "Gil", GenderEnum.Male, "2", LevelEnum.Y10Pro, TipoEnsino.Profissional, Escola.InicioAno, RegistrationSituationEnum.Registred, Escola.InicioAno,
            Escola.Disciplina("Programação", 2, Escola.Nota(F, "14", True, "UFCD1"), Escola.Nota(F, "12", True, "UFCD3"))))
        ' Both students' Programação entries are folded into one subject.
        Dim dm = al.GetDisciplinasEModulosComNotas(F, {"8", "12", "14"}).Single()
        Assert.Equal("Programação", dm.Disciplina.Nome)
        ' UFCD1, held by both students, appears once. UFCD2 comes from 201 and UFCD3 from 202.
        Assert.Equal({"UFCD1", "UFCD2", "UFCD3"}, dm.Modulos.Select(Function(x) x.Codigo))
    End Sub
End Class

' Absence-limit reports.
Public Class AlunosFaltasTests

    ''' <summary>
    ''' The limits come from wh.ListaAulasPrevistasDadas for class 1 in the first term.
    ''' </summary>
    <Fact> Public Sub RelatoriosDeLimitesDeFaltasPorDisciplina()
        Dim wh = Escola.Criar()
        ' Gives Ana (101) a second justified Matemática absence, so with IeJ she has 4 (I, I, J,
        ' J).
        wh.Students(0).Disciplinas(1).Faltas.Add(New Falta(4, #2024-10-04#, "", "", AbsenceTypeEnum.J, Nothing))
        Dim limites = wh.GetLimitesFaltasPorDisciplina("1", F) ' P 5, M 8, I 4
        ' Only Carla (103) reaches a full limit: 6 Português absences against 5.
        Dim t = wh.Students.QueAtingiramLimiteDeFaltasAsTuple(limites, IeJ, Nothing, Escola.InicioAno, FimP1).Single()
        Assert.Equal(("103", "Carla"), (t.Item1, t.Item2))
        ' Each subject is reported as "name (count/limit)".
        Assert.Equal({"Português (6/5)"}, t.Item3)
        ' Ana's 4 absences in Matemática are half of 8.
        Dim m = wh.Students.QueAtingiramMetadeLimiteDeFaltasAsTuple(limites, IeJ, Nothing, Escola.InicioAno, FimP1)
        ' Ana's 4 of 8 is exactly half. Carla's 6 of 5 is past half too, so she appears in this
        ' report as well.
        Assert.Equal({"101", "103"}, m.Select(Function(x) x.Item1))
        Assert.Equal({"Matemática (4/8)"}, m(0).Item3)
        Assert.Equal({"Português (6/5)"}, m(1).Item3)
    End Sub

    ''' <summary>
    ''' Limits are set per module here, not per subject.
    ''' </summary>
    <Fact> Public Sub RelatoriosDeLimitesDeFaltasPorModulo()
        Dim wh = Escola.Criar()
        ' UFCD1 allows 4 absences, UFCD2 8; Filipe has 4 in UFCD1.
        Dim limites = wh.ListaAulasPrevistasDadasProfissional.Select(Function(a) New LimitesFaltasDisciplinaModulo With {
            .Disciplina = a.Disciplina, .CodModulo = a.Modulo.Codigo, .Max = a.LimiteDeFaltas}).ToList()
        ' Filipe's 4 unjustified UFCD1 absences reach that module's limit of 4.
        Dim r = wh.Students.QueAtingiramLimiteDeFaltasModulo(limites, SoI, Nothing, Escola.InicioAno, FimP1).Single()
        Dim f1 = r.Faltas.Single()
        Assert.Equal("201", r.Aluno.Number)
        Assert.Equal(LimiteFaltasTipo.AtingiuLimite, f1.Tipo)
        ' The module description uses the module code. The subject description on the next line
        ' uses the subject name, with the same counts.
        Assert.Equal("UFCD1 (4/4)", f1.DescricaoModulo())
        Assert.Equal("Programação (4/4)", f1.DescricaoDisciplina())
        ' The tuple form reports subject descriptions in its third item.
        Assert.Equal({"Programação (4/4)"}, r.ToTupleDisciplina().Item3)
        ' For the half-limit report, 4 is past half of 4, so the type is UltrapassouMetade rather
        ' than AtingiuMetade.
        Dim h = wh.Students.QueAtingiramMetadeLimiteDeFaltasModulo(limites, SoI, Nothing, Escola.InicioAno, FimP1).Single().Faltas.Single()
        Assert.Equal(LimiteFaltasTipo.UltrapassouMetade, h.Tipo)
        Assert.Equal("UFCD1", h.Modulo.Codigo)
    End Sub

    <Fact> Public Sub ContaFaltasNasTresFormas()
        Dim al = Escola.Criar().Students
        ' Ana has 2 unjustified Matemática absences. The justified one is left out by SoI.
        Assert.Equal(2, al.ContaFaltas(SoI, Escola.InicioAno, FimP1, "Matemática"))
        ' All four of 201's absences are tagged with module UFCD1.
        Assert.Equal(4, al.ContaFaltas(SoI, Escola.InicioAno, FimP1, "Programação", "UFCD1"))
        ' No absence carries UFCD2, so the count is 0.
        Assert.Equal(0, al.ContaFaltas(SoI, Escola.InicioAno, FimP1, "Programação", "UFCD2"))
        ' This overload has no date range. It counts Carla's 6 Português absences, with "" given
        ' as the module.
        Assert.Equal(6, al.ContaFaltas(SoI, "Português", ""))
    End Sub

    ' Carla has 6 unjustified absences in Português, ids 11 to 16, 1 to 6 Nov.
    <Fact> Public Sub LimiteEMetadeAtingidosOuUltrapassados()
        Dim al = Escola.Criar().Students
        ' limite and metade fix everything except the Português maximum, so each case below
        ' changes only that number.
        Dim limite = Function(max As Integer) al.QueAtingiramLimiteDeFaltas(Lim("Português", max), SoI, Nothing, Escola.InicioAno, FimP1)
        Dim metade = Function(max As Integer) al.QueAtingiramMetadeLimiteDeFaltas(Lim("Português", max), SoI, Nothing, Escola.InicioAno, FimP1)
        ' A count equal to the limit is AtingiuLimite, and a count above it (next line, 6 against
        ' 5) is UltrapassouLimite.
        Assert.Equal(LimiteFaltasTipo.AtingiuLimite, limite(6).Single().Faltas.Single().Tipo)
        Assert.Equal(LimiteFaltasTipo.UltrapassouLimite, limite(5).Single().Faltas.Single().Tipo)
        ' 6 is below 7, so no one is reported.
        Assert.Empty(limite(7))
        ' With a limit of 12, half is 6, and 6 absences hit it exactly.
        Dim a = metade(12).Single().Faltas.Single()
        Assert.Equal(LimiteFaltasTipo.AtingiuMetade, a.Tipo)
        Assert.Equal("Português (6/12)", a.DescricaoDisciplina())
        ' With a limit of 11, half is 5.5 and 6 is past it. With 13 (next line), half is 6.5, and
        ' 6 is short of it.
        Assert.Equal(LimiteFaltasTipo.UltrapassouMetade, metade(11).Single().Faltas.Single().Tipo)
        Assert.Empty(metade(13))
        ' An exact type keeps only its own entries: Português 6 of 6, Matemática 2 of 4.
        Dim carla = al.Single(Function(x) x.Number = "103")
        ' Carla gets two unjustified Matemática absences, which is exactly half of that subject's
        ' limit of 4.
        carla.Disciplinas(1).Faltas.AddRange({New Falta(31, #2024-11-07#, "", "", AbsenceTypeEnum.I, Nothing), New Falta(32, #2024-11-08#, "", "", AbsenceTypeEnum.I, Nothing)})
        Dim limites As New Dictionary(Of String, Integer) From {{"Português", 6}, {"Matemática", 4}}
        Dim porTipo = Function(t As LimiteFaltasTipo) String.Join(";", carla.GetDisciplineLimite(t, Escola.InicioAno, FimP1, SoI, limites, Nothing, Nothing).Select(Function(x) x.DescricaoDisciplina() & " " & x.Tipo.ToString()))
        ' Português 6 of 6 equals the limit and does not exceed it, so the UltrapassouLimite
        ' filter is empty.
        Assert.Equal("", porTipo(LimiteFaltasTipo.UltrapassouLimite))
        Assert.Equal("Português (6/6) AtingiuLimite", porTipo(LimiteFaltasTipo.AtingiuLimite))
        Assert.Equal("Matemática (2/4) AtingiuMetade", porTipo(LimiteFaltasTipo.AtingiuMetade))
        ' 6 is also past half of 6, so Português shows up under UltrapassouMetade.
        Assert.Equal("Português (6/6) UltrapassouMetade", porTipo(LimiteFaltasTipo.UltrapassouMetade))
        ' The combined type gathers both half-limit cases, in subject order.
        Assert.Equal("Português (6/6) UltrapassouMetade;Matemática (2/4) AtingiuMetade", porTipo(LimiteFaltasTipo.AtingiuUltrapassouMetade))
    End Sub

    <Fact> Public Sub FaltasFiltradasPorTipoIdsEDatas()
        Dim al = Escola.Criar().Students
        ' Ana: 2 unjustified and 1 justified absence in Matemática.
        Assert.Empty(al.QueAtingiramLimiteDeFaltas(Lim("Matemática", 3), SoI, Nothing, Escola.InicioAno, FimP1))
        ' Adding justified absences brings Ana to 3, which reaches the limit.
        Assert.Equal("101", al.QueAtingiramLimiteDeFaltas(Lim("Matemática", 3), IeJ, Nothing, Escola.InicioAno, FimP1).Single().Aluno.Number)
        ' Ignoring id 11 leaves Carla exactly at 5.
        Dim ign = al.QueAtingiramLimiteDeFaltas(Lim("Português", 5), SoI, Nothing, Escola.InicioAno, FimP1, New List(Of Integer) From {11})
        Assert.Equal("Português (5/5)", ign.Single().Faltas.Single().DescricaoDisciplina())
        ' 2 to 5 Nov, both ends included, holds 4 of them.
        Assert.Empty(al.QueAtingiramLimiteDeFaltas(Lim("Português", 5), SoI, Nothing, #2024-11-02#, #2024-11-05#))
        ' Absences on 2, 3, 4 and 5 Nov are counted, so both ends of the range are included.
        Assert.Equal(4, al.ContaFaltas(SoI, #2024-11-02#, #2024-11-05#, "Português"))
    End Sub
End Class

' Grade report over a student list.
Public Class AlunosRelatorioNotasTests

    <Fact> Public Sub RelatorioDeNotasDaLista()
        ' The report is built straight from a student list. No extra data is passed in the second
        ' argument.
        Dim r As New DataWareHouseNotas(Escola.Criar().Students, Nothing)
        ' In the first term, 101 fails Matemática and 103 fails Português and Matemática. Subjects
        ' are listed in the order given.
        Dim neg = r.GetDisciplinasComNegativas(F, 1, {"Português", "Matemática", "Inglês"})
        Assert.Equal({"101", "103"}, neg.Select(Function(x) x.Item1))
        Assert.Equal({"Português", "Matemática"}, neg(1).Item3)
        Assert.Equal(1, r.TotalComNegativas(F, GenderEnum.Female, 1))
        Assert.Equal(2, r.TotalComNegativas(F, GenderEnum.Male, 0))
        Assert.Equal(1, r.TotalComNegativasNumericas(F, GenderEnum.Female, 2, {"Português", "Matemática"}))
        ' ASE "A" belongs to Ana alone: (4 + 2 + 3) / 3 = 3.
        Assert.Equal(3.0, r.MediaComAse(F, "A"))
        Assert.Equal({"A", "empty", "B"}, r.GetEscaloesAse())
        ' Counts all six students, the professional one included.
        Assert.Equal(6, r.TotalAlunos())
        ' Female first-term rates: Ana 4, 2, 3 and Carla 2, 1, 3, so 15 / 6 = 2.5. Eva has no
        ' first-term grade.
        Assert.Equal(2.5, r.MediaAvaliacaoPorGenero(F, GenderEnum.Female))
        ' Licenciatura is Ana's higher parent qualification and Bruno's lower one.
        Assert.Equal(3.0, r.MediaAvaliacaoPorHabilitacao(F, {HabEnum.Licenciatura}, True, TipoEnsino.Regular))
        ' Bruno's rates are 5, 5 and 4, so 14/3.
        Assert.Equal(14.0 / 3, r.MediaAvaliacaoPorHabilitacao(F, {HabEnum.Licenciatura}, False, TipoEnsino.Regular), 9)
        ' Both guardians have Licenciatura: Ana's 9 plus Bruno's 14 over 6 rates.
        Assert.Equal(23.0 / 6, r.MediaHabilitacaoEncarregadoDeEducacao(F, {HabEnum.Licenciatura}), 9)
        ' Each first-term numeric rate in student and subject order. Duarte's "Bom" is skipped,
        ' and the last two values are Filipe's module grades.
        Assert.Equal({4.0, 2, 3, 5, 5, 4, 2, 1, 3, 3, 3, 14, 8}, r.NotasToDoubleArray("1", F, TipoEnsino.Regular))
    End Sub
End Class

' Rules the reports above rest on.
Public Class AlunosRegrasTests

    <Fact> Public Sub LimitesDasDatasDeMatriculaESituacao()
        Dim wh = Escola.Criar()
        Dim al = wh.Students
        Dim reg = {RegistrationSituationEnum.Registred}, tr = {RegistrationSituationEnum.Transfered}
        ' Eva enrolled on 10 Jan; Duarte's transfer is dated 15 Nov.
        Assert.Contains("105", Nums(al.InscritosAte(#2025-01-10#)))
        Assert.DoesNotContain("105", Nums(al.InscritosAte(#2025-01-09#)))
        ' Duarte still counts on his transfer day, 15 Nov, but not from 16 Nov.
        Assert.Contains("104", Nums(al.InscritosNoInicioPeriodo(#2024-11-15#, FimP1)))
        Assert.DoesNotContain("104", Nums(al.InscritosNoInicioPeriodo(#2024-11-16#, FimP1)))
        ' The situation date must be strictly after the date given: 15 Nov does not match on 15
        ' Nov, but does on 14 Nov.
        Assert.DoesNotContain("104", Nums(al.ComDataSituacaoPosteriorOuSituacaoMatricula(reg, #2024-11-15#)))
        Assert.Contains("104", Nums(al.ComDataSituacaoPosteriorOuSituacaoMatricula(reg, #2024-11-14#)))
        ' The transfer counts only from its date onward.
        Assert.Equal({"104"}, Nums(al.ComSituacaoMatricula(tr, #2024-11-15#)))
        Assert.Empty(al.ComSituacaoMatricula(tr, #2024-11-14#))
        ' al(3) is Duarte. Moving his situation date to the end of the term makes his situation
        ' valid for the first term.
        al(3).Matricula.SituationDate = FimP1
        Assert.Contains("104", Nums(al.ComSituacaoMatriculaValida(F, wh)))
    End Sub

    <Fact> Public Sub NotasVaziasEQualitativas()
        Dim wh = Escola.Criar()
        Dim al = wh.Students
        ' An empty grade ("0") is no rate: not negative, not counted, not merged.
        al(1).Disciplinas.Add(Escola.Disciplina("Cidadania", 1, Escola.Nota(F, "0", False)))
        ' Bruno still has no negative, and the total on the next line stays 4/14.
        Assert.Equal({"101", "103", "201"}, Nums(al.ComNegativas(F)))
        Assert.Equal(400.0 / 14, al.PercentagemNotasNegativas(F), 9)
        Assert.DoesNotContain("0", al.MergeNotas({F}).Keys)
        Dim dw As New DataWareHouseTurmaDec(wh)
        ' Cidadania holds only the empty grade, so no rate key appears.
        Assert.Empty(dw.PercentagemNotaTurmaNivelDisciplinaDicionario("1", 11, "Cidadania", F, TipoEnsino.Regular, New Dictionary(Of String, List(Of String))))
        ' Duarte's "Bom" is a positive rate but not a numeric one.
        Assert.Equal({"101", "102", "103"}, Nums(al.ComNotasNumericas(F, "Inglês")))
        ' Inglês 3, 4, 3 and Bom are all marked positive.
        Assert.Equal(100.0, dw.PercentagemPositivasTurmaNivelDisciplina("1", 11, "Inglês", F, TipoEnsino.Regular))
        ' Keeps only Duarte. His Inglês grade is "Bom", so Inglês drops out of the numeric subject
        ' list.
        al.RemoveAll(Function(x) x.Number <> "104")
        Assert.Equal({"Português", "Matemática"}, wh.GetDisciplinesComNotaNumericaAnoPeriodoAlunosAvaliados(LevelEnum.Y7.ID, F))
    End Sub

    <Fact> Public Sub QuadroDeMerito1CicloLeNotasQualitativas()
        Dim al = Escola.Criar().Students
        ' Gil (301) is a 1.º ano student with qualitative grades only.
        al.Add(Escola.Aluno("301", "Gil", GenderEnum.Male, "3", LevelEnum.Y1, TipoEnsino.Regular, Escola.InicioAno, RegistrationSituationEnum.Registred, Escola.InicioAno,
            Escola.Disciplina("Português", 3, Escola.Nota(F, "MB", True)), Escola.Disciplina("Estudo do Meio", 3, Escola.Nota(F, "Suficiente", True))))
        ' MB (5) and Suficiente (3) average exactly the minimum of 4.
        Assert.Equal({"102", "301"}, Nums(al.DoQuadroDeMerito1Ciclo(F)))
        ' The general quadro de mérito does not take in Gil's qualitative grades.
        Assert.Equal({"102"}, Nums(al.DoQuadroDeMerito(F, 4, True)))
    End Sub

    <Fact> Public Sub ListaVaziaDaZeroOuVazio()
        Dim wh = Escola.Criar()
        ' There is no class 9, so every call below gets an empty list.
        Dim vazia = wh.Students.DaTurma(9, TipoEnsino.Regular).ToList()
        Dim r As New DataWareHouseNotas(vazia, Nothing)
        Assert.Equal(0, r.TotalAlunos())
        Assert.Empty(r.GetDisciplinasComNegativas(F, 0, {"Português"}))
        Assert.Empty(r.NotasToDoubleArray("1", F, TipoEnsino.Regular))
        Assert.Equal(0.0, vazia.PercentagemComNotas(F, {"5"}))
        Assert.Equal(0.0, vazia.PercentagemNotasPositivas(F))
        Assert.Equal(Tuple.Create(0.0, 0.0), vazia.GetMinMaxNotasNumericas(F))
        Assert.Empty(vazia.MergeNotas({F}))
        Assert.Empty(vazia.QueAtingiramLimiteDeFaltasAsTuple(wh.GetLimitesFaltasPorDisciplina("1", F), SoI, Nothing, Escola.InicioAno, FimP1))
        ' An empty process list gives 0 instead of a division by zero.
        Assert.Equal(0.0, New DataWareHouseTurmaDec(wh).PercentagemNota(LevelEnum.Y7, F, New List(Of String), {"5"}))
    End Sub
End Class
