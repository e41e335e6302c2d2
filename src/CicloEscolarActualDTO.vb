''' <summary>
''' Row of the current and previous term. Actual marks the current one.
''' </summary>
Friend Class CicloEscolarActualDTO
    Inherits CicloEscolarDTO

    Public Property Actual As Boolean

End Class
