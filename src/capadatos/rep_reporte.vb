Namespace Global.capadatos.samm_datos
    Public Class rep_reporte
        Public ReadOnly Property a_int_id As Integer
        Public ReadOnly Property a_str_reporte As String = ""
        Public ReadOnly Property a_str_reporte_codigo As String = ""
        Public ReadOnly Property a_bol_esFormato As Boolean
        ''' <summary>
        ''' Reads the report with that id; a missing id leaves "", 0 and False.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            Dim t_dtr As DataRow = tablas.f_dtr_fila("rep_reporte", p_int_id)
            If t_dtr IsNot Nothing Then
                a_int_id = t_dtr("id")
                a_str_reporte = t_dtr("reporte")
                a_str_reporte_codigo = t_dtr("reporte_codigo")
                a_bol_esFormato = t_dtr("esFormato")
            End If
        End Sub
        ''' <summary>
        ''' The company code; one database serves it.
        ''' </summary>
        Public Function f_str_getEid() As String
            Return Global.reportes.My.Settings.eid
        End Function
        Public Shared Function f_dttrep_reportes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("rep_reporte", p_str_filtro, p_str_orden, p_str_campos)
        End Function
        ''' <summary>
        ''' Runs the stored procedure p_str_origen with each filter as the parameter named by its
        ''' campoReporte, and id_usuario. p_dtt is always set to a new table with its result. Returns
        ''' "" or the error's message.
        ''' </summary>
        Public Shared Function f_str_ejecutarOrigen(ByRef p_dtt As DataTable, ByVal p_str_origen As String, ByVal p_objV_filtros As ArrayList, ByVal p_int_duracion As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
            p_dtt = New DataTable
            Try
                Using t_obj_adaptador As MySqlDataAdapter = f_obj_procedimiento(p_str_origen, p_objV_filtros)
                    t_obj_adaptador.SelectCommand.CommandTimeout = p_int_duracion
                    t_obj_adaptador.SelectCommand.Parameters.AddWithValue("id_usuario", p_int_idUsuario)
                    t_obj_adaptador.Fill(p_dtt)
                End Using
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
        ''' <summary>
        ''' Every result set of the indicator's counting procedure, named by the report's code.
        ''' </summary>
        Public Shared Function f_dttReportes_conteo(ByVal p_str_codigo As String, ByVal p_objV_filtros As ArrayList, ByVal p_str_eid As String) As DataTableCollection
            Dim t_dts As New DataSet
            Using t_obj_adaptador As MySqlDataAdapter = f_obj_procedimiento(p_str_codigo, p_objV_filtros)
                t_obj_adaptador.Fill(t_dts)
            End Using
            Return t_dts.Tables
        End Function
        Private Shared Function f_obj_procedimiento(ByVal p_str_procedimiento As String, ByVal p_objV_filtros As ArrayList) As MySqlDataAdapter
            Dim t_obj_adaptador As New MySqlDataAdapter(p_str_procedimiento, Global.reportes.My.Settings.cadenaConexion)
            t_obj_adaptador.SelectCommand.CommandType = CommandType.StoredProcedure
            For Each t_obj_filtro As rep_campoReporte In p_objV_filtros
                t_obj_adaptador.SelectCommand.Parameters.AddWithValue(t_obj_filtro.a_str_campoReporte, t_obj_filtro.getA_str_valor)
            Next
            Return t_obj_adaptador
        End Function
    End Class
End Namespace
