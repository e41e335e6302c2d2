''' <summary>
''' Row shape of the term queries. Each property is named after its column, so MiniMapper fills it.
''' </summary>
Friend Class CicloEscolarDTO
    Implements ICicloEscolarDTO

    ''' <summary>
    ''' Each property is named after its column, because MiniMapper matches by name, ignoring case.
    ''' Renaming a property leaves it unfilled. This value, such as "2023-2024", is split on "-"
    ''' into two years by CicloEscolarMappingProfile.Map.
    ''' </summary>
    Public Property clave_ciclo_escolar As String Implements ICicloEscolarDTO.Ciclo
    Public Property periodo As String Implements ICicloEscolarDTO.Periodo
    Public Property ciclo_meses As String Implements ICicloEscolarDTO.DetalleMeses
    ''' <summary>
    ''' MiniMapper converts each cell with Convert.ChangeType, so month values must fit a Short.
    ''' </summary>
    Public Property mesInicio As Short Implements ICicloEscolarDTO.MesInicio
    Public Property mesFin As Short Implements ICicloEscolarDTO.MesFin
    Public Property clave_tipo_periodo As Short Implements ICicloEscolarDTO.TipoPeriodo

    ''' <summary>
    ''' A term without an intersemestral period has DBNull here. The string keeps Nothing and the
    ''' months keep 0.
    ''' </summary>
    Public Property periodo_intersemestral As String Implements ICicloEscolarDTO.PeriodoIntersemestral
    Public Property ciclo_meses_intersemestral As String Implements ICicloEscolarDTO.DetalleMesesIntersemestral
    Public Property mes_inicio_intersemestral As Short Implements ICicloEscolarDTO.MesInicioIntersemestral
    Public Property mes_fin_intersemestral As Short Implements ICicloEscolarDTO.MesFinIntersemestral

End Class
