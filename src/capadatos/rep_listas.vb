Namespace Global.capadatos.samm_datos
    Public Class rep_opcionReporte
        ''' <summary>
        ''' The filter is placed after WHERE unchanged, so it is written in the columns of
        ''' rep_opcionReporte; an empty filter returns every row.
        ''' </summary>
        Public Shared Function f_dttrep_opcionReportes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("rep_opcionReporte", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
    Public Class rep_origenDato
        ''' <summary>
        ''' Same SELECT form over rep_origenDato; an empty order leaves the row order to the
        ''' database.
        ''' </summary>
        Public Shared Function f_dttrep_origenDatos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("rep_origenDato", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
    Public Class rep_indicador
        ''' <summary>
        ''' Lists from the view v_rep_indicador rather than from a table.
        ''' </summary>
        Public Shared Function f_dttrep_indicadores(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("v_rep_indicador", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
End Namespace
