' Holds the personal, birthplace, residence, postal and identity data that Parent inherits. The
' parameterless constructor leaves every property at its default. The full constructor copies each
' argument into the matching property, one assignment per field.
Namespace Entities
    Public Class Person
        Public Property Id As Integer
        Public Property Nome As String
        Public Property Sexo As GenderEnum
        Public Property Nacionalidade As String
        Public Property Naturalidade As String
        Public Property FreguesiaNat As String
        Public Property ConcelhoNat As String
        Public Property FreguesiaResi As String
        Public Property FreguesiaResiCodMisi As String
        Public Property ConcelhoResi As String
        Public Property Morada As String
        ''' <summary>
        ''' The postal code is split into two integers, CP4 and CP3. As numbers they keep no leading
        ''' zeros, so 0123 is stored as 123.
        ''' </summary>
        Public Property CP4 As Integer
        Public Property CP3 As Integer
        Public Property LocalidadeCP As String
        Public Property Nif As Integer
        Public Property Nascimento As Date
        Public Property DocIdent As String
        Public Property IdTipoDocIdent As Integer
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Parameters are not in the order the properties are declared; for example, nif comes
        ''' before dataNascimento and naturalidade is near the end. Callers must follow this
        ''' signature, not the property list.
        ''' </summary>
        Public Sub New(id As Integer, name As String, gender As GenderEnum, nacionalidade As String, freguesiaNaturalidade As String, concelhoNaturalidade As String, freguesiaResidencia As String, concelhoResidencia As String, morada As String, cp4 As Integer, cp3 As Integer, nif As Integer, dataNascimento As Date, naturalidade As String, localidadeCP As String, docIdent As String, tipoDoc As Integer, freguesiaResiCodMisi As String)
            Me.Id = id
            Me.Nome = name
            Me.Sexo = gender
            Me.Nacionalidade = nacionalidade
            Me.FreguesiaNat = freguesiaNaturalidade
            Me.ConcelhoNat = concelhoNaturalidade
            Me.FreguesiaResi = freguesiaResidencia
            Me.ConcelhoResi = concelhoResidencia
            Me.Morada = morada
            Me.CP4 = cp4
            Me.CP3 = cp3
            Me.Nif = nif
            Me.Nascimento = dataNascimento
            Me.Naturalidade = naturalidade
            Me.LocalidadeCP = localidadeCP
            Me.DocIdent = docIdent
            Me.IdTipoDocIdent = tipoDoc
            Me.FreguesiaResiCodMisi = freguesiaResiCodMisi
        End Sub

    End Class
End Namespace
