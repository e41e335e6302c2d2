' Looks up school cycles through a CiclosEscolaresRepository built from the given connection
' string. Almost every method follows the same path: run one repository query, map the rows to
' DTOs with MiniMapper's MapList, then convert the first DTO with CicloEscolarMappingProfile.Map.
' Only the first row is used. A Nothing or empty result gives Nothing, and GetIdPeriodo gives -1
' instead. No state is shared between calls other than the repository.
Imports MiniMapper

Public Class CiclosEscolaresQuery

    Private ReadOnly _repository As CiclosEscolaresRepository

    Public Sub New(connectionString As String)
        _repository = New CiclosEscolaresRepository(connectionString)
    End Sub

    Public Function GetCiclo(ciclo As String, periodo As String) As CicloEscolar
        Dim dt As DataTable = _repository.GetCicloBD(ciclo, periodo)
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
            Dim listaResultado As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(dt)
            Return CicloEscolarMappingProfile.Map(listaResultado(0))
        End If
        Return Nothing
    End Function

    Public Function GetCicloInicial(ciclo As String, idTipoPeriodo As Integer) As CicloEscolar
        ' GetCicloInicial passes False here and GetCicloFinal passes True. The two methods are
        ' otherwise identical.
        Dim dt As DataTable = _repository.GetCicloEscolarLimite(ciclo, idTipoPeriodo, False)
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
            Dim listaResultado As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(dt)
            Return CicloEscolarMappingProfile.Map(listaResultado(0))
        End If
        Return Nothing
    End Function

    Public Function GetCicloFinal(ciclo As String, idTipoPeriodo As Integer) As CicloEscolar
        Dim dt As DataTable = _repository.GetCicloEscolarLimite(ciclo, idTipoPeriodo, True)
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
            Dim listaResultado As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(dt)
            Return CicloEscolarMappingProfile.Map(listaResultado(0))
        End If
        Return Nothing
    End Function

    Public Function GetCicloActualYAnterior(idTipoPeriodo As Integer, fecha As Date, esMapaCurricular As Boolean) As CiclosEscolaresResult
        Dim ds As DataSet = _repository.RetornaCicloActualYAnterior(idTipoPeriodo, fecha)

        ' Returns Nothing when the dataset is missing or its first table is empty. Past this point
        ' the code expects a second table to exist.
        If (ds Is Nothing OrElse ds.Tables(0)?.Rows.Count = 0) Then Return Nothing

        ' The first table holds rows flagged by Actual. The second holds the vigente cycle, which
        ' may have no rows.
        Dim listaCicloActualAnterior As List(Of CicloEscolarActualDTO) = MapList(Of CicloEscolarActualDTO)(ds.Tables(0))
        Dim listaCicloVigente As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(ds.Tables(1))

        Dim cicloEscolarResult As New CiclosEscolaresResult()
        ' The current cycle is the first row with Actual set, and the previous one is the first
        ' row without it. Any further rows are ignored.
        Dim cicloActual As CicloEscolar = CicloEscolarMappingProfile.Map(listaCicloActualAnterior.FirstOrDefault(Function(c) c.Actual))
        Dim cicloAnterior As CicloEscolar = CicloEscolarMappingProfile.Map(listaCicloActualAnterior.FirstOrDefault(Function(c) c.Actual = False))
        Dim cicloVigente As CicloEscolar = If(listaCicloVigente.Count > 0, CicloEscolarMappingProfile.Map(listaCicloVigente.FirstOrDefault), Nothing)

        ' With esMapaCurricular and a vigente cycle, both results shift one step: vigente becomes
        ' current and the old current becomes previous. If either condition fails, the first
        ' table's current and previous cycles are returned unchanged.
        cicloEscolarResult.CicloEscolarActual = If(esMapaCurricular AndAlso cicloVigente IsNot Nothing, cicloVigente, cicloActual)
        cicloEscolarResult.CicloEscolarAnterior = If(esMapaCurricular AndAlso cicloVigente IsNot Nothing, cicloActual, cicloAnterior)

        Return cicloEscolarResult

    End Function

    Public Function GetCicloEscolarInscritos(idTipoPeriodo As Integer, fecha As Date) As CicloEscolar
        Dim dt As DataTable = _repository.RetornaCicloEscolarInscritosBD(idTipoPeriodo, fecha)
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
            Dim resultado As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(dt)
            Return CicloEscolarMappingProfile.Map(resultado(0))
        End If
        Return Nothing
    End Function

    Public Function GetCicloEscolarInicioCursos(idTipoPeriodo As Integer, fecha As Date) As CicloEscolarResult
        Dim dt As DataTable = _repository.RetornaCicloEscolarInicioCursosBD(idTipoPeriodo, fecha)
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then

            Dim resultado As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(dt)
            Dim cicloEscolar As CicloEscolar = CicloEscolarMappingProfile.Map(resultado(0))

            ' Mensaje is left unset on success.
            Return New CicloEscolarResult() With {.CicloEscolar = cicloEscolar}
        End If
        Return Nothing
    End Function

    Public Function GetCicloEscolarProcesoVigenteWEB(ciclo As String, periodo As String) As CicloEscolar
        Dim dt As DataTable = _repository.RetornaCicloEscolarProcesoVigenteWEBBD(ciclo, periodo)
        ' A first row whose first column is an empty string counts as no result.
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(CStr(dt.Rows(0)(0)))) Then
            Dim resultado As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(dt)
            Return CicloEscolarMappingProfile.Map(resultado(0))
        End If
        Return Nothing
    End Function

    Public Function GetIdPeriodo(periodoLectivo As String) As Short
        Dim dt As DataTable = _repository.RetornaIdPeriodo(periodoLectivo)

        ' -1 signals that no row matched the period text.
        If (dt Is Nothing OrElse dt.Rows.Count = 0) Then Return -1

        ' Reads the "clave_tipo_periodo" column of the first row and narrows it to Short.
        Return CShort(dt.Rows(0)("clave_tipo_periodo"))
    End Function

    Public Function GetUltimoCicloRegistrado(idTipoPeriodo As Integer) As CicloEscolar
        Dim dt As DataTable = _repository.UltimoCicloRegistradoDT(idTipoPeriodo)
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
            Dim resultado As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(dt)
            Return CicloEscolarMappingProfile.Map(resultado(0))
        End If
        Return Nothing
    End Function

    Public Function GetCicloEscolarUltimoRegistro(claveUnica As Long, carrera As String, plan As Short, generacion As Short, idProceso As String) As CicloEscolar
        ' All five filters go to the repository unchanged, and only the first row returned is
        ' mapped.
        Dim dt As DataTable = _repository.GetCicloEscolarUltimaPreinscripcionOInscripcion(claveUnica, carrera, plan, generacion, idProceso)
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
            Dim resultado As List(Of CicloEscolarDTO) = MapList(Of CicloEscolarDTO)(dt)
            Return CicloEscolarMappingProfile.Map(resultado(0))
        End If
        Return Nothing
    End Function

End Class
