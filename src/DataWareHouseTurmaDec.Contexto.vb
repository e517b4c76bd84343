' Answers per-class (turma) questions for reporting. It gives percentages and counts of students
' with given grades or parents' qualifications, lists of students with support reports, behaviour
' records or merit-board standing, lesson totals, and grade totals filtered by enrollment facts.
' Most methods start from a student list (DaAlunosComNota, DaAlunosAvaliadosTurma, DaAlunosTurma
' or DaAlunosProcesso), then filter it and either count distinct Number values or sum per-student
' counts. Behaviour queries limit records to the date window from DataPeriodoInicio and
' DataPeriodoFim. Those map exam-type periods onto the third period and fall back when the class's
' period has no dates.
Imports DW.Entities
Imports InovarMais.Core.Extensions.Statistical

Partial Public Class DataWareHouseTurmaDec
    Inherits WareHouse

    ''' <summary>
    ''' DaAlunosComNota is evaluated twice, once inside the numerator and once here. For example, 12
    ''' distinct students with one of the grades, 3 of whom match the qualifications, gives
    ''' Percent(3, 12).
    ''' </summary>
    Public Function PercentagemAlunosComNotaHabilitacoesPaisTurma(idTurma As String, p As PeriodsEnum, nota As String(), h As HabEnum(), habilitacaoMaisAlta As Boolean, tipo As TipoEnsino) As Double
        ' Both counts are of distinct student numbers in the same DaAlunosComNota list.
        Return Utils.Percent(ContaAlunosComNotaAnoHabilitacaoPaisTurma(idTurma, p, nota, h, habilitacaoMaisAlta, tipo), DaAlunosComNota(idTurma, p, nota, tipo).CountDistinct)
    End Function

    ''' <summary>
    ''' Keeps students who hold any of the given grades in the period and whose qualifications pass
    ''' HabInList for h. habilitacaoMaisAlta is passed through unchanged.
    ''' </summary>
    Public Function ContaAlunosComNotaAnoHabilitacaoPaisTurma(idTurma As String, p As PeriodsEnum, nota() As String, h() As HabEnum, habilitacaoMaisAlta As Boolean, tipo As TipoEnsino) As Integer
        Return ContaAlunosComHabilitacaoTurma(idTurma, DaAlunosComNota(idTurma, p, nota, tipo), h, habilitacaoMaisAlta)
    End Function

    ''' <summary>
    ''' Same qualification count as above, but taken over every evaluated student in the class
    ''' instead of only those with particular grades.
    ''' </summary>
    Public Function ContaAlunosAvaliadosComHabilitacaoTurma(idTurma As String,
                                                            h As HabEnum(), habilitacaoMaisAlta As Boolean,
                                                            p As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return ContaAlunosComHabilitacaoTurma(idTurma, DaAlunosAvaliadosTurma(idTurma, p, tipo), h, habilitacaoMaisAlta)
    End Function

    ''' <summary>
    ''' Distinct Number means a student who appears more than once in the input list still counts
    ''' once.
    ''' </summary>
    Private Function ContaAlunosComHabilitacaoTurma(idTurma As String, students As List(Of Student), h As HabEnum(), habilitacaoMaisAlta As Boolean) As Integer
        Return (From x In students
                Where HabInList(x, h, habilitacaoMaisAlta)
                Select x.Number).Distinct.Count
    End Function

    ''' <summary>
    ''' Flattens every evaluated student's rates for the period into one array, keeping only entries
    ''' that IsNumeric accepts. Students contribute as many values as they have rates.
    ''' </summary>
    Public Function NotasTurmaToDoubleArrayAlunosAvaliados(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As Double()
        Return (From x In DaAlunosAvaliadosTurma(idTurma, p, tipo) From y In x.RatesToDoubleArray(p) Where IsNumeric(y) Select y).ToArray
    End Function

    ''' <summary>
    ''' Builds a DataWareHouseApoiosDec over this warehouse and asks it for students with supports
    ''' in the class and teaching type.
    ''' </summary>
    Public Function DaAlunosComRelatoriosDeApoio(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        Dim dha As New DataWareHouseApoiosDec(Me)
        Return dha.DaAlunosComApoios(idTurma, tipo)
    End Function

    ''' <summary>
    ''' Each row is (Number, Nome, subjects). Each subject reads "Grupo - Disciplina", e.g. group A
    ''' and subject Maths give "A - Maths". CInt(s.Number) requires Number to be an integer string,
    ''' otherwise the conversion throws.
    ''' </summary>
    Public Function ShowAlunosComRelatoriosDeApoio(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Tuple(Of String, String, List(Of String)))
        Dim result As New List(Of Tuple(Of String, String, List(Of String)))
        Dim dha As New DataWareHouseApoiosDec(Me)
        For Each s In DaAlunosComRelatoriosDeApoio(idTurma, p, tipo)
            result.Add(New Tuple(Of String, String, List(Of String))(s.Number, s.Nome, dha.DaDisciplinasQueAlunoTemApoio(CInt(s.Number)).Select(Function(x) x.Grupo & " - " & x.Disciplina).ToList))
        Next
        Return result
    End Function

    ''' <summary>
    ''' A student qualifies with at least one positive behaviour inside the period window. The
    ''' window dates are recomputed for every student.
    ''' </summary>
    Public Function DaAlunosComComportamentosPositivos(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        Dim result As New List(Of Student)
        For Each s In DaAlunosAvaliadosTurma(idTurma, p, tipo)
            If s.CountComportamentosPositivos(DataPeriodoInicio(p, idTurma), DataPeriodoFim(p, idTurma)) > 0 Then result.Add(s)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Same as the positive case, but counting negative behaviours.
    ''' </summary>
    Public Function DaAlunosComComportamentosNegativos(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        Dim result As New List(Of Student)
        For Each s In DaAlunosAvaliadosTurma(idTurma, p, tipo)
            If s.CountComportamentosNegativos(DataPeriodoInicio(p, idTurma), DataPeriodoFim(p, idTurma)) > 0 Then result.Add(s)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Counts behaviours of any kind in the window, so a student appears here if either the
    ''' positive or the negative list would include them.
    ''' </summary>
    Public Function DaAlunosComComportamentos(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        Dim result As New List(Of Student)
        For Each s In DaAlunosAvaliadosTurma(idTurma, p, tipo)
            If s.CountComportamentos(DataPeriodoInicio(p, idTurma), DataPeriodoFim(p, idTurma)) > 0 Then result.Add(s)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The subject list uses the same window that selected the student.
    ''' </summary>
    Public Function ShowAlunosComComportamentos(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Tuple(Of String, String, List(Of String)))
        Dim result As New List(Of Tuple(Of String, String, List(Of String)))
        For Each s In DaAlunosComComportamentos(idTurma, p, tipo)
            result.Add(New Tuple(Of String, String, List(Of String))(s.Number, s.Nome, s.DaDisciplinasComComportamentos(DataPeriodoInicio(p, idTurma), DataPeriodoFim(p, idTurma))))
        Next
        Return result
    End Function

    Public Function ShowAlunosComComportamentosNegativos(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Tuple(Of String, String, List(Of String)))
        Dim result As New List(Of Tuple(Of String, String, List(Of String)))
        For Each s In DaAlunosComComportamentosNegativos(idTurma, p, tipo)
            result.Add(New Tuple(Of String, String, List(Of String))(s.Number, s.Nome, s.DaDisciplinasComComportamentosNegativos(DataPeriodoInicio(p, idTurma), DataPeriodoFim(p, idTurma))))
        Next
        Return result
    End Function

    Public Function ShowAlunosComComportamentosPositivos(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Tuple(Of String, String, List(Of String)))
        Dim result As New List(Of Tuple(Of String, String, List(Of String)))
        For Each s In DaAlunosComComportamentosPositivos(idTurma, p, tipo)
            result.Add(New Tuple(Of String, String, List(Of String))(s.Number, s.Nome, s.DaDisciplinasComComportamentosPositivos(DataPeriodoInicio(p, idTurma), DataPeriodoFim(p, idTurma))))
        Next
        Return result
    End Function


    ''' <summary>
    ''' The third item is the mean of the period's rates, formatted with two decimals in the current
    ''' culture. For example, rates 4, 5, 5 give 4.666… shown as "4.67".
    ''' </summary>
    Public Function ShowAlunosQuadroDeMerito(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Tuple(Of String, String, String))
        Dim result As New List(Of Tuple(Of String, String, String))
        For Each s In DaAlunosAvaliadosTurma(idTurma, p, tipo)
            If Not s.WasExcellent(p) Then Continue For
            result.Add(New Tuple(Of String, String, String)(s.Number, s.Nome, s.RatesToDoubleArray(p, False).Mean.ToString("0.00")))
        Next
        Return result
    End Function

    ''' <summary>
    ''' With moral False, the four religion/moral subject names are excluded from the mean, and the
    ''' flag also reaches WasExcellent along with the threshold nota. Exclusion works by exact name,
    ''' so a differently spelled subject still counts.
    ''' </summary>
    Public Function ShowAlunosQuadroDeMerito(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino, nota As Double, moral As Boolean) As List(Of Tuple(Of String, String, String))

        Dim result As New List(Of Tuple(Of String, String, String))
        Dim except As New List(Of String)
        If Not moral Then
            except.Add("Educação Moral e Religiosa")
            except.Add("Religião Moral Católica")
            except.Add("Religião(Moral(Outras))")
            except.Add("Educação Moral e Religiosa Evangélica")
        End If

        For Each s In DaAlunosAvaliadosTurma(idTurma, p, tipo)
            If Not s.WasExcellent(p, nota, moral) Then Continue For
            result.Add(New Tuple(Of String, String, String)(s.Number, s.Nome, s.RatesToDoubleArray(p, False, except.ToArray).Mean.ToString("0.00")))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Sums lessons given, lessons planned and absence limits over the requested periods. For
    ''' example, Dadas of 30 and 28 give 58. Only the first matching record per period is used. The
    ''' result carries p.Max as its period. If nothing matches, all totals stay zero. An empty p
    ''' makes p.Max throw, and idTurma must convert with CInt.
    ''' </summary>
    Public Function DaAulasDadas(idTurma As String, disciplina As String, p As PeriodsEnum()) As WareHouse.AulasPrevistasDadas
        Dim l As New List(Of AulasPrevistasDadas)
        Dim apd As New AulasPrevistasDadas(CInt(idTurma), disciplina, p.Max, 0, 0, 0)
        For Each i In p
            Dim f = (From x In ListaAulasPrevistasDadas
                     Where x.IDTurma = idTurma AndAlso
                              x.Disciplina = disciplina AndAlso
                              x.Periodo = i).FirstOrDefault

            If f IsNot Nothing Then l.Add(f)

        Next
        If l.Count = 0 Then Return apd
        apd.Dadas = l.Sum(Function(x) x.Dadas)
        apd.Previstas = l.Sum(Function(x) x.Previstas)
        apd.LimiteDeFaltas = l.Sum(Function(x) x.LimiteDeFaltas)
        Return apd
    End Function

    Public Function DaAlunosProcesso(listaProcessos As List(Of String)) As List(Of Student)
        ' Students are matched by Number. An empty list gives no students and so
        ' zero counts.
        Return Students.Where(Function(x) listaProcessos.Contains(x.Number)).ToList
    End Function
    ''' <summary>
    ''' Sum(Function(s) 1) is a plain count of the matching Student objects. Unlike
    ''' NumeroAlunosComNotas, it does not merge duplicate Number values.
    ''' </summary>
    Public Function ComNota(level As LevelEnum, periodo As PeriodsEnum, nota() As String, listaNumerosProcesso As List(Of String)) As Integer
        Return DaAlunosProcesso(listaNumerosProcesso).Where(Function(x) x.ComNota(periodo, level, nota)).Sum(Function(s) 1)
    End Function




    ''' <summary>
    ''' Counts listed students who have any grade at the level in the period. It is the denominator
    ''' of PercentagemNota.
    ''' </summary>
    Public Function ComNotas(level As LevelEnum, periodo As PeriodsEnum, listaNumerosProcesso As List(Of String)) As Integer
        Return DaAlunosProcesso(listaNumerosProcesso).Where(Function(x) x.ComNotas(periodo, level)).Sum(Function(s) 1)
    End Function

    ''' <summary>
    ''' Distinct-Number version of ComNotas.
    ''' </summary>
    Public Function NumeroAlunosComNotas(level As LevelEnum, periodo As PeriodsEnum, listaNumerosProcesso As List(Of String)) As Integer
        Return (From X In DaAlunosProcesso(listaNumerosProcesso) Where X.ComNotas(periodo, level) Select X.Number).Distinct.Count
    End Function
    ''' <summary>
    ''' Share of graded listed students holding one of the given grades. For example, 5 of 20 gives
    ''' Percent(5, 20).
    ''' </summary>
    Public Function PercentagemNota(level As LevelEnum, periodo As PeriodsEnum, listaNumerosProcesso As List(Of String), nota() As String) As Double
        Return Utils.Percent(ComNota(level, periodo, nota, listaNumerosProcesso), ComNotas(level, periodo, listaNumerosProcesso))
    End Function

    ''' <summary>
    ''' The numerator comes from ContaNegativasAlunosDisciplina for the same list, subject and
    ''' period.
    ''' </summary>
    Public Function PercentagemNegativasAlunos(periodo As PeriodsEnum, listaNumerosProcesso As List(Of String), disciplina As String) As Double
        Dim alunosComNotas = ContaNegativasAlunosDisciplina(listaNumerosProcesso, disciplina, periodo)
        ' The denominator counts the listed students with a grade in the subject.
        Return Utils.Percent(alunosComNotas, Students.Where(Function(x) x.Contaok(listaNumerosProcesso) AndAlso x.ContaNotas(periodo, disciplina) > 0).Count())
    End Function

    ''' <summary>
    ''' Earliest Begin across all configured periods, whatever the class. Min throws if
    ''' PeriodDatesNew is empty.
    ''' </summary>
    Private Function DataPeriodoInicioParaFaltas() As Date
        Return Year.PeriodDatesNew.Values.Select(Function(x) x.Begin).Min
    End Function

    ''' <summary>
    ''' Exam, Exam2, CIF and CFD take the third period's window. GetRealMomento then maps the period
    ''' according to the class's organisation. If that key has no dates, the latest Begin of any
    ''' period is used; with no periods at all, 1 January 1900 is returned.
    ''' </summary>
    Private Function DataPeriodoInicio(p As PeriodsEnum, idTurma As String) As Date
        If {PeriodsEnum.Exam, PeriodsEnum.Exam2, PeriodsEnum.CIF, PeriodsEnum.CFD}.Contains(p) Then p = PeriodsEnum.Third

        Dim id = GetRealMomento(GetOrganizacaoByTurma(idTurma), p)
        If Year.PeriodDatesNew.ContainsKey(id) Then
            Return Year.PeriodDatesNew(id).Begin
        ElseIf Year.PeriodDatesNew.Values.Any Then
            Return Year.PeriodDatesNew.Values.Select(Function(x) x.Begin).Max
        Else
            Return New Date(1900, 1, 1)
        End If
    End Function

    ''' <summary>
    ''' Mirrors DataPeriodoInicio with Finish. Its fallback takes the latest Finish independently,
    ''' so on fallback the two ends may come from different periods.
    ''' </summary>
    Public Function DataPeriodoFim(p As PeriodsEnum, idTurma As String) As Date
        If {PeriodsEnum.Exam, PeriodsEnum.Exam2, PeriodsEnum.CIF, PeriodsEnum.CFD}.Contains(p) Then p = PeriodsEnum.Third

        Dim id = GetRealMomento(GetOrganizacaoByTurma(idTurma), p)
        If Year.PeriodDatesNew.ContainsKey(id) Then
            Return Year.PeriodDatesNew(id).Finish
        ElseIf Year.PeriodDatesNew.Values.Any Then
            Return Year.PeriodDatesNew.Values.Select(Function(x) x.Finish).Max
        Else
            Return New Date(1900, 1, 1)
        End If
    End Function

    ''' <summary>
    ''' An unknown class id falls back to TipoOrganizacao.Periodos.
    ''' </summary>
    Private Function GetOrganizacaoByTurma(idTurma As String) As TipoOrganizacao
        Dim l As Classe = Turmas.FirstOrDefault(Function(x) x.ID = idTurma)
        If Not l Is Nothing Then Return l.Organizacao
        Return TipoOrganizacao.Periodos

    End Function

    ''' <summary>
    ''' Sums per-student counts, so a student with two matching grades adds 2, not 1.
    ''' </summary>
    Public Function ContaNotasTurmaAlunosAvaliados(idTurma As String, periodo As PeriodsEnum, notas As String(), tipo As TipoEnsino) As Integer
        Return (From x In DaAlunosAvaliadosTurma(idTurma, periodo, tipo) Select x.ContaNotas(periodo, notas)).Sum
    End Function

    ''' <summary>
    ''' Membership in lAlunos is decided by Contaok. The result counts grades in subject d, not
    ''' students.
    ''' </summary>
    Public Function ContaNotasAlunos(lAlunos As List(Of String), periodo As PeriodsEnum, d As String) As Integer
        Return (From X In Students
                Where X.Contaok(lAlunos)
              Select X.ContaNotas(periodo, d)).Sum
    End Function

    ''' <summary>
    ''' Uses all class students from DaAlunosTurma, not only evaluated ones.
    ''' </summary>
    Public Function ContaTotalNotasTurma(idTurma As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return (From x In DaAlunosTurma(idTurma, periodo, tipo) Select x.ContaTotalNotas(periodo)).Sum
    End Function

    ''' <summary>
    ''' Only students whose enrollment shows a computer but no internet.
    ''' </summary>
    Public Function ContaTotalNotasTurmaAlunosComPC(idTurma As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return (From x In DaAlunosTurma(idTurma, periodo, tipo) Where x.Matricula.HasComputer AndAlso Not x.Matricula.HasInternet Select x.ContaTotalNotas(periodo)).Sum
    End Function

    ''' <summary>
    ''' Same filter as the overload above, counting only grades in nota.
    ''' </summary>
    Public Function ContaTotalNotasTurmaAlunosComPC(idTurma As String, periodo As PeriodsEnum, nota() As String, tipo As TipoEnsino) As Integer
        Return (From x In DaAlunosTurma(idTurma, periodo, tipo) Where x.Matricula.HasComputer AndAlso Not x.Matricula.HasInternet Select x.ContaTotalNotas(periodo, nota)).Sum
    End Function

    ''' <summary>
    ''' Students with both a computer and internet. Together with the computer-only method, this
    ''' splits computer owners by internet access.
    ''' </summary>
    Public Function ContaTotalNotasTurmaAlunosComPCInternet(idTurma As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return (From x In DaAlunosTurma(idTurma, periodo, tipo) Where x.Matricula.HasComputer AndAlso x.Matricula.HasInternet Select x.ContaTotalNotas(periodo)).Sum
    End Function


End Class
