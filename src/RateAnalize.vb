Imports DW.Entities

''' <summary>
''' Analyses the grades of one subject enrolment.
''' </summary>
Public Class RateAnalize
    ''' <summary>
    ''' The mean of the enrolment's non-empty numeric grades, as a grade that is positive unless the
    ''' enrolment has a negative grade. With no numeric grade the classification is empty.
    ''' </summary>
    Public ReadOnly Property Media As Nota

    Public Sub New(disciplina As MatriculaDisciplina)
        Dim valores = disciplina.Evaluations.Where(Function(n) Not n.IsEmpty() AndAlso IsNumeric(n.Classification)).Select(Function(n) CDbl(n.Classification))
        Media = New Nota With {
            .Classification = If(valores.Any(), valores.Average().ToString(), Utils.EMPTY),
            .Positive = Not disciplina.IsNegative
        }
    End Sub
End Class
