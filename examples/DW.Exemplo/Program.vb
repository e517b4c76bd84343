Imports DW
Imports DW.Entities
Imports DW.Entities.Parents

' Class "11" (7.º B, regular) and class "12" (10.º TI, professional), first and second periods.
Module Program
    ReadOnly P1 As PeriodsEnum = PeriodsEnum.First, P2 As PeriodsEnum = PeriodsEnum.Second

    ' A grade on the 1 to 5 scale, positive from 3; a qualitative grade ("Bom") is positive.
    Function N(p As PeriodsEnum, c As String) As Nota
        ' OrElse stops before CInt, so a qualitative grade never reaches the conversion: "Bom" is
        ' positive because it is not numeric, "2" is negative because 2 < 3, and "3" is positive.
        Return New Nota(p, CType(1000 + CInt(p), PeriodsOrgEnum), c, Not IsNumeric(c) OrElse CInt(c) >= 3, "")
    End Function

    Function Disc(nome As String, turma As Integer, ParamArray notas As Nota()) As MatriculaDisciplina
        ' Sigla is the first three characters, so "Português" gives "Por"; a name shorter than
        ' three characters makes Substring throw.
        Return New MatriculaDisciplina With {.Nome = nome, .Sigla = nome.Substring(0, 3), .IDTurma = turma, .Evaluations = notas.ToList()}
    End Function

    ' A 7.º ano student with Português, Matemática and Ciências Naturais graded in both periods.
    Function Aluno7(num As String, nome As String, sexo As GenderEnum, pai As HabEnum, mae As HabEnum, g1 As String(), g2 As String()) As Student
        Dim s As New Student With {.Number = num, .Nome = nome, .Sexo = sexo,
            .Matricula = New Registration(RegistrationSituationEnum.Registred, #9/15/2025#, #9/15/2025#, "11", TipoEnsino.Regular, LevelEnum.Y7.ID, True, False, False, False)}
        ' The loop pairs nomes(i) with g1(i) and g2(i), so both grade arrays need at least three
        ' entries in this subject order, and each subject holds both periods' grades.
        Dim nomes = {"Português", "Matemática", "Ciências Naturais"}
        For i = 0 To 2
            s.Disciplinas.Add(Disc(nomes(i), 11, N(P1, g1(i)), N(P2, g2(i))))
        Next
        s.Pais.Add(New Parent With {.Nome = "Pai de " & nome, .Sexo = GenderEnum.Male, .Habilitacao = pai})
        s.Pais.Add(New Parent With {.Nome = "Mãe de " & nome, .Sexo = GenderEnum.Female, .Habilitacao = mae})
        ' Index 1 is the mother only because she is added after the father; swapping the two Adds
        ' changes the guardian.
        s.EncarregadoEducacao = s.Pais(1)
        Return s
    End Function

    Sub Faltas(d As MatriculaDisciplina, tipo As AbsenceTypeEnum, primeiroId As Integer, dias As Integer)
        For i = 0 To dias - 1
            ' One absence per day from 6 Oct 2025, inside the first term. Ids run from primeiroId
            ' to primeiroId + dias - 1, so Faltas(d, I, 1, 6) gives ids 1 to 6 on 6 to 11 Oct; the
            ' callers below start each run where the last one ended. dias = 0 adds nothing.
            d.Faltas.Add(New Falta(primeiroId + i, #10/6/2025#.AddDays(i), "", "", tipo, Nothing))
        Next
    End Sub

    Sub Main()
        Dim wh As New WareHouse()
        Dim Periodo = Function(a As Date, b As Date) New AcademicYear.PeriodDate With {.Begin = a, .Finish = b}
        ' DataPeriodoInicio and DataPeriodoFim read these term dates, and so do the absence window
        ' at the end of Main and the behaviour date filters.
        wh.Year = New AcademicYear With {.Year = 2025, .PeriodDatesNew = New Dictionary(Of PeriodsOrgEnum, AcademicYear.PeriodDate) From {
            {PeriodsOrgEnum.First, Periodo(#9/15/2025#, #12/16/2025#)},
            {PeriodsOrgEnum.Second, Periodo(#1/5/2026#, #3/27/2026#)},
            {PeriodsOrgEnum.Third, Periodo(#4/13/2026#, #6/19/2026#)}}}

        Dim t7 As New Classe With {.ID = "11", .Nome = "7.º B", .AnoID = LevelEnum.Y7.ID, .TipoEnsino = TipoEnsino.Regular, .Escola = "EB da Ribeira"}
        Dim profs = {"Helena Sousa", "Paulo Matos", "Rita Lopes"}
        For Each nome In {"Português", "Matemática", "Ciências Naturais"}
            ' Ordem takes the values 1, 2 and 3 in turn. It indexes profs (Ordem - 1) and becomes
            ' the teacher id, and the third argument becomes "200000001" to "200000003".
            Dim d As New DisciplinaTurma With {.Nome = nome, .Sigla = nome.Substring(0, 3), .Ordem = t7.Disciplinas.Count + 1}
            d.Teachers.Add(New Professor(d.Ordem, profs(d.Ordem - 1), "20000000" & d.Ordem))
            t7.Disciplinas.Add(d)
        Next
        Dim tp As New Classe With {.ID = "12", .Nome = "10.º TI", .AnoID = LevelEnum.Y10Pro.ID, .TipoEnsino = TipoEnsino.Profissional, .Escola = "ES do Vale"}
        Dim so As New DisciplinaTurma With {.Nome = "Sistemas Operativos", .Sigla = "SO", .Ordem = 1}
        so.Teachers.Add(New Professor(4, "Nuno Reis", "200000004"))
        tp.Disciplinas.Add(so)
        ' Class ids "11" and "12" must match the IDClasse given in each Registration, or the class
        ' queries find no students.
        wh.Turmas = New List(Of Classe) From {t7, tp}

        '                                                                      Por  Mat  CN            Por  Mat  CN
        Dim beatriz = Aluno7("1", "Beatriz", GenderEnum.Female, HabEnum.Mestrado, HabEnum.Licenciatura, {"5", "4", "4"}, {"5", "5", "4"})
        Dim diogo = Aluno7("2", "Diogo", GenderEnum.Male, HabEnum.BasicoSegundoCiclo, HabEnum.Secundario, {"2", "2", "3"}, {"3", "2", "2"})
        Dim ines = Aluno7("3", "Inês", GenderEnum.Female, HabEnum.Licenciatura, HabEnum.Secundario, {"3", "3", "Bom"}, {"4", "3", "4"})
        Dim tiago = Aluno7("4", "Tiago", GenderEnum.Male, HabEnum.BasicoTerceiroCiclo, HabEnum.BasicoTerceiroCiclo, {"4", "2", "3"}, {"4", "3", "3"})
        Dim marta = Aluno7("5", "Marta", GenderEnum.Female, HabEnum.Secundario, HabEnum.Doutoramento, {"3", "4", "4"}, {"4", "4", "4"})

        ' Disciplinas(1) is Matemática and Disciplinas(0) is Português, following the order of
        ' nomes in Aluno7.
        Faltas(diogo.Disciplinas(1), AbsenceTypeEnum.I, 1, 6)  ' Matemática: 6 unjustified, the limit is 6
        Faltas(diogo.Disciplinas(1), AbsenceTypeEnum.J, 7, 2)
        Faltas(tiago.Disciplinas(0), AbsenceTypeEnum.I, 9, 3)  ' Português: 3 unjustified + 3 justified, limit 5
        Faltas(tiago.Disciplinas(0), AbsenceTypeEnum.J, 12, 3)
        ' All three dates fall in the first term, so only first-period date ranges include them.
        diogo.Disciplinas(1).Comportamentos.Add(New Comportamento(#10/20/2025#, False))
        tiago.Disciplinas(0).Comportamentos.Add(New Comportamento(#11/3/2025#, False))
        beatriz.Disciplinas(2).Comportamentos.Add(New Comportamento(#11/12/2025#, True))

        Dim rui As New Student With {.Number = "6", .Nome = "Rui", .Sexo = GenderEnum.Male,
            .Matricula = New Registration(RegistrationSituationEnum.Registred, #9/15/2025#, #9/15/2025#, "12", TipoEnsino.Profissional, LevelEnum.Y10Pro.ID, True, False, False, False)}
        ' This grade uses the longer Nota constructor with a module; Rui has a grade only for the
        ' first period.
        rui.Disciplinas.Add(Disc("Sistemas Operativos", 12,
            New Nota(P1, PeriodsOrgEnum.First, "14", True, "", New Modulo With {.Codigo = "0769", .Descricao = "Arquitetura interna do computador"}, 1)))

        wh.Students.AddRange({beatriz, diogo, ines, tiago, marta, rui})
        wh.Apoios = New ApoiosWareHouse()
        ' NumeroProcesso "2" matches Diogo's Number, because DaDisciplinasQueAlunoTemApoio
        ' compares the two as numbers.
        wh.Apoios.Apoios.Add(New ApoiosWareHouse.Apoio With {.NumeroProcesso = "2", .Grupo = "Apoio ao Estudo", .Disciplina = "Matemática"})
        ' The last argument is the absence limit quoted at the Faltas calls: 6 for Matemática and
        ' 5 for Português.
        wh.ListaAulasPrevistasDadas.AddRange({
            New WareHouse.AulasPrevistasDadas(11, "Português", P1, 65, 62, 5),
            New WareHouse.AulasPrevistasDadas(11, "Matemática", P1, 65, 63, 6),
            New WareHouse.AulasPrevistasDadas(11, "Ciências Naturais", P1, 39, 39, 4)})
        wh.ListaAulasPrevistasDadasProfissional = New List(Of WareHouse.AulasPrevistasDadas) From {
            New WareHouse.AulasPrevistasDadas(12, "Sistemas Operativos", P1, 25, 25, 3, "Arquitetura interna do computador", "0769")}

        ' What the library computes from it.
        Dim turma As New DataWareHouseTurmaDec(wh)
        Console.WriteLine($"Alunos da turma 7.º B: {turma.ContaAlunosTurma("11", TipoEnsino.Regular)}")
        For Each p In {P1, P2}
            Console.WriteLine($"{CInt(p)}.º período")
            ' An empty group dictionary gives one share per grade. With Matemática grades 4, 2, 3,
            ' 2, 4 in the first period, the counts are 2, 2 and 1 over a total of 5.
            Dim dist = turma.PercentagemNotaTurmaDisciplinaDicionario("11", "Matemática", p, TipoEnsino.Regular, New Dictionary(Of String, List(Of String)))
            ' Keys sort as strings, which is fine for one-digit levels. The :0 format rounds each
            ' share to a whole number.
            Console.WriteLine("  Matemática: " & String.Join(", ", dist.OrderBy(Function(x) x.Key).Select(Function(x) $"nível {x.Key} {x.Value:0}%")))
            ' By the grades above, Diogo has two grades below 3 in both periods.
            For Each a In turma.GetDisciplinesNegativasTurmaDisciplina("11", p, 2, TipoEnsino.Regular)
                Console.WriteLine($"  Duas ou mais negativas: {a.Item1} {a.Item2} ({String.Join(", ", a.Item3)})")
            Next
            For Each a In turma.ShowAlunosQuadroDeMerito("11", p, TipoEnsino.Regular)
                Console.WriteLine($"  Quadro de mérito: {a.Item1} {a.Item2}, média {a.Item3}")
            Next
        Next

        Dim limites = wh.GetLimitesFaltasPorDisciplina("11", P1)
        ' This reads the same First key set on the year; a missing key would throw here.
        Dim datas = wh.Year.PeriodDatesNew(PeriodsOrgEnum.First)
        Console.WriteLine("Limite de faltas injustificadas atingido no 1.º período:")
        For Each a In wh.Students.QueAtingiramLimiteDeFaltasAsTuple(limites, {AbsenceTypeEnum.I}, Nothing, datas.Begin, datas.Finish)
            Console.WriteLine($"  {a.Item1} {a.Item2}: {String.Join(", ", a.Item3)}")
        Next
    End Sub
End Module
