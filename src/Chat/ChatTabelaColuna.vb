' A table column: display name, key and alignment, left by default.
Namespace Chat
Public Class ChatTabelaColuna
    Public Property Nome As String
    Public Property Chave As String
    Public Property Alinhamento As String = "left"
End Class
End Namespace
