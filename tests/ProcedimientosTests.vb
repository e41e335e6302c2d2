''' <summary>
''' The lookups that call stored procedures, on the sample calendar. Terms of 2023-2024 start on
''' 2023-08-01 (AGO-DIC) and 2024-02-01 (FEB-JUN), and 2024-2025 AGO-DIC on 2024-08-01; its
''' INSCRIPCION process runs from 2024-06-01 to 2024-07-31.
''' </summary>
Public Class ProcedimientosTests

    Private ReadOnly _query As New Calcular_Ciclo_Periodo.CiclosEscolaresQuery(CiclosEscolaresQueryTests.ConnectionString)

    <Fact>
    Public Sub GetCicloActualYAnteriorDaElPeriodoDeLaFechaYElPrevio()
        Dim resultado = _query.GetCicloActualYAnterior(1, New Date(2024, 3, 15), False)
        Assert.Equal("2023-2024 FEB-JUN", resultado.CicloEscolarActual.ToString())
        Assert.Equal("2023-2024 AGO-DIC", resultado.CicloEscolarAnterior.ToString())

        ' A term that starts a school year has the last term of the year before as its previous.
        resultado = _query.GetCicloActualYAnterior(1, New Date(2024, 9, 15), False)
        Assert.Equal("2024-2025 AGO-DIC", resultado.CicloEscolarActual.ToString())
        Assert.Equal("2023-2024 FEB-JUN", resultado.CicloEscolarAnterior.ToString())

        Assert.Null(_query.GetCicloActualYAnterior(1, New Date(2020, 1, 1), False))
    End Sub

    <Fact>
    Public Sub GetCicloActualYAnteriorParaMapaCurricularUsaElPeriodoVigente()
        ' With a process in force, the vigente term becomes current and the date's term previous.
        Dim resultado = _query.GetCicloActualYAnterior(1, New Date(2024, 6, 15), True)
        Assert.Equal("2024-2025 AGO-DIC", resultado.CicloEscolarActual.ToString())
        Assert.Equal("2023-2024 FEB-JUN", resultado.CicloEscolarAnterior.ToString())

        ' Without one, the date's pair stays.
        resultado = _query.GetCicloActualYAnterior(1, New Date(2024, 3, 15), True)
        Assert.Equal("2023-2024 FEB-JUN", resultado.CicloEscolarActual.ToString())
        Assert.Equal("2023-2024 AGO-DIC", resultado.CicloEscolarAnterior.ToString())
    End Sub

    <Fact>
    Public Sub GetCicloEscolarInscritosDaElUltimoPeriodoIniciado()
        ' In the summer the students of the last term stay enrolled.
        Assert.Equal("2023-2024 FEB-JUN", _query.GetCicloEscolarInscritos(1, New Date(2024, 7, 15)).ToString())
        Assert.Null(_query.GetCicloEscolarInscritos(1, New Date(2020, 1, 1)))
    End Sub

    <Fact>
    Public Sub GetCicloEscolarInicioCursosDaElSiguientePeriodo()
        Dim resultado = _query.GetCicloEscolarInicioCursos(1, New Date(2024, 7, 15))
        Assert.Equal("2024-2025 AGO-DIC", resultado.CicloEscolar.ToString())
        Assert.Null(resultado.Mensaje)
        Assert.Null(_query.GetCicloEscolarInicioCursos(1, New Date(2030, 1, 1)))
    End Sub

    <Fact>
    Public Sub GetCicloEscolarProcesoVigenteWEBSoloConUnProcesoWebVigenteHoy()
        Assert.Null(_query.GetCicloEscolarProcesoVigenteWEB("2024-2025", "FEB-JUN"))

        Dim consultor As New SqlHelper.ConsultorSQL(CiclosEscolaresQueryTests.ConnectionString)
        Dim parametros As New Dictionary(Of String, Object) From {{"@inicio", Date.Today.AddDays(-1)}, {"@fin", Date.Today.AddDays(1)}}
        consultor.Ejecutar("INSERT INTO Procesos VALUES ('PRUEBA', '2024-2025', 'FEB-JUN', @inicio, @fin, 1)", False, SqlHelper.Enumeradores.TipoResultado.DataTable, parametros)
        Try
            Assert.Equal("2024-2025 FEB-JUN", _query.GetCicloEscolarProcesoVigenteWEB("2024-2025", "FEB-JUN").ToString())
        Finally
            consultor.Ejecutar("DELETE FROM Procesos WHERE id_proceso = 'PRUEBA'", False, SqlHelper.Enumeradores.TipoResultado.DataTable, New Dictionary(Of String, Object))
        End Try
    End Sub

    <Fact>
    Public Sub GetCicloEscolarUltimoRegistroDaElUltimoPeriodoDelAlumno()
        ' The preinscription in 2024-2025 AGO-DIC is later than the inscription in 2023-2024 FEB-JUN.
        Assert.Equal("2024-2025 AGO-DIC", _query.GetCicloEscolarUltimoRegistro(123456, "ISC", 2020, 2023, "INSCRIPCION").ToString())
        Assert.Null(_query.GetCicloEscolarUltimoRegistro(123456, "ISC", 2020, 2023, "REINSCRIPCION"))
    End Sub

End Class
