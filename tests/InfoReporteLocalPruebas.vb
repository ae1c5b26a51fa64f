''' <summary>
''' Checks what InfoReporteLocal builds from a report id and pairs of filter id and value, passed
''' through Prueba.f_obj_info, against the rows those ids name in the database: the report type, the
''' kept filters, the data source tables and their names, the error text, the template path, the
''' export name and the default options. Each test makes its own objects, and the es-CO culture set
''' in Prueba's constructor is why decimals read as "12,3".
''' </summary>
Public Class InfoReporteLocalPruebas
    Inherits Prueba

    <Fact>
    Public Sub ListadoEjecutaCadaOrigenConElFiltroYElUsuario()
        Dim t_obj_info = f_obj_info(1, 11, "7")
        ' The usuario column checked below holds 3 on both rows, the same number passed here.
        Dim t_dttV = t_obj_info.f_dttV_dataSources(3)
        Assert.Equal(Global.samm_logica.enu_tipoReporte.lis, t_obj_info.a_enu_tipoReporte)
        ' Each table is named by its origin, a bar and its code; the second origin's code
        ' s_dividirOrigenDato(2) numbers the rows 0, 1 cyclically, as checked on columna.
        Assert.Equal({"origen1|", "origen2|s_dividirOrigenDato(2)"}, t_dttV.Select(Function(t_dtt) t_dtt.TableName))
        Assert.Equal({"20", "50"}, f_strV_columna(t_dttV(0), "valor"))
        Assert.Equal({"3", "3"}, f_strV_columna(t_dttV(0), "usuario"))
        Assert.Equal({"0", "1"}, f_strV_columna(t_dttV(1), "columna"))
        Assert.Equal("", t_obj_info.a_str_errorEjecucionOrigenes)
    End Sub

    <Fact>
    Public Sub OrigenQueFallaDetieneLaEjecucionConSuMensaje()
        ' Report 2's second origin fails: only the first origin's table is returned, and the error
        ' text names the procedure after " - SP: ".
        Dim t_obj_info = f_obj_info(2, 21, "7")
        Dim t_dttV = t_obj_info.f_dttV_dataSources()
        Assert.Equal({"origen1|"}, t_dttV.Select(Function(t_dtt) t_dtt.TableName))
        Assert.Equal("origen sin datos - SP: p_falla", t_obj_info.a_str_errorEjecucionOrigenes)
    End Sub

    <Fact>
    Public Sub FormatoQuitaElFiltroIdSalvoConParametroTotal()
        ' Of the filters 31 and 32, only id_documento is kept; with 33 in place of 31, both
        ' filters are kept.
        Dim t_obj_info = f_obj_info(3, 31, "5", 32, "7")
        Assert.Equal(Global.samm_logica.enu_tipoReporte.frm, t_obj_info.a_enu_tipoReporte)
        Assert.Equal({"id_documento"}, t_obj_info.a_objV_filtros.Cast(Of rep_campoReporte).Select(Function(t_obj) t_obj.a_str_campoReporte))
        Assert.Equal(2, f_obj_info(3, 33, "5", 32, "7").a_objV_filtros.Count)
    End Sub

    <Fact>
    Public Sub EjecucionNombraCadaTablaPorSuProcedimiento()
        Dim t_obj_info = f_obj_info(4, 41, "7")
        Dim t_dttV = t_obj_info.f_dttV_dataSources()
        Assert.Equal(Global.samm_logica.enu_tipoReporte.eje, t_obj_info.a_enu_tipoReporte)
        Assert.Equal({"p_items", "p_items_id"}, t_dttV.Select(Function(t_dtt) t_dtt.TableName))
        Assert.Equal({"20", "50"}, f_strV_columna(t_dttV(0), "valor"))
        Assert.Equal({"71", "72"}, f_strV_columna(t_dttV(1), "id"))
    End Sub

    <Fact>
    Public Sub IndicadorDaGraficoEIndicadorConLosDecimalesDelParametro()
        Dim t_obj_info = f_obj_info(5, 51, "2027")
        Dim t_dttV = t_obj_info.f_dttV_dataSources()
        Assert.Equal({"grafico", "indicador"}, t_dttV.Select(Function(t_dtt) t_dtt.TableName))
        Assert.Equal(50, t_obj_info.a_int_idIndicador)
        Assert.Equal({"ene-2027", "ene-2027", "feb-2027"}, f_strV_columna(t_dttV(0), "periodo"))
        Assert.Equal({"12,3", "2,5", "7,8"}, f_strV_columna(t_dttV(0), "valor"))
        ' The total on the first row is the sum of the three values: 12.3 + 2.5 + 7.8 = 22.6.
        Assert.Equal(22.6, CDbl(t_dttV(0).Rows(0)("total")))
        Assert.Equal({"Ventas por mes"}, f_strV_columna(t_dttV(1), "titulo"))
    End Sub

    <Fact>
    Public Sub IndicadorTipo1SinTotalDejaLasSeriesDelTop()
        Dim t_obj_info = f_obj_info(6)
        ' Set before f_dttV_dataSources is called.
        t_obj_info.a_str_topIndicador = "2"
        Dim t_dtt_grafico = t_obj_info.f_dttV_dataSources()(0)
        Assert.Equal({"A", "B", "A"}, f_strV_columna(t_dtt_grafico, "serie1"))
        Assert.Equal({"10,4", "8", "4"}, f_strV_columna(t_dtt_grafico, "valor"))
    End Sub

    <Fact>
    Public Sub IndicadorTipo2SinTopPropioAgrupaOtrosConSuPorcentaje()
        Dim t_obj_info = f_obj_info(7)
        t_obj_info.a_str_topIndicador = "2"
        t_obj_info.a_str_plantillaIndicador = "torta2"
        Dim t_dtt_grafico = t_obj_info.f_dttV_dataSources()(0)
        ' With a top of 2 and the template torta2, the two largest series stay and the rest are
        ' grouped as "Otros"; the percentages 50 + 30 + 20 make up the total of 100 shown on each
        ' row.
        Assert.Equal({"B", "A", "Otros"}, f_strV_columna(t_dtt_grafico, "serie1"))
        Assert.Equal({"50", "30", "20"}, f_strV_columna(t_dtt_grafico, "porcentaje"))
        Assert.Equal({"100", "100", "100"}, f_strV_columna(t_dtt_grafico, "total"))
    End Sub

    <Fact>
    Public Sub IndicadorEscalaElEjeYAlMenorValor()
        Dim t_obj_info = f_obj_info(8)
        Dim t_dtt_grafico = t_obj_info.f_dttV_dataSources()(0)
        Assert.Equal("1000000", t_obj_info.a_str_unidadConversion)
        Assert.Equal({"4", "2,5"}, f_strV_columna(t_dtt_grafico, "valor"))
        Assert.Equal({"4", "2,5"}, f_strV_columna(t_dtt_grafico, "valores"))
    End Sub

    <Fact>
    Public Sub IndicadorTipo3GraficaLosPeriodos()
        Dim t_dtt_grafico = f_obj_info(9).f_dttV_dataSources()(0)
        Assert.Equal({"ene", "ene", "feb"}, f_strV_columna(t_dtt_grafico, "periodo"))
        Assert.Equal({"5", "6", "7"}, f_strV_columna(t_dtt_grafico, "valor"))
    End Sub

    <Fact>
    Public Sub RutaDeLaPlantillaSegunCodigoTipoOPlantilla()
        Dim t_objV_info = {f_obj_info(1), f_obj_info(7), f_obj_info(9), f_obj_info(7)}
        t_objV_info(3).a_str_plantillaIndicador = "torta2"
        For Each t_obj_info In t_objV_info
            t_obj_info.a_str_pathFisico = "/app"
        Next
        ' List report 1 takes its path from its code under reportes, and indicator reports take it
        ' from the template under reportes/indicador; the fourth object shows that setting
        ' a_str_plantillaIndicador changes report 7's path from lineas2 to torta2.
        Assert.Equal({"/app/reportes/ventas.rdlc", "/app/reportes/indicador/lineas2.rdlc",
                      "/app/reportes/indicador/columnas3.rdlc", "/app/reportes/indicador/torta2.rdlc"},
                     t_objV_info.Select(Function(t_obj) t_obj.a_str_pathRdl))
    End Sub

    <Fact>
    Public Sub NombreDeExportacionDelDocumentoODelTitulo()
        Assert.Equal("COT-15", f_obj_info(3, 31, "5", 32, "7").a_str_nombreReporte)
        Assert.Equal("COT-15", f_obj_info(3, 32, "7", 34, "15/01/2027").a_str_nombreReporte)
        ' Report 3 gives COT-15 with either pair of filters, while list report 1 gives
        ' Listado_de_ventas.
        Assert.Equal("Listado_de_ventas", f_obj_info(1, 11, "7").a_str_nombreReporte)
    End Sub

    <Fact>
    Public Sub OpcionesPorDefectoUnidasPorBarra()
        Assert.Equal("A.x|B.y", f_obj_info(1).a_str_opcionesDefecto)
    End Sub
End Class
