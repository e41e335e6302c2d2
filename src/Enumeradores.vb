''' <summary>
''' Names two tables, CICLOS_ESCOLARES and PROCESOS, for use within this assembly.
''' </summary>
Friend Module Enumeradores

    Public Enum TABLAS
        CICLOS_ESCOLARES
        PROCESOS
    End Enum

End Module
