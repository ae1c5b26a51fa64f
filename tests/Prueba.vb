''' <summary>
''' What the tests share: the culture es-CO that the web application's host sets, filters read from
''' rep_campoReporte and given their values, and in-memory tables.
''' </summary>
Public MustInherit Class Prueba
    Public Sub New()
        CultureInfo.CurrentCulture = New CultureInfo("es-CO")
    End Sub
    ''' <summary>
    ''' Pairs of a rep_campoReporte id and its value.
    ''' </summary>
    Protected Shared Function f_alt_filtros(ParamArray p_objV_pares() As Object) As ArrayList
        Dim t_alt As New ArrayList
        For t_int = 0 To p_objV_pares.Length - 1 Step 2
            Dim t_obj_campo As New rep_campoReporte(p_objV_pares(t_int), -1)
            t_obj_campo.setA_str_valor(p_objV_pares(t_int + 1))
            t_alt.Add(t_obj_campo)
        Next
        Return t_alt
    End Function
    Protected Shared Function f_obj_info(p_int_idReporte As Integer, ParamArray p_objV_pares() As Object) As InfoReporteLocal
        Return New InfoReporteLocal(New rep_reporte(p_int_idReporte, -1), f_alt_filtros(p_objV_pares))
    End Function
    ''' <summary>
    ''' A table with the columns given as "name:Type" (String when no type), then the values of its
    ''' rows one after another.
    ''' </summary>
    Protected Shared Function f_dtt_tabla(p_str_columnas As String, ParamArray p_objV_valores() As Object) As DataTable
        Dim t_dtt As New DataTable
        For Each t_str_columna In p_str_columnas.Split(",")
            Dim t_strV = (t_str_columna & ":String").Split(":")
            t_dtt.Columns.Add(t_strV(0), Type.GetType("System." & t_strV(1)))
        Next
        For t_int = 0 To p_objV_valores.Length - 1 Step t_dtt.Columns.Count
            t_dtt.Rows.Add(p_objV_valores.Skip(t_int).Take(t_dtt.Columns.Count).ToArray)
        Next
        Return t_dtt
    End Function
    ''' <summary>
    ''' The values of a column as text in the current culture, row by row.
    ''' </summary>
    Protected Shared Function f_strV_columna(p_dtt As DataTable, p_str_columna As String) As String()
        Return p_dtt.Rows.Cast(Of DataRow).Select(Function(t_dtr) t_dtr(p_str_columna).ToString).ToArray
    End Function
End Class
