' Models a parent as a Person plus education level, profession and employment-situation fields.
' Its full constructor fills the inherited Person data first, then sets the extra fields.
Namespace Entities.Parents
    Public Class Parent
        Inherits Person

        Public Property Habilitacao As HabEnum
        Public Property CodigoProfissao As String
        Public Property DesignacaoProfissao As String
        Public Property IdSituacaoEmprego As Integer


        Public Sub New()

        End Sub

        Public Sub New(name As String, gender As GenderEnum, nacionalidade As String, habilitacao As HabEnum,
                       codigoProfissao As Integer,
                       naturalidadeFregesia As String, naturalidadeConcelho As String, freguesiaResidencia As String, concelhoResidencia As String,
                       morada As String, cp4 As Integer, cp3 As Integer, nif As Integer, dataDeNascimento As Date, naturalidade As String, localidadeCP As String, freguesiaResiCodMisi As String)
            ' Passes id 0, an empty identity document and document type 0, so a parent built here
            ' has no document set.
            MyBase.New(0, name, gender, nacionalidade, naturalidadeFregesia, naturalidadeConcelho, freguesiaResidencia, concelhoResidencia, morada,
                       cp4, cp3, nif, dataDeNascimento, naturalidade, localidadeCP, "", 0, freguesiaResiCodMisi)

            Me.Habilitacao = habilitacao
            ' The profession code arrives as an integer and is kept as text, e.g. 123 becomes
            ' "123".
            Me.CodigoProfissao = codigoProfissao.ToString()
            ' Repeats the value the base constructor already stored from the same argument.
            Me.ConcelhoNat = naturalidadeConcelho


        End Sub


    End Class
End Namespace
