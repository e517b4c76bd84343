Imports System.Runtime.Serialization
Public Class Nota
    Public Property Period As PeriodsEnum
    Public Property PeriodOrg As PeriodsOrgEnum
    Public Property Classification As String
    Public Property Positive As Boolean
    Public Property Alinea As String

    Public Property Ordem As Integer
    Public Property Modulo As Entities.Modulo

    Public Sub New()

    End Sub

    Public Sub New(period As PeriodsEnum, periodOrg As PeriodsOrgEnum, classification As String, positive As Boolean, alinea As String)
        ' Chains to the full constructor with no module and Ordem 0, for grades not tied to a
        ' module.
        Me.New(period, periodOrg, classification, positive, alinea, Nothing, 0)
    End Sub

    Public Sub New(period As PeriodsEnum, periodOrg As PeriodsOrgEnum, classification As String, positive As Boolean, alinea As String, modulo As Entities.Modulo, ordem As Integer)
        Me.Classification = classification
        Me.Positive = positive
        Me.Alinea = alinea
        Me.Period = period
        Me.PeriodOrg = periodOrg
        Me.Modulo = modulo
        Me.Ordem = ordem
    End Sub

    ''' <summary>
    ''' Decided by ISEmptyRate alone, whatever Positive says: "0", "-1", blank text or any
    ''' number below 1 all count as empty.
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return Utils.ISEmptyRate(Classification)
    End Function

    ''' <summary>
    ''' A blank module code matches on period alone. Otherwise the grade must also carry a
    ''' module whose code is exactly equal (case-sensitive), so a grade without a module never
    ''' matches.
    ''' </summary>
    Public Function IsEqual(period As PeriodsEnum, codModulo As String) As Boolean
        If String.IsNullOrWhiteSpace(codModulo) Then
            Return Me.Period = period
        Else
            Return Me.Period = period AndAlso Me.Modulo IsNot Nothing AndAlso Me.Modulo.Codigo = codModulo
        End If
    End Function

    ''' <summary>
    ''' True when this grade is the grade nota, compared as text.
    ''' </summary>
    Public Function ReferentToTypeExam(nota As String) As Boolean
        Return Classification = nota
    End Function

    ''' <summary>
    ''' True when the grade records an absence, "F" or "Faltou" in any case, such as a missed exam.
    ''' </summary>
    Public Function IsAbsent() As Boolean
        Return {"F", "FALTOU"}.Contains(UCase(Trim(Classification)))
    End Function
End Class

Public Class Professor
    Public Property ID As Integer
    Public Property Nome As String
    Public Property NIF As String

    Public Sub New()

    End Sub

    Public Sub New(id As Integer, name As String, nif As String)
        Me.ID = id
        Me.Nome = name
        Me.NIF = nif
    End Sub

End Class

Public Class Registration

    ''' <summary>
    ''' Worked out from LevelID on every read and left out of data-contract serialization, so
    ''' only LevelID needs to be carried.
    ''' </summary>
    <IgnoreDataMember>
    Public ReadOnly Property Level As LevelEnum
        Get
            Return LevelEnum.GetLevelByID(Me.LevelID)
        End Get
    End Property

#Region "Props"

    Public Property LevelID As Integer
    Public Property Data As DateTime
    Public Property Situation As RegistrationSituationEnum
    Public Property SituationDate As DateTime
    Public Property Aproved As Boolean
    Public Property EscalaoAse As String
    Public Property Tipo As TipoEnsino
    Public Property IDClasse As String
    Public Property NEE As Boolean
    Public Property CEI As Boolean
    Public Property MISI As Boolean
    Public Property PIEF As Boolean
    Public Property PCA As Boolean
    Public Property ReduzTurma As Boolean
    Public Property UsaTransporte As Boolean
    Public Property EscalaoAbonoFamilia As Integer
    Public Property EnsinoArticulado As Boolean
    Public Property AEC As Boolean
    Public Property Ordem As Integer
    ''' <summary>
    ''' Nothing means the answer is unknown; HasComputer reads that as False.
    ''' </summary>
    Public Property HasComputerNullable As Boolean?
    Public ReadOnly Property HasComputer As Boolean
        Get
            Return HasComputerNullable.GetValueOrDefault
        End Get
    End Property
    Public Property HasInternetNullable As Boolean?
    Public ReadOnly Property HasInternet As Boolean
        Get
            Return HasInternetNullable.GetValueOrDefault
        End Get
    End Property
#End Region
    ''' <summary>
    ''' The qualification intended by the guardian (encarregado de educação), per period.
    ''' </summary>
    Public Property HabilitacoesPretendidas As New Dictionary(Of PeriodsEnum, HabEnum)

    ''' <summary>
    ''' The student this enrolment belongs to, set when it is assigned to Student.Matricula; the
    ''' grade counters below read that student's grades.
    ''' </summary>
    Friend Property Aluno As Entities.Student

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The intended qualification recorded for period p; 0, which names no member, when none is.
    ''' </summary>
    Public Function HabilitacaoPretendida(p As PeriodsEnum) As HabEnum
        Dim h As HabEnum
        HabilitacoesPretendidas.TryGetValue(p, h)
        Return h
    End Function

    ''' <summary>
    ''' The latest of the three periods in which the student has a grade; First when there is none.
    ''' </summary>
    Public Function GetCurrentDefinitivePeriod() As PeriodsEnum
        Dim periodos = {PeriodsEnum.Third, PeriodsEnum.Second}
        Return periodos.FirstOrDefault(Function(p) Aluno.CountRatesAluno(p) > 0, PeriodsEnum.First)
    End Function

    ''' <summary>
    ''' The number of the student's negative numeric grades in period p.
    ''' </summary>
    Public Function GetNegativaNumber(p As PeriodsEnum) As Integer
        Return Aluno.GetNegativas(p).Count(Function(n) IsNumeric(n.Classification))
    End Function

    Public Function GetPositivaNumber(p As PeriodsEnum) As Integer
        Return Aluno.GetPositivas(p).Count(Function(n) IsNumeric(n.Classification))
    End Function

    ''' <summary>
    ''' The number of the student's negative grades in period p that are not numeric (qualitative).
    ''' </summary>
    Public Function GetNegativaString(p As PeriodsEnum) As Integer
        Return Aluno.GetNegativas(p).Count(Function(n) Not IsNumeric(n.Classification))
    End Function

    ''' <summary>
    ''' Every property not taken here keeps its default value and has to be set afterwards.
    ''' </summary>
    Public Sub New(situation As RegistrationSituationEnum, situationDate As DateTime, data As DateTime, idClass As String, tipo As TipoEnsino, studentLevelId As Integer, aproved As Boolean, nee As Boolean, cei As Boolean, redutor As Boolean)
        Me.ReduzTurma = redutor
        Me.IDClasse = idClass
        Me.LevelID = studentLevelId
        Me.Situation = situation
        Me.SituationDate = situationDate
        Me.Aproved = aproved
        Me.Data = data
        Me.NEE = nee
        Me.Tipo = tipo
        Me.CEI = cei
    End Sub
End Class
