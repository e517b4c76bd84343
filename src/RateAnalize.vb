Imports DW.Entities

''' <summary>
''' Analyses the grades of one subject enrolment.
''' </summary>
Public Class RateAnalize
    ''' <summary>
    ''' The mean of the enrolment's non-empty numeric grades of the period, as a grade that is
    ''' positive unless one of them is negative. With no numeric grade the classification is empty.
    ''' </summary>
    Public ReadOnly Property Media As Nota

    Public Sub New(disciplina As MatriculaDisciplina, periodo As PeriodsEnum)
        Dim notas = disciplina.Evaluations.Where(Function(n) n.Period = periodo AndAlso Not n.IsEmpty() AndAlso IsNumeric(n.Classification))
        Media = New Nota With {
            .Classification = If(notas.Any(), notas.Average(Function(n) CDbl(n.Classification)).ToString(), Utils.EMPTY),
            .Positive = notas.All(Function(n) n.Positive)
        }
    End Sub
End Class
