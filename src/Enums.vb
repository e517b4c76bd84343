Imports System.Data.SqlTypes

Public Enum PeriodsOrgEnum
    None = 1000
    First = 1001
    Second = 1002
    Third = 1003
    ''' <summary>
    ''' Exam, Exam2, CIF and CFD keep their PeriodsEnum numbers, while the other members sit
    ''' above 1000, so First is 1001 here but 1 in PeriodsEnum.
    ''' </summary>
    Exam = 4
    Exam2 = 5
    CIF = 6
    CFD = 7
    S1 = 1008
    S2 = 1009
    T1 = 1010
    T2 = 1011
    T3 = 1012
    T4 = 1013
End Enum

Public Enum PeriodsEnum
    First = 1
    Second = 2
    Third = 3
    ''' <summary>
    ''' Final and secondCiclo stand for Third: the first period with a pass or retain outcome.
    ''' </summary>
    Final = 3
    secondCiclo = 3
    Exam = 4
    Exam2 = 5
    CIF = 6
    CFD = 7
    Fourth = 8

End Enum

Public Enum RegistrationSituationEnum
    Registred = 0 ' as I-Inscrito
    AnnulledRegistration = 1
    Transfered = 2
    ExcludedForAbsences = 3
    DoNotAttend = 4
    AdmittedToExam = 5
    ChangedClass = 6
    Improvement = 7
    Assistant = 8
    Aproved = 9
    Reproved = 10
    Abandonment = 11
    Deceased = 12

End Enum

Public Enum AbsenceTypeEnum
    I = 0
    J = 1
    D = 2
    M = 3
    P = 4
End Enum

Public Enum LimiteFaltasTipo
    Nenhum = 0
    AtingiuMetade = 1
    UltrapassouMetade = 2
    AtingiuLimite = 3
    UltrapassouLimite = 4
    AtingiuUltrapassouLimite = 5
    AtingiuUltrapassouMetade = 6
End Enum

Public Enum GenderEnum
    Male = 0
    Female = 1
    Other = 2
End Enum

''' <summary>
''' Habilitação - Nível de estudos mais elevado que o aluno concluiu
''' Valores alinhadas com a Seguranca Social
''' Exemplo de Valores ( 6 - Ensino Secundário )
''' </summary>
Public Enum HabEnum
    ''' <summary>
    ''' An unassigned HabEnum is 0, which names no member.
    ''' </summary>
    Doutoramento = 1
    Mestrado = 2
    Licenciatura = 3
    Bacharelato = 4
    PosGraduacao = 5
    Secundario = 6
    BasicoTerceiroCiclo = 7
    BasicoSegundoCiclo = 8
    BasicoPrimeiroCiclo = 9
    SemHabilitacoes = 10
    FormacaoDesconhecida = 98
    Outra = 99
End Enum

Public Enum RateEnum
    ''' <summary>
    ''' Without explicit values, Negative is 0, Positive 1 and Empty 2, so an unassigned
    ''' RateEnum reads as Negative, not Empty.
    ''' </summary>
    Negative
    Positive
    Empty
End Enum

Public Enum TipoEnsino
    ''' <summary>
    ''' An unassigned TipoEnsino is 0, which names no member.
    ''' </summary>
    Regular = 1
    Profissional = 2
    Efa = 3
    Recorrente = 4
End Enum

Public Enum TipoOrganizacao
    ''' <summary>
    ''' Members number 0 to 2, so an unassigned value reads as Periodos.
    ''' </summary>
    Periodos
    Semestres
    Trimestes
End Enum
