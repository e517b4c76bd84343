Imports DW.Entities
Imports DW.Entities.Parents

''' <summary>
''' A small school year shared by the tests. Class "1" is a regular 7.º ano class with
''' Português, Matemática and Inglês; class "2" is a professional 10.º ano class with Programação
''' in two modules. Grades on the 1 to 5 scale are positive from 3; on the 0 to 20 scale from 10.
'''
''' 101 Ana (F)     1st: P 4, M 2-, I 3      2nd: P 5, M 2-, I 2-   ASE "A", PC and internet
''' 102 Bruno (M)   1st: P 5, M 5, I 4       2nd: P 5, M 5, I 5     no ASE, PC without internet
''' 103 Carla (F)   1st: P 2-, M 1-, I 3     2nd: P 3, M 2-, I 3    ASE "B", supported, 6 absences in P
''' 104 Duarte (M)  1st: P 3, M 3, I Bom     transferred on 15 Nov, not approved
''' 105 Eva (F)     enrolled 10 Jan          2nd: P 4, M 3, I 4
''' 201 Filipe (M)  class 2, 1st: Programação UFCD1 14, UFCD2 8-, 4 absences in UFCD1
''' </summary>
Public Module Escola

    ''' <summary>
    ''' InicioAno is both the first-term Begin and the default enrolment and situation date.
    ''' </summary>
    Public ReadOnly InicioAno As New Date(2024, 9, 12)
    Public ReadOnly F As PeriodsEnum = PeriodsEnum.First
    Public ReadOnly S As PeriodsEnum = PeriodsEnum.Second

    ''' <summary>
    ''' positiva is stored exactly as given and is not worked out from classificacao, so the fixture
    ''' itself decides which rates are negative. A module is attached only when a code is passed,
    ''' and it reuses the code as its description.
    ''' </summary>
    Public Function Nota(p As PeriodsEnum, classificacao As String, positiva As Boolean, Optional modulo As String = Nothing) As Nota
        Return New Nota(p, CType(1000 + CInt(p), PeriodsOrgEnum), classificacao, positiva, "", If(modulo Is Nothing, Nothing, New Modulo With {.Codigo = modulo, .Descricao = modulo}), 0)
    End Function

    ''' <summary>
    ''' Sigla is the first three letters of the name and Cod is those letters in upper case, so
    ''' every name must be at least three characters long.
    ''' </summary>
    Public Function Disciplina(nome As String, idTurma As Integer, ParamArray notas As Nota()) As MatriculaDisciplina
        Return New MatriculaDisciplina With {.Nome = nome, .Sigla = nome.Substring(0, 3), .Cod = nome.Substring(0, 3).ToUpper(), .IDTurma = idTurma,
            .Situation = RegistrationSituationEnum.Registred, .Evaluations = notas.ToList()}
    End Function

    ''' <summary>
    ''' The students' process numbers, in order.
    ''' </summary>
    Public Function Nums(alunos As IEnumerable(Of Student)) As String()
        ' Keeps the order of the list, because the tests compare whole arrays.
        Return alunos.Select(Function(x) x.Number).ToArray()
    End Function

    ''' <summary>
    ''' Every parent gets the same name. Only the qualification differs.
    ''' </summary>
    Public Function Pai(h As HabEnum) As Parent
        Return New Parent With {.Nome = "Pai", .Habilitacao = h}
    End Function

    ''' <summary>
    ''' EscalaoAse starts as Utils.EMPTY, so only students given a level later (Ana "A", Carla "B")
    ''' differ. The level is stored as nivel.ID.
    ''' </summary>
    Public Function Aluno(numero As String, nome As String, sexo As GenderEnum, idTurma As String, nivel As LevelEnum, tipo As TipoEnsino,
                          matriculadoEm As Date, situacao As RegistrationSituationEnum, dataSituacao As Date, ParamArray disciplinas As MatriculaDisciplina()) As Student
        Return New Student With {.Number = numero, .Nome = nome, .Sexo = sexo,
            .Matricula = New Registration(situacao, dataSituacao, matriculadoEm, idTurma, tipo, nivel.ID, True, False, False, False) With {.EscalaoAse = Utils.EMPTY},
            .Disciplinas = disciplinas.ToList()}
    End Function

    ''' <summary>
    ''' A shortcut for a class 1, 7.º ano regular student enrolled and registered at InicioAno.
    ''' </summary>
    Private Function Regular(numero As String, nome As String, sexo As GenderEnum, ParamArray disciplinas As MatriculaDisciplina()) As Student
        Return Aluno(numero, nome, sexo, "1", LevelEnum.Y7, TipoEnsino.Regular, InicioAno, RegistrationSituationEnum.Registred, InicioAno, disciplinas)
    End Function

    ''' <summary>
    ''' Each subject's Ordem follows its position, starting at 1. Teacher ids run the same way, and
    ''' the second subject's teacher has a different name.
    ''' </summary>
    Private Function Turma(id As String, nome As String, nivel As LevelEnum, tipo As TipoEnsino, escola As String, ParamArray disciplinas As String()) As Classe
        Dim c As New Classe With {.ID = id, .Nome = nome, .AnoID = nivel.ID, .TipoEnsino = tipo, .Escola = escola}
        For i = 0 To disciplinas.Length - 1
            Dim d As New DisciplinaTurma With {.Nome = disciplinas(i), .Sigla = disciplinas(i).Substring(0, 3), .Ordem = i + 1}
            d.Teachers.Add(New Professor(i + 1, If(i = 1, "Rui", "Ana"), "10" & i))
            c.Disciplinas.Add(d)
        Next
        Return c
    End Function

    Public Function Criar() As WareHouse
        Dim wh As New WareHouse()
        ' The three term ranges that period-based date filters rely on. The first term ends on
        ' FimP1.
        wh.Year = New AcademicYear With {.Year = 2024, .PeriodDatesNew = New Dictionary(Of PeriodsOrgEnum, AcademicYear.PeriodDate) From {
            {PeriodsOrgEnum.First, New AcademicYear.PeriodDate With {.Begin = InicioAno, .Finish = New Date(2024, 12, 17)}},
            {PeriodsOrgEnum.Second, New AcademicYear.PeriodDate With {.Begin = New Date(2025, 1, 6), .Finish = New Date(2025, 3, 28)}},
            {PeriodsOrgEnum.Third, New AcademicYear.PeriodDate With {.Begin = New Date(2025, 4, 22), .Finish = New Date(2025, 6, 20)}}}}
        wh.Turmas = New List(Of Classe) From {
            Turma("1", "7A", LevelEnum.Y7, TipoEnsino.Regular, "EB Norte", "Português", "Matemática", "Inglês"),
            Turma("2", "10P", LevelEnum.Y10Pro, TipoEnsino.Profissional, "ES Sul", "Programação")}

        Dim ana = Regular("101", "Ana", GenderEnum.Female,
            Disciplina("Português", 1, Nota(F, "4", True), Nota(S, "5", True)),
            Disciplina("Matemática", 1, Nota(F, "2", False), Nota(S, "2", False)),
            Disciplina("Inglês", 1, Nota(F, "3", True), Nota(S, "2", False)))
        ana.Matricula.EscalaoAse = "A"
        ana.Matricula.HasComputerNullable = True
        ana.Matricula.HasInternetNullable = True
        ana.Matricula.Aproved = False
        ana.Pais.AddRange({Pai(HabEnum.Licenciatura), Pai(HabEnum.Secundario)})
        ' Ana's guardian is her first parent (Licenciatura).
        ana.EncarregadoEducacao = ana.Pais(0)
        ' Sets Ana's intended qualification for the first term to Licenciatura.
        ana.Matricula.HabilitacoesPretendidas(F) = HabEnum.Licenciatura
        ' Ana's Matemática absences have ids 1 to 3: two unjustified and one justified, in early
        ' October.
        ana.Disciplinas(1).Faltas.AddRange({New Falta(1, New Date(2024, 10, 1), "", "", AbsenceTypeEnum.I, Nothing),
                                           New Falta(2, New Date(2024, 10, 2), "", "", AbsenceTypeEnum.I, Nothing),
                                           New Falta(3, New Date(2024, 10, 3), "", "", AbsenceTypeEnum.J, Nothing)})
        ana.Disciplinas(1).Comportamentos.Add(New Comportamento(New Date(2024, 10, 10), False))

        Dim bruno = Regular("102", "Bruno", GenderEnum.Male,
            Disciplina("Português", 1, Nota(F, "5", True), Nota(S, "5", True)),
            Disciplina("Matemática", 1, Nota(F, "5", True), Nota(S, "5", True)),
            Disciplina("Inglês", 1, Nota(F, "4", True), Nota(S, "5", True)))
        bruno.Matricula.HasComputerNullable = True
        bruno.Pais.AddRange({Pai(HabEnum.Mestrado), Pai(HabEnum.Licenciatura)})
        ' Bruno's guardian is his second parent (Licenciatura), which is his lower one.
        bruno.EncarregadoEducacao = bruno.Pais(1)
        bruno.Disciplinas(0).Comportamentos.Add(New Comportamento(New Date(2024, 11, 5), True))

        Dim carla = Regular("103", "Carla", GenderEnum.Female,
            Disciplina("Português", 1, Nota(F, "2", False), Nota(S, "3", True)),
            Disciplina("Matemática", 1, Nota(F, "1", False), Nota(S, "2", False)),
            Disciplina("Inglês", 1, Nota(F, "3", True), Nota(S, "3", True)))
        carla.Matricula.EscalaoAse = "B"
        carla.Pais.AddRange({Pai(HabEnum.BasicoPrimeiroCiclo), Pai(HabEnum.SemHabilitacoes)})
        ' Carla's Português absences have ids 11 to 16, dated 1 to 6 Nov.
        For i = 1 To 6
            carla.Disciplinas(0).Faltas.Add(New Falta(10 + i, New Date(2024, 11, i), "", "", AbsenceTypeEnum.I, Nothing))
        Next
        carla.Disciplinas(0).Comportamentos.Add(New Comportamento(New Date(2024, 11, 20), False))

        ' Duarte's transfer is dated 15 Nov. His first-term Inglês grade is the qualitative "Bom".
        Dim duarte = Aluno("104", "Duarte", GenderEnum.Male, "1", LevelEnum.Y7, TipoEnsino.Regular, InicioAno, RegistrationSituationEnum.Transfered, New Date(2024, 11, 15),
            Disciplina("Português", 1, Nota(F, "3", True)),
            Disciplina("Matemática", 1, Nota(F, "3", True)),
            Disciplina("Inglês", 1, Nota(F, "Bom", True)))
        duarte.Matricula.Aproved = False

        ' Eva is enrolled on 10 Jan and has second-term grades only.
        Dim eva = Aluno("105", "Eva", GenderEnum.Female, "1", LevelEnum.Y7, TipoEnsino.Regular, New Date(2025, 1, 10), RegistrationSituationEnum.Registred, New Date(2025, 1, 10),
            Disciplina("Português", 1, Nota(S, "4", True)),
            Disciplina("Matemática", 1, Nota(S, "3", True)),
            Disciplina("Inglês", 1, Nota(S, "4", True)))

        Dim filipe = Aluno("201", "Filipe", GenderEnum.Male, "2", LevelEnum.Y10Pro, TipoEnsino.Profissional, InicioAno, RegistrationSituationEnum.Registred, InicioAno,
            Disciplina("Programação", 2, Nota(F, "14", True, "UFCD1"), Nota(F, "8", False, "UFCD2")))
        For i = 1 To 4
            ' Filipe's absences have ids 21 to 24, dated 1 to 4 Oct, all tagged UFCD1.
            filipe.Disciplinas(0).Faltas.Add(New Falta(20 + i, New Date(2024, 10, i), "", "", AbsenceTypeEnum.I, New Modulo With {.Codigo = "UFCD1"}))
        Next

        ' This order fixes the order that Nums returns in every test.
        wh.Students.AddRange({ana, bruno, carla, duarte, eva, filipe})
        wh.Apoios = New ApoiosWareHouse()
        wh.Apoios.Apoios.Add(New ApoiosWareHouse.Apoio With {.NumeroProcesso = "103", .Grupo = "Apoio ao Estudo", .Disciplina = "Matemática"})
        ' The last argument of each row is the absence limit that GetLimitesFaltasPorDisciplina
        ' reads: Português 5, Matemática 8 and Inglês 4 in the first term.
        wh.ListaAulasPrevistasDadas.AddRange({
            New WareHouse.AulasPrevistasDadas(1, "Português", F, 39, 36, 5),
            New WareHouse.AulasPrevistasDadas(1, "Matemática", F, 52, 50, 8),
            New WareHouse.AulasPrevistasDadas(1, "Inglês", F, 26, 25, 4),
            New WareHouse.AulasPrevistasDadas(1, "Português", S, 36, 30, 5)})
        ' Each professional row carries a module code, giving a limit of 4 for UFCD1 and 8 for
        ' UFCD2.
        wh.ListaAulasPrevistasDadasProfissional = New List(Of WareHouse.AulasPrevistasDadas) From {
            New WareHouse.AulasPrevistasDadas(2, "Programação", F, 25, 24, 4, "Modulo 1", "UFCD1"),
            New WareHouse.AulasPrevistasDadas(2, "Programação", F, 50, 20, 8, "Modulo 2", "UFCD2")}
        wh.MediasNacionais.Add(New WareHouse.MediasExames With {.IDAno = 11, .Disciplina = "Matemática", .Media = 11.25})
        Return wh
    End Function

End Module
