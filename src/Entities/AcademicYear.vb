Namespace Entities
    ''' <summary>
    ''' One school year and its term dates. PeriodDatesNew stays Nothing until set, or until
    ''' WareHouse.CheckDatesToNewStruture builds it from PeriodDates.
    ''' </summary>
    Public Class AcademicYear
        Public Property Year As Integer
        Public Property PeriodDates As New List(Of PeriodDate)
        Public Property PeriodDatesNew As Dictionary(Of PeriodsOrgEnum, PeriodDate)

        Public Class PeriodDate
            Public Property Begin As Date
            Public Property Finish As Date
        End Class
    End Class
End Namespace
