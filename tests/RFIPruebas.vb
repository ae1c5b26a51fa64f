''' <summary>
''' Tests RFI's transformations of origin tables: f_dtt_obtenerDataSource picks one by the code it
''' is given and f_dtt_obtenerSubDataSource by the table's TableName. Most inputs are built in
''' memory with f_dtt_tabla and read back as text in es-CO, so dates show as dd/MM/yyyy and decimals
''' with a comma. The last tests check lookups against the database for company "01": reports by
''' template code, the Excel export permission, and an indicator's template type and unit.
''' </summary>
Public Class RFIPruebas
    Inherits Prueba

    ''' <summary>
    ''' Every data source test runs as report 1 with user -1 and origin "origen", so only the code
    ''' and the table vary.
    ''' </summary>
    Private Shared Function f_dtt_origen(p_str_codigo As String, p_dtt As DataTable) As DataTable
        Return New RFI(1, -1).f_dtt_obtenerDataSource("origen", p_str_codigo, p_dtt)
    End Function

    <Fact>
    Public Sub DividirEnTresNumeraLasFilasCiclicamente()
        Dim t_dtt = f_dtt_origen("s_dividirOrigenDato(3)", f_dtt_tabla("a", "1", "2", "3", "4", "5", "6", "7"))
        ' Seven rows are split in three: each row gets its index modulo 3.
        Assert.Equal({"0", "1", "2", "0", "1", "2", "0"}, f_strV_columna(t_dtt, "columna"))
    End Sub

    <Fact>
    Public Sub ProgramacionAnualEtiquetaElMesConSuAnio()
        Dim t_dtt = f_dtt_origen("f_dtt_crearTablaProgramacionAnual", f_dtt_tabla("mes", "3-2027"))
        Assert.Equal({"MAR - 2027"}, f_strV_columna(t_dtt, "mes"))
    End Sub

    <Fact>
    Public Sub ProgramacionSemanalDaElLunesYElDomingoDeLaSemana()
        Dim t_dtt = f_dtt_origen("f_dtt_programacionSemanal2", f_dtt_tabla("ano:Int32,semana:Int32", 2027, 2))
        ' 4 January 2027 is a Monday; week 2 of 2027 runs here from that day to Sunday 10 January.
        Assert.Equal({"04/01/2027 - 10/01/2027"}, f_strV_columna(t_dtt, "fechaSemana"))
    End Sub

    <Fact>
    Public Sub RentabilidadPorRubroYTotalSinDividirPorCero()
        Dim t_dtt = f_dtt_origen("f_dtt_calcularRentabilidad", f_dtt_tabla(
            "costoEjecutadoActividades:Double,cantidadEjecutadoActividades:Double,costoEjecutadoRepuestos:Double," &
            "cantidadEjecutadoRepuestos:Double,costoEjecutadoOtros:Double,cantidadEjecutadoOtros:Double", 60, 100, 10, 20, 0, 0))
        Dim t_dtr = t_dtt.Rows(0)
        ' Each margin is 1 - cost / quantity: 1 - 60/100 = 0.4 and 1 - 10/20 = 0.5; the zero pair
        ' gives 0 instead of failing, and the total is 1 - (60+10+0)/(100+20+0) = 1 - 70/120.
        Assert.Equal({0.4, 0.5, 0, Math.Round(1 - 70 / 120, 10)}, {t_dtr("rent_actividad"), t_dtr("rent_repuesto"), t_dtr("rent_otro"), t_dtr("rent_total")}.Select(Function(t_obj) Math.Round(CDbl(t_obj), 10)))
    End Sub

    <Fact>
    Public Sub CondicionesCotizacionNumeraTodasYMarcaLasDeLaCotizacion()
        Dim t_dtt = f_dtt_origen("f_dtt_condicionesCotizacion", f_dtt_tabla("doc_condicion_condicion,opcionCondicion", "Garantia", "12 meses"))
        ' One input row yields two numbered rows, so the output lists more conditions than the
        ' input; only the second row keeps the option "12 meses".
        Assert.Equal({"1", "2"}, f_strV_columna(t_dtt, "num"))
        Assert.Equal({"", "12 meses"}, f_strV_columna(t_dtt, "opcionCondicion"))
    End Sub

    <Fact>
    Public Sub OtEnBlancoDaUnaFilaConIdMenosUno()
        Dim t_dtt = f_dtt_origen("f_dtt_otEnBlanco", f_dtt_tabla("id_:Int32"))
        Assert.Equal({"-1"}, f_strV_columna(t_dtt, "id_"))
    End Sub

    <Fact>
    Public Sub ItemsCotizacionAgrupaKitsEquiposAdicionalesYCatalogosConLaTRM()
        ' Rows: id, superior, catalogo, subtipo, tipo, item, cantidad, subtotal e iva planeados.
        Dim t_dtt = f_dtt_tabla("id:Int32,id_itemDocumento_superior:Int32,id_catalogo:Int32,id_subtipocatalogo:Int32," &
            "id_tipoCatalogo:Int32,itemDocumento,cantidadPlaneado:Double,subtotalPlaneado:Double,ivaPlaneado:Double",
            201, 0, 0, 0, 0, "Kit bomba", 0, 0, 0,
            202, 201, 0, 0, 0, "Linea kit", 0, 0, 0,
            203, 202, 101, 5, 1, "Sello", 2, 100, 19,
            204, 202, 103, 6, 2, "Motor", 3, 0, 0,
            205, 0, 0, 0, 0, "Equipo extra", 0, 0, 0,
            206, 205, 0, 0, 0, "Grupo", 0, 0, 0,
            207, 206, 104, 5, 1, "Aceite", 4, 200, 38,
            208, 206, 101, 5, 1, "Sello", 1, 100, 19,
            209, 0, 104, 5, 1, "Aceite", 1, 10, 1.9)
        For Each t_strV In ("id_documento|20;num|;detalle|'';catalogo_codigo|'';totalPlaneado|subtotalPlaneado + ivaPlaneado;" &
                "valorUnitarioPlaneado|0;cantidadEjecutado|cantidadPlaneado;subtotalEjecutado|subtotalPlaneado;" &
                "ivaEjecutado|ivaPlaneado;totalEjecutado|totalPlaneado;valorUnitarioEjecutado|0").Split(";").Select(Function(t_str) t_str.Split("|"))
            ' Each "name|expression" pair adds a computed Double column, or a String column when
            ' the expression is ''; they are added in this order because an expression column can
            ' only name columns that already exist, as totalEjecutado names totalPlaneado.
            t_dtt.Columns.Add(t_strV(0), If(t_strV(1) = "''", GetType(String), GetType(Double)), t_strV(1))
        Next
        t_dtt = f_dtt_origen("f_dtt_adecuarItemsCotizacionLanvemex", t_dtt)
        ' The nine input rows come out as six, indented by leading spaces, and Motor leaves the
        ' kit for a group of its own.
        Assert.Equal({"     Kit bomba", "         Linea kit", "          Sello", "     Equipo extra", "     Motor", "     Aceite"}, f_strV_columna(t_dtt, "itemDocumento"))
        Assert.Equal({"KITS", "KITS", "KITS", "EQUIPOS ADICIONAL", "MOTORES", "REPUESTOS"}, f_strV_columna(t_dtt, "id_subtipocatalogo"))
        ' Subtotals are 1.125 times the input: Kit bomba 100 gives 112,5, Equipo extra 200 + 100 =
        ' 300 gives 337,5 and Aceite 10 gives 11,25, while the kit's inner lines show -5.
        Assert.Equal({"112,5", "-5", "-5", "337,5", "0", "11,25"}, f_strV_columna(t_dtt, "subtotalPlaneado"))
        Assert.Equal({"2", "2", "2", "5", "3", "1"}, f_strV_columna(t_dtt, "cantidadPlaneado"))
        ' Unit values divide subtotal by quantity: 112,5 / 2 = 56,25 and 337,5 / 5 = 67,5, where 5
        ' is 4 + 1 from the equipo extra's two lines.
        Assert.Equal({"56,25", "-5", "-5", "67,5", "0", "11,25"}, f_strV_columna(t_dtt, "valorUnitarioPlaneado"))
        Assert.Equal({"3", "0", "8", "0", "3", "0"}, f_strV_columna(t_dtt, "puntos"))
        ' The executed unit values 50 and 60 equal the input subtotals over the same quantities:
        ' 100 / 2 and 300 / 5.
        Assert.Equal({"K-100", "50", "60"}, {t_dtt.Rows(0)("catalogo_codigo").ToString, t_dtt.Rows(0)("valorUnitarioEjecutado").ToString, t_dtt.Rows(3)("valorUnitarioEjecutado").ToString})
    End Sub

    <Fact>
    Public Sub MovimientoEquipoDaLaSucursalAnteriorDelMismoEquipo()
        Dim t_dtt = f_dtt_origen("f_dtt_movimientoEquipo", f_dtt_tabla("equipo,fecha:DateTime,sucursal",
            "E2", #1/5/2027#, "Sur", "E1", #2/1/2027#, "Centro", "E2", #1/1/2027#, "Norte", "E1", #1/10/2027#, "Norte"))
        Assert.Equal({"E1", "E1", "E2", "E2"}, f_strV_columna(t_dtt, "equipo"))
        Assert.Equal({"Norte", "Centro", "Norte", "Sur"}, f_strV_columna(t_dtt, "sucursal"))
        ' Rows are sorted by equipo, then by fecha (#1/5/2027# is 5 January), and each equipo's
        ' first movement has an empty previous sucursal.
        Assert.Equal({"", "Norte", "", "Norte"}, f_strV_columna(t_dtt, "sucursal_anterior"))
    End Sub

    <Fact>
    Public Sub CodigoDesconocidoDevuelveLaMismaTabla()
        Dim t_dtt = f_dtt_tabla("a", "1")
        ' Assert.Same checks that the very same instance comes back, not a copy.
        Assert.Same(t_dtt, f_dtt_origen("otro", t_dtt))
    End Sub

    <Fact>
    Public Sub SubreporteCheckListSeDivideEnDos()
        Dim t_dtt = f_dtt_tabla("a", "1", "2", "3")
        t_dtt.TableName = "rep_checkListXOT"
        ' TableName rep_checkListXOT selects the split in two, so three rows get 0, 1, 0.
        Assert.Equal({"0", "1", "0"}, f_strV_columna(RFI.f_dtt_obtenerSubDataSource(t_dtt), "columna"))
    End Sub

    <Fact>
    Public Sub SubreporteSemanalAbreOtraFilaSiElDiaYaEstaOcupado()
        Dim t_dtt = f_dtt_tabla("nombre,semana:Int32,año:Int32,dia_semana:Int32,prefijo,documento_numero:Int32,desde_fh:DateTime,duracion:Double,tercero,tiposervicio,equipo",
            "Ana", 10, 2027, 1, "OT", 5, #3/8/2027 8:30:00 AM#, 1.5, "Cliente", "Preventivo", "Bomba",
            "Ana", 10, 2027, 1, "OT", 6, #3/8/2027 2:00:00 PM#, 1, "Cliente", "Correctivo", "Motor",
            "Ana", 10, 2027, 2, "OT", 7, #3/9/2027 9:00:00 AM#, 2, "Otro", "Preventivo", "Bomba")
        t_dtt.TableName = "rep_programacionSemanal"
        t_dtt = RFI.f_dtt_obtenerSubDataSource(t_dtt)
        Assert.Equal({"10-2027", "10-2027"}, f_strV_columna(t_dtt, "semana"))
        ' Both Monday tasks fall on day 1, so the second opens a new row; each cell joins
        ' prefix-number, date, start-end, tercero, service type and equipo with %, and the end is
        ' the start plus duracion hours: 8:30 + 1.5 = 10:00.
        Assert.Equal({"OT-5%08/03/2027%08:30-10:00%Cliente%Preventivo%Bomba", "OT-6%08/03/2027%14:00-15:00%Cliente%Correctivo%Motor"}, f_strV_columna(t_dtt, "lunes"))
        Assert.Equal({"OT-7%09/03/2027%09:00-11:00%Otro%Preventivo%Bomba", ""}, f_strV_columna(t_dtt, "martes"))
    End Sub

    <Fact>
    Public Sub ProgramacionAnualPorSucursalYPorEquipoCuentaLosDiasDelMes()
        Dim t_dtt = f_dtt_tabla("sucursal,equipo,fecha_ff:DateTime", "Norte", "B1", #3/4/2027#, "Norte", "B1", #3/9/2027#,
                                "Sur", "B2", #3/5/2027#, "Sur", "B2", #4/5/2027#)
        Dim t_obj_rfi As New RFI(1, -1)
        ' Both grids give the same result here: one row per sucursal or equipo for month 3, a
        ' column per day holding 1 on days with a fecha_ff, and the April date left out, since day
        ' 5 counts only 1.
        For Each t_dtt_grilla As DataTable In {t_obj_rfi.f_dtt_crearTablaProgramacionAnualSucursal(t_dtt, 3), t_obj_rfi.f_dtt_crearTablaProgramacionAnualEquipo(t_dtt, 3)}
            Assert.Equal({"MAR - 2027", "MAR - 2027"}, f_strV_columna(t_dtt_grilla, "mes"))
            Assert.Equal({"1", "0"}, f_strV_columna(t_dtt_grilla, "4"))
            Assert.Equal({"1", "0"}, f_strV_columna(t_dtt_grilla, "9"))
            Assert.Equal({"0", "1"}, f_strV_columna(t_dtt_grilla, "5"))
        Next
    End Sub

    <Fact>
    Public Sub ReportePorCodigoRdlConComillaYSinCoincidencia()
        Dim t_obj_rfi As New RFI(RFI.f_int_idReporteXRDL("o'brien", "01"), -1)
        Assert.Equal("Reporte de O'Brien", t_obj_rfi.f_str_tituloReporte)
        Assert.Equal("o'brien", t_obj_rfi.f_str_codigoReporte)
        ' A code with a quote in it is found, and a code with no match gives 0.
        Assert.Equal(0, RFI.f_int_idReporteXRDL("no existe", "01"))
    End Sub

    <Fact>
    Public Sub PermisoExportarExcelSoloParaElPerfilQueLoTiene()
        Assert.True(RFI.f_bol_permisoExportarExcel(1, "doc_documento", "01"))
        Assert.False(RFI.f_bol_permisoExportarExcel(2, "doc_documento", "01"))
    End Sub

    <Fact>
    Public Sub TipoDePlantillaYUnidadDelCodigoDelIndicador()
        ' Indicator 5 has template type 1 and unit kg; indicator 1 gives 0 and "".
        Assert.Equal({1, 0}, {RFI.f_int_tipoPlantilla(5, "01"), RFI.f_int_tipoPlantilla(1, "01")})
        Assert.Equal({"kg", ""}, {RFI.f_str_unidadIndicador(5, "01"), RFI.f_str_unidadIndicador(1, "01")})
    End Sub
End Class
