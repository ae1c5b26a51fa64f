Namespace Global.samm_logica
    Public Class Equipo
        ''' <summary>
        ''' Each row is one movement of an equipo. This returns the rows ordered by equipo and fecha,
        ''' with sucursal_anterior holding the sucursal of that equipo's previous movement, "" for its first.
        ''' </summary>
        Public Shared Function f_dtt_movimientoEquipo(ByVal p_dtt As DataTable) As DataTable
            Dim t_dtv As New DataView(p_dtt)
            t_dtv.Sort = "equipo, fecha"
            Dim t_dtt As DataTable = t_dtv.ToTable
            t_dtt.Columns.Add("sucursal_anterior", GetType(String))
            For t_int_fila As Integer = 0 To t_dtt.Rows.Count - 1
                If t_int_fila > 0 AndAlso t_dtt.Rows(t_int_fila - 1)("equipo").Equals(t_dtt.Rows(t_int_fila)("equipo")) Then
                    t_dtt.Rows(t_int_fila)("sucursal_anterior") = t_dtt.Rows(t_int_fila - 1)("sucursal")
                Else
                    t_dtt.Rows(t_int_fila)("sucursal_anterior") = ""
                End If
            Next
            Return t_dtt
        End Function
    End Class
End Namespace
