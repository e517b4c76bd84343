' Describes a table: columns, rows as string-to-string dictionaries, a separate total count, and
' lists of available and optional columns.
Namespace Chat
Public Class ChatTabela
    Public Property Titulo As String
    Public Property Colunas As New List(Of ChatTabelaColuna)
    Public Property Linhas As New List(Of Dictionary(Of String, String))
    Public Property TotalLinhas As Integer
    Public Property ColunasDisponiveis As New List(Of ChatTabelaColuna)
    Public Property ColunasOpcionais As New List(Of String)
End Class
End Namespace
