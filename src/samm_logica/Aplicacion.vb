Namespace Global.samm_logica
    Public Class Aplicacion
        ''' <summary>
        ''' The value of a general parameter of a group, "" when there is none. One database serves
        ''' the company p_str_eid.
        ''' </summary>
        Public Shared Function f_str_parametroGeneral(ByVal p_str_parametro As String, ByVal p_str_grupo As String, ByVal p_str_eid As String) As String
            Dim t_dtt As DataTable = capadatos.samm_datos.tablas.f_dtt_consulta("SELECT valor FROM gen_parametroGeneral WHERE parametro = @p0 AND grupo = @p1", p_str_parametro, p_str_grupo)
            If t_dtt.Rows.Count > 0 Then
                Return t_dtt.Rows(0)("valor")
            End If
            Return ""
        End Function
    End Class
End Namespace
