Namespace Global.capadatos.samm_datos
    Public Class doc_itemDocumento
        Public ReadOnly Property a_dbl_cantidadPlaneado As Double
        ''' <summary>
        ''' With no row for the id the quantity stays 0, the same as a planned quantity of zero.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            Dim t_dtr As DataRow = tablas.f_dtr_fila("doc_itemDocumento", p_int_id)
            If t_dtr IsNot Nothing Then
                a_dbl_cantidadPlaneado = t_dtr("cantidadPlaneado")
            End If
        End Sub
    End Class
    Public Class doc_condicion
        ''' <summary>
        ''' An empty filter lists every condition; a non-empty one is placed after WHERE as given,
        ''' so it must be valid SQL for the doc_condicion table.
        ''' </summary>
        Public Shared Function f_dttdoc_condiciones(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("doc_condicion", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
    Public Class doc_documento_catalogo_tempario
        ''' <summary>
        ''' Reads from the view v_doc_documento_catalogo_tempario, so the filter and field list
        ''' refer to the view's columns rather than a base table's.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_catalogo_temparios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("v_doc_documento_catalogo_tempario", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
    Public Class doc_documentoAtributo
        ''' <summary>
        ''' Same SELECT form over the view v_doc_documentoAtributo; the order argument, when not
        ''' empty, is appended as ORDER BY.
        ''' </summary>
        Public Shared Function f_dttdoc_documentoAtributos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("v_doc_documentoAtributo", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
End Namespace
