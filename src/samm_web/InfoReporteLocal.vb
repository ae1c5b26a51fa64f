' Wraps one report definition and its filter list. It decides the report's type and which RDLC
' layout file renders it, works out the export file name and default options, and runs the
' report's data origins into named DataTables. The constructor sets the state everything else
' reads: it may drop the "id" filter from the shared filter list, and it loads the indicator rows
' that decide the report type. Callers can set the top value, template and physical path
' afterwards, because a_str_pathRdl and f_dttV_dataSources read those fields at call time. Error
' messages returned by origin runs are gathered in a_str_errorEjecucionOrigenes.
Imports capadatos

Namespace samm_web
    Public Class InfoReporteLocal
        Private m_obj_repReporte As samm_datos.rep_reporte
        ''' <summary>
        ''' This is the caller's own ArrayList, not a copy, so removing the id filter in the
        ''' constructor changes it for the caller too, and every origin run reads it.
        ''' </summary>
        Private m_objV_filtros As ArrayList
        ''' <summary>
        ''' Set once in the constructor by f_enu_tipoReporte; it selects the layout path and the
        ''' branch taken in f_dttV_dataSources.
        ''' </summary>
        Private m_enu_tipoReporte As Global.samm_logica.enu_tipoReporte
        Private m_str_unidadConversion As String
        ''' <summary>
        ''' Row limit passed to the series query for indicator charts; it is "5" by default, and an
        ''' empty value makes f_dtt_grafico use 10.
        ''' </summary>
        Private m_str_topIndicador As String
        Private m_str_pathFisico As String
        ''' <summary>
        ''' Template name for indicator layouts; empty means the layout number comes from
        ''' RFI.f_int_tipoPlantilla. Its last character is dropped when it is passed as the series
        ''' template.
        ''' </summary>
        Private m_str_plantillaIndicador As String
        ''' <summary>
        ''' Indicator rows for this report, loaded in the constructor; any row makes the report an
        ''' indicator report, and the same table is returned as the "indicador" data source.
        ''' </summary>
        Private m_dtt_indicador As DataTable
        ''' <summary>
        ''' Grows across calls to f_dttV_dataSources and is only reset in the constructor.
        ''' </summary>
        Private m_str_errorEjecucionOrigenes As String
        Public ReadOnly Property a_int_idReporte() As Integer
            Get
                Return m_obj_repReporte.a_int_id
            End Get
        End Property
        Public ReadOnly Property a_objV_filtros() As ArrayList
            Get
                Return m_objV_filtros
            End Get
        End Property
        ''' <summary>
        ''' Id of the first indicator row, or 0 when the report has no indicator.
        ''' </summary>
        Public ReadOnly Property a_int_idIndicador() As Integer
            Get
                If m_dtt_indicador.Rows.Count > 0 Then
                    Return m_dtt_indicador.Rows.Item(0).Item("id")
                Else
                    Return 0
                End If
            End Get
        End Property
        Public ReadOnly Property a_str_errorEjecucionOrigenes() As String
            Get
                Return m_str_errorEjecucionOrigenes
            End Get
        End Property
        Public ReadOnly Property a_str_unidadConversion() As String
            Get
                Return m_str_unidadConversion
            End Get
        End Property
        Public ReadOnly Property a_enu_tipoReporte() As Global.samm_logica.enu_tipoReporte
            Get
                Return m_enu_tipoReporte
            End Get
        End Property
        Public Property a_str_topIndicador() As String
            Set(ByVal value As String)
                m_str_topIndicador = value
            End Set
            Get
                Return m_str_topIndicador
            End Get
        End Property
        Public WriteOnly Property a_str_pathFisico() As String
            Set(ByVal value As String)
                m_str_pathFisico = value
            End Set
        End Property
        Public Property a_str_plantillaIndicador() As String
            Set(ByVal value As String)
                m_str_plantillaIndicador = value
            End Set
            Get
                Return m_str_plantillaIndicador
            End Get
        End Property
        ''' <summary>
        ''' Builds the layout path from the physical path and the report type. Example: an indicator
        ''' report with no template and template type 2 gives path +
        ''' "/reportes/indicador/lineas2.rdlc", and type 3 maps to columnas3. A template "barras1"
        ''' gives ".../indicador/barras1.rdlc", and a non-indicator report uses its code, as
        ''' "reportes/&lt;code&gt;.rdlc".
        ''' </summary>
        Public ReadOnly Property a_str_pathRdl() As String
            Get
                Dim str_rdlc As String
                If m_enu_tipoReporte = Global.samm_logica.enu_tipoReporte.ind Then
                    If m_str_plantillaIndicador = "" Then
                        Dim int_tipoPlantilla As Integer
                        int_tipoPlantilla = samm_logica.RFI.f_int_tipoPlantilla(m_obj_repReporte.a_int_id, m_obj_repReporte.f_str_getEid)
                        If int_tipoPlantilla = 3 Then
                            str_rdlc = "reportes/indicador/columnas3.rdlc"
                        Else
                            str_rdlc = "reportes/indicador/lineas" & int_tipoPlantilla & ".rdlc"
                        End If
                    Else
                        str_rdlc = "reportes/indicador/" + m_str_plantillaIndicador + ".rdlc"
                    End If
                Else
                    str_rdlc = "reportes/" + m_obj_repReporte.a_str_reporte_codigo + ".rdlc"
                End If
                ' The physical path is write-only and has no default, so set it before reading
                ' this property or the result starts with a bare "/".
                Return m_str_pathFisico + "/" + str_rdlc
            End Get
        End Property
        ''' <summary>
        ''' File name for export. Only format reports look for a document-specific name; otherwise,
        ''' or when no name is found, the report title with spaces turned to underscores is used, so
        ''' "Orden de compra" becomes "Orden_de_compra".
        ''' </summary>
        Public ReadOnly Property a_str_nombreReporte() As String
            Get
                Dim str_nombreReporte As String
                str_nombreReporte = ""
                If m_obj_repReporte.a_bol_esFormato Then
                    Dim int_id As Integer
                    Dim dttfiltro_formato As DataTable
                    'buscar si los facultan en sus filtros
                    dttfiltro_formato = samm_datos.rep_campoReporte.f_dttrep_campoReportes("id_reporte=" & m_obj_repReporte.a_int_id & " and tabla like 'doc_%' " + _
                                                                                              " and camporeporte like 'id%' ", , "id", "")
                    ' Each of these document id filters is looked up and overwrites the name, so
                    ' the last one decides, and one without a result leaves it empty. Within one
                    ' result, the last row's nombrePDF is used.
                    If dttfiltro_formato.Rows.Count > 0 Then
                        ' The lookup above keeps the report's field definitions whose table starts
                        ' with doc_ and whose field starts with id. Only filters whose id is among
                        ' them are used, and the others are skipped.
                        For Each campoReporte As samm_datos.rep_campoReporte In m_objV_filtros
                            If dttfiltro_formato.Select("id=" & campoReporte.a_int_id).Length = 0 Then Continue For
                            ' The filter value is converted implicitly to Integer, so it must hold
                            ' a whole number for this assignment to succeed.
                            int_id = campoReporte.getA_str_valor
                            Dim dtt_comando As DataTable
                            dtt_comando = samm_datos.tablas.f_dtt_ejecutarcomando("exec _nombreArchivoExportar " & int_id & "")

                            If Not IsNothing(dtt_comando) Then
                                If dtt_comando.Rows.Count > 0 Then
                                    Dim drwComando As DataRow
                                    drwComando = dtt_comando.Rows.Item(dtt_comando.Rows.Count - 1)
                                    str_nombreReporte = drwComando.Item("nombrePDF")
                                Else
                                    str_nombreReporte = ""
                                End If
                            Else
                                str_nombreReporte = ""
                            End If
                        Next
                    End If
                End If
                If str_nombreReporte = "" Then
                    Return m_obj_repReporte.a_str_reporte.Replace(" ", "_")
                Else
                    Return str_nombreReporte
                End If
            End Get
        End Property
        Public ReadOnly Property a_str_tituloReporte() As String
            Get
                Return m_obj_repReporte.a_str_reporte
            End Get
        End Property
        ''' <summary>
        ''' Joins the report's default options as "code.option" pairs separated by "|". Example:
        ''' default rows (A, x) and (B, y) build "|A.x|B.y", and Substring(1) drops the leading
        ''' separator to give "A.x|B.y"; with no default rows the result is "".
        ''' </summary>
        Public ReadOnly Property a_str_opcionesDefecto() As String
            Get
                Dim dtt_opciones As DataTable
                dtt_opciones = capadatos.samm_datos.rep_opcionReporte.f_dttrep_opcionReportes("id_reporte=" & Me.a_int_idReporte, , "id, opcionReporte, opcionReporte_codigo,defecto", m_obj_repReporte.f_str_getEid)
                Dim str_opcionesDefecto As String
                str_opcionesDefecto = ""
                For Each drw As DataRow In dtt_opciones.Rows
                    If CBool(drw.Item("defecto")) Then
                        str_opcionesDefecto = str_opcionesDefecto & ("|" & drw.Item("opcionreporte_codigo") & "." & drw.Item("opcionreporte"))
                    End If
                Next
                If Not str_opcionesDefecto = "" Then
                    Return str_opcionesDefecto.Substring(1)
                Else
                    Return ""
                End If
            End Get
        End Property
        ''' <summary>
        ''' Filter adjustment runs first, then the type lookup, which also fills m_dtt_indicador.
        ''' The other fields get their defaults afterwards, so a_str_topIndicador starts at "5" and
        ''' a_str_unidadConversion at "1".
        ''' </summary>
        Public Sub New(ByVal p_obj_reporte As capadatos.samm_datos.rep_reporte, ByVal p_obj_filtros As ArrayList)
            m_obj_repReporte = p_obj_reporte
            m_objV_filtros = p_obj_filtros
            Me.s_excepcionFiltros()
            m_enu_tipoReporte = f_enu_tipoReporte()
            m_str_unidadConversion = "1"
            m_str_topIndicador = "5"
            m_str_plantillaIndicador = ""
            m_str_errorEjecucionOrigenes = ""
        End Sub
        ''' <summary>
        ''' For a format report with more than one filter, removes the first filter named "id"
        ''' unless an "id" filter is flagged as a total parameter. With a single filter nothing is
        ''' removed, so this never empties the list. Leaving the loop right after RemoveAt also
        ''' keeps it from indexing past the shortened list.
        ''' </summary>
        Private Sub s_excepcionFiltros()
            Dim bol_quitarID As Boolean
            bol_quitarID = Me.f_bol_quitarID()
            If m_obj_repReporte.a_bol_esFormato And m_objV_filtros.Count > 1 Then
                Dim int_indice As Integer
                Dim campoReporte As samm_datos.rep_campoReporte
                For int_indice = 0 To m_objV_filtros.Count - 1
                    campoReporte = m_objV_filtros.Item(int_indice)
                    If campoReporte.a_str_campoReporte = "id" And bol_quitarID Then
                        m_objV_filtros.RemoveAt(int_indice)
                        Exit For
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' True unless some filter named "id" has a_bol_parametroTotal set; an empty list gives
        ''' True.
        ''' </summary>
        Private Function f_bol_quitarID() As Boolean
            Dim int_indice As Integer
            Dim campoReporte As samm_datos.rep_campoReporte
            For int_indice = 0 To m_objV_filtros.Count - 1
                campoReporte = m_objV_filtros.Item(int_indice)
                If campoReporte.a_str_campoReporte = "id" And campoReporte.a_bol_parametroTotal Then
                    Return False
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' Runs the data sources with user id 0.
        ''' </summary>
        Public Function f_dttV_dataSources() As DataTable()
            Return Me.f_dttV_dataSources(0)
        End Function
        ''' <summary>
        ''' Returns one DataTable per data source, in origin order, named for binding to the layout.
        ''' For eje and other non-indicator reports, each origin of the report runs with the current
        ''' filters. An empty returned string means success; any other text is appended to the error
        ''' text as "message - SP: origin" and stops the loop, so tables gathered before the failure
        ''' are still returned. Indicator reports return exactly two tables, "grafico" and
        ''' "indicador".
        ''' </summary>
        Public Function f_dttV_dataSources(ByVal p_int_id_usuario As Integer) As DataTable()
            Dim dttV_resultadoOrigenes As New ArrayList
            Dim dtt_resultado As DataTable
            dtt_resultado = Nothing
            Dim str_resultadoEjecucion As String
            str_resultadoEjecucion = ""
            Select Case m_enu_tipoReporte
                ' dtt_resultado starts as Nothing and no table is created per origin here, so
                ' naming it after the call relies on f_str_ejecutarOrigen handing a table back
                ' through that argument. Each table is named after its origin procedure.
                Case Is = Global.samm_logica.enu_tipoReporte.eje
                    Dim dtt_origenesDato As DataTable
                    dtt_origenesDato = samm_datos.rep_origenDato.f_dttrep_origenDatos("id_reporte=" & Me.a_int_idReporte, , "origenDato,origenDato_codigo,duracion", m_obj_repReporte.f_str_getEid)
                    For Each drwOrigen As DataRow In dtt_origenesDato.Rows
                        str_resultadoEjecucion = samm_datos.rep_reporte.f_str_ejecutarOrigen(dtt_resultado, drwOrigen.Item("origendato"), m_objV_filtros, drwOrigen.Item("duracion"), m_obj_repReporte.f_str_getEid, p_int_id_usuario)
                        If str_resultadoEjecucion = "" Then
                            dtt_resultado.TableName = drwOrigen.Item("origendato")
                            dttV_resultadoOrigenes.Add(dtt_resultado)
                        Else
                            m_str_errorEjecucionOrigenes = m_str_errorEjecucionOrigenes & (str_resultadoEjecucion + " - SP: " & drwOrigen.Item("origendato"))
                            Exit For
                        End If
                    Next
                Case Is = Global.samm_logica.enu_tipoReporte.ind
                    dtt_resultado = Me.f_dtt_grafico(m_obj_repReporte.a_int_id, m_obj_repReporte.a_str_reporte_codigo)
                    dtt_resultado.TableName = "grafico"
                    dttV_resultadoOrigenes.Add(dtt_resultado)
                    ' The indicator table is the same object loaded in the constructor, so
                    ' renaming it here renames m_dtt_indicador itself.
                    dtt_resultado = m_dtt_indicador
                    dtt_resultado.TableName = "indicador"
                    dttV_resultadoOrigenes.Add(dtt_resultado)
                Case Else
                    Dim dtt_origenesDato As DataTable
                    dtt_origenesDato = samm_datos.rep_origenDato.f_dttrep_origenDatos("id_reporte=" & Me.a_int_idReporte, , "origenDato,origenDato_codigo,duracion", m_obj_repReporte.f_str_getEid)
                    Dim int_origen As Integer
                    int_origen = 1
                    For Each drwOrigen As DataRow In dtt_origenesDato.Rows
                        ' A fresh table for each origin. After a successful run, its rows pass
                        ' through RFI.f_dtt_obtenerDataSource with the origin code, or with an
                        ' empty code when the code column is DBNull.
                        dtt_resultado = New DataTable
                        str_resultadoEjecucion = samm_datos.rep_reporte.f_str_ejecutarOrigen(dtt_resultado, drwOrigen.Item("origendato"), m_objV_filtros, drwOrigen.Item("duracion"), m_obj_repReporte.f_str_getEid, p_int_id_usuario)
                        If str_resultadoEjecucion = "" Then
                            If Global.samm_logica.Miscelanea.f_bol_esDBNULL(drwOrigen.Item("origenDato_codigo").GetType()) Then
                                Dim rfi_lectura As New samm_logica.RFI(Me.a_int_idReporte, -1)
                                dtt_resultado = rfi_lectura.f_dtt_obtenerDataSource(drwOrigen.Item("origendato"), "", dtt_resultado)
                            Else
                                Dim rfi_lectura As New samm_logica.RFI(Me.a_int_idReporte, -1)
                                dtt_resultado = rfi_lectura.f_dtt_obtenerDataSource(drwOrigen.Item("origendato"), drwOrigen.Item("origenDato_codigo"), dtt_resultado)
                            End If
                            ' Names take the form "origen<n>|<code>" with n counting from 1, so
                            ' the second origin with code "det" becomes "origen2|det". Because the
                            ' loop stops at the first failure, the numbers stay consecutive.
                            dtt_resultado.TableName = "origen" & int_origen & "|" & drwOrigen.Item("origenDato_codigo")
                            dttV_resultadoOrigenes.Add(dtt_resultado)
                        Else
                            m_str_errorEjecucionOrigenes = m_str_errorEjecucionOrigenes & (str_resultadoEjecucion + " - SP: " & drwOrigen.Item("origendato"))
                            Exit For
                        End If
                        int_origen = int_origen + 1
                    Next
            End Select
            ' ToArray with the DataTable type gives a DataTable array, which is empty when the
            ' report has no origins or the first one fails.
            Return dttV_resultadoOrigenes.ToArray(GetType(DataTable))
        End Function
        ''' <summary>
        ''' Indicator rows take precedence: a report with any indicator row is ind even if its code
        ''' is "eje". Otherwise a code equal to the enum name "eje" gives eje, a format report gives
        ''' frm, and all others give lis.
        ''' </summary>
        Private Function f_enu_tipoReporte() As Global.samm_logica.enu_tipoReporte
            m_dtt_indicador = capadatos.samm_datos.rep_indicador.f_dttrep_indicadores("id_reporte=" & m_obj_repReporte.a_int_id, , "id,rep_reporte_reporte as titulo,descripcion,cabecera,seccion1,seccion2,seccion3,seccion4,seccion5,seccion6,seccion7,seccion8", m_obj_repReporte.f_str_getEid)
            If m_dtt_indicador.Rows.Count > 0 Then
                Return Global.samm_logica.enu_tipoReporte.ind
            Else
                If m_obj_repReporte.a_str_reporte_codigo = Global.samm_logica.enu_tipoReporte.eje.ToString Then
                    Return Global.samm_logica.enu_tipoReporte.eje
                Else
                    If m_obj_repReporte.a_bol_esFormato Then
                        Return Global.samm_logica.enu_tipoReporte.frm
                    Else
                        Return Global.samm_logica.enu_tipoReporte.lis
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Builds the chart series table. The template loses its last character, so "barras1" is
        ''' passed as "barras", while an empty template stays empty. An empty top value is replaced
        ''' by 10.
        ''' </summary>
        Private Function f_dtt_grafico(ByVal p_int_idReporte As Integer, ByVal p_str_reporte As String) As DataTable
            Dim str_plantilla As String
            str_plantilla = If(m_str_plantillaIndicador = "", "", m_str_plantillaIndicador.Substring(0, m_str_plantillaIndicador.Length - 1))
            Dim dtt_series As DataTable
            If m_str_topIndicador <> "" Then
                dtt_series = samm_logica.RFI.f_dtt_establecerSeries(p_int_idReporte, m_objV_filtros, str_plantilla, m_str_topIndicador, m_str_unidadConversion, m_obj_repReporte.f_str_getEid)
            Else
                dtt_series = samm_logica.RFI.f_dtt_establecerSeries(p_int_idReporte, m_objV_filtros, str_plantilla, 10, m_str_unidadConversion, m_obj_repReporte.f_str_getEid)
            End If
            Return dtt_series
        End Function
    End Class
End Namespace
