' Holds a file as raw bytes with its name, content type and format.
Namespace Chat
Public Class ChatFicheiro
    Public Property NomeFicheiro As String
    Public Property Conteudo As Byte()
    Public Property ContentType As String
    Public Property Formato As String  ' "xlsx" ou "csv"
End Class
End Namespace
