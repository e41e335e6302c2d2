''' <summary>
''' Base class for repositories. It builds one ConsultorSQL from the connection string and shares it
''' with subclasses.
''' </summary>
Public MustInherit Class SqlRepositoryBase

    Protected ReadOnly _consultor As SqlHelper.ConsultorSQL

    Protected Sub New(connectionString As String)
        _consultor = New SqlHelper.ConsultorSQL(connectionString)
    End Sub

End Class
