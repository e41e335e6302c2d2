''' <summary>
''' Lists the cycle fields a DTO exposes for mapping. The cycle is a single string here rather than
''' separate start and end years.
''' </summary>
Friend Interface ICicloEscolarDTO

    Property Ciclo As String
    Property Periodo As String
    Property DetalleMeses As String
    Property MesInicio As Short
    Property MesFin As Short
    Property TipoPeriodo As Short

    Property PeriodoIntersemestral As String
    Property DetalleMesesIntersemestral As String
    Property MesInicioIntersemestral As Short
    Property MesFinIntersemestral As Short

End Interface
