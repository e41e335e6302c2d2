''' <summary>
''' Runs each lookup once on the sample calendar and prints what comes back.
''' </summary>
Module Program

    Sub Main(args As String())
        ' The connection string comes from the first command-line argument, then the CICLOS_DB
        ' environment variable, then a local default. With no arguments, FirstOrDefault gives
        ' Nothing, so the next source is tried.
        Dim connectionString As String = If(args.FirstOrDefault(), If(Environment.GetEnvironmentVariable("CICLOS_DB"), "Host=localhost;Username=postgres;Password=postgres;Database=ciclos"))
        Dim query As New CiclosEscolaresQuery(connectionString)

        Mostrar("GetCiclo(2023-2024, AGO-DIC)", query.GetCiclo("2023-2024", "AGO-DIC"))
        Mostrar("GetCicloInicial(2024-2025, 1)", query.GetCicloInicial("2024-2025", 1))
        Mostrar("GetCicloFinal(2023-2024, 1)", query.GetCicloFinal("2023-2024", 1))
        ' The pair is fetched once so both lines below print the same call's result. The ?. prints
        ' Nothing for either member when no term covers the date.
        Dim actualYAnterior = query.GetCicloActualYAnterior(1, New Date(2024, 9, 15), False)
        Mostrar("GetCicloActualYAnterior(1, 2024-09-15): actual", actualYAnterior?.CicloEscolarActual)
        Mostrar("GetCicloActualYAnterior(1, 2024-09-15): anterior", actualYAnterior?.CicloEscolarAnterior)
        Mostrar("GetCicloEscolarInscritos(1, 2024-07-15)", query.GetCicloEscolarInscritos(1, New Date(2024, 7, 15)))
        ' The result wraps the term in CicloEscolar. The ?. prints Nothing instead of throwing
        ' when no next term exists.
        Mostrar("GetCicloEscolarInicioCursos(1, 2024-07-15)", query.GetCicloEscolarInicioCursos(1, New Date(2024, 7, 15))?.CicloEscolar)
        Mostrar("GetCicloEscolarProcesoVigenteWEB(2024-2025, AGO-DIC)", query.GetCicloEscolarProcesoVigenteWEB("2024-2025", "AGO-DIC"))
        Mostrar("GetIdPeriodo(SEMESTRAL)", query.GetIdPeriodo("SEMESTRAL"))
        Mostrar("GetUltimoCicloRegistrado(1)", query.GetUltimoCicloRegistrado(1))
        Mostrar("GetCicloEscolarUltimoRegistro(123456, ISC, 2020, 2023, INSCRIPCION)", query.GetCicloEscolarUltimoRegistro(123456, "ISC", 2020, 2023, "INSCRIPCION"))
    End Sub

    Private Sub Mostrar(consulta As String, resultado As Object)
        ' A Nothing result prints the word "Nothing", because ?. gives Nothing and If then falls
        ' back to that literal.
        Console.WriteLine($"{consulta}: {If(resultado?.ToString(), "Nothing")}")
    End Sub

End Module
