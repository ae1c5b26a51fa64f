''' <summary>
''' Does the part of the web application that renders the reports: reads a report and its filters,
''' gives each filter its value from the command line and prints what InfoReporteLocal builds.
''' Usage: dotnet run --project ejemplo -- 100 id_documento=70
''' </summary>
Module Programa
    Sub Main(p_strV_argumentos() As String)
        CultureInfo.CurrentCulture = New CultureInfo("es-CO")
        Dim t_obj_reporte As New rep_reporte(CInt(p_strV_argumentos(0)), 0)
        Dim t_alt_filtros As New ArrayList
        For Each t_dtr As DataRow In rep_campoReporte.f_dttrep_campoReportes("id_reporte=" & t_obj_reporte.a_int_id, , "id").Rows
            Dim t_obj_campo As New rep_campoReporte(t_dtr("id"), 0)
            For Each t_str_argumento In p_strV_argumentos.Skip(1)
                If t_str_argumento.StartsWith(t_obj_campo.a_str_campoReporte & "=") Then
                    t_obj_campo.setA_str_valor(t_str_argumento.Substring(t_obj_campo.a_str_campoReporte.Length + 1))
                End If
            Next
            t_alt_filtros.Add(t_obj_campo)
        Next
        Dim t_obj_info As New InfoReporteLocal(t_obj_reporte, t_alt_filtros)
        t_obj_info.a_str_pathFisico = Environment.CurrentDirectory
        Console.WriteLine("Tipo: " & t_obj_info.a_enu_tipoReporte.ToString)
        Console.WriteLine("Titulo: " & t_obj_info.a_str_tituloReporte)
        Console.WriteLine("Plantilla: " & t_obj_info.a_str_pathRdl)
        Console.WriteLine("Exportar como: " & t_obj_info.a_str_nombreReporte)
        Console.WriteLine("Opciones por defecto: " & t_obj_info.a_str_opcionesDefecto)
        For Each t_dtt As DataTable In t_obj_info.f_dttV_dataSources()
            Console.WriteLine("Tabla " & t_dtt.TableName & ": " & String.Join(" | ", t_dtt.Columns.Cast(Of DataColumn)))
            For Each t_dtr As DataRow In t_dtt.Rows
                Console.WriteLine("  " & String.Join(" | ", t_dtr.ItemArray))
            Next
        Next
        Console.WriteLine("Errores: " & t_obj_info.a_str_errorEjecucionOrigenes)
    End Sub
End Module
