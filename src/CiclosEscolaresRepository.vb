''' <summary>
''' Builds the SQL text. Every caller value is passed as a parameter and never concatenated into the
''' text.
''' </summary>
Friend Class CiclosEscolaresRepository
    Inherits SqlRepositoryBase

    ''' <summary>
    ''' The repository keeps no state of its own. The connection string goes unchanged to
    ''' SqlRepositoryBase, and every method below sends its text through _consultor with a
    ''' name-to-value parameter dictionary.
    ''' </summary>
    Public Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' Intersemester rows are excluded, so intersemester data arrives only through
    ''' fn_obtenerIntersemestral.
    ''' </summary>
    Friend Function GetCicloEscolarLimite(ciclo As String, idTipoPeriodo As Integer, ultimo As Boolean) As DataTable
        ' Only one CASE gives values on each call, and the other is NULL for every row. With
        ' orders 1 and 2, True returns 2 and False returns 1.
        Dim sQuery As String = "SELECT TOP 1 
                                    CE.clave_ciclo_escolar 
                                    ,DP.periodo
                                    ,CE.ciclo_meses
                                    ,DP.mesInicio
                                    ,DP.mesFin
                                    ,DP.clave_tipo_periodo
                                	,I.periodo_intersemestral
                                	,I.ciclo_meses_intersemestral
                                	,I.mes_inicio_intersemestral
                                	,I.mes_fin_intersemestral
                                FROM CiclosEscolares CE
                                INNER JOIN DetallesPeriodos DP ON DP.periodo = CE.periodo
                                OUTER APPLY dbo.fn_obtenerIntersemestral(CE.clave_ciclo_escolar,DP.orden,DP.clave_tipo_periodo) I
                                WHERE 
                                    CE.clave_ciclo_escolar = @ciclo
                                	AND DP.intersemestral = 0
                                    AND DP.clave_tipo_periodo = @tipoPeriodo
                                ORDER BY  
                                	CASE WHEN @ultimo = 1 THEN DP.orden END DESC,
                                    CASE WHEN @ultimo = 0 THEN DP.orden END ASC;
                                "

        ' The keys must match the @ names in the query text exactly. @ultimo drives both ORDER BY
        ' CASE expressions, so it alone decides first or last. For example, regular terms with
        ' orders 1, 2 and 3 give order 3 when ultimo is True and order 1 when it is False. An
        ' unknown ciclo or tipoPeriodo matches no rows.
        Dim parameters As New Dictionary(Of String, Object)
        parameters.Add("@ciclo", ciclo)
        parameters.Add("@tipoPeriodo", idTipoPeriodo)
        parameters.Add("@ultimo", ultimo)

        ' False means the text is a query. Stored procedure calls pass True.
        Return _consultor.Ejecutar(sQuery, False, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)
    End Function

    ''' <summary>
    ''' Returns the same ten columns as GetCicloEscolarLimite and UltimoCicloRegistradoDT, so
    ''' callers can read a row from any of the three the same way. Here the term is chosen by name
    ''' rather than by order.
    ''' </summary>
    Friend Function GetCicloBD(ciclo As String, periodo As String) As DataTable
        ' No intersemester filter and no ORDER BY are applied, so the exact CE.periodo match
        ' decides which row is returned.
        Dim queryText As String = "SELECT TOP 1 
                                    CE.clave_ciclo_escolar 
                                    ,DP.periodo
                                    ,CE.ciclo_meses
                                    ,DP.mesInicio
                                    ,DP.mesFin
                                    ,DP.clave_tipo_periodo
	                                ,I.periodo_intersemestral
	                                ,I.ciclo_meses_intersemestral
	                                ,I.mes_inicio_intersemestral
	                                ,I.mes_fin_intersemestral
                                FROM CiclosEscolares CE
                                INNER JOIN DetallesPeriodos DP ON DP.periodo = CE.periodo
                                OUTER APPLY dbo.fn_obtenerIntersemestral(CE.clave_ciclo_escolar,DP.orden,DP.clave_tipo_periodo) I
                                WHERE 
                                    CE.clave_ciclo_escolar = @ciclo
                                    AND CE.periodo = @periodo"

        ' If DetallesPeriodos holds more than one row with the same periodo, TOP 1 without ORDER
        ' BY leaves the choice among them to the database engine.
        Dim parameters As New Dictionary(Of String, Object)
        parameters.Add("@ciclo", ciclo)
        parameters.Add("@periodo", periodo)

        ' OUTER APPLY keeps the row even when fn_obtenerIntersemestral returns nothing for it. The
        ' four intersemestral columns can therefore be NULL, and callers must test them before
        ' converting.
        Return _consultor.Ejecutar(queryText, False, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)
    End Function

    ''' <summary>
    ''' The term type and the date are passed straight to the stored procedure. The procedure, not
    ''' this code, decides which cycles come back for that date.
    ''' </summary>
    Friend Function RetornaCicloActualYAnterior(idTipoPeriodo As Integer, fecha As Date) As DataSet
        Dim procedimiento As String = "RetornaCicloActualYAnterior"

        ' ObtenerProcesoVigente asks for the second result set, which the query layer reads as the
        ' vigente term.
        Dim parameters As New Dictionary(Of String, Object) From {
            {"@TipoPeriodo", idTipoPeriodo},
            {"@fecha", fecha},
            {"@ObtenerProcesoVigente", True}
        }

        ' A DataSet is used because the procedure returns two tables.
        Return _consultor.Ejecutar(procedimiento, True, SqlHelper.Enumeradores.TipoResultado.DataSet, parameters)

    End Function

    ''' <summary>
    ''' Takes the same parameter pair as RetornaCicloEscolarInicioCursosBD and
    ''' RetornaCicloActualYAnterior. Only the procedure name differs, and the result is requested as
    ''' a single DataTable.
    ''' </summary>
    Friend Function RetornaCicloEscolarInscritosBD(idTipoPeriodo As Integer, fecha As Date) As DataTable
        Dim procedimiento As String = "RetornaCicloEscolarInscritos"

        Dim parameters As New Dictionary(Of String, Object) From {
            {"@TipoPeriodo", idTipoPeriodo},
            {"@fecha", fecha}
        }

        Return _consultor.Ejecutar(procedimiento, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)
    End Function

    Friend Function RetornaCicloEscolarInicioCursosBD(idTipoPeriodo As Integer, fecha As Date) As DataTable
        Dim procedimiento As String = "RetornaCicloEscolarInicioCursos"

        Dim parameters As New Dictionary(Of String, Object) From {
            {"@TipoPeriodo", idTipoPeriodo},
            {"@fecha", fecha}
        }

        Return _consultor.Ejecutar(procedimiento, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)
    End Function

    ''' <summary>
    ''' Unlike the date-based procedures, this one is keyed by the cycle and term strings, the same
    ''' pair that GetCicloBD takes.
    ''' </summary>
    Friend Function RetornaCicloEscolarProcesoVigenteWEBBD(ciclo As String, periodo As String) As DataTable
        Dim procedimiento As String = "RetornaCicloEscolarProcesoVigenteWEB"
        Dim parameters As New Dictionary(Of String, Object) From {
            {"@ciclo", ciclo},
            {"@periodo", periodo}
        }

        Return _consultor.Ejecutar(procedimiento, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)
    End Function

    ''' <summary>
    ''' Maps a periodo_lectivo text to its clave_tipo_periodo. That value can then feed the
    ''' idTipoPeriodo argument of the other methods.
    ''' </summary>
    Friend Function RetornaIdPeriodo(periodoLectivo As String) As DataTable
        ' Several rows may match. The caller reads only the first.
        Dim sQuery As String = "SELECT clave_tipo_periodo FROM TiposPeriodos WHERE periodo_lectivo = @periodoLectivo"

        Dim parameters As New Dictionary(Of String, Object)
        parameters.Add("@periodoLectivo", periodoLectivo)

        ' The text has no TOP, so every match comes back. An unknown periodoLectivo gives zero
        ' rows, and a caller must check the row count before reading the first one.
        Return _consultor.Ejecutar(sQuery, False, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)
    End Function

    ''' <summary>
    ''' Example: with rows (cycle 2024, order 1), (2024, 2) and (2023, 3), the result is (2024, 2).
    ''' The cycle key is compared first, so a higher order in an older cycle never wins.
    ''' </summary>
    Friend Function UltimoCicloRegistradoDT(idTipoPeriodo As Integer) As DataTable
        ' Most recent year first, then highest order, giving the last regular term of the latest
        ' year. The TiposPeriodos join drops terms whose type has no row in that table.
        Dim sQuery As String = "SELECT TOP 1 
 	                                CE.clave_ciclo_escolar
 	                                ,DP.periodo
 	                                ,CE.ciclo_meses
                                    ,DP.mesInicio
 	                                ,DP.mesFin
                                    ,DP.clave_tipo_periodo
	                                ,I.periodo_intersemestral
	                                ,I.ciclo_meses_intersemestral
	                                ,I.mes_inicio_intersemestral
	                                ,I.mes_fin_intersemestral
                                 FROM 
 	                                CiclosEscolares CE
 	                                INNER JOIN DetallesPeriodos DP ON DP.periodo = CE.periodo
 	                                INNER JOIN TiposPeriodos TP ON TP.clave_tipo_periodo = DP.clave_tipo_periodo
	                                OUTER APPLY dbo.fn_obtenerIntersemestral(CE.clave_ciclo_escolar,DP.orden,DP.clave_tipo_periodo) I
                                 WHERE
 	                                DP.intersemestral = 0
 	                                AND TP.clave_tipo_periodo = @tipoPeriodo
                                 ORDER BY 
                                 CE.clave_ciclo_escolar DESC
                                 ,DP.orden DESC"

        ' Only the term type filters the rows. Every cycle in CiclosEscolares is a candidate, and
        ' no cycle key is passed.
        Dim parameters As New Dictionary(Of String, Object)
        parameters.Add("@tipoPeriodo", idTipoPeriodo)

        ' As in GetCicloBD, the intersemestral columns may be NULL when fn_obtenerIntersemestral
        ' has no row for the selected term.
        Return _consultor.Ejecutar(sQuery, False, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)
    End Function

    ''' <summary>
    ''' Identifies the record by claveUnica together with carrera, plan, generacion and idProceso.
    ''' All five are sent on every call, with no defaults or null checks in this method.
    ''' </summary>
    Friend Function GetCicloEscolarUltimaPreinscripcionOInscripcion(claveUnica As Long, carrera As String, plan As Short, generacion As Short, idProceso As String) As DataTable
        ' Parameter names must match the procedure's own names.
        Dim procedimiento As String = "Regresa_Ciclo_Inscripciones_Final"

        ' plan and generacion travel as Short and claveUnica as Long. A changed parameter type in
        ' the procedure has to be mirrored in this method's signature.
        Dim parameters As New Dictionary(Of String, Object) From {
            {"@clave_unica", claveUnica},
            {"@carrera", carrera},
            {"@plan", plan},
            {"@generacion", generacion},
            {"@id_proceso", idProceso}
        }

        ' The result is requested as a single DataTable, and the row contents depend entirely on
        ' the procedure.
        Return _consultor.Ejecutar(procedimiento, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)
    End Function

End Class
