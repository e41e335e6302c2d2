Friend Module CicloEscolarMappingProfile

    ''' <summary>
    ''' Splits Ciclo ("2023-2024") into its two years. Nothing gives Nothing.
    ''' </summary>
    Friend Function Map(dto As ICicloEscolarDTO) As CicloEscolar
        If dto Is Nothing Then Return Nothing
        Dim anios As String() = dto.Ciclo.Split("-"c)
        Return New CicloEscolar(CShort(anios(0)), CShort(anios(1)), dto.Periodo, dto.DetalleMeses, dto.MesInicio, dto.MesFin, dto.TipoPeriodo, dto.PeriodoIntersemestral, dto.DetalleMesesIntersemestral, dto.MesInicioIntersemestral, dto.MesFinIntersemestral)
    End Function

End Module
