Namespace Global.samm_logica
    ''' <summary>
    ''' The permissions of one profile, as seg_permiso holds them.
    ''' </summary>
    Public Class Seguridad
        ''' <summary>
        ''' Starts as an empty table, so every check returns False until s_setPermisos has loaded a
        ''' profile.
        ''' </summary>
        Private m_dtt_permisos As DataTable
        Public Sub New()
            m_dtt_permisos = New DataTable
        End Sub
        Public Sub s_setPermisos(ByVal p_int_perfil As Integer)
            ' Replaces the whole table; a profile with no rows in seg_permiso makes every later
            ' check False.
            m_dtt_permisos = capadatos.samm_datos.tablas.f_dtt_consulta("SELECT tabla, permiso FROM seg_permiso WHERE id_perfil = @p0", p_int_perfil)
        End Sub
        Public Function f_bln_tienePermiso(ByVal p_str_tabla As String, ByVal p_str_permiso As String) As Boolean
            For Each t_dtr As DataRow In m_dtt_permisos.Rows
                ' Both the table and the permission must match; the first matching row returns
                ' True without reading the rest.
                If t_dtr("tabla") = p_str_tabla And t_dtr("permiso") = p_str_permiso Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
