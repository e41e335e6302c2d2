''' <summary>
''' The lookups on the sample calendar of src/CiclosEscolares.sql, loaded by stubs/postgres.sh.
''' </summary>
Public Class CiclosEscolaresQueryTests

    ''' <summary>
    ''' Shared so ProcedimientosTests uses the same database. CICLOS_DB overrides the local default.
    ''' </summary>
    Friend Shared ReadOnly Property ConnectionString As String =
        If(Environment.GetEnvironmentVariable("CICLOS_DB"), "Host=localhost;Username=postgres;Password=postgres;Database=ciclos")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own query object.
    ''' </summary>
    Private ReadOnly _query As New Calcular_Ciclo_Periodo.CiclosEscolaresQuery(ConnectionString)

    <Fact>
    Public Sub GetCicloDaElPeriodoConSuIntersemestral()
        Dim ciclo = _query.GetCiclo("2023-2024", "AGO-DIC")
        Assert.Equal("2023-2024 AGO-DIC", ciclo.ToString())
        Assert.Equal("AGOSTO-DICIEMBRE", ciclo.DetalleMeses)
        ' The S suffix makes these Short arrays, matching the property types, so Equal compares
        ' them element by element.
        Assert.Equal({8S, 12S, 1S}, {ciclo.MesInicio, ciclo.MesFin, ciclo.TipoPeriodo})
        Assert.Equal("INV", ciclo.PeriodoIntersemestral)
        Assert.Equal("ENERO", ciclo.DetalleMesesIntersemestral)
        Assert.Equal({1S, 1S}, {ciclo.MesInicioIntersemestral, ciclo.MesFinIntersemestral})
        ' A year that has no such term.
        Assert.Null(_query.GetCiclo("2024-2025", "VER"))
    End Sub

    <Fact>
    Public Sub GetCicloInicialYFinalDanLosPeriodosRegularesExtremos()
        Assert.Equal("2023-2024 AGO-DIC", _query.GetCicloInicial("2023-2024", 1).ToString())
        Dim final = _query.GetCicloFinal("2023-2024", 1)
        Assert.Equal("2023-2024 FEB-JUN", final.ToString())
        Assert.Equal("VER", final.PeriodoIntersemestral)
    End Sub

    <Fact>
    Public Sub GetIdPeriodoDaLaClaveOMenosUno()
        Assert.Equal(1S, _query.GetIdPeriodo("SEMESTRAL"))
        ' An unknown period name gives -1 rather than Nothing.
        Assert.Equal(-1S, _query.GetIdPeriodo("ANUAL"))
    End Sub

    <Fact>
    Public Sub GetUltimoCicloRegistradoDaElUltimoPeriodoRegular()
        Dim ultimo = _query.GetUltimoCicloRegistrado(1)
        Assert.Equal("2024-2025 FEB-JUN", ultimo.ToString())
        ' 2024-2025 FEB-JUN has no intersemestral period in the sample, so this stays Nothing.
        Assert.Null(ultimo.PeriodoIntersemestral)
    End Sub

    <Fact>
    Public Sub CicloEscolarSeDescribe()
        Dim agosto = _query.GetCiclo("2023-2024", "AGO-DIC")
        Dim febrero = _query.GetCicloFinal("2023-2024", 1)
        Dim sinIntersemestral = _query.GetCicloFinal("2024-2025", 1)

        Assert.Equal("2023-2024", agosto.Ciclo)
        ' AnioSemestre is the first year for AGO-DIC (2023) and the second year for FEB-JUN
        ' (2024). The INV intersemestral of AGO-DIC falls in 2024.
        Assert.Equal("2023", agosto.AnioSemestre)
        Assert.Equal("2024", febrero.AnioSemestre)
        Assert.Equal("2024", agosto.AnioInterSemestre)
        Assert.Equal("2023-2024 INV", agosto.InterSemestreToString)
        ' With no intersemestral period, the text is empty rather than Nothing.
        Assert.Equal(String.Empty, sinIntersemestral.InterSemestreToString)
        ' PeriodoMaximo is the intersemestral period when there is one, otherwise the regular
        ' period.
        Assert.Equal("VER", febrero.PeriodoMaximo)
        Assert.Equal("FEB-JUN", sinIntersemestral.PeriodoMaximo)
        ' The same term reached by two different lookups compares equal. A different period or a
        ' different year does not.
        Assert.True(agosto.EsIgualA(_query.GetCicloInicial("2023-2024", 1)))
        Assert.False(agosto.EsIgualA(febrero))
        Assert.False(febrero.EsIgualA(sinIntersemestral))
        Assert.Equal("2023-2024 FEB-JUN", febrero.ToString())
    End Sub

End Class
