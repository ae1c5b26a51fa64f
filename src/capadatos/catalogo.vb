Namespace Global.capadatos.samm_datos
    ''' <summary>
    ''' A missing id is not an error: f_dtr_fila returns Nothing and the property keeps its initial
    ''' "", so callers cannot tell an absent row from an empty name.
    ''' </summary>
    Public Class cat_subtipoCatalogo
        Public ReadOnly Property a_str_subtipoCatalogo As String = ""
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            Dim t_dtr As DataRow = tablas.f_dtr_fila("cat_subtipoCatalogo", p_int_id)
            If t_dtr IsNot Nothing Then
                a_str_subtipoCatalogo = t_dtr("subtipoCatalogo")
            End If
        End Sub
        ''' <summary>
        ''' The filter and order are written into the SQL text as given by tablas.f_dtt_listar, so
        ''' p_str_filtro must already be a valid condition such as "id in (3,4)", and an empty one
        ''' lists every row.
        ''' </summary>
        Public Shared Function f_dttcat_subtipoCatalogos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("cat_subtipoCatalogo", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
    Public Class cat_catalogo
        Public ReadOnly Property a_str_catalogo As String = ""
        Public ReadOnly Property a_str_codigoInventario As String = ""
        ''' <summary>
        ''' Both values come from the same row, so they are either both read or both left "" when
        ''' the id is absent.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            Dim t_dtr As DataRow = tablas.f_dtr_fila("cat_catalogo", p_int_id)
            If t_dtr IsNot Nothing Then
                a_str_catalogo = t_dtr("catalogo")
                a_str_codigoInventario = t_dtr("codigoInventario")
            End If
        End Sub
    End Class
    Public Class cat_detalleTempario
        Public Shared Function f_dttcat_detalleTemparios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("v_cat_detalleTempario", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
End Namespace
