''' <summary>
''' Stand-in for the MiniMapper library: fills one object per DataTable row by reflection.
''' </summary>
Public Module MiniMapper

    ''' <summary>
    ''' Sets each property whose name is a column's, ignoring case. DBNull cells keep the default.
    ''' </summary>
    Public Function MapList(Of T As New)(tabla As DataTable) As List(Of T)
        Dim lista As New List(Of T)
        For Each fila As DataRow In tabla.Rows
            Dim objeto As New T()
            For Each propiedad In GetType(T).GetProperties()
                If propiedad.CanWrite AndAlso tabla.Columns.Contains(propiedad.Name) AndAlso Not IsDBNull(fila(propiedad.Name)) Then
                    propiedad.SetValue(objeto, Convert.ChangeType(fila(propiedad.Name), propiedad.PropertyType))
                End If
            Next
            lista.Add(objeto)
        Next
        Return lista
    End Function

End Module
