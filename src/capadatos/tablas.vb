Namespace Global.capadatos.samm_datos
    ''' <summary>
    ''' Access to the program's database (MariaDB, through the connection setting cadenaConexion).
    ''' </summary>
    Public Class tablas
        ''' <summary>
        ''' Runs a command and returns its first result, Nothing when it fails. SQL Server's form
        ''' "exec name arg" is run as "CALL name(arg)".
        ''' </summary>
        Public Shared Function f_dtt_ejecutarcomando(ByVal p_str_comando As String) As DataTable
            Try
                Return f_dtt_consulta(Text.RegularExpressions.Regex.Replace(p_str_comando, "^\s*exec\s+(\S+)\s*(.*)$", "CALL $1($2)", Text.RegularExpressions.RegexOptions.IgnoreCase))
            Catch
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' SELECT campos FROM tabla [WHERE filtro] [ORDER BY orden], the form of every list function.
        ''' </summary>
        Friend Shared Function f_dtt_listar(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String) As DataTable
            Dim t_str_sql As String = "SELECT " & p_str_campos & " FROM " & p_str_tabla
            If p_str_filtro <> "" Then
                t_str_sql &= " WHERE " & p_str_filtro
            End If
            If p_str_orden <> "" Then
                t_str_sql &= " ORDER BY " & p_str_orden
            End If
            Return f_dtt_consulta(t_str_sql)
        End Function
        ''' <summary>
        ''' Runs SQL whose values are the parameters @p0, @p1 and so on, and returns its first result.
        ''' </summary>
        Friend Shared Function f_dtt_consulta(ByVal p_str_sql As String, ByVal ParamArray p_objV_valores() As Object) As DataTable
            Dim t_dtt As New DataTable
            Using t_obj_adaptador As New MySqlDataAdapter(p_str_sql, Global.reportes.My.Settings.cadenaConexion)
                For t_int_valor As Integer = 0 To p_objV_valores.Length - 1
                    t_obj_adaptador.SelectCommand.Parameters.AddWithValue("@p" & t_int_valor, p_objV_valores(t_int_valor))
                Next
                t_obj_adaptador.Fill(t_dtt)
            End Using
            Return t_dtt
        End Function
        ''' <summary>
        ''' The first row of a table with that id, Nothing when there is none.
        ''' </summary>
        Friend Shared Function f_dtr_fila(ByVal p_str_tabla As String, ByVal p_int_id As Integer) As DataRow
            Dim t_dtt As DataTable = f_dtt_consulta("SELECT * FROM " & p_str_tabla & " WHERE id = @p0", p_int_id)
            If t_dtt.Rows.Count > 0 Then
                Return t_dtt.Rows(0)
            End If
            Return Nothing
        End Function
    End Class
End Namespace
