' Computes per-class evaluation statistics: grade distributions, means, counts of positive grades
' and of grades given, pass and retention counts, and registration-situation lists and
' percentages. Most methods start from a student list returned by DaAlunosTurma, with or without a
' period, or by its evaluated and non-evaluated filters, and narrow it with LINQ before counting,
' averaging with Mean or dividing with Utils.Percent. Count methods feed the percentage methods,
' so the numerator and denominator of a percentage come from the same filters. This part declares
' no fields and shares no state between calls.
Imports DW.Entities
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Statistical

Partial Public Class DataWareHouseTurmaDec
    Inherits WareHouse

    ''' <summary>
    ''' Builds a frequency table of non-empty grade strings, then reports either one percentage per
    ''' group in notasPorGupo or one per distinct grade. For example, with counts
    ''' {"2":1,"3":2,"4":1} the total is 4, so a group {"3","4"} gets Utils.Percent(3,4), and
    ''' without groups "3" gets Utils.Percent(2,4). Grades that belong to no group still count in
    ''' the total, so group percentages can add up to less than the whole.
    ''' </summary>
    Public Function PercentagemNotaTurmaDisciplinaDicionario(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino, notasPorGupo As Dictionary(Of String, List(Of String))) As Dictionary(Of String, Double)


        Dim toReturn As New Dictionary(Of String, Double)
        Dim reportDataRaw As New Dictionary(Of String, Integer)


        ' Feteching data from persistence

        For Each at As Student In Me.DaAlunosTurma(idTurma, If(periodo > PeriodsEnum.Third, PeriodsEnum.Third, periodo), tipo)

            ' For any period above Third the roster of Third is used, but the grade is still read
            ' for the requested period.
            Dim nota As String = at.GetDisciplineRateString(periodo, disciplina)

            ' Empty grades are left out of both the table and the total, so students without a
            ' grade do not lower any percentage.
            If Not Utils.ISEmptyRate(nota) Then
                reportDataRaw(nota) = reportDataRaw.Try(nota, 0) + 1
            End If

        Next
        ' The denominator is the number of non-empty grades, not the number of students.
        Dim total As Integer = reportDataRaw.Sum(Function(x) x.Value)

        If notasPorGupo.Count > 0 Then
            For Each g As KeyValuePair(Of String, List(Of String)) In notasPorGupo

                ' A grade listed in two groups counts toward both groups.
                Dim acumulador As Integer = reportDataRaw.Where(Function(x) g.Value.Contains(x.Key)).Sum(Function(x) x.Value)
                toReturn(g.Key) = Utils.Percent(acumulador, total)
            Next

        Else
            For Each g As KeyValuePair(Of String, Integer) In reportDataRaw
                toReturn(g.Key) = Utils.Percent(g.Value, total)
            Next
        End If

        Return toReturn
    End Function

    ''' <summary>
    ''' This method and DaAlunosNaoAvaliadosTurma split the same roster by IsEvaluated(p), so
    ''' together they cover each student exactly once.
    ''' </summary>
    Public Function DaAlunosAvaliadosTurma(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        Return Me.DaAlunosTurma(idTurma, p, tipo).
            Where(Function(a As Student) a.IsEvaluated(p)).ToList

    End Function

    Public Function DaAlunosNaoAvaliadosTurma(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        Return Me.DaAlunosTurma(idTurma, p, tipo).
            Where(Function(a As Student) Not a.IsEvaluated(p)).ToList

    End Function

    Public Function DaAlunosTransitaoAvaliadosTurma(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        ' Transition is only decided from Third onward. Earlier periods give an empty list, so the
        ' dependent counts are 0 and the percentages become Utils.Percent(0,0).
        If p < PeriodsEnum.Third Then
            Return New List(Of Student)
        End If

        Return Me.DaAlunosAvaliadosTurma(idTurma, p, tipo).
            Where(Function(x) x.Matricula.Aproved).ToList()

    End Function

    Public Function ContaAlunosTransitaoAvaliadosTurma(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return Me.DaAlunosTransitaoAvaliadosTurma(idTurma, p, tipo).Count

    End Function

    Public Function ContaAlunosTransitaoAvaliadosTurmaGenero(idTurma As String, p As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Integer
        Return DaAlunosTransitaoAvaliadosTurma(idTurma, p, tipo).Where(Function(x) x.Sexo = g).Count

    End Function

    Public Function PercentagemAlunosTransitaoAvaliadosTurmaGenero(idTurma As String, p As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Double
        ' The denominator is all evaluated students who transition, not all students of that
        ' gender. With 10 transitioning and 4 of them of gender g, the result is
        ' Utils.Percent(4,10).
        Return Utils.Percent(Me.ContaAlunosTransitaoAvaliadosTurmaGenero(idTurma, p, g, tipo), Me.ContaAlunosTransitaoAvaliadosTurma(idTurma, p, tipo))

    End Function

    Public Function DaAlunosRetidoAvaliadosTurma(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Student)
        ' This uses the same period cut-off as the transition list, so retained and transitioning
        ' students only appear from Third onward.
        If p < PeriodsEnum.Third Then
            Return New List(Of Student)
        End If

        Return Me.DaAlunosAvaliadosTurma(idTurma, p, tipo).
            Where(Function(x) Not x.Matricula.Aproved).ToList()

    End Function

    Public Function ContaAlunosRetidoAvaliadosTurma(idTurma As String, p As PeriodsEnum, tipo As TipoEnsino) As Integer
        Return Me.DaAlunosRetidoAvaliadosTurma(idTurma, p, tipo).Count

    End Function

    Public Function ContaAlunosRetidoAvaliadosTurmaGenero(idTurma As String, p As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Integer
        Return DaAlunosRetidoAvaliadosTurma(idTurma, p, tipo).Where(Function(x) x.Sexo = g).Count

    End Function

    Public Function PercentagemAlunosRetidosAvaliadosTurmaGenero(idTurma As String, p As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Double
        ' The share is taken within the retained students. With 5 retained and 2 of gender g, the
        ' result is Utils.Percent(2,5).
        Return Utils.Percent(Me.ContaAlunosRetidoAvaliadosTurmaGenero(idTurma, p, g, tipo), Me.ContaAlunosRetidoAvaliadosTurma(idTurma, p, tipo))

    End Function

    ''' <summary>
    ''' This uses the overload without a period, so it matches the registration's current situation
    ''' whatever the period.
    ''' </summary>
    Public Function DAAlunosTurmaComSituacao(idTurma As String, sit As RegistrationSituationEnum, tipo As TipoEnsino) As List(Of Student)
        Return Me.DaAlunosTurma(idTurma, tipo).
            Where(Function(a As Student) a.Matricula.Situation = sit).ToList()

    End Function

    Public Function ContaAlunosTurmaComSituacao(idTurma As String, sit As RegistrationSituationEnum, tipo As TipoEnsino) As Integer
        Return Me.DAAlunosTurmaComSituacao(idTurma, sit, tipo).Count

    End Function

    Public Function ContaAlunosTurmaComSituacaoGenero(idTurma As String, sit As RegistrationSituationEnum, tipo As TipoEnsino, g As GenderEnum) As Integer
        Return Me.DAAlunosTurmaComSituacao(idTurma, sit, tipo).
            Where(Function(x) x.Sexo = g).Count()

    End Function

    Public Function PercentagemAlunosTurmaComSituacao(idTurma As String, sit As RegistrationSituationEnum, tipo As TipoEnsino) As Double
        ' The denominator is the whole class roster from ContaAlunosTurma.
        Return Utils.Percent(Me.ContaAlunosTurmaComSituacao(idTurma, sit, tipo), Me.ContaAlunosTurma(idTurma, tipo))

    End Function

    Public Function PercentagemAlunosTurmaComSituacaoGenero(idTurma As String, sit As RegistrationSituationEnum, tipo As TipoEnsino, g As GenderEnum) As Double
        ' The denominator is only the students with that situation, giving the gender share within
        ' the situation.
        Return Utils.Percent(Me.ContaAlunosTurmaComSituacaoGenero(idTurma, sit, tipo, g), Me.ContaAlunosTurmaComSituacao(idTurma, sit, tipo))

    End Function

    Public Function MostraAlunosComSituacaoMatricula(idTurma As String, s() As RegistrationSituationEnum, p As PeriodsEnum, tipo As TipoEnsino) As List(Of Tuple(Of String, String, String))
        Dim toReturn As New List(Of Tuple(Of String, String, String))

        For Each at As Student In Me.DaAlunosTurma(idTurma, tipo)

            ' A student is listed only if the situation was recorded on or before the period's end
            ' date and is one of the requested situations. Later changes are therefore hidden from
            ' earlier periods.
            If Me.DataPeriodoFim(p, idTurma) >= at.Matricula.SituationDate AndAlso s.Contains(at.Matricula.Situation) Then
                toReturn.Add(New Tuple(Of String, String, String)(at.Number, at.Nome, at.Matricula.SituationDate.To_ddmmyyyy_ZeroPadded))
            End If
        Next

        Return toReturn

    End Function

    ''' <summary>
    ''' Only numeric grades are counted. The list is filled only to be counted.
    ''' </summary>
    Private Function ContaNotasTurmaDisciplinaQuantitativas(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer
        Dim rates As New List(Of Double)

        For Each student As Student In Me.DaAlunosTurma(idTurma, periodo, tipo)

            Dim rate As String = student.GetDisciplineRateString(periodo, disciplina)

            If IsNumeric(rate) Then
                rates.Add(CDbl(rate))
            End If


        Next
        Return rates.Count
    End Function

    ''' <summary>
    ''' Grades that IsNumeric rejects are skipped. After conversion, values of zero or below are
    ''' dropped, so they never reach the mean.
    ''' </summary>
    Public Function NotasTurmaDisciplinaToDoubleArray(idTurma As String, p As PeriodsEnum, disciplina As String, tipo As TipoEnsino) As Double()
        Dim toTemp As New List(Of Double)

        For Each a As Student In Me.DaAlunosTurma(idTurma, p, tipo)
            Dim nota As String = a.GetDisciplineRateString(p, disciplina)
            If IsNumeric(nota) Then
                toTemp.Add(CDbl(nota))
            End If
        Next

        Return toTemp.Where(Function(x) x > 0).ToArray()
    End Function

    ''' <summary>
    ''' This is the same filtering as NotasTurmaDisciplinaToDoubleArray, but only evaluated students
    ''' are included.
    ''' </summary>
    Public Function NotasTurmaDisciplinaToDoubleArrayAlunosAvaliados(idTurma As String, p As PeriodsEnum, disciplina As String, tipo As TipoEnsino) As Double()
        Dim toTemp As New List(Of Double)

        For Each a As Student In Me.DaAlunosAvaliadosTurma(idTurma, p, tipo)
            Dim nota As String = a.GetDisciplineRateString(p, disciplina)
            If IsNumeric(nota) Then
                toTemp.Add(CDbl(nota))
            End If
        Next

        Return toTemp.Where(Function(x) x > 0).ToArray()
    End Function

    ''' <summary>
    ''' Raw grade strings are kept without filtering, so empty or non-numeric grades appear too, one
    ''' entry per evaluated student.
    ''' </summary>
    Public Function NotasTurmaDisciplinaToStringArrayAlunosAvaliados(idTurma As String, p As PeriodsEnum, disciplina As String, tipo As TipoEnsino) As String()
        Dim toTemp As New List(Of String)

        For Each a As Student In Me.DaAlunosAvaliadosTurma(idTurma, p, tipo)
            Dim nota As String = a.GetDisciplineRateString(p, disciplina)
            toTemp.Add(nota)
        Next

        Return toTemp.ToArray
    End Function

    Public Function MediaTurmaDisciplina(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Double
        ' The average uses only positive numeric grades, so a class with no such grade passes an
        ' empty array to Mean.
        Return NotasTurmaDisciplinaToDoubleArray(idTurma, periodo, disciplina, tipo).Mean
    End Function

    Public Function MediaTurmaDisciplinaAlunosAvaliados(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Double
        Return NotasTurmaDisciplinaToDoubleArrayAlunosAvaliados(idTurma, periodo, disciplina, tipo).Mean
    End Function

    ''' <summary>
    ''' Averages the CIF grade of each student who has the discipline, a CIF evaluation and a
    ''' numeric classification. Students failing any of these checks are skipped rather than counted
    ''' as zero.
    ''' </summary>
    Public Function MediaCifTurma(idTurma As String, disciplina As String, tipo As TipoEnsino) As Double
        Dim temp As New List(Of Double)

        For Each a As Student In Me.DaAlunosTurma(idTurma, tipo)
            ' Only the first registration record with this discipline code is used.
            Dim discplinaMatricula As MatriculaDisciplina = a.Disciplinas.FirstOrDefault(Function(x) x.Cod = disciplina)

            If discplinaMatricula Is Nothing Then
                Continue For
            End If

            Dim notaCif As Nota = discplinaMatricula.Evaluations.FirstOrDefault(Function(x) x.Period = PeriodsEnum.CIF)

            If notaCif Is Nothing Then
                Continue For
            End If

            If Not IsNumeric(notaCif.Classification) Then
                Continue For
            End If

            temp.Add(CDbl(notaCif.Classification))

        Next

        Return temp.Mean
    End Function

    Public Function MediaTurmaGenero(idTurma As String, periodo As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Double

        ' All grades of all students of the gender are pooled into one mean, so students with more
        ' grades weigh more.
        Return Me.DaAlunosTurmaGenero(idTurma, g, tipo).SelectMany(Function(x) x.GetRates(periodo, tipo)).Mean

    End Function

    Public Function PercentagemSucessoTurmaGeneroAlunosAvaliados(idTurma As String, periodo As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Double
        Dim tmpAlunos As List(Of Student) = DaAlunosTurmaGeneroComSituacaoMatricula(idTurma, g, periodo, tipo)

        ' The ratio is successful grades to evaluated grades across the selected students. Three
        ' students with 5 evaluated grades each and 12 successes give Utils.Percent(12,15).
        Dim qtSucesso As Integer = tmpAlunos.SelectMany(Function(x) x.GetSuccessRates(periodo)).Count
        Dim qtNota As Integer = tmpAlunos.SelectMany(Function(x) x.GetSuccessRatesEval(periodo)).Count


        Return Utils.Percent(qtSucesso, qtNota)
    End Function

    Public Function MediaTurmaGeneroAlunosAvaliados(idTurma As String, periodo As PeriodsEnum, g As GenderEnum, tipo As TipoEnsino) As Double
        Return Me.DaAlunosTurmaGeneroComSituacaoMatricula(idTurma, g, periodo, tipo).SelectMany(Function(x) x.GetRatesEvaluated(periodo, tipo)).Mean
    End Function

    ''' <summary>
    ''' Maps each distinct non-empty grade seen in any of the periods to a list holding that grade
    ''' alone. The result fits the grouping argument of PercentagemNotaTurmaDisciplinaDicionario and
    ''' gives one group per grade.
    ''' </summary>
    Public Function MergeNotasTurma(idTurma As String, periodos As PeriodsEnum(), tipo As TipoEnsino) As Dictionary(Of String, List(Of String))
        Dim toReturn As New Dictionary(Of String, List(Of String))

        For Each p As PeriodsEnum In periodos
            Dim temp As List(Of String) = Me.DaAlunosTurma(idTurma, p, tipo).SelectMany(Function(x) x.GetRates(p, tipo)).Distinct.Where(Function(x) Not Utils.ISEmptyRate(x)).OrderBy(Function(x) x).ToList


            For Each t As String In temp

                If toReturn.ContainsKey(t) Then
                    ' Key and value are the same grade, so this check only stops the list from
                    ' holding the grade twice.
                    If Not toReturn(t).Contains(t) Then
                        toReturn(t).Add(t)
                    End If
                Else
                    toReturn(t) = {t}.ToList
                End If
            Next
        Next

        Return toReturn
    End Function

    Public Function ContaPositivasTurmaDisciplina(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Double
        ' Counts students with a positive grade, not grades, although the result is returned as
        ' Double.
        Return Me.DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.IsPositiveRate(periodo, disciplina)).Count()
    End Function

    Public Function ContaPositivasTurmaDisciplinaNivelAluno(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino, nivel As LevelEnum) As Double
        Return Me.DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.IsPositiveRate(periodo, disciplina, nivel)).Count()
    End Function

    Public Function ContaPositivasTurma(idTurma As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer

        ' Each student adds their positive grades across all disciplines for the period.
        Return Me.DaAlunosTurma(idTurma, periodo, tipo).Sum(Function(x) x.GetNumberPositiveRates(periodo))

    End Function

    Public Function ContaExamesTurma(idTurma As String, disciplina As String, tipo As TipoEnsino) As Integer
        Dim exames As Integer = 0

        For Each m As Student In Me.DaAlunosTurma(idTurma, tipo)

            ' Evaluations from every registration record with this code are flattened together,
            ' and the first exam found is used.
            Dim notaExame As Nota = m.Disciplinas.Where(Function(x) x.Cod = disciplina).SelectMany(Function(x) x.Evaluations).FirstOrDefault(Function(x) x.Period = PeriodsEnum.Exam)

            If notaExame Is Nothing Then
                Continue For
            End If

            ' An exam record with an empty grade does not count as an exam taken.
            If notaExame.IsEmpty Then
                Continue For
            End If

            exames += 1
        Next

        Return exames
    End Function

    Public Function ContaTotalNotasTurmaDisciplina(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer
        ' Sums each student's RatesCount for the discipline and period, giving the number of
        ' grades given rather than the number of students.
        Return Me.DaAlunosTurma(idTurma, periodo, tipo).Sum(Function(x) x.RatesCount(periodo, disciplina))
    End Function

    Public Function ContaTotalNotasTurmaDisciplinaPrimeiroCiclo(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino, nivel As LevelEnum) As Integer
        ' Only students whose Nivel equals the given level contribute to the count.
        Return Me.DaAlunosTurma(idTurma, periodo, tipo).Where(Function(x) x.Nivel = nivel).Sum(Function(x) x.RatesCount(periodo, disciplina))
    End Function

    Public Function ContaTotalNotasTurmaDisciplinaAlunosAvaliados(idTurma As String, disciplina As String, periodo As PeriodsEnum, tipo As TipoEnsino) As Integer
        ' This is the same sum, restricted to students evaluated in the period.
        Return Me.DaAlunosAvaliadosTurma(idTurma, periodo, tipo).Sum(Function(x) x.RatesCount(periodo, disciplina))
    End Function

End Class
