' One chat message: its role text, content and timestamp.
Namespace Chat
Public Class ChatMensagem
    Public Property Papel As String
    Public Property Conteudo As String
    Public Property Timestamp As DateTime
End Class
End Namespace
