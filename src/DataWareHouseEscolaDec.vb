' Answers per-school student queries over the data of an existing WareHouse, whose students, year,
' classes and planned/given lesson list the constructor takes over. The school queries start from
' DaAlunos, which maps the school to its class IDs. The other methods narrow that list by
' registration situation, gender, approval or Ase level, and the counting methods reduce it to
' distinct student numbers.
Imports DW.InovarDados
Imports InovarMais.Core.Extensions.Collections

Public Class DataWareHouseEscolaDec
    Inherits WareHouse

    ''' <summary>
    ''' Nothing here loads data, so every query sees only what the given WareHouse already holds.
    ''' </summary>
    Public Sub New(ByVal wareHouse As WareHouse)
        Me.Students = wareHouse.Students
        Me.Year = wareHouse.Year
        Me.Turmas = wareHouse.Turmas
        Me.ListaAulasPrevistasDadas = wareHouse.ListaAulasPrevistasDadas
    End Sub


    ''' <summary>
    ''' These are the situations kept by the SemMT methods; their filters build this list again for
    ''' each student.
    ''' </summary>
    Public Function GetSituacoes() As List(Of RegistrationSituationEnum)
        Return New RegistrationSituationEnum() _
               {RegistrationSituationEnum.Registred,
                RegistrationSituationEnum.Transfered,
                RegistrationSituationEnum.AnnulledRegistration,
                RegistrationSituationEnum.AdmittedToExam,
                RegistrationSituationEnum.Improvement,
                RegistrationSituationEnum.ExcludedForAbsences,
                RegistrationSituationEnum.Assistant}.ToList()
    End Function

    Public Function DaAlunos(ByVal escola As String) As List(Of Entities.Student)
        ' A student belongs to a school only through the class in its registration; a school with
        ' no classes gives an empty list.
        Dim turmas = Me.Turmas.Where(Function(x) x.Escola = escola).Select(Function(t) t.ID).ToArray()
        Return Me.Students.Where(Function(x) x.Matricula.IDClasse.IsIn(turmas)).ToList()
    End Function

    Public Function ContaAlunos(ByVal escola As String) As Integer
        ' Counts distinct numbers, so two registrations sharing one Number give a count of 1 while
        ' DaAlunos holds 2 records.
        Return Me.DaAlunos(escola).Select(Function(x) x.Number).Distinct().Count()
    End Function

    Public Function ContaAlunosSemMT(ByVal escola As String) As Integer
        Return Me.DaAlunos(escola).Where(Function(x) Me.GetSituacoes().Contains(x.Matricula.Situation)).Select(Function(x) x.Number).Distinct().Count()
    End Function

    Public Function DaAlunosSemMT(ByVal escola As String) As List(Of Entities.Student)
        Return Me.DaAlunos(escola).Where(Function(x) Me.GetSituacoes().Contains(x.Matricula.Situation)).ToList()
    End Function

    Public Function DaAlunosGenero(ByVal escola As String, ByVal genero As GenderEnum) As List(Of Entities.Student)
        Return Me.DaAlunos(escola).Where(Function(x) x.Sexo = genero).ToList()
    End Function

    Public Function ContaAlunosGenero(ByVal escola As String, ByVal genero As GenderEnum) As Integer
        Return Me.DaAlunosGenero(escola, genero).Select(Function(x) x.Number).Distinct().Count()
    End Function

    Public Function ContaAlunosGeneroSemMT(ByVal escola As String, ByVal genero As GenderEnum) As Integer
        Return Me.DaAlunosGenero(escola, genero).Where(Function(x) Me.GetSituacoes().Contains(x.Matricula.Situation)).Select(Function(x) x.Number).Distinct().Count()
    End Function

    Public Function DaAlunosRetidos(ByVal escola As String, p As PeriodsEnum) As List(Of Entities.Student)
        ' Retained students are reported only for the third period; any other period returns an
        ' empty list.
        If p <> PeriodsEnum.Third Then Return New List(Of Entities.Student)
        Return Me.DaAlunos(escola).Where(Function(x) Not x.Matricula.Aproved).ToList()
    End Function

    Public Function DaAlunosComAse(escola As String) As List(Of Entities.Student)
        Return Me.DaAlunos(escola).Where(Function(x) Not Utils.ISEmptyAse(x.Matricula.EscalaoAse)).ToList()
    End Function

    Public Function DaAlunosComSituacao(escola As String, situacao As RegistrationSituationEnum) As List(Of Entities.Student)
        Return Me.DaAlunos(escola).Where(Function(x) x.Matricula.Situation = situacao).ToList()
    End Function

    Public Function DaAlunosProcesso(listaProcessos As List(Of String)) As List(Of Entities.Student)
        ' Unlike the other queries, this one ignores the school and checks every student's Number
        ' against the given list.
        Return Me.Students.Where(Function(x) listaProcessos.Contains(x.Number)).ToList()
    End Function
End Class
