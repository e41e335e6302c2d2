''' <summary>
''' Stand-in for the SqlHelper library, which runs commands on SQL Server. This one runs them on
''' PostgreSQL through Npgsql, turning the T-SQL forms that the library's SQL uses into PostgreSQL's.
''' </summary>
Namespace SqlHelper

    Public Module Enumeradores

        Public Enum TipoResultado
            DataTable
            DataSet
        End Enum

    End Module

    Public Class ConsultorSQL

        Private ReadOnly _connectionString As String

        Public Sub New(connectionString As String)
            _connectionString = connectionString
        End Sub

        ''' <summary>
        ''' Runs a query, or a procedure by its name, and returns the first result set as a DataTable
        ''' or every result set as a DataSet.
        ''' </summary>
        Public Function Ejecutar(texto As String, esProcedimiento As Boolean, tipoResultado As TipoResultado, parametros As Dictionary(Of String, Object)) As Object
            If esProcedimiento Then
                ' A procedure is a function of the same name, called with named arguments.
                texto = $"SELECT * FROM {texto}({String.Join(", ", parametros.Keys.Select(Function(p) $"{p.TrimStart("@"c)} => {p}"))})"
            Else
                Dim top As Match = Regex.Match(texto, "\bTOP\s+(\d+)\s", RegexOptions.IgnoreCase)
                If top.Success Then texto = texto.Remove(top.Index, top.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(1).Value
                texto = Regex.Replace(texto, "\bOUTER\s+APPLY\s+(.+?\))\s+(\w+)", "LEFT JOIN LATERAL $1 $2 ON TRUE", RegexOptions.IgnoreCase)
            End If

            Dim resultado As New DataSet()
            Using conexion As New NpgsqlConnection(_connectionString)
                conexion.Open()
                Using transaccion As NpgsqlTransaction = conexion.BeginTransaction(), comando As New NpgsqlCommand(texto, conexion, transaccion)
                    For Each parametro In parametros
                        ' Booleans go as 1 and 0, like SQL Server's bit.
                        comando.Parameters.AddWithValue(parametro.Key, If(TypeOf parametro.Value Is Boolean, If(CBool(parametro.Value), 1, 0), parametro.Value))
                    Next

                    ' A procedure with several result sets returns one refcursor for each.
                    Dim cursores As New List(Of String)
                    Using lector As NpgsqlDataReader = comando.ExecuteReader()
                        If lector.FieldCount = 1 AndAlso lector.GetDataTypeName(0) = "refcursor" Then
                            While lector.Read()
                                cursores.Add(lector.GetString(0))
                            End While
                        Else
                            resultado.Tables.Add().Load(lector)
                        End If
                    End Using
                    For Each cursor As String In cursores
                        Using fetch As New NpgsqlCommand($"FETCH ALL FROM ""{cursor.Replace("""", """""")}""", conexion, transaccion), lector As NpgsqlDataReader = fetch.ExecuteReader()
                            resultado.Tables.Add().Load(lector)
                        End Using
                    Next
                    transaccion.Commit()
                End Using
            End Using

            If tipoResultado = Enumeradores.TipoResultado.DataSet Then Return resultado
            Return resultado.Tables(0)
        End Function

    End Class

End Namespace
