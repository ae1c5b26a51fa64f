Namespace Global.samm_logica
    Public Class Miscelanea
        Public Shared Function f_bol_esDBNULL(ByVal p_obj_tipo As Type) As Boolean
            Return p_obj_tipo Is GetType(DBNull)
        End Function
        ''' <summary>
        ''' The values of one column joined by the separator, for example "3,4" for an in(...) filter.
        ''' </summary>
        Public Shared Function f_str_campoToComas(ByVal p_dtt As DataTable, ByVal p_str_campo As String, ByVal p_str_separador As String) As String
            Dim t_alt_valores As New ArrayList
            For Each t_dtr As DataRow In p_dtt.Rows
                t_alt_valores.Add(t_dtr(p_str_campo))
            Next
            Return String.Join(p_str_separador, t_alt_valores.ToArray)
        End Function
        Public Shared Function EsNumero(ByVal p_obj_valor As Object) As Boolean
            Return IsNumeric(p_obj_valor)
        End Function
    End Class
End Namespace
