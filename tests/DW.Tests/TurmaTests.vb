Imports Xunit
Imports DW.Entities

' Tests of DataWareHouseTurmaDec over the shared fixture (see Escola.vb for the data).
Friend Module TurmaAjuda
    ''' <summary>
    ''' Shorthand for the regular teaching type, passed as the teaching-type argument to the class
    ''' queries below.
    ''' </summary>
    Public ReadOnly R As TipoEnsino = TipoEnsino.Regular

    ''' <summary>
    ''' Without an argument each call builds a new fixture from Escola.Criar, so a test that changes
    ''' a warehouse must pass that same warehouse in, or the query will not see the change.
    ''' </summary>
    Public Function Dw(Optional wh As WareHouse = Nothing) As DataWareHouseTurmaDec
        Return New DataWareHouseTurmaDec(If(wh, Escola.Criar()))
    End Function

    ''' <summary>
    ''' Joins student numbers with commas in the order the query returns them, so the assertions
    ''' check order as well as membership; an empty result gives an empty string.
    ''' </summary>
    Public Function Numeros(alunos As IEnumerable(Of Student)) As String
        Return String.Join(",", alunos.Select(Function(a) a.Number))
    End Function

    ''' <summary>
    ''' Writes each tuple as "number name:subject|subject" and separates entries with ";", for
    ''' example "103 Carla:Português|Matemática".
    ''' </summary>
    Public Function Linhas(t As IEnumerable(Of Tuple(Of String, String, List(Of String)))) As String
        Return String.Join(";", t.Select(Function(x) x.Item1 & " " & x.Item2 & ":" & String.Join("|", x.Item3)))
    End Function

    ''' <summary>A regular student of class "1" (7.º ano) enrolled at the start of the year.</summary>
    Public Function Novo(numero As String, situacao As RegistrationSituationEnum, ParamArray d As MatriculaDisciplina()) As Student
        ' The name is "N" followed by the number, and Escola.InicioAno is passed both as the
        ' enrolment date and as the situation date; the ParamArray subjects become the student's
        ' enrolments.
        Return Escola.Aluno(numero, "N" & numero, GenderEnum.Female, "1", LevelEnum.Y7, TipoEnsino.Regular, Escola.InicioAno, situacao, Escola.InicioAno, d)
    End Function
End Module

' Roster, situations, transitions and retentions, by gender.
Public Class TurmaAlunosTests

    <Fact>
    Public Sub ContaEDaAlunosTurma_TodoOAnoEPorPeriodo()
        Dim d = Dw()
        ' The whole-year count includes every student in class "1", including Duarte, transferred
        ' in November, and Eva, who enrolled late.
        Assert.Equal(5, d.ContaAlunosTurma("1", R))
        Assert.Equal("101,102,103,104,105", Numeros(d.DaAlunosTurma("1", R)))
        ' Eva enrolled on 10 Jan, after the end of the 1st period.
        Assert.Equal("101,102,103,104", Numeros(d.DaAlunosTurma("1", F, R)))
        ' Eva's 10 Jan enrolment falls inside the 2nd period, so the roster is complete again.
        Assert.Equal("101,102,103,104,105", Numeros(d.DaAlunosTurma("1", S, R)))
    End Sub

    <Fact>
    Public Sub DaAlunosAvaliadosENaoAvaliados()
        Dim d = Dw()
        ' Duarte (transferred) is assessed in the 1st period only because he has grades there.
        Assert.Equal("101,102,103,104", Numeros(d.DaAlunosAvaliadosTurma("1", F, R)))
        ' Everyone on the 1st-period roster is assessed, so the complementary list is empty.
        Assert.Empty(d.DaAlunosNaoAvaliadosTurma("1", F, R))
        ' In the 2nd period Duarte has no grades and moves to the not-assessed list, while Eva now
        ' appears among the assessed.
        Assert.Equal("101,102,103,105", Numeros(d.DaAlunosAvaliadosTurma("1", S, R)))
        Assert.Equal("104", Numeros(d.DaAlunosNaoAvaliadosTurma("1", S, R)))
    End Sub

    <Fact>
    Public Sub ContaEPercentagemPorGenero()
        Dim d = Dw()
        Assert.Equal(3, d.ContaAlunosTurmaGenero("1", GenderEnum.Female, R))
        Assert.Equal(2, d.ContaAlunosTurmaGenero("1", GenderEnum.Male, R))
        ' Three of the five students are female: 3 / 5 × 100 = 60, compared to 9 decimal places.
        Assert.Equal(60.0, d.PercentagemAlunosTurmaGenero("1", GenderEnum.Female, R), 9)
    End Sub

    <Fact>
    Public Sub ContaAlunosTurmaSemMT_DeixaDeForaMudancaDeTurma()
        Dim wh = Escola.Criar()
        wh.Students.Add(Novo("106", RegistrationSituationEnum.ChangedClass))
        Dim d = Dw(wh)
        ' The added ChangedClass student is counted by the plain count (5 + 1 = 6) but dropped by
        ' the SemMT variant.
        Assert.Equal(6, d.ContaAlunosTurma("1", R))
        Assert.Equal(5, d.ContaAlunosTurmaSemMT("1", R))
    End Sub

    <Fact>
    Public Sub TransitaEReteve_SoAPartirDoTerceiroPeriodo()
        Dim d = Dw()
        Assert.Empty(d.DaAlunosTransitaoAvaliadosTurma("1", S, R))
        Assert.Empty(d.DaAlunosRetidoAvaliadosTurma("1", S, R))
        ' In the 3rd period the transition and retention lists together hold four students,
        ' because Duarte appears in neither.
        Assert.Equal("102,103,105", Numeros(d.DaAlunosTransitaoAvaliadosTurma("1", PeriodsEnum.Third, R)))
        ' Duarte is not approved but not assessed in the 3rd period.
        Assert.Equal("101", Numeros(d.DaAlunosRetidoAvaliadosTurma("1", PeriodsEnum.Third, R)))
    End Sub

    <Fact>
    Public Sub DaAlunosTurmaRetidos_TodoORosterNaoAprovadoNoFinal()
        Dim d = Dw()
        Assert.Empty(d.DaAlunosTurmaRetidos("1", R, S))
        ' Unlike the assessed-only retention list, this one takes the whole roster, so Duarte
        ' (104) joins Ana. The type comes before the period in this overload's arguments.
        Assert.Equal("101,104", Numeros(d.DaAlunosTurmaRetidos("1", R, PeriodsEnum.Final)))
    End Sub

    <Fact>
    Public Sub ContaComSituacaoEMostraComSituacaoAteAoFimDoPeriodo()
        Dim d = Dw()
        Assert.Equal(1, d.ContaAlunosTurmaComSituacao("1", RegistrationSituationEnum.Transfered, R))
        ' 1 transferred + 4 registered = 5, the whole roster.
        Assert.Equal(4, d.ContaAlunosTurmaComSituacao("1", RegistrationSituationEnum.Registred, R))
        Dim t = d.MostraAlunosComSituacaoMatricula("1", {RegistrationSituationEnum.Transfered}, F, R).Single()
        ' Each entry is (number, name, situation date formatted dd/MM/yyyy).
        Assert.Equal(Tuple.Create("104", "Duarte", "15/11/2024"), t)
        ' Eva's situation dates from 10 Jan, after the 1st period ends.
        Dim reg = d.MostraAlunosComSituacaoMatricula("1", {RegistrationSituationEnum.Registred}, F, R)
        ' Only those whose situation dates from before the end of the 1st period appear.
        Assert.Equal({"101", "102", "103"}, reg.Select(Function(x) x.Item1))
    End Sub

End Class

' Grade statistics of a subject.
Public Class TurmaNotasDisciplinaTests

    <Fact>
    Public Sub ContaEPercentagemNotasDisciplina()
        Dim d = Dw()
        ' Mathematics, 1st period: 2, 5, 1, 3.
        Assert.Equal(2, d.ContaNotasTurmaDisciplina("1", "Matemática", F, {"1", "2"}, R))
        ' Of the four grades, 2 and 1 fall in {"1", "2"}: 2 / 4 × 100 = 50.
        Assert.Equal(50.0, d.PercentagemNotasDisciplinaTurma("1", "Matemática", F, {"1", "2"}, R), 9)
    End Sub

    <Fact>
    Public Sub PercentagemNotaDicionario_SemEComGrupos()
        Dim d = Dw()
        Dim semGrupos = d.PercentagemNotaTurmaDisciplinaDicionario("1", "Português", F, R, New Dictionary(Of String, List(Of String)))
        ' With no groups, each distinct grade becomes its own key: four grades 2, 3, 4 and 5, each
        ' 1 / 4 = 25%.
        Assert.Equal(4, semGrupos.Count)
        For Each k In {"2", "3", "4", "5"}
            Assert.Equal(25.0, semGrupos(k), 9)
        Next
        Dim grupos As New Dictionary(Of String, List(Of String)) From {{"pos", New List(Of String) From {"3", "4", "5"}}, {"top", New List(Of String) From {"5"}}}
        ' Only the group keys come back. A grade may fall in several groups: 5 counts in both
        ' "pos" (3 of 4 = 75%) and "top" (1 of 4 = 25%), so the group percentages need not add up
        ' to 100.
        Dim comGrupos = d.PercentagemNotaTurmaDisciplinaDicionario("1", "Português", F, R, grupos)
        Assert.Equal(2, comGrupos.Count)
        Assert.Equal(75.0, comGrupos("pos"), 9)
        Assert.Equal(25.0, comGrupos("top"), 9)
    End Sub

    <Fact>
    Public Sub ContaNotasNumericasDicionario_SaltaAlunoSemNota()
        ' 2nd period Português: 5, 5, 3, (Duarte none), 4.
        Dim res = Dw().ContaNotasNumericasTurmaDisciplinaDicionario("1", "Português", S, R)
        ' A student with no grade adds no key, and the two 5s share one key with count 2.
        Assert.Equal(New Dictionary(Of String, Integer) From {{"5", 2}, {"3", 1}, {"4", 1}}, res)
    End Sub

    <Fact>
    Public Sub MediaTurmaDisciplinaEMediaTurma()
        Dim d = Dw()
        ' (2 + 5 + 1 + 3) / 4 = 11 / 4 = 2.75.
        Assert.Equal(2.75, d.MediaTurmaDisciplina("1", "Matemática", F, R), 9)
        ' All numeric grades of the 1st period roster, pooled: 35 over 11 ("Bom" left out).
        Assert.Equal(35.0 / 11.0, d.MediaTurma("1", F, R), 9)
    End Sub

    <Fact>
    Public Sub NotasToDoubleArray_SoNumericas()
        ' Inglês, 1st period: 3, 4, 3 and Duarte's "Bom".
        Assert.Equal({3.0, 4.0, 3.0}, Dw().NotasTurmaDisciplinaToDoubleArray("1", F, "Inglês", R))
    End Sub

    <Fact>
    Public Sub MergeNotasTurma_UmaChavePorNota()
        Dim res = Dw().MergeNotasTurma("1", {F, S}, R)
        ' Grades from both periods give one key each, numeric grades first and "Bom" last.
        Assert.Equal({"1", "2", "3", "4", "5", "Bom"}, res.Keys)
        ' Each key maps to a one-item list holding itself, the same key-to-grade-list shape that
        ' PercentagemNotaTurmaDisciplinaDicionario takes as groups.
        Assert.All(res, Sub(kv) Assert.Equal({kv.Key}, kv.Value))
    End Sub

    <Fact>
    Public Sub ContaEPercentagemPositivasDisciplina()
        Dim d = Dw()
        ' Inglês, 2nd period: Ana 2-, Bruno 5, Carla 3, Eva 4.
        Assert.Equal(3.0, d.ContaPositivasTurmaDisciplina("1", "Inglês", S, R))
        ' 3 / 4 × 100 = 75.
        Assert.Equal(75.0, d.PercentagemPositivasTurmaDisciplina("1", "Inglês", S, R), 9)
    End Sub

    <Fact>
    Public Sub ExamesECif()
        Dim wh = Escola.Criar()
        ' Finds each student's Matemática enrolment in this warehouse, so the evaluations added
        ' below reach the decorator built from wh.
        Dim mat = Function(n As String) wh.Students.First(Function(s) s.Number = n).Disciplinas.First(Function(x) x.Nome = "Matemática")
        mat("102").Evaluations.AddRange({Escola.Nota(PeriodsEnum.Exam, "4", True), Escola.Nota(PeriodsEnum.CIF, "5", True)})
        mat("101").Evaluations.AddRange({Escola.Nota(PeriodsEnum.Exam, "0", False), Escola.Nota(PeriodsEnum.CIF, "3", True)})
        mat("103").Evaluations.Add(Escola.Nota(PeriodsEnum.CIF, "Bom", True))
        Dim d = Dw(wh)
        ' This query takes the class as the Integer 1, while the other queries take the string
        ' "1".
        Assert.Equal({"Matemática"}, d.GetDisciplinesTurmaComExame(1, R))
        ' Ana's exam is empty ("0").
        Assert.Equal(1, d.ContaExamesTurma("1", "MAT", R))
        ' Carla's qualitative CIF is skipped.
        Assert.Equal(4.0, d.MediaCifTurma("1", "MAT", R), 9)
    End Sub

End Class

' Negatives.
Public Class TurmaNegativasTests

    <Fact>
    Public Sub GetDisciplinesNegativas_LimiarInclusivo()
        Dim d = Dw()
        ' The threshold counts students with at least that many negatives. At 1, Ana (one) and
        ' Carla (two) qualify; at 2, only Carla remains. The subjects appear in the order shown.
        Assert.Equal("101 Ana:Matemática;103 Carla:Português|Matemática", Linhas(d.GetDisciplinesNegativasTurmaDisciplina("1", F, 1, R)))
        Assert.Equal("103 Carla:Português|Matemática", Linhas(d.GetDisciplinesNegativasTurmaDisciplina("1", F, 2, R)))
    End Sub

    <Fact>
    Public Sub GetDisciplinesNegativas_SoNasDisciplinasPedidas()
        ' The optional subject list restricts which negatives count, so Ana's and Carla's
        ' Matemática drop out and only Carla's Português remains.
        Dim res = Dw().GetDisciplinesNegativasTurmaDisciplina("1", F, 1, R, {"Português", "Inglês"})
        Assert.Equal("103 Carla:Português", Linhas(res))
    End Sub

    <Fact>
    Public Sub ContaNegativasDisciplinaESomaDaTurma()
        Dim d = Dw()
        ' Ana's and Carla's 2nd-period Matemática grades are both 2. The counts come back as
        ' Doubles.
        Assert.Equal(2.0, d.ContaNegativasTurmaDisciplina("1", "Matemática", S, R))
        ' 2nd period: Ana 2 failing subjects, Carla 1.
        Assert.Equal(3.0, d.ContaNegativasTurma("1", S, R))
    End Sub

    <Fact>
    Public Sub NumeroNegativas_ExatoEstritoEInclusivo()
        Dim d = Dw()
        ' 2nd period failing subjects: Ana 2, Bruno 0, Carla 1, Duarte 0, Eva 0.
        Assert.Equal(1, d.ContaNumeroNegativasTurma("1", S, 1, R))
        Assert.Equal(3, d.ContaNumeroNegativasTurma("1", S, 0, R))
        ' The Superior variant is strict: more than 1 gives Ana, and more than 2 gives nobody.
        Assert.Equal(1, d.ContaNumeroNegativasSuperiorTurma("1", S, 1, R))
        Assert.Equal(0, d.ContaNumeroNegativasSuperiorTurma("1", S, 2, R))
        ' The gender variant is inclusive. Of the girls Ana (2), Carla (1) and Eva (0), at least 1
        ' gives 2 students and at least 2 gives 1.
        Assert.Equal(2, d.ContaNumeroNegativasTurmaGenero("1", S, GenderEnum.Female, 1, R))
        Assert.Equal(1, d.ContaNumeroNegativasTurmaGenero("1", S, GenderEnum.Female, 2, R))
    End Sub

    <Fact>
    Public Sub DaAlunosComNegativasSimultaneas_PeloMenosN()
        Dim d = Dw()
        Dim disc = {"Matemática", "Inglês"}
        ' Ana fails both Matemática and Inglês in the 2nd period, so she reaches 2; Carla fails
        ' only Matemática, so she appears once the minimum drops to 1.
        Assert.Equal("101", Numeros(d.DaAlunosComNegativasSimultaneas("1", S, disc, 2, R)))
        Assert.Equal("101,103", Numeros(d.DaAlunosComNegativasSimultaneas("1", S, disc, 1, R)))
    End Sub

    <Fact>
    Public Sub MediaNegativasTurmaDisciplina_MediaDaMatriculaNegativa()
        ' Each failing enrolment contributes the mean of the period's grades when it is negative.
        ' 106 fails the 1st period (2) and passes the 2nd (5).
        Dim wh = Escola.Criar()
        ' Disciplina and Nota are called without the Escola prefix here.
        wh.Students.Add(Novo("106", RegistrationSituationEnum.Registred, Disciplina("Matemática", 1, Nota(F, "2", False), Nota(S, "5", True))))
        ' 1st: Ana 2, Carla 1, 106 2. 2nd: Ana 2, Carla 2.
        Assert.Equal(5.0 / 3, Dw(wh).MediaNegativasTurmaDisciplina("1", "Matemática", F, R), 9)
        ' 106 scores 5 and leaves the 2nd-period set: (2 + 2) / 2 = 2. Both decorators read the
        ' same modified warehouse.
        Assert.Equal(2.0, Dw(wh).MediaNegativasTurmaDisciplina("1", "Matemática", S, R), 9)
    End Sub

End Class

' Results by background.
Public Class TurmaContextoTests

    <Fact>
    Public Sub Ase_ComSemEscaloes()
        Dim d = Dw()
        Assert.Equal("101,103", Numeros(d.DaAlunosTurmaComAse("1", R)))
        ' Overloads add an escalão filter and, after it, an optional period.
        Assert.Equal("101", Numeros(d.DaAlunosTurmaComAse("1", "A", R)))
        Assert.Equal("103", Numeros(d.DaAlunosTurmaComAse("1", "B", F, R)))
        ' Utils.EMPTY comes back as one of the values, between "A" and "B".
        Assert.Equal({"A", Utils.EMPTY, "B"}, d.DaEscaloesAse("1", R))
        ' In this overload the type comes before the period. Eva is missing because she is not on
        ' the 1st-period roster.
        Assert.Equal("102,104", Numeros(d.DaAlunosTurmaSemAse("1", R, F)))
    End Sub

    <Fact>
    Public Sub MediaTurmaComAse()
        ' Carla, 2nd period: 3, 2, 3.
        Assert.Equal(8.0 / 3.0, Dw().MediaTurmaComAse("1", S, "B", S, R), 9)
        ' Carla, 1st period: 2-, 1- and 3, one positive of three grades.
        Assert.Equal(100.0 / 3.0, Dw().PercentagemSucessoTurmaComAse("1", F, "B", F, R), 9)
    End Sub

    <Fact>
    Public Sub HabilitacaoDosPais_MaisAltaOuMaisBaixa()
        Dim d = Dw()
        Dim h = {HabEnum.Licenciatura, HabEnum.Mestrado}
        ' Highest: Ana Licenciatura, Bruno Mestrado. Lowest: Ana Secundário, Bruno Licenciatura.
        Assert.Equal(2, d.ContaAlunosAvaliadosComHabilitacaoTurma("1", h, True, F, R))
        Assert.Equal(1, d.ContaAlunosAvaliadosComHabilitacaoTurma("1", h, False, F, R))
        ' Positive grades only: Ana 4, 3; Bruno 5, 5, 4.
        Assert.Equal(21.0 / 5.0, d.MediaTurmaHabilitacao("1", F, h, True, R), 9)
        Assert.Equal(14.0 / 3.0, d.MediaTurmaHabilitacao("1", F, h, False, R), 9)
        ' Highest: of those six grades, one (Ana's Matemática) is negative.
        Assert.Equal(500.0 / 6.0, d.PercentagemSucessoTurmaHabilitacao("1", F, h, True, R), 9)
        Assert.Equal(100.0 / 6.0, d.PercentagemInsucessoTurmaHabilitacao("1", F, h, True, R), 9)
        ' A 3 in the 1st period: Ana (listed twice), Carla and Duarte; only Ana's parents qualify.
        Dim dupla = Escola.Criar()
        dupla.Students.Add(dupla.Students(0))
        ' The expected 1 in 3 shows that the repeated entry for Ana is counted once.
        Assert.Equal(100.0 / 3.0, Dw(dupla).PercentagemAlunosComNotaHabilitacoesPaisTurma("1", F, {"3"}, h, True, R), 9)
        ' With no qualification from 1 to 10, parents recorded as Outra are read as Outra.
        Dim outra = Novo("111", RegistrationSituationEnum.Registred)
        outra.Pais.AddRange({Pai(HabEnum.Outra), Pai(HabEnum.Outra)})
        Dim desconhecida = Novo("113", RegistrationSituationEnum.Registred)
        desconhecida.Pais.AddRange({Pai(HabEnum.FormacaoDesconhecida), Pai(HabEnum.FormacaoDesconhecida)})
        Dim alunos = {outra, desconhecida}
        ' ComHabilitacaoPais is called directly on a Student array. Outra matches whether the
        ' highest or the lowest qualification is used.
        Assert.Equal("111", Numeros(alunos.ComHabilitacaoPais({HabEnum.Outra}, True)))
        Assert.Equal("111", Numeros(alunos.ComHabilitacaoPais({HabEnum.Outra}, False)))
        Assert.Equal("113", Numeros(alunos.ComHabilitacaoPais({HabEnum.FormacaoDesconhecida}, True)))
    End Sub

    <Fact>
    Public Sub HabilitacaoEncarregado_LidaNoPeriodoDefinitivoAtual()
        Dim wh = Escola.Criar()
        ' HabilitacoesPretendidas is indexed by period, so each student's wanted qualification is
        ' stored for one period only.
        wh.Students.First(Function(s) s.Number = "102").Matricula.HabilitacoesPretendidas(S) = HabEnum.Licenciatura
        wh.Students.First(Function(s) s.Number = "103").Matricula.HabilitacoesPretendidas(F) = HabEnum.Licenciatura
        ' Ana's and Carla's Licenciatura are recorded for the 1st period, but their current
        ' definitive period is the 2nd; only Bruno's is recorded there.
        Assert.Equal(1, Dw(wh).ContaAlunosAvaliadosComHabilitacaoTurmaEncarregadoDeEducacao("1", {HabEnum.Licenciatura}, F, R))
        ' Ana's 1st-period grades, wanted Licenciatura: 4, 2- and 3.
        Assert.Equal(200.0 / 3.0, Dw().PercentagenSucessoTurmaHabilitacaoEncarregadoDeEducacao("1", F, {HabEnum.Licenciatura}, R), 9)
    End Sub

    <Fact>
    Public Sub NotasPorComputadorEInternet()
        Dim d = Dw()
        ' Each student here has three 1st-period grades, so the totals are 3 per student and 3 + 3
        ' = 6 for the pair.
        Assert.Equal(3, d.ContaTotalNotasTurmaAlunosComPC("1", F, R))          ' Bruno
        Assert.Equal(3, d.ContaTotalNotasTurmaAlunosComPCInternet("1", F, R))  ' Ana
        Assert.Equal(6, d.ContaTotalNotasTurmaAlunosSemPCSemInternet("1", F, R)) ' Carla, Duarte
    End Sub

End Class

' Behaviour records.
Public Class TurmaComportamentoTests

    <Fact>
    Public Sub DaAlunosComComportamentos()
        Dim d = Dw()
        ' The positive and negative lists split the students who have any behaviour record.
        Assert.Equal("101,102,103", Numeros(d.DaAlunosComComportamentos("1", F, R)))
        Assert.Equal("102", Numeros(d.DaAlunosComComportamentosPositivos("1", F, R)))
        Assert.Equal("101,103", Numeros(d.DaAlunosComComportamentosNegativos("1", F, R)))
    End Sub

    <Fact>
    Public Sub ShowAlunosComComportamentos()
        Dim d = Dw()
        ' Each entry lists the subjects where that student's behaviour was recorded.
        Assert.Equal("101 Ana:Matemática;102 Bruno:Português;103 Carla:Português", Linhas(d.ShowAlunosComComportamentos("1", F, R)))
        Assert.Equal("102 Bruno:Português", Linhas(d.ShowAlunosComComportamentosPositivos("1", F, R)))
        Assert.Equal("101 Ana:Matemática;103 Carla:Português", Linhas(d.ShowAlunosComComportamentosNegativos("1", F, R)))
    End Sub

    <Fact>
    Public Sub Comportamentos_SoDentroDasDatasDoPeriodo()
        Dim wh = Escola.Criar()
        ' Disciplinas(2) is the third enrolment, Inglês according to the expected output.
        wh.Students.First(Function(s) s.Number = "102").Disciplinas(2).Comportamentos.Add(New Comportamento(New Date(2025, 1, 6), True))
        wh.Students.First(Function(s) s.Number = "103").Disciplinas(2).Comportamentos.Add(New Comportamento(New Date(2024, 12, 20), False))
        Dim d = Dw(wh)
        ' 6 Jan is the first day of the 2nd period; 20 Dec falls between the periods.
        Assert.Equal("102 Bruno:Inglês", Linhas(d.ShowAlunosComComportamentos("1", S, R)))
        Assert.Equal("101 Ana:Matemática;103 Carla:Português", Linhas(d.ShowAlunosComComportamentosNegativos("1", F, R)))
    End Sub

End Class

' Merit board.
Public Class TurmaQuadroDeMeritoTests

    <Fact>
    Public Sub QuadroDeMerito_MinimoDoNivel()
        Dim d = Dw()
        ' Eva's mean 11/3 is under the 7.º ano minimum 4; Ana and Carla have negatives.
        Dim res = d.ShowAlunosQuadroDeMerito("1", S, R)
        ' The mean is formatted with "0.00" in the current culture, so the expected value is built
        ' the same way.
        Assert.Equal(Tuple.Create("102", "Bruno", (5.0).ToString("0.00")), res.Single())
    End Sub

    <Fact>
    Public Sub QuadroDeMerito_NotaEMoral()
        Dim wh = Escola.Criar()
        wh.Students.First(Function(s) s.Number = "105").Disciplinas.Add(
            Escola.Disciplina("Educação Moral e Religiosa", 1, Escola.Nota(S, "2", False)))
        Dim d = Dw(wh)
        ' With an explicit minimum of 3.5, Eva's mean would reach it, but the negative Moral grade
        ' still excludes her while Moral counts.
        Assert.Equal({"102"}, d.ShowAlunosQuadroDeMerito("1", S, R, 3.5, True).Select(Function(x) x.Item1))
        ' Without moral, Eva's negative in it is ignored and left out of her mean.
        Dim semMoral = d.ShowAlunosQuadroDeMerito("1", S, R, 3.5, False)
        Assert.Equal({"102", "105"}, semMoral.Select(Function(x) x.Item1))
        ' Her mean is formatted as Item3: 11 / 3 ≈ 3.67.
        Assert.Equal((11.0 / 3.0).ToString("0.00"), semMoral(1).Item3)
    End Sub

    <Fact>
    Public Sub WasExcellent_MinimoInclusivoSemNegativas()
        Dim quatro = Novo("107", RegistrationSituationEnum.Registred,
            Escola.Disciplina("Português", 1, Escola.Nota(F, "4", True)), Escola.Disciplina("Inglês", 1, Escola.Nota(F, "4", True)))
        ' A mean of exactly 4 meets the 7.º ano minimum, so the minimum is inclusive.
        Assert.True(quatro.WasExcellent(F))
        Dim comNegativa = Novo("108", RegistrationSituationEnum.Registred,
            Escola.Disciplina("Português", 1, Escola.Nota(F, "5", True), Escola.Nota(F, "5", True)), Escola.Disciplina("Inglês", 1, Escola.Nota(F, "3", False)))
        ' Whether the mean is taken per grade (13 / 3) or per subject (4), it reaches the minimum,
        ' so the negative Inglês grade alone rejects this student.
        Assert.False(comNegativa.WasExcellent(F))
        ' The same 4s fall short of the secondary minimum 16.5.
        quatro.Matricula.LevelID = LevelEnum.Y10.ID
        Assert.False(quatro.WasExcellent(F))
    End Sub

End Class

' Rules and branches the class queries rest on.
Public Class TurmaRegrasTests

    <Fact>
    Public Sub DataDeMatricula_LimiteEstrito()
        Dim wh = Escola.Criar()
        wh.Students.Add(Escola.Aluno("106", "Gil", GenderEnum.Male, "1", LevelEnum.Y7, R, New Date(2024, 12, 17), RegistrationSituationEnum.Registred, New Date(2024, 12, 17)))
        wh.Students.Add(Escola.Aluno("107", "Rita", GenderEnum.Female, "1", LevelEnum.Y7, R, New Date(2024, 12, 16), RegistrationSituationEnum.Registred, New Date(2024, 12, 16)))
        Dim d = Dw(wh)
        ' 17 Dec is the end of the 1st period.
        Assert.Equal("101,102,103,104,107", Numeros(d.DaAlunosTurma("1", F, R)))
        Assert.Equal("101,102,103,104,105,106,107", Numeros(d.DaAlunosTurma("1", S, R)))
    End Sub

    <Fact>
    Public Sub Avaliado_PorSituacaoOuPorNota()
        Dim wh = Escola.Criar()
        wh.Students.Add(Novo("106", RegistrationSituationEnum.Improvement))
        wh.Students.Add(Novo("107", RegistrationSituationEnum.Abandonment))
        wh.Students.Add(Novo("108", RegistrationSituationEnum.Abandonment, Escola.Disciplina("Português", 1, Escola.Nota(F, "3", True))))
        wh.Students.Add(Novo("109", RegistrationSituationEnum.Abandonment, Escola.Disciplina("Português", 1, Escola.Nota(F, "0", False))))
        Dim d = Dw(wh)
        ' The Improvement student counts as assessed with no grades at all, while an Abandonment
        ' student needs a real grade, as 108 has.
        Assert.Equal("101,102,103,104,106,108", Numeros(d.DaAlunosAvaliadosTurma("1", F, R)))
        ' An empty grade ("0") does not make a student assessed.
        Assert.Equal("107,109", Numeros(d.DaAlunosNaoAvaliadosTurma("1", F, R)))
    End Sub

    <Fact>
    Public Sub NotasVazias_ForaDosDicionariosEDasMedias()
        Dim wh = Escola.Criar()
        wh.Students.Add(Novo("106", RegistrationSituationEnum.Registred, Escola.Disciplina("Português", 1, Escola.Nota(F, "0", False))))
        Dim d = Dw(wh)
        Dim conta = d.ContaNotasNumericasTurmaDisciplinaDicionario("1", "Português", F, R)
        ' 106's empty grade adds no key.
        Assert.Equal({"2", "3", "4", "5"}, conta.Keys.OrderBy(Function(k) k))
        ' The empty grade also stays out of the denominator: 1 / 4 × 100 = 25.
        Assert.Equal(25.0, d.PercentagemNotaTurmaDisciplinaDicionario("1", "Português", F, R, New Dictionary(Of String, List(Of String)))("2"), 9)
        ' (2 + 3 + 4 + 5) / 4 = 3.5.
        Assert.Equal(3.5, d.MediaTurmaDisciplina("1", "Português", F, R), 9)
    End Sub

    <Fact>
    Public Sub TurmaDesconhecida_ListasVaziasEZero()
        Dim d = Dw()
        ' An unknown class gives zeros and empty results rather than an exception.
        Assert.Equal(0, d.ContaAlunosTurma("99", R))
        Assert.Empty(d.DaAlunosTurma("99", F, R))
        Assert.Empty(d.DaAlunosAvaliadosTurma("99", F, R))
        Assert.Empty(d.ContaNotasNumericasTurmaDisciplinaDicionario("99", "Português", F, R))
        Assert.Equal(0.0, d.PercentagemAlunosTurmaGenero("99", GenderEnum.Female, R))
        Assert.Equal(0.0, d.ContaNegativasTurma("99", F, R))
        Assert.Empty(d.GetDisciplinesNegativasTurmaDisciplina("99", F, 0, R))
    End Sub

End Class
