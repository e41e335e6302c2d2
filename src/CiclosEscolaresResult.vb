''' <summary>
''' Holds the current and previous cycles along with an optional message.
''' </summary>
Public Class CiclosEscolaresResult

    Public Property CicloEscolarActual As CicloEscolar
    Public Property CicloEscolarAnterior As CicloEscolar
    Public Property Mensaje As String

End Class
