''' <summary>
''' Pairs one CicloEscolar with an optional message.
''' </summary>
Public Class CicloEscolarResult

    Public Property CicloEscolar As CicloEscolar
    Public Property Mensaje As String

End Class
