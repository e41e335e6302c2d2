''' <summary>
''' Immutable description of a school cycle: start and end years, a regular period with its month
''' range and type, and an optional intersemester period with its own month range. All stored values
''' are set only through the Friend constructor, so a public default instance has zero years and
''' Nothing strings. The derived properties build display text from these values and pick a year or
''' period label.
''' </summary>
Public Class CicloEscolar

    Public ReadOnly Property AnioInicio As Short
    Public ReadOnly Property AnioFin As Short
    Public ReadOnly Property Periodo As String
    Public ReadOnly Property DetalleMeses As String
    Public ReadOnly Property MesInicio As Short
    Public ReadOnly Property MesFin As Short
    Public ReadOnly Property TipoPeriodo As Short
    Public ReadOnly Property PeriodoIntersemestral As String
    Public ReadOnly Property DetalleMesesIntersemestral As String
    Public ReadOnly Property MesInicioIntersemestral As Short
    Public ReadOnly Property MesFinIntersemestral As Short

    Public ReadOnly Property Ciclo As String
        Get
            ' Either year being zero, as on a default instance, gives an empty cycle; otherwise
            ' 2023 and 2024 give "2023-2024".
            If (AnioInicio = 0 OrElse AnioFin = 0) Then Return String.Empty
            Return $"{AnioInicio}-{AnioFin}"
        End Get
    End Property

    Public ReadOnly Property AnioSemestre As String
        Get

            ' Start months 8 through 12 belong to the first calendar year. With years 2023/2024,
            ' MesInicio 9 gives "2023", while MesInicio 2 (or 0 on a default instance) gives
            ' "2024".
            If (MesInicio >= 8 AndAlso MesInicio <= 12) Then
                Return CStr(AnioInicio)
            End If
            Return CStr(AnioFin)

        End Get
    End Property

    Public ReadOnly Property AnioInterSemestre As String
        Get
            ' Tests the intersemester start month against the lower bound and its end month
            ' against the upper bound. Start 12 and end 1 pass, giving AnioInicio, while start 0
            ' gives AnioFin.
            If (MesInicioIntersemestral >= 8 AndAlso MesFinIntersemestral <= 12) Then
                Return CStr(AnioInicio)
            End If
            Return CStr(AnioFin)
        End Get
    End Property

    Public ReadOnly Property InterSemestreToString As String
        Get
            ' Empty when there is no intersemester period, so callers never get a bare cycle
            ' prefix.
            If String.IsNullOrEmpty(PeriodoIntersemestral) Then Return String.Empty
            Return $"{Ciclo} {PeriodoIntersemestral}"
        End Get
    End Property

    Public ReadOnly Property PeriodoMaximo As String
        Get
            ' Prefers the intersemester label whenever one exists and falls back to the regular
            ' period.
            If (Not String.IsNullOrEmpty(PeriodoIntersemestral)) Then
                Return PeriodoIntersemestral
            End If
            Return Periodo
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Friend scope limits populated instances to code in this assembly.
    ''' </summary>
    Friend Sub New(anioInicio As Short, anioFin As Short, periodo As String, detalleMeses As String, mesInicio As Short, mesFin As Short, tipoPeriodo As Short, periodoIntersemestral As String, detalleMesesIntersemestral As String, mesInicioIntersemestral As Short, mesFinIntersemestral As Short)
        Me.AnioInicio = anioInicio
        Me.AnioFin = anioFin
        Me.Periodo = periodo
        Me.DetalleMeses = detalleMeses
        Me.MesInicio = mesInicio
        Me.MesFin = mesFin
        Me.TipoPeriodo = tipoPeriodo
        Me.PeriodoIntersemestral = periodoIntersemestral
        Me.DetalleMesesIntersemestral = detalleMesesIntersemestral
        Me.MesInicioIntersemestral = mesInicioIntersemestral
        Me.MesFinIntersemestral = mesFinIntersemestral
    End Sub

    Public Function EsIgualA(cicloEscolar As CicloEscolar) As Boolean
        ' Equality uses only the cycle text and the regular period, so month ranges and
        ' intersemester data are ignored. A Nothing argument raises NullReferenceException.
        Return Ciclo = cicloEscolar.Ciclo AndAlso Periodo = cicloEscolar.Periodo
    End Function

    Public Overrides Function ToString() As String
        ' Leaves out the intersemester period; InterSemestreToString covers that.
        Return Ciclo & " " & Periodo
    End Function
End Class
