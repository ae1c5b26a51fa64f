' Reshapes report data tables into the layouts that report templates and charts read, and builds
' chart series for indicator reports. RFI holds one rep_reporte for its title and code, while
' f_dtt_obtenerDataSource and f_dtt_obtenerSubDataSource pick a transformer by a code string or by
' the table's TableName, and return the table untouched when nothing matches. The transformers
' split rows into columns, pivot a weekly schedule and count rows per day of a month. They also
' derive profitability ratios and week ranges, number quotation conditions, and regroup quotation
' items by catalogue subtype with kit roll-ups. f_dtt_establecerSeries fetches counts, reads a
' template type from the indicator code, trims series to a top N, scales values by a power of 1000
' and rounds them. Several transformers add columns to the table they receive and return that same
' table, so each should run once per table.
Imports capadatos
Imports capadatos.samm_datos
Imports samm_logica
Namespace samm_logica
Public Class RFI

    ''' <summary>
    ''' Report record behind f_str_tituloReporte and f_str_codigoReporte; each constructor sets it
    ''' and no other member of the class reassigns it.
    ''' </summary>
    Private m_obj_reporte As rep_reporte
    ''' <summary>
    ''' Loads the report by p_idReporte with p_idUsuario through the rep_reporte constructor; the
    ''' title and code accessors return whatever that object then holds.
    ''' </summary>
    Sub New(ByVal p_idReporte As Integer, ByVal p_idUsuario As Integer)
        m_obj_reporte = New rep_reporte(p_idReporte, p_idUsuario)
    End Sub

    ''' <summary>
    ''' Wraps an already loaded report, so the RFI and the caller share the same rep_reporte
    ''' instance.
    ''' </summary>
    Sub New(ByVal p_obj_reporte As rep_reporte)
        m_obj_reporte = p_obj_reporte
    End Sub
    Function f_str_tituloReporte() As String
        Return m_obj_reporte.a_str_reporte
    End Function

    Public Function f_str_codigoReporte() As String
        Return m_obj_reporte.a_str_reporte_codigo
    End Function
    ''' <summary>
    ''' Gives each row a position number that cycles through 0 to p_int_numeroPartes - 1, so a
    ''' report can lay rows out in that many side-by-side columns; with 7 rows and 3 parts the
    ''' numbers are 0,1,2,0,1,2,0. The rows are merged into a new table and the extra column is
    ''' added there, so p_dtt itself gets no "columna" column.
    ''' </summary>
    Private Shared Function s_dividirOrigenDato(ByVal p_dtt As DataTable, ByVal p_int_numeroPartes As Integer) As DataTable
        Dim t_dtt As DataTable = New DataTable
        t_dtt.Merge(p_dtt)
        ' Added without a type, so the column is String-typed and the position numbers are stored
        ' as text such as "0" and "2".
        t_dtt.Columns.Add("columna")
        Dim t_int_indice As Integer = 0

        For Each t_dtr As DataRow In t_dtt.Rows
            ' The reset runs before the assignment, which keeps every value below
            ' p_int_numeroPartes; with 0 parts it fires only on the first row and the numbers then
            ' count up 0,1,2 and on.
            If t_int_indice = p_int_numeroPartes Then
                t_int_indice = 0
            End If

            t_dtr.Item("columna") = t_int_indice
            t_int_indice += 1
        Next
        Return t_dtt
    End Function
    ''' <summary>
    ''' Pivots schedule rows into one row per nombre and week, with one column per weekday, for the
    ''' sub-report table named rep_programacionSemanal. Input rows need nombre, semana, año,
    ''' dia_semana, prefijo, documento_numero, desde_fh, duracion, tercero, tiposervicio and equipo.
    ''' When the day cell is already taken in every row with the same nombre and week, another row
    ''' with that key is appended, so two bookings on one Monday produce two rows.
    ''' </summary>
    Private Shared Function programacionSemanal(ByVal p_dtt As DataTable) As DataTable
        Dim t_dtt_resultado As DataTable = New DataTable
        Dim t_dcl As DataColumn
        Dim t_dtr_resultado As DataRow

        ' Every column defaults to "" so the = "" tests below work on fresh rows instead of
        ' meeting DBNull.
        t_dcl = New DataColumn("nombre")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)


        t_dcl = New DataColumn("semana")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)


        t_dcl = New DataColumn("lunes")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)


        t_dcl = New DataColumn("martes")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)


        t_dcl = New DataColumn("miercoles")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)


        t_dcl = New DataColumn("jueves")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)


        t_dcl = New DataColumn("viernes")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)


        t_dcl = New DataColumn("sabado")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)


        t_dcl = New DataColumn("domingo")
        t_dcl.DefaultValue = ""
        t_dtt_resultado.Columns.Add(t_dcl)

        Dim t_int_semana As Integer = 0
        Dim t_int_indice As Integer = 0
        ' Set once the current source row has been written into an existing result row; it decides
        ' whether a new row must be inserted after the scan.
        Dim t_bol_continue As Boolean
        'returna un datatable donde los registros donde encuentren en la misma semana se mezcle en la misma semana hacia la derecha

        For Each t_dtr As DataRow In p_dtt.Rows
            'la primera vez no tiene nada el datatable resultante entonces estableze la primera fila
            If t_dtt_resultado.Rows.Count = 0 Then
                ' Seeds an empty row for the first source row; the scan that follows then finds
                ' this row by its key and fills the day cell, so the first record is placed by the
                ' same code as every other.
                t_dtr_resultado = t_dtt_resultado.NewRow
                ' The week key joins week and year with a dash, e.g. semana 5 and año Y give
                ' "5-Y", so equal week numbers from different years stay apart.
                t_dtr_resultado("semana") = t_dtr("semana") & "-" & t_dtr("año")
                t_dtr_resultado("nombre") = t_dtr("nombre")
                t_dtt_resultado.Rows.Add(t_dtr_resultado)
            End If
            ' The index and the flag are reset for every source row, since each scan starts again
            ' from the first result row.
            t_int_indice = 0
            t_bol_continue = False
            ' Linear scan over result rows; a row matches only when nombre and the week key are
            ' both equal, and rows for other names or weeks are passed over.
            Do While t_int_indice < t_dtt_resultado.Rows.Count
                t_dtr_resultado = t_dtt_resultado.Rows(t_int_indice)

                'si existe el nombre de la semana
                If t_dtr_resultado!nombre = t_dtr!nombre And
                t_dtr_resultado!semana = t_dtr("semana") & "-" & t_dtr("año") Then
                    ' dia_semana 1 fills lunes through 7 for domingo; any other value matches no
                    ' case, leaves the flag False and therefore appends a new row with no day cell
                    ' filled.
                    Select Case t_dtr!dia_semana
                        Case 1
                            If t_dtr_resultado("lunes") = "" Then
                                ' Cell text is prefijo-documento_numero, the start date as
                                ' dd/MM/yyyy, start and end times, then tercero, tiposervicio and
                                ' equipo, joined by %. The end time is desde_fh plus duracion
                                ' hours, so a start at 08:30 with duracion 1.5 gives
                                ' "08:30-10:00"; desde_fh must parse with Date.Parse under the
                                ' current culture.
                                t_dtr_resultado!lunes = t_dtr!prefijo & "-" & t_dtr!documento_numero &
                                                        "%" & Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") &
                                                        "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") &
                                                        "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                                t_bol_continue = True

                            End If
                            ' Leaves the scan as soon as the record is placed; if the cell was
                            ' already taken the scan goes on to later rows with the same key.
                            If t_bol_continue Then
                                Exit Do
                            End If

                        Case 2
                            If t_dtr_resultado("martes") = "" Then
                                t_dtr_resultado!martes = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                         Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                                t_bol_continue = True
                            End If
                            If t_bol_continue Then
                                Exit Do
                            End If
                        Case 3
                            If t_dtr_resultado("miercoles") = "" Then
                                t_dtr_resultado!miercoles = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                            Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                                t_bol_continue = True
                            End If
                            If t_bol_continue Then
                                Exit Do
                            End If
                        Case 4
                            If t_dtr_resultado("jueves") = "" Then
                                t_dtr_resultado!jueves = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                                t_bol_continue = True
                            End If
                            If t_bol_continue Then
                                Exit Do
                            End If
                        Case 5
                            If t_dtr_resultado("viernes") = "" Then
                                t_dtr_resultado!viernes = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                                t_bol_continue = True
                            End If
                            If t_bol_continue Then
                                Exit Do
                            End If
                        Case 6
                            If t_dtr_resultado("sabado") = "" Then
                                t_dtr_resultado!sabado = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                                t_bol_continue = True
                            End If
                            If t_bol_continue Then
                                Exit Do
                            End If
                        Case 7
                            If t_dtr_resultado("domingo") = "" Then
                                t_dtr_resultado!domingo = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                            Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                                t_bol_continue = True
                            End If
                            If t_bol_continue Then
                                Exit Do
                            End If
                    End Select
                End If
                t_int_indice += 1
            Loop
            ' No matching row had a free cell for this weekday, so the record starts a new row
            ' with the same name and week key.
            If t_bol_continue = False Then
                'no encontro el registro entonces debe insertar
                t_dtr_resultado = t_dtt_resultado.NewRow
                t_dtr_resultado("nombre") = t_dtr("nombre")
                t_dtr_resultado("semana") = t_dtr("semana") & "-" & t_dtr("año")
                Select Case t_dtr!dia_semana
                    Case 1
                        t_dtr_resultado!lunes = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                        Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo

                    Case 2
                        t_dtr_resultado!martes = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                        Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                    Case 3
                        t_dtr_resultado!miercoles = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                        Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                    Case 4
                        t_dtr_resultado!jueves = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                        Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                    Case 5
                        t_dtr_resultado!viernes = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                        Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                    Case 6
                        t_dtr_resultado!sabado = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                        Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                    Case 7
                        t_dtr_resultado!domingo = t_dtr!prefijo & "-" & t_dtr!documento_numero & "%" &
                                                        Format(Date.Parse(t_dtr("desde_fh")).Date, "dd/MM/yyyy") & "%" & Format(t_dtr!desde_fh, "HH:mm") & "-" & Format(Date.Parse(t_dtr!desde_fh).AddHours(t_dtr!duracion), "HH:mm") & "%" & t_dtr!tercero & "%" & t_dtr!tiposervicio & "%" & t_dtr!equipo
                End Select
                ' The new row joins the table that the scan walks, so later records for this name
                ' and week can fill its other weekdays.
                t_dtt_resultado.Rows.Add(t_dtr_resultado)
            End If

        Next


        Return t_dtt_resultado
    End Function
    ''' <summary>
    ''' Replaces each "mes" value in place with a label from f_str_pasarAMeses, e.g. "3" becomes the
    ''' first three letters of the month name in upper case, " - " and the current year; the column
    ''' must accept strings, and the same table is returned.
    ''' </summary>
    Public Function f_dtt_crearTablaProgramacionAnual(ByVal p_dtt As DataTable) As DataTable
        For Each t_obj_fila In p_dtt.Rows
            t_obj_fila("mes") = f_str_pasarAMeses(t_obj_fila("mes"))
        Next
        Return p_dtt
    End Function
    ''' <summary>
    ''' This counts source rows per sucursal and per day of month p_int_mes. The day columns default to
    ''' 0 so that += works on new rows.
    ''' </summary>
    Public Function f_dtt_crearTablaProgramacionAnualSucursal(ByVal p_dtt As DataTable, ByVal p_int_mes As Integer)
        Dim t_dtt As DataTable = New DataTable
        Dim t_dtr_resultado As DataRow
        Dim t_dtc As DataColumn

        t_dtc = New DataColumn("sucursal")
        t_dtt.Columns.Add(t_dtc)
        ' Day columns are named "1" to "31" and created right after "sucursal", so each column's
        ' ordinal equals its day number; the counting below depends on that order.
        For t_int_dia = 1 To 31

            t_dtc = New DataColumn(CStr(t_int_dia))
            t_dtc.DefaultValue = 0

            t_dtt.Columns.Add(t_dtc)

        Next

        ' Holds "month-year" while counting and is turned into a readable label only after all
        ' rows are counted.
        t_dtt.Columns.Add("mes")

        For Each t_obj_fila As DataRow In p_dtt.Rows
            ' Only the month is compared, not the year, so source rows from the same month of
            ' different years count into the same sucursal row.
            If CDate(t_obj_fila("fecha_ff")).Month = p_int_mes Then
                Dim t_int_filaExistente As Integer = 0
                For Each t_obj_fila1 As DataRow In t_dtt.Rows
                    If t_obj_fila1("sucursal") = t_obj_fila("sucursal") Then
                        ' Indexing the row with the Integer Day selects a column by ordinal, not
                        ' by name; ordinal 0 is "sucursal", so day 14 lands in the column named
                        ' "14". Adding a column before the day columns would shift every count.
                        t_obj_fila1(CDate(t_obj_fila("fecha_ff")).Day) += 1
                        t_obj_fila1("mes") = CDate(t_obj_fila("fecha_ff")).Month & "-" & CDate(t_obj_fila("fecha_ff")).Year
                        ' Any non-zero value marks that the sucursal already has a row; only the
                        ' test against 0 below reads it.
                        t_int_filaExistente = 5
                    End If

                Next
                ' A new row is created only when no existing row matched, which keeps one row per
                ' sucursal.
                If t_int_filaExistente = 0 Then
                    t_dtr_resultado = t_dtt.NewRow
                    t_dtr_resultado("sucursal") = t_obj_fila("sucursal")
                    t_dtr_resultado(CDate(t_obj_fila("fecha_ff")).Day) += 1
                    t_dtr_resultado("mes") = CDate(t_obj_fila("fecha_ff")).Month & "-" & CDate(t_obj_fila("fecha_ff")).Year

                    t_dtt.Rows.Add(t_dtr_resultado)
                End If

            End If
        Next
        ' Each row's last "mes" write came from a source row of the requested month, so the label
        ' names that month and the year of the last matching row.
        For Each t_obj_fila1 As DataRow In t_dtt.Rows
            t_obj_fila1("mes") = f_str_pasarAMeses(t_obj_fila1("mes"))
        Next

        Return t_dtt

    End Function
    ''' <summary>
    ''' Same counting as the sucursal version, keyed on equipo: one row per equipo with per-day
    ''' counts for month p_int_mes and a "mes" label; the day columns again default to 0 and sit at
    ''' ordinals 1 to 31.
    ''' </summary>
    Public Function f_dtt_crearTablaProgramacionAnualEquipo(ByVal p_dtt As DataTable, ByVal p_int_mes As Integer)
        Dim t_dtt As DataTable = New DataTable
        Dim t_dtr_resultado As DataRow
        Dim t_dtc As DataColumn

        t_dtc = New DataColumn("equipo")
        t_dtt.Columns.Add(t_dtc)
        For t_int_dia = 1 To 31

            t_dtc = New DataColumn(CStr(t_int_dia))
            t_dtc.DefaultValue = 0

            t_dtt.Columns.Add(t_dtc)

        Next

        t_dtt.Columns.Add("mes")

        For Each t_obj_fila As DataRow In p_dtt.Rows
            If CDate(t_obj_fila("fecha_ff")).Month = p_int_mes Then
                Dim t_int_filaExistente As Integer = 0
                For Each t_obj_fila1 As DataRow In t_dtt.Rows
                    If t_obj_fila1("equipo") = t_obj_fila("equipo") Then
                        ' As above, the Integer Day picks the column by ordinal, which works
                        ' because "equipo" is column 0.
                        t_obj_fila1(CDate(t_obj_fila("fecha_ff")).Day) += 1
                        t_obj_fila1("mes") = CDate(t_obj_fila("fecha_ff")).Month & "-" & CDate(t_obj_fila("fecha_ff")).Year
                        t_int_filaExistente = 5
                    End If

                Next
                If t_int_filaExistente = 0 Then
                    t_dtr_resultado = t_dtt.NewRow
                    t_dtr_resultado("equipo") = t_obj_fila("equipo")
                    t_dtr_resultado(CDate(t_obj_fila("fecha_ff")).Day) += 1
                    t_dtr_resultado("mes") = CDate(t_obj_fila("fecha_ff")).Month & "-" & CDate(t_obj_fila("fecha_ff")).Year

                    t_dtt.Rows.Add(t_dtr_resultado)
                End If

            End If
        Next
        For Each t_obj_fila1 As DataRow In t_dtt.Rows
            t_obj_fila1("mes") = f_str_pasarAMeses(t_obj_fila1("mes"))
        Next

        Return t_dtt

    End Function

    ''' <summary>
    ''' Turns "month-year" or a bare "month" into the three-letter upper-case month name, " - " and
    ''' the year; "3" with no year uses the current year. The month name comes from the current
    ''' culture, and a non-numeric part or a month outside 1 to 12 throws.
    ''' </summary>
    Private Function f_str_pasarAMeses(ByVal p_str_mes As String) As String
        Dim t_str As String = p_str_mes
        Dim t_dat As Date
        If t_str.Split("-").Length > 1 Then
            ' The year is the part after the dash and the month the part before it, so "11-Y"
            ' gives year Y and month 11.
            t_dat = New Date(Integer.Parse(p_str_mes.Split("-")(1)), Integer.Parse(p_str_mes.Split("-")(0)), 1)
        Else
            t_dat = New Date(Today.Year, Integer.Parse(p_str_mes.Split("-")(0)), 1)
        End If
        Return Format(t_dat, "MMMM").Substring(0, 3).ToUpper & " - " & t_dat.Year
    End Function
    ''' <summary>
    ''' Chooses a transformer by the code stored for the report and returns its result; an unknown
    ''' or empty code returns p_dtt as it came. p_str_codigoOrigenDato must match a case label
    ''' exactly, including the part count in parentheses for the two split codes.
    ''' </summary>
    Public Function f_dtt_obtenerDataSource(ByVal p_str_origenDato As String, ByVal p_str_codigoOrigenDato As String, ByVal p_dtt As DataTable) As DataTable

        Select Case p_str_codigoOrigenDato
            Case "f_dtt_movimientoEquipo"
                Return Equipo.f_dtt_movimientoEquipo(p_dtt)
            Case "s_dividirOrigenDato(3)"
                Return s_dividirOrigenDato(p_dtt, 3)
            Case "s_dividirOrigenDato(2)"
                Return s_dividirOrigenDato(p_dtt, 2)

            Case "f_dtt_crearTablaProgramacionAnual"
                Return f_dtt_crearTablaProgramacionAnual(p_dtt)


            ' Routes to the quotation-item regrouping, which returns a new table rather than the
            ' input.
            Case "f_dtt_adecuarItemsCotizacionLanvemex"
                Return f_dtt_adecuarItemsCotizacionLanvemex(p_dtt)

            Case "f_dtt_programacionSemanal2"
                Return f_dtt_programacionSemanal2(p_dtt)

            Case "f_dtt_calcularRentabilidad"
                Return f_dtt_calcularRentabilidad(p_dtt)
            Case "f_dtt_condicionesCotizacion"
                Return f_dtt_condicionesCotizacion(p_dtt)
            Case "f_dtt_otEnBlanco"
                Return f_dtt_otEnBlanco(p_dtt)
            ' Codes with no transformer pass the data through unchanged.
            Case Else
                Return p_dtt

        End Select


    End Function
    ''' <summary>
    ''' Adds four Double columns to p_dtt and fills each with 1 minus cost over quantity for
    ''' activities, parts, others and their sum. With costs 60, 30, 10 and quantities 100, 50, 50
    ''' the ratios are 0.4, 0.4, 0.8 and the total is 1 - 100/200 = 0.5. Adding the columns a second
    ''' time would throw, so a table must pass through here only once.
    ''' </summary>
    Private Function f_dtt_calcularRentabilidad(ByVal p_dtt As DataTable) As DataTable
        p_dtt.Columns.Add(New DataColumn("rent_actividad", GetType(Double)))
        p_dtt.Columns.Add(New DataColumn("rent_repuesto", GetType(Double)))
        p_dtt.Columns.Add(New DataColumn("rent_otro", GetType(Double)))
        p_dtt.Columns.Add(New DataColumn("rent_total", GetType(Double)))
        Dim t_dbl_numerador As Double
        Dim t_dbl_denominador As Double

        For Each t_dtr As DataRow In p_dtt.Rows
            ' A zero quantity yields 0 instead of dividing by zero; the cost and quantity columns
            ' must hold numbers, not DBNull.
            If t_dtr("cantidadEjecutadoActividades") = 0 Then
                t_dtr("rent_actividad") = 0
            Else
                t_dtr("rent_actividad") = 1 - CDbl(t_dtr("costoEjecutadoActividades") / t_dtr("cantidadEjecutadoActividades"))

            End If
            If t_dtr("cantidadEjecutadoRepuestos") = 0 Then
                t_dtr("rent_repuesto") = 0
            Else
                t_dtr("rent_repuesto") = 1 - CDbl(t_dtr("costoEjecutadoRepuestos") / t_dtr("cantidadEjecutadoRepuestos"))
            End If
            If t_dtr("cantidadEjecutadoOtros") = 0 Then
                t_dtr("rent_otro") = 0
            Else
                t_dtr("rent_otro") = 1 - CDbl(t_dtr("costoEjecutadoOtros") / t_dtr("cantidadEjecutadoOtros"))
            End If

            ' The total divides the summed costs by the summed quantities; it is not the average
            ' of the three ratios.
            t_dbl_denominador = t_dtr("cantidadEjecutadoOtros") + t_dtr("cantidadEjecutadoRepuestos") + t_dtr("cantidadEjecutadoActividades")
            t_dbl_numerador = t_dtr("costoEjecutadoActividades") + t_dtr("costoEjecutadoRepuestos") + t_dtr("costoEjecutadoOtros")
            If t_dbl_denominador = 0 Then
                t_dtr("rent_total") = 0
            Else
                t_dtr("rent_total") = 1 - t_dbl_numerador / t_dbl_denominador
            End If

        Next
        Return p_dtt
    End Function
    ''' <summary>
    ''' Adds a "fechaSemana" text column to p_dtt holding the Monday-to-Sunday range, as dd/MM/yyyy
    ''' - dd/MM/yyyy, for week "semana" of year "ano". Weeks count in 7-day steps from the first of
    ''' January and are then widened to the surrounding Monday and Sunday, so a range may start in
    ''' the previous year.
    ''' </summary>
    Private Function f_dtt_programacionSemanal2(ByVal p_dtt As DataTable) As DataTable
        p_dtt.Columns.Add("fechaSemana", GetType(String))
        Dim t_dat_primerDia As Date
        Dim t_dat_ultimoDia As Date
        Dim t_dat_lunes As Date
        Dim t_dat_domingo As Date

        For Each t_dtr As DataRow In p_dtt.Rows
            t_dat_primerDia = New Date(t_dtr("ano"), 1, 1)
            ' Week 1 maps to the first of January itself and week 3 to 14 days later; semana must
            ' be 1 or more for the day to stay in year "ano".
            t_dat_primerDia = t_dat_primerDia.AddDays(7 * (t_dtr("semana") - 1))

            ' Both ends come from the same day, so the range always contains it: the Monday on or
            ' before it and the Sunday on or after it.
            t_dat_lunes = f_dat_calcularLunes(t_dat_primerDia)
            t_dat_domingo = f_dat_calcularDomingo(t_dat_primerDia)

            t_dtr("fechaSemana") = Format(t_dat_lunes, "dd/MM/yyyy") & " - " & Format(t_dat_domingo, "dd/MM/yyyy")
        Next
        Return p_dtt
    End Function
    ''' <summary>
    ''' DayOfWeek runs from Sunday = 0 to Saturday = 6, so subtracting 1 gives the days back to
    ''' Monday; a Wednesday (3) goes back 2 days. Sunday gives -1 and is sent back 6 days to the
    ''' Monday that starts its week.
    ''' </summary>
    Private Function f_dat_calcularLunes(ByRef p_dat As Date) As Date
        Dim t_int_diferencia As Integer = p_dat.DayOfWeek - 1
        If t_int_diferencia = -1 Then
            Return p_dat.AddDays(-6)
        End If
        Return p_dat.AddDays(-1 * t_int_diferencia)
    End Function
    ''' <summary>
    ''' 7 minus DayOfWeek is the number of days forward to Sunday; a Wednesday (3) moves 4 days and
    ''' a Saturday (6) moves 1. Sunday gives 7 and is returned unchanged.
    ''' </summary>
    Private Function f_dat_calcularDomingo(ByRef p_dat As Date) As Date
        Dim t_int_diferencia As Integer = 7 - p_dat.DayOfWeek
        If t_int_diferencia = 7 Then
            Return p_dat
        End If
        Return p_dat.AddDays(t_int_diferencia)
    End Function
    ''' <summary>
    ''' When p_dtt has no rows, adds one row with "id_" set to -1 so the report still has a row to
    ''' render; p_dtt must have an "id_" column, and its other columns stay at their defaults.
    ''' </summary>
    Private Function f_dtt_otEnBlanco(ByRef p_dtt As DataTable) As DataTable
        If p_dtt.Rows.Count = 0 Then
            Dim t_dtr As DataRow = p_dtt.NewRow
            t_dtr("id_") = -1
            p_dtt.Rows.Add(t_dtr)
        End If
        Return p_dtt

    End Function
    ''' <summary>
    ''' Looks up the report whose reporte_codigo equals p_str_rdl and returns its id, or 0 when none
    ''' is found; if several match, the first row returned wins. Single quotes are doubled before
    ''' the code goes into the filter literal, so a code a'b becomes 'a''b' and the quote does not
    ''' end the literal early.
    ''' </summary>
    Public Shared Function f_int_idReporteXRDL(ByVal p_str_rdl As String, ByVal p_str_eid As String) As Integer
        Dim t_dtt_reportes As DataTable = rep_reporte.f_dttrep_reportes("reporte_codigo='" & Replace(p_str_rdl, "'", "''") & "'", _
                                                                   "", "id", p_str_eid)
        If t_dtt_reportes.Rows.Count > 0 Then
            Return t_dtt_reportes.Rows(0)("id")
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Builds the result from all stored conditions, numbers them 1, 2, 3 in the order returned,
    ''' and fills "opcionCondicion" from the quotation row whose doc_condicion_condicion text equals
    ''' the condition. Conditions with no matching row get "", and when several rows match, the last
    ''' one read wins. The conditions table is returned; p_dtt is only read.
    ''' </summary>
    Private Function f_dtt_condicionesCotizacion(ByVal p_dtt As DataTable) As DataTable
        Dim t_dtt_resultado As DataTable = doc_condicion.f_dttdoc_condiciones("", "", "id,condicion", "01")
        t_dtt_resultado.Columns.Add("num", GetType(Integer))
        t_dtt_resultado.Columns.Add("opcionCondicion", GetType(String))
        Dim t_int_numCondicion As Integer = 1

        For Each t_dtr_condiciones As DataRow In t_dtt_resultado.Rows
            t_dtr_condiciones("opcionCondicion") = ""
            t_dtr_condiciones("num") = t_int_numCondicion
            t_int_numCondicion = t_int_numCondicion + 1
            For Each t_dtr_cotizacion As DataRow In p_dtt.Rows
                If t_dtr_cotizacion("doc_condicion_condicion") = t_dtr_condiciones("condicion") Then
                    t_dtr_condiciones("opcionCondicion") = t_dtr_cotizacion("opcionCondicion")

                End If
            Next
        Next

        Return t_dtt_resultado
    End Function

    ''' <summary>
    ''' Picks a transformer from the sub-report table's TableName: two names split rows into three
    ''' columns, the check-list name into two, and the weekly schedule is pivoted; any other name
    ''' returns the table unchanged.
    ''' </summary>
    Public Shared Function f_dtt_obtenerSubDataSource(ByVal p_dtt As DataTable) As DataTable
        Select Case p_dtt.TableName
            Case "rep_variablesMedicionXOT"
                Return s_dividirOrigenDato(p_dtt, 3)
            Case "rep_especificacionesTecnicasXOT"
                Return s_dividirOrigenDato(p_dtt, 3)
            Case "rep_checkListXOT"
                Return s_dividirOrigenDato(p_dtt, 2)
            Case "rep_programacionSemanal"
                Return programacionSemanal(p_dtt)
            Case Else
                Return p_dtt

        End Select

    End Function

    ''' <summary>
    ''' Builds a new Seguridad, sets the permissions of profile p_int_perfil on it and asks whether
    ''' it holds "exportar" on p_str_tabla; each call repeats these steps on a fresh object.
    ''' </summary>
    Public Shared Function f_bol_permisoExportarExcel(ByVal p_int_perfil As Integer, ByVal p_str_tabla As String, ByVal p_str_eid As String) As Boolean
        Dim t_seg_seguridad = New Seguridad
        t_seg_seguridad.s_setPermisos(p_int_perfil)
        Return t_seg_seguridad.f_bln_tienePermiso(p_str_tabla, "exportar")

    End Function

    ''' <summary>
    ''' Builds a new table with p_dtt's columns plus "puntos" and fills it with quotation items
    ''' regrouped by catalogue subtype; with no input rows it returns that empty structure, because
    ''' the grouping reads the first row's id_documento.
    ''' </summary>
    Private Function f_dtt_adecuarItemsCotizacionLanvemex(ByVal p_dtt As DataTable) As DataTable
        Dim t_dtt_resultado As DataTable = New DataTable
        s_agregarColumnas(t_dtt_resultado, p_dtt)
        If p_dtt.Rows.Count > 0 Then
            s_agruparPorSubtipoCatalogo(t_dtt_resultado, p_dtt)
        End If
        Return t_dtt_resultado

    End Function
    ''' <summary>
    ''' Regroups items in a fixed order: a sorted copy of the input is enriched from tempario
    ''' detail, the distinct subtypes are collected, and a price multiplier is read from the
    ''' document's "MEquipos" attribute. Then KITS rows, EQUIPOS_ADICIONAL rows and finally every
    ''' collected subtype go through their passes. t_alt_itemsInsertados is shared by these passes:
    ''' ids placed by the kit passes are skipped by the generic pass, so the pass order must stay as
    ''' it is.
    ''' </summary>
    Private Sub s_agruparPorSubtipoCatalogo(ByRef t_dtt As DataTable, ByRef p_dtt As DataTable)
        Dim t_dtv_dtCotizacion As New DataView(p_dtt)
        Dim t_dtv_detalleTempario As DataView
        Dim t_int_idDocumento As Integer = 0

        Dim t_int_idSubtipoCatalogoActual As Integer
        Dim t_alt_subtiposCatalogosInsertados As New ArrayList
        Dim t_alt_itemsInsertados As New ArrayList

        'se establecen los campos ya que se establece si existe en el origen de datos
        t_dtv_dtCotizacion.Sort = "id_subtipoCatalogo desc"
        t_int_idSubtipoCatalogoActual = 0
        'buscar el id del tempario al cual pertenece el registro
        t_dtv_detalleTempario = New DataView(doc_documento_catalogo_tempario.f_dttdoc_documento_catalogo_temparios("id_documento=" & p_dtt.Rows(0)("id_documento"), "1", "id_itemDocumento,[id_catalogo.tempario] as id_tempario,cat_catalogo_tempario_id_subtipocatalogo as id_subtipoCatalogo", "01"))
        ' Replaces p_dtt, through ByRef, with a sorted snapshot; the enrichment below writes into
        ' this snapshot and the later passes read it, so the replacement must happen before the
        ' loop.
        p_dtt = t_dtv_dtCotizacion.ToTable.Copy
        If p_dtt.Rows.Count > 0 Then
            t_int_idDocumento = p_dtt.Rows(0)("id_documento")
        End If

        For Each t_dtr_dtCotizacion As DataRow In p_dtt.Rows
            'siguiente linea de codigo se cambia para que calcule los itemDocumento del detalle tempario solo cuando son items sin id_catalogo
            If t_dtr_dtCotizacion("id_catalogo") = 0 Then
                t_dtv_detalleTempario.RowFilter = "id_itemDocumento=" & t_dtr_dtCotizacion("id")
                If t_dtv_detalleTempario.ToTable.Rows.Count > 0 Then
                    t_dtr_dtCotizacion("id_subtipoCatalogo") = t_dtv_detalleTempario.ToTable.Rows(0)("id_subtipoCatalogo")
                    t_dtr_dtCotizacion("id_tipoCatalogo") = enu_tipoCatalogo.DETALLE_TEMPARIO
                    t_dtr_dtCotizacion("num") = t_dtv_detalleTempario.ToTable.Rows(0)("id_tempario")
                End If
            End If

            ' Records each positive subtype once, in the order first seen; some subtypes are
            ' rewritten after sorting, so this order is not strictly descending.
            If t_dtr_dtCotizacion("id_subtipoCatalogo") > 0 And
                t_dtr_dtCotizacion("id_subtipoCatalogo") <> t_int_idSubtipoCatalogoActual And
                t_alt_subtiposCatalogosInsertados.Contains(t_dtr_dtCotizacion("id_subtipoCatalogo")) = False Then
                t_int_idSubtipoCatalogoActual = t_dtr_dtCotizacion("id_subtipoCatalogo")
                t_alt_subtiposCatalogosInsertados.Add(t_int_idSubtipoCatalogoActual)
            End If
        Next

        'ahora obtener el trm

        Dim t_dtt_variableDocumento As DataTable = doc_documentoAtributo.f_dttdoc_documentoAtributos("cat_atributo_atributo_codigo='MEquipos' and id_documento=" & t_int_idDocumento, "", "equ_opcionAtributo_opcionAtributo_codigo as opcion", "01")
        ' The multiplier applies to planned values of TEMPARIO items. It stays 1 unless the
        ' attribute option has exactly two parts split by "_" and the first is "F"; an option
        ' "F_15" gives 1 + 15/100 = 1.15.
        Dim t_dbl_trm As Double = 1
        If t_dtt_variableDocumento.Rows.Count > 0 Then
            If t_dtt_variableDocumento.Rows(0)("opcion").ToString.Split("_").Length = 2 Then
                If t_dtt_variableDocumento.Rows(0)("opcion").split("_")(0) = "F" Then
                    ' The dot is swapped for a comma before CDbl, which parses with the current
                    ' culture, so "F_12.5" reads as 12,5 and gives 1.125 where the comma is the
                    ' decimal separator.
                    t_dbl_trm = 1 + CDbl(t_dtt_variableDocumento.Rows(0)("opcion").split("_")(1).Replace(".", ",")) / 100
                Else
                    t_dbl_trm = 1
                End If
            End If

        End If
        ' KITS run first so their item ids are in t_alt_itemsInsertados before the generic pass
        ' sums what is left.
        If t_alt_subtiposCatalogosInsertados.Contains(CInt(enu_subtipoCatalogo.KITS)) Then

            s_ordenarKITs(t_dtt, p_dtt, t_alt_itemsInsertados, enu_subtipoCatalogo.KITS, t_dbl_trm)
        End If

        If t_alt_subtiposCatalogosInsertados.Contains(CInt(enu_subtipoCatalogo.EQUIPOS_ADICIONAL)) Then

            s_ordenarEquiposAdicionales(t_dtt, p_dtt, t_alt_itemsInsertados, enu_subtipoCatalogo.EQUIPOS_ADICIONAL, t_dbl_trm)
        End If
        ' KITS and EQUIPOS_ADICIONAL come through here as well; in this pass only their items not
        ' already recorded and with a catalogue id above 0 produce rows.
        For Each t_int_subtipoCatalogo As Integer In t_alt_subtiposCatalogosInsertados
            s_ordenarOtrosTiposCatalogo(t_dtt, p_dtt, t_alt_itemsInsertados, t_int_subtipoCatalogo, t_dbl_trm)
        Next
    End Sub

    ''' <summary>
    ''' Copies p_dtt's column names, types and defaults into t_dtt; the column named
    ''' id_subtipocatalogo becomes String because the passes store the subtype's name there, not its
    ''' id. "puntos" is added as an Integer defaulting to 0.
    ''' </summary>
    Private Sub s_agregarColumnas(ByRef t_dtt As DataTable, ByRef p_dtt As DataTable)
        'Primera parte (Agregar las columnas al datatable)
        Dim t_dcl_columna As DataColumn
        For Each t_dcl_columnaOrigen As DataColumn In p_dtt.Columns
            t_dcl_columna = New DataColumn
            t_dcl_columna.ColumnName = t_dcl_columnaOrigen.ColumnName
            If t_dcl_columna.ColumnName = "id_subtipocatalogo" Then
                t_dcl_columna.DataType = GetType(String)
            Else
                t_dcl_columna.DataType = t_dcl_columnaOrigen.DataType
            End If
            t_dcl_columna.DefaultValue = t_dcl_columnaOrigen.DefaultValue
            t_dtt.Columns.Add(t_dcl_columna)
        Next
        t_dcl_columna = New DataColumn("puntos", GetType(Integer))
        t_dcl_columna.DefaultValue = 0
        t_dtt.Columns.Add(t_dcl_columna)

    End Sub
    ''' <summary>
    ''' Lays out kit items in three indented levels: each top kit row (5 spaces), each second-level
    ''' row that has non-EQUIPO children (9 spaces) and those children (10 spaces). Child planned
    ''' values are summed into the second-level row, with TEMPARIO children multiplied by
    ''' p_dbl_porcentaje, then rolled into the top row. After that the second-level and child value
    ''' columns are set to -5, while their quantities stay. Child ids are added to
    ''' t_intV_itemsInsertados.
    ''' </summary>
    Private Sub s_ordenarKITs(ByRef t_dtt As DataTable, ByRef p_dtt As DataTable, ByRef t_intV_itemsInsertados As ArrayList, ByVal p_int_idSubtipoCatalogo As Integer, ByVal p_dbl_porcentaje As Double)
        '''''Empezar a adecuar la informacion a la nueva distribución
        ''''''KIT'S##############################################################################################################

        Dim t_dtv_dataGrid As New DataView(p_dtt)
        Dim t_obj_subtipoCatalogo As New cat_subtipoCatalogo(p_int_idSubtipoCatalogo, -1)
        Dim t_dtr_filaNueva As DataRow
        Dim t_int_cantidadFilasAntes As Integer
        Dim t_dtv_detalleTempario As DataView
        Dim t_dtr_filakits As DataRow
        Dim t_dtt_dataGridTemporal As DataTable
        Dim t_dtt_filasKits As DataTable
        Dim t_str_campoComas As String
        Dim t_dtt_subtipoCatalogo As DataTable
        Dim t_obj_catalogo As cat_catalogo
        Dim t_int_cantidadFilasKit As Integer
        Dim t_obj_itemCotizacion As doc_itemDocumento
        Dim t_dbl_porcentaje As Double

        t_dtv_dataGrid.RowFilter = "id_subtipoCatalogo=" & p_int_idSubtipoCatalogo & " and id_itemDocumento_superior=0 and id_catalogo=0"
        ' The view's RowFilter is changed inside the loop, so the top rows are first copied into a
        ' separate table that the loop can walk without it changing.
        t_dtt_dataGridTemporal = t_dtv_dataGrid.ToTable.Copy
        ' All tempario detail rows are loaded once and handed to f_int_puntosXCatalogo for every
        ' child, which refilters this view on each call.
        t_dtv_detalleTempario = New DataView(cat_detalleTempario.f_dttcat_detalleTemparios("", "", "id,id_catalogo,cat_catalogo_tempario_id_subtipocatalogo,[id_catalogo.tempario],cantidadEstandar,cat_catalogo_id_subtipoCatalogo", "01"), "", "", DataViewRowState.CurrentRows)
        ' The ids of subtypes whose tipo is EQUIPO are joined with commas to form the IN(...) list
        ' used in f_int_puntosXCatalogo.
        t_dtt_subtipoCatalogo = cat_subtipoCatalogo.f_dttcat_subtipoCatalogos("id_tipoCatalogo=" & enu_tipoCatalogo.EQUIPO, "", "id", "01")
        t_str_campoComas = Miscelanea.f_str_campoToComas(t_dtt_subtipoCatalogo, "id", ",")

        For Each t_dtr_filaTemp1 As DataRow In t_dtt_dataGridTemporal.Rows
            t_dtr_filaNueva = t_dtt.NewRow 'aqui comienza asignar el valor a las demás columnas
            t_dtr_filaNueva("id") = t_dtr_filaTemp1("id")
            ' "num" holds the tempario id written during enrichment, so the top row's catalogue
            ' code comes from that tempario.
            t_obj_catalogo = New cat_catalogo(CInt(t_dtr_filaTemp1("num")), -1)
            t_dtr_filaNueva("catalogo_codigo") = t_obj_catalogo.a_str_codigoInventario
            t_dtr_filaNueva("id_itemDocumento_superior") = 0
            t_dtr_filaNueva("itemDocumento") = "     " & t_dtr_filaTemp1("itemDocumento")
            t_dtr_filaNueva("detalle") = ""
            t_dtr_filaNueva("id_subtipoCatalogo") = t_obj_subtipoCatalogo.a_str_subtipoCatalogo
            t_dtr_filaNueva("id_catalogo") = 0
            t_dtr_filaNueva("valorUnitarioPlaneado") = 0
            t_dtr_filaNueva("cantidadPlaneado") = 0
            t_dtr_filaNueva("ivaPlaneado") = 0
            t_dtr_filaNueva("subtotalPlaneado") = 0
            t_dtr_filaNueva("totalPlaneado") = 0

            t_dtr_filaNueva("valorUnitarioEjecutado") = 0
            t_dtr_filaNueva("cantidadEjecutado") = 0
            t_dtr_filaNueva("ivaEjecutado") = 0
            t_dtr_filaNueva("subtotalEjecutado") = 0
            t_dtr_filaNueva("totalEjecutado") = 0

            t_dtt.Rows.Add(t_dtr_filaNueva)

            ' Rows.Add appends at the end, so Count - 1 is the index of the top row just added;
            ' the roll-up below writes to it by this index.
            t_int_cantidadFilasAntes = t_dtt.Rows.Count - 1

            t_dtv_dataGrid.RowFilter = "id_itemDocumento_superior=" & t_dtr_filaTemp1("id") & " and id_catalogo=0"
            t_dtt_filasKits = t_dtv_dataGrid.ToTable.Copy

            For Each t_dtr_filasKits1 As DataRow In t_dtt_filasKits.Rows
                ' Children of a second-level row other than EQUIPO items become the priced lines;
                ' EQUIPO children are handled separately at the end, for points.
                t_dtv_dataGrid.RowFilter = "id_itemDocumento_superior=" & t_dtr_filasKits1("id") & " and id_tipocatalogo<>" & enu_tipoCatalogo.EQUIPO

                ' A second-level row gets its own row only when it has such children; otherwise it
                ' adds nothing here but may still set points below.
                If t_dtv_dataGrid.ToTable.Rows.Count > 0 Then
                    'aqui va el insert de lo global para el servicio
                    t_dtr_filakits = t_dtt.NewRow  'si hay detalle tempario los inserta

                    t_dtr_filakits("id") = t_dtr_filasKits1("id")
                    t_dtr_filakits("id_catalogo") = t_dtr_filasKits1("id_catalogo")
                    t_dtr_filakits("itemDocumento") = "         " & t_dtr_filasKits1("itemDocumento")
                    t_dtr_filakits("id_subtipoCatalogo") = t_obj_subtipoCatalogo.a_str_subtipoCatalogo

                    t_dtr_filakits("valorUnitarioPlaneado") = 0
                    t_dtr_filakits("cantidadPlaneado") = 0
                    t_dtr_filakits("subtotalPlaneado") = 0
                    t_dtr_filakits("ivaPlaneado") = 0
                    t_dtr_filakits("totalPlaneado") = 0

                    t_dtr_filakits("valorUnitarioEjecutado") = 0
                    t_dtr_filakits("cantidadEjecutado") = 0
                    t_dtr_filakits("subtotalEjecutado") = 0
                    t_dtr_filakits("ivaEjecutado") = 0
                    t_dtr_filakits("totalEjecutado") = 0

                    t_dtt.Rows.Add(t_dtr_filakits)
                    t_int_cantidadFilasKit = t_dtt.Rows.Count - 1

                    For Each t_dtr_dataGrid As DataRow In t_dtv_dataGrid.ToTable.Rows
                        ' TEMPARIO children use the document's multiplier and the others use 1;
                        ' with a multiplier of 1.15, a child subtotal of 100 adds 115.
                        t_dbl_porcentaje = IIf(t_dtr_dataGrid("id_tipocatalogo") = enu_tipoCatalogo.TEMPARIO, p_dbl_porcentaje, 1)

                        t_dtr_filaNueva = t_dtt.NewRow
                        t_dtr_filaNueva("id") = t_dtr_dataGrid("id")
                        t_dtr_filaNueva("id_catalogo") = t_dtr_dataGrid("id_catalogo")
                        t_dtr_filaNueva("itemDocumento") = "          " & t_dtr_dataGrid("itemDocumento")
                        t_dtr_filaNueva("catalogo_codigo") = t_dtr_dataGrid("catalogo_codigo")

                        t_dtr_filaNueva("valorUnitarioPlaneado") = -5
                        t_dtr_filaNueva("subtotalPlaneado") = -5
                        t_dtr_filaNueva("ivaPlaneado") = -5
                        t_dtr_filaNueva("totalPlaneado") = -5
                        t_dtr_filaNueva("valorUnitarioEjecutado") = -5
                        t_dtr_filaNueva("subtotalEjecutado") = -5
                        t_dtr_filaNueva("ivaEjecutado") = -5
                        t_dtr_filaNueva("totalEjecutado") = -5

                        'establecer para el kit los valores totales de las partes del kit
                        t_dtt.Rows(t_int_cantidadFilasKit)("cantidadPlaneado") += t_dtr_dataGrid("cantidadPlaneado")
                        ' Only planned money values carry the multiplier; the executed values
                        ' below are summed as they are.
                        t_dtt.Rows(t_int_cantidadFilasKit)("valorUnitarioPlaneado") += t_dtr_dataGrid("valorUnitarioPlaneado") * t_dbl_porcentaje
                        t_dtt.Rows(t_int_cantidadFilasKit)("subtotalPlaneado") += t_dtr_dataGrid("subtotalPlaneado") * t_dbl_porcentaje
                        t_dtt.Rows(t_int_cantidadFilasKit)("ivaPlaneado") += t_dtr_dataGrid("ivaPlaneado") * t_dbl_porcentaje
                        t_dtt.Rows(t_int_cantidadFilasKit)("totalPlaneado") += t_dtr_dataGrid("totalPlaneado") * t_dbl_porcentaje

                        t_dtt.Rows(t_int_cantidadFilasKit)("cantidadEjecutado") += t_dtr_dataGrid("cantidadEjecutado")
                        t_dtt.Rows(t_int_cantidadFilasKit)("ivaEjecutado") += t_dtr_dataGrid("ivaEjecutado")
                        t_dtt.Rows(t_int_cantidadFilasKit)("subtotalEjecutado") += t_dtr_dataGrid("subtotalEjecutado")
                        t_dtt.Rows(t_int_cantidadFilasKit)("valorUnitarioEjecutado") += t_dtr_dataGrid("valorUnitarioEjecutado")
                        t_dtt.Rows(t_int_cantidadFilasKit)("totalEjecutado") += t_dtr_dataGrid("totalEjecutado")

                        t_dtr_filaNueva("cantidadPlaneado") = t_dtr_dataGrid("cantidadPlaneado")

                        t_dtr_filaNueva("cantidadEjecutado") = t_dtr_dataGrid("cantidadEjecutado")

                        t_dtr_filaNueva("id_subtipoCatalogo") = t_obj_subtipoCatalogo.a_str_subtipoCatalogo
                        ' Points are the planned quantity times the standard quantity from
                        ' f_int_puntosXCatalogo, which yields 0 when no matching detail exists;
                        ' planned quantity 2 and standard 3 give 6.
                        t_dtr_filaNueva("puntos") = t_dtr_dataGrid("cantidadPlaneado") * Me.f_int_puntosXCatalogo(t_dtv_detalleTempario, t_dtr_dataGrid("id_catalogo"), t_str_campoComas)
                        t_intV_itemsInsertados.Add(t_dtr_dataGrid("id"))
                        t_dtt.Rows.Add(t_dtr_filaNueva)
                    Next
                    ' The top row's planned and executed quantities are both set from the stored
                    ' item's planned quantity, replacing the 0 it started with.
                    t_obj_itemCotizacion = New doc_itemDocumento(CInt(t_dtt.Rows(t_int_cantidadFilasAntes)("id")), -1)
                    t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadPlaneado") = t_obj_itemCotizacion.a_dbl_cantidadPlaneado
                    t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadEjecutado") = t_obj_itemCotizacion.a_dbl_cantidadPlaneado

                    t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalPlaneado") += t_dtt.Rows(t_int_cantidadFilasKit)("subtotalPlaneado")
                    ' Unit value is subtotal over quantity, with a zero quantity read as 1:
                    ' subtotal 230 and quantity 2 give 115, and quantity 0 gives 230. This runs
                    ' once per second-level row, so the top row accumulates all of them.
                    t_dtt.Rows(t_int_cantidadFilasAntes)("valorUnitarioPlaneado") = t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalPlaneado") / IIf(t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadPlaneado") = 0, 1, t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadPlaneado"))
                    t_dtt.Rows(t_int_cantidadFilasAntes)("ivaPlaneado") += t_dtt.Rows(t_int_cantidadFilasKit)("ivaPlaneado")
                    ' The total is recomputed as subtotal plus IVA rather than summed from the
                    ' children's totals.
                    t_dtt.Rows(t_int_cantidadFilasAntes)("totalPlaneado") = t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalPlaneado") + t_dtt.Rows(t_int_cantidadFilasAntes)("ivaPlaneado")

                    t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalEjecutado") += t_dtt.Rows(t_int_cantidadFilasKit)("subtotalEjecutado")
                    t_dtt.Rows(t_int_cantidadFilasAntes)("valorUnitarioEjecutado") = t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalEjecutado") / IIf(t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadEjecutado") = 0, 1, t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadEjecutado"))
                    t_dtt.Rows(t_int_cantidadFilasAntes)("ivaEjecutado") += t_dtt.Rows(t_int_cantidadFilasKit)("ivaEjecutado")
                    t_dtt.Rows(t_int_cantidadFilasAntes)("totalEjecutado") = t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalEjecutado") + t_dtt.Rows(t_int_cantidadFilasAntes)("ivaEjecutado")

                    ' The second-level row's sums now sit in the top row, so its own value columns
                    ' are overwritten with -5, as its children's were.
                    t_dtt.Rows(t_int_cantidadFilasKit)("valorUnitarioPlaneado") = -5
                    t_dtt.Rows(t_int_cantidadFilasKit)("subtotalPlaneado") = -5
                    t_dtt.Rows(t_int_cantidadFilasKit)("ivaPlaneado") = -5
                    t_dtt.Rows(t_int_cantidadFilasKit)("totalPlaneado") = -5
                    t_dtt.Rows(t_int_cantidadFilasKit)("valorUnitarioEjecutado") = -5
                    t_dtt.Rows(t_int_cantidadFilasKit)("subtotalEjecutado") = -5
                    t_dtt.Rows(t_int_cantidadFilasKit)("ivaEjecutado") = -5
                    t_dtt.Rows(t_int_cantidadFilasKit)("totalEjecutado") = -5
                End If
                ' EQUIPO children set the top row's points to their planned quantity; each one
                ' overwrites the last rather than adding to it.
                t_dtv_dataGrid.RowFilter = "id_itemDocumento_superior=" & t_dtr_filasKits1("id") & " and id_tipocatalogo=" & enu_tipoCatalogo.EQUIPO
                For Each t_dtr_filasKits3 As DataRow In t_dtv_dataGrid.ToTable.Rows
                    t_dtt.Rows(t_int_cantidadFilasAntes)("puntos") = t_dtr_filasKits3("cantidadPlaneado")
                Next

            Next
        Next
    End Sub
    ''' <summary>
    ''' Rolls each top row of the EQUIPOS_ADICIONAL subtype into a single line. TEMPARIO
    ''' grandchildren add their quantities and money values, with planned ones times
    ''' p_dbl_porcentaje, and EQUIPO grandchildren add their planned quantity to "puntos". Only the
    ''' TEMPARIO ids go into t_intV_itemsInsertados, so the other grandchildren stay available to
    ''' the generic pass.
    ''' </summary>
    Private Sub s_ordenarEquiposAdicionales(ByRef t_dtt As DataTable, ByRef p_dtt As DataTable, ByRef t_intV_itemsInsertados As ArrayList, ByVal p_int_idSubtipoCatalogo As Integer, ByVal p_dbl_porcentaje As Double)

        '''''Empezar a adecuar la informacion a la nueva distribución

        Dim t_dtv_dataGrid As New DataView(p_dtt)
        Dim t_obj_subtipoCatalogo As New cat_subtipoCatalogo(p_int_idSubtipoCatalogo, -1)
        Dim t_dtr_filaNueva As DataRow
        Dim t_int_cantidadFilasAntes As Integer
        Dim t_dtt_dataGridTemporal As DataTable
        Dim t_dbl_porcentaje As Double
        Dim t_dtt_StdKitExistente As DataTable

        t_dtv_dataGrid.RowFilter = "id_subtipoCatalogo=" & p_int_idSubtipoCatalogo & " and id_itemDocumento_superior=0 and id_catalogo=0"
        t_dtt_dataGridTemporal = t_dtv_dataGrid.ToTable.Copy

        For Each t_dtr_filaTemp1 As DataRow In t_dtt_dataGridTemporal.Rows
            t_dtr_filaNueva = t_dtt.NewRow 'aqui comienza asignar el valor a las demás columnas
            t_dtr_filaNueva("id") = t_dtr_filaTemp1("id")
            ' The top row's id_catalogo is set to 1 here, instead of the 0 it has in the source.
            t_dtr_filaNueva("id_catalogo") = 1
            t_dtr_filaNueva("itemDocumento") = "     " & t_dtr_filaTemp1("itemDocumento")
            t_dtr_filaNueva("id_subtipoCatalogo") = t_obj_subtipoCatalogo.a_str_subtipoCatalogo

            t_dtr_filaNueva("cantidadPlaneado") = 0
            t_dtr_filaNueva("ivaPlaneado") = 0
            t_dtr_filaNueva("subtotalPlaneado") = 0
            t_dtr_filaNueva("valorUnitarioPlaneado") = 0

            t_dtr_filaNueva("totalPlaneado") = 0

            t_dtr_filaNueva("cantidadEjecutado") = 0
            t_dtr_filaNueva("ivaEjecutado") = 0
            t_dtr_filaNueva("subtotalEjecutado") = 0
            t_dtr_filaNueva("valorUnitarioEjecutado") = 0
            t_dtr_filaNueva("totalEjecutado") = 0

            t_dtt.Rows.Add(t_dtr_filaNueva)
            t_int_cantidadFilasAntes = t_dtt.Rows.Count - 1

            ' As in the kit pass, each filter result is copied before the view is refiltered for
            ' the next level.
            t_dtv_dataGrid.RowFilter = "id_itemDocumento_superior=" & t_dtr_filaTemp1("id")
            t_dtt_StdKitExistente = t_dtv_dataGrid.ToTable.Copy
            For Each t_dtr_filasKits1 As DataRow In t_dtt_StdKitExistente.Rows
                t_dtv_dataGrid.RowFilter = "id_itemDocumento_superior=" & t_dtr_filasKits1("id")
                Dim t_dtt_detalleKit As DataTable = t_dtv_dataGrid.ToTable.Copy
                For Each t_dtr_filasKits2 As DataRow In t_dtt_detalleKit.Rows
                    ' Of the grandchildren, only the TEMPARIO and EQUIPO types are used here; any
                    ' other type is neither summed nor recorded.
                    If t_dtr_filasKits2("id_tipocatalogo") = enu_tipoCatalogo.TEMPARIO Then
                        t_dbl_porcentaje = p_dbl_porcentaje
                        t_intV_itemsInsertados.Add(t_dtr_filasKits2("id"))
                        ' Each TEMPARIO grandchild overwrites the catalogue code, so the row shows
                        ' the last one's code.
                        t_dtt.Rows(t_int_cantidadFilasAntes)("catalogo_codigo") = t_dtr_filasKits2("catalogo_codigo")
                        t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadPlaneado") += t_dtr_filasKits2("cantidadPlaneado")
                        t_dtt.Rows(t_int_cantidadFilasAntes)("ivaPlaneado") += t_dtr_filasKits2("ivaPlaneado") * t_dbl_porcentaje
                        t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalPlaneado") += t_dtr_filasKits2("subtotalPlaneado") * t_dbl_porcentaje
                        ' Unit value is recomputed after every addition as subtotal over quantity,
                        ' with a zero quantity read as 1.
                        t_dtt.Rows(t_int_cantidadFilasAntes)("valorUnitarioPlaneado") = t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalPlaneado") / IIf(t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadPlaneado") = 0, 1, t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadPlaneado"))
                        ' Unlike the kit and generic passes, the total here is summed from the
                        ' grandchildren's totals, times the multiplier for planned ones.
                        t_dtt.Rows(t_int_cantidadFilasAntes)("totalPlaneado") += t_dtr_filasKits2("totalPlaneado") * t_dbl_porcentaje
                        t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadEjecutado") += t_dtr_filasKits2("cantidadEjecutado")
                        t_dtt.Rows(t_int_cantidadFilasAntes)("ivaEjecutado") += t_dtr_filasKits2("ivaEjecutado")
                        t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalEjecutado") += t_dtr_filasKits2("subtotalEjecutado")
                        t_dtt.Rows(t_int_cantidadFilasAntes)("valorUnitarioEjecutado") = t_dtt.Rows(t_int_cantidadFilasAntes)("subtotalEjecutado") / IIf(t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadEjecutado") = 0, 1, t_dtt.Rows(t_int_cantidadFilasAntes)("cantidadEjecutado"))
                        t_dtt.Rows(t_int_cantidadFilasAntes)("totalEjecutado") += t_dtr_filasKits2("totalEjecutado")

                    ElseIf t_dtr_filasKits2("id_tipocatalogo") = enu_tipoCatalogo.EQUIPO Then
                        ' Points add up over all EQUIPO grandchildren of the top row.
                        t_dtt.Rows(t_int_cantidadFilasAntes)("puntos") += t_dtr_filasKits2("cantidadPlaneado")
                    End If
                Next
            Next
        Next

    End Sub
    ''' <summary>
    ''' Produces one summary row per distinct catalogue within the subtype, summing every item not
    ''' already placed by the kit passes; each row gets id 0, the catalogue name indented by 5
    ''' spaces and the subtype name.
    ''' </summary>
    Private Sub s_ordenarOtrosTiposCatalogo(ByRef t_dtt As DataTable, ByRef p_dtt As DataTable, ByRef t_intV_itemsInsertados As ArrayList, ByVal p_int_idSubtipoCatalogo As Integer, ByVal p_dbl_porcentaje As Double)
        Dim t_obj_subtipoCatalogo As New cat_subtipoCatalogo(p_int_idSubtipoCatalogo, -1)  '' aca se recore el grid y se muestra las sumas de cada subtipo en la fila
        Dim t_obj_catalogo As cat_catalogo 'se presentan subtipos de servicio , materiales y repuestos
        Dim t_dtv_dataGrid As New DataView(p_dtt)
        Dim t_dtt_dataGrid As DataTable
        Dim t_dbl_porcentaje As Double
        Dim t_int_catalogoAnterior As Integer
        Dim t_alt_catalogosInsertados As ArrayList
        Dim t_dtr_filaNueva As DataRow

        t_dtv_dataGrid.RowFilter = "id_subtipoCatalogo=" & p_int_idSubtipoCatalogo
        ' Sorting by id_catalogo puts equal ids together, so comparing with the previous id is
        ' enough to list each catalogue once.
        t_dtv_dataGrid.Sort = "id_catalogo"
        t_alt_catalogosInsertados = New ArrayList
        t_int_catalogoAnterior = 0
        t_dtt_dataGrid = t_dtv_dataGrid.ToTable.Copy
        For Each t_dtr_dtGrid As DataRow In t_dtt_dataGrid.Rows

            ' Items recorded by earlier passes are left out, so a catalogue is listed only when at
            ' least one of its items is still free and its summary row has something to sum.
            If t_intV_itemsInsertados.Contains(t_dtr_dtGrid("id")) = False Then
                If t_dtr_dtGrid("id_catalogo") > 0 And
                    t_dtr_dtGrid("id_catalogo") <> t_int_catalogoAnterior Then
                    t_alt_catalogosInsertados.Add(t_dtr_dtGrid("id_catalogo"))
                    t_int_catalogoAnterior = t_dtr_dtGrid("id_catalogo")
                End If
            End If

        Next
        'aca otro for each que muestra las sumas de los elementos de los anteriores
        For Each t_int_catalogo As Integer In t_alt_catalogosInsertados
            ' Reused here only to hold the current catalogue id for the new row.
            t_int_catalogoAnterior = t_int_catalogo  '' aca se recore el grid y se muestra las sumas de cada subtipo en la fila
            t_dtv_dataGrid.RowFilter = "id_subtipoCatalogo=" & p_int_idSubtipoCatalogo & " and id_catalogo=" & t_int_catalogo
            t_dtt_dataGrid = t_dtv_dataGrid.ToTable.Copy   ' aca se llena las demás columnas-------------------
            t_dtr_filaNueva = t_dtt.NewRow
            t_obj_catalogo = New cat_catalogo(t_int_catalogo, -1)
            t_dtr_filaNueva("id") = 0
            t_dtr_filaNueva("id_catalogo") = t_int_catalogoAnterior
            t_dtr_filaNueva("itemDocumento") = "     " & t_obj_catalogo.a_str_catalogo
            t_dtr_filaNueva("cantidadPlaneado") = 0
            t_dtr_filaNueva("subtotalPlaneado") = 0
            t_dtr_filaNueva("ivaPlaneado") = 0
            t_dtr_filaNueva("valorUnitarioPlaneado") = 0
            t_dtr_filaNueva("totalPlaneado") = 0
            t_dtr_filaNueva("cantidadEjecutado") = 0
            t_dtr_filaNueva("subtotalEjecutado") = 0
            t_dtr_filaNueva("ivaEjecutado") = 0
            t_dtr_filaNueva("valorUnitarioEjecutado") = 0
            t_dtr_filaNueva("totalEjecutado") = 0
            t_dtr_filaNueva("id_subtipoCatalogo") = t_obj_subtipoCatalogo.a_str_subtipoCatalogo
            For Each t_dtr_dataGrid As DataRow In t_dtt_dataGrid.Rows
                ' Same multiplier rule as in the kit pass: TEMPARIO items take p_dbl_porcentaje on
                ' planned values, and the others take 1.
                t_dbl_porcentaje = IIf(t_dtr_dataGrid("id_tipocatalogo") = enu_tipoCatalogo.TEMPARIO, p_dbl_porcentaje, 1)
                If t_intV_itemsInsertados.Contains(t_dtr_dataGrid("id")) = False Then
                    t_dtr_filaNueva("catalogo_codigo") = t_dtr_dataGrid("catalogo_codigo")
                    t_dtr_filaNueva("cantidadPlaneado") += t_dtr_dataGrid("cantidadPlaneado")
                    t_dtr_filaNueva("ivaPlaneado") += t_dtr_dataGrid("ivaPlaneado") * t_dbl_porcentaje
                    t_dtr_filaNueva("subtotalPlaneado") += t_dtr_dataGrid("subtotalPlaneado") * t_dbl_porcentaje
                    ' Unit value and total are recomputed after each item: an item with subtotal
                    ' 100 and quantity 2 plus one with 50 and quantity 1 give 150 / 3 = 50.
                    t_dtr_filaNueva("valorUnitarioPlaneado") = t_dtr_filaNueva("subtotalPlaneado") / IIf(t_dtr_filaNueva("cantidadPlaneado") = 0, 1, t_dtr_filaNueva("cantidadPlaneado"))
                    t_dtr_filaNueva("totalPlaneado") = t_dtr_filaNueva("subtotalPlaneado") + t_dtr_filaNueva("ivaPlaneado")

                    t_dtr_filaNueva("cantidadEjecutado") += t_dtr_dataGrid("cantidadEjecutado")
                    t_dtr_filaNueva("ivaEjecutado") += t_dtr_dataGrid("ivaEjecutado")
                    t_dtr_filaNueva("subtotalEjecutado") += t_dtr_dataGrid("subtotalEjecutado")
                    t_dtr_filaNueva("valorUnitarioEjecutado") = t_dtr_filaNueva("subtotalEjecutado") / IIf(t_dtr_filaNueva("cantidadEjecutado") = 0, 1, t_dtr_filaNueva("cantidadEjecutado"))
                    t_dtr_filaNueva("totalEjecutado") = t_dtr_filaNueva("subtotalEjecutado") + t_dtr_filaNueva("ivaEjecutado")

                    If t_dtr_dataGrid("id_tipocatalogo") = enu_tipoCatalogo.EQUIPO Then
                        ' Points take the planned quantity of the last EQUIPO item read, not a
                        ' sum.
                        t_dtr_filaNueva("puntos") = t_dtr_dataGrid("cantidadPlaneado")
                    End If
                End If

            Next
            ' One row is appended per catalogue after all its items are summed.
            t_dtt.Rows.Add(t_dtr_filaNueva)
        Next


    End Sub
    ''' <summary>
    ''' Finds the tempario of subtype EQUIPOS_ADICIONAL that contains catalogue p_int_idCatalogo.
    ''' Within that tempario it then takes the first detail row whose catalogue subtype is in the
    ''' comma list p_str_subtipoActividad and returns its cantidadEstandar as an Integer. When
    ''' either lookup finds nothing, the function ends without Return, which gives 0. The RowFilter
    ''' is replaced on every call, so the shared view carries no state from one call to the next.
    ''' </summary>
    Private Function f_int_puntosXCatalogo(ByRef t_dtv_detalleTempario As DataView, ByVal p_int_idCatalogo As Integer, ByVal p_str_subtipoActividad As String) As Integer
        Dim t_dtt_detalleTempario As datatable
        Dim t_int_idTempario As Integer
        t_dtv_detalleTempario.RowFilter = "id_catalogo=" & p_int_idCatalogo & " and cat_catalogo_tempario_id_subtipocatalogo=" & enu_subtipoCatalogo.EQUIPOS_ADICIONAL

        t_dtt_detalleTempario = t_dtv_detalleTempario.ToTable
        If t_dtt_detalleTempario.Rows.Count > 0 Then
            ' Only the first matching tempario is used when the catalogue appears in several.
            t_int_idTempario = t_dtt_detalleTempario.Rows(0)("id_catalogo.tempario")
            t_dtv_detalleTempario.RowFilter = "id_catalogo.tempario=" & t_int_idTempario & " and cat_catalogo_id_subtipoCatalogo in(" & p_str_subtipoActividad & ")"
            t_dtt_detalleTempario = t_dtv_detalleTempario.ToTable
            If t_dtt_detalleTempario.Rows.Count > 0 Then
                Return t_dtt_detalleTempario.Rows(0)("cantidadEstandar")
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads the report's indicator code, expected as "type_unit", and returns the part before "_"
    ''' as an Integer, so "2_X" gives 2. No indicator, a null code or an empty code return 0, and
    ''' only the first indicator row is read.
    ''' </summary>
    Public Shared Function f_int_tipoPlantilla(ByVal p_int_idReporte As Integer, ByVal p_str_eid As String) As Integer
        Dim t_dtt_indicadores As datatable = rep_indicador.f_dttrep_indicadores("id_reporte=" & p_int_idReporte, "", "indicador_codigo", p_str_eid)
        If t_dtt_indicadores.Rows.Count > 0 Then
            If Not IsDBNull(t_dtt_indicadores.Rows(0)("indicador_codigo")) Then
                If t_dtt_indicadores.Rows(0)("indicador_codigo") <> "" Then
                    Return CInt(t_dtt_indicadores.Rows(0)("indicador_codigo").ToString.Split("_")(0))

                End If

            End If
        End If
        Return 0

    End Function
    Public Shared Function f_str_unidadIndicador(ByVal p_int_idReporte As Integer, ByVal p_str_eid As String) As String
        Dim t_dtt_indicadores As datatable = rep_indicador.f_dttrep_indicadores("id_reporte=" & p_int_idReporte, "", "indicador_codigo", p_str_eid)
        If t_dtt_indicadores.Rows.Count > 0 Then
            If Not IsDBNull(t_dtt_indicadores.Rows(0)("indicador_codigo")) Then
                If t_dtt_indicadores.Rows(0)("indicador_codigo") <> "" Then
                    ' Returns the part after the first "_"; a non-empty code without "_" has no
                    ' second part and throws.
                    Return t_dtt_indicadores.Rows(0)("indicador_codigo").ToString.Split("_")(1)

                End If

            End If
        End If
        Return ""
    End Function

    ''' 
    ''' componete para establecer todas las series
    ''' 
    Public Shared Function f_dtt_establecerSeries(ByVal p_int_idReporte As Integer, ByVal p_filtro As ArrayList, ByVal p_str_tipoGrafico As String, ByVal p_int_top As Integer, ByRef p_str_tituloY As String, ByVal p_eid As String) As datatable
        ' Builds the chart series for a report: the report code selects counts through
        ' rep_reporte.f_dttReportes_conteo with p_filtro, the template type from the indicator
        ' code chooses the branch, and p_int_top limits the series. p_str_tituloY receives the
        ' divisor that f_dtt_establecerEJEY applies to the values and is left as it came when no
        ' scaling happens.
        Dim t_rep_reporte As New rep_reporte(p_int_idReporte, -1)
        ' An unknown report gives a one-row table whose serie1 is "#Error" and whose valor is 0,
        ' so a chart shows the error instead of failing.
        If t_rep_reporte.a_str_reporte_codigo = "" Then
            Dim t_dtt_error As New datatable
            t_dtt_error.Columns.Add("valor")
            t_dtt_error.Columns.Add("periodo")
            t_dtt_error.Columns.Add("serie1")
            Dim t_dtr_fila As datarow
            t_dtr_fila = t_dtt_error.NewRow
            t_dtr_fila("serie1") = "#Error"
            t_dtr_fila("valor") = 0
            t_dtt_error.Rows.Add(t_dtr_fila)
            Return t_dtt_error
        End If
        Dim t_dtc_resultadoSerieX As DataTableCollection
        ' Table 0 holds the series rows and table 1 the rows over time; a third table, when
        ' present, carries a "total" used by template types 1 and 3.
        t_dtc_resultadoSerieX = rep_reporte.f_dttReportes_conteo(t_rep_reporte.a_str_reporte_codigo, p_filtro, p_eid)
        Dim t_dtt_serieX As DataTable = t_dtc_resultadoSerieX(0)
        Dim t_dtt_resultadoTiempo As DataTable = t_dtc_resultadoSerieX(1)
        Dim t_dtt_resultadoTotal As New DataTable
        If t_dtc_resultadoSerieX.Count = 3 Then
            t_dtt_resultadoTotal = t_dtc_resultadoSerieX(2)
        End If
        Dim t_dtt_retorno As datatable = Nothing
        Dim t_int_tipoPlantilla = f_int_tipoPlantilla(p_int_idReporte, p_eid)
        Dim t_bol_calculaTOP As Boolean
        ' Template type 0 returns an empty table. Type 3 takes the branch of type 1. Any other type
        ' leaves the result Nothing, and f_dtt_establecerEJEY passes Nothing through.
        If t_int_tipoPlantilla = 0 Then
            Return New DataTable
        End If
        ' The series table is trimmed only when the template is not 3, there is more than one
        ' series row and the chart is of lines or has no type; otherwise the time table is trimmed
        ' against itself.
        t_bol_calculaTOP = t_int_tipoPlantilla <> 3 And _
        t_dtt_serieX.Rows.Count > 1 And _
            (p_str_tipoGrafico = "lineas" Or p_str_tipoGrafico = "")

        Dim t_dbl_valorTotal As Double = 0

        If t_int_tipoPlantilla = 1 Or t_int_tipoPlantilla = 3 Then
            If t_bol_calculaTOP Then
                t_dtt_serieX = f_dtt_validarEtiqueta(t_dtt_serieX)
                ' The first argument to f_dtt_efectuarTOP loses rows and the second gives the
                ' ranking, so series rows are removed when their serie1 ranks at or past p_int_top
                ' in the time table.
                t_dtt_retorno = f_dtt_efectuarTOP(t_dtt_serieX, t_dtt_resultadoTiempo, p_int_top, False)
            Else

                t_dtt_resultadoTiempo = f_dtt_validarEtiqueta(t_dtt_resultadoTiempo)
                t_dtt_retorno = f_dtt_efectuarTOP(t_dtt_resultadoTiempo, t_dtt_resultadoTiempo, p_int_top, False)
            End If

            ' The report total is written to the first row only, in a new "total" column.
            If t_dtt_retorno.Rows.Count > 0 And t_dtt_resultadoTotal.Rows.Count > 0 Then
                t_dtt_retorno.Columns.Add("total", GetType(Double))
                t_dtt_retorno.Rows(0)("total") = t_dtt_resultadoTotal.Rows(0)("total")
            End If
        ElseIf t_int_tipoPlantilla = 2 Then
            If t_bol_calculaTOP Then
                t_dtt_serieX.Columns.Add("porcentaje", GetType(Double))
                t_dtt_serieX.Columns.Add("total", GetType(Double))
                t_dtt_serieX = f_dtt_validarEtiqueta(t_dtt_serieX)
                t_dtt_serieX = f_dtt_efectuarTOP(t_dtt_serieX, t_dtt_resultadoTiempo, p_int_top, False)
            Else
                t_dtt_resultadoTiempo.Columns.Add("porcentaje", GetType(Double))
                t_dtt_resultadoTiempo.Columns.Add("total", GetType(Double))
                t_dtt_resultadoTiempo = f_dtt_validarEtiqueta(t_dtt_resultadoTiempo)
                ' Without the series trim, rows past p_int_top are folded into an "Otros" row, and
                ' each row then gets its share: values 50, 30 and 20 give 50, 30 and 20 percent
                ' with a total of 100.
                t_dtt_serieX = f_dtt_efectuarTOP(t_dtt_resultadoTiempo, t_dtt_resultadoTiempo, p_int_top, True)
                For Each t_dtr_fila As DataRow In t_dtt_serieX.Rows
                    t_dbl_valorTotal += t_dtr_fila("valor")

                Next
                For Each t_dtr_fila As DataRow In t_dtt_serieX.Rows
                    t_dtr_fila("porcentaje") = (t_dtr_fila("valor") / t_dbl_valorTotal) * 100
                    t_dtr_fila("total") = t_dbl_valorTotal
                Next
            End If
            t_dtt_retorno = t_dtt_serieX
        End If
        ' Every non-empty result is scaled and rounded here before it is returned.
        t_dtt_retorno = f_dtt_establecerEJEY(t_dtt_retorno, p_str_tituloY)
        Return t_dtt_retorno
    End Function
    ''' <summary>
    ''' Adds a "valores" column. When the smallest positive valor is above 1000, it divides valor,
    ''' valores and numeric totals by the largest power of 1000 strictly below that minimum and
    ''' writes the divisor into p_str_tituloY. Otherwise "valores" is a plain copy of valor, or
    ''' stays empty when no row is positive. Rounding by f_dtt_establecerValoresDecimales follows
    ''' whenever the table is not Nothing.
    ''' </summary>
    Private Shared Function f_dtt_establecerEJEY(ByVal p_dtt As DataTable, ByRef p_str_tituloY As String) As DataTable
        If p_dtt IsNot Nothing Then
            p_dtt.Columns.Add("valores", GetType(Double))
            Dim t_dtv As New DataView(p_dtt)
            t_dtv.RowFilter = "valor>0"
            t_dtv.Sort = "valor"
            Dim t_dbl_minimo As Double = 0
            If t_dtv.Count > 0 Then
                If Double.TryParse(t_dtv(0)("valor"), t_dbl_minimo) Then
                    Dim t_dbl_valor As Double = 1
                    ' Multiplies by 1000 until reaching the minimum, then steps back once. A
                    ' minimum of 2,500,000 stops at 1e9 and gives 1e6, while a minimum of 1000
                    ' stops at 1000 and gives 1, so no scaling. A minimum below 1 gives 0.001.
                    Do Until (t_dbl_valor >= t_dbl_minimo)
                        t_dbl_valor *= 1000
                    Loop
                    t_dbl_valor = t_dbl_valor / 1000
                    ' Only a divisor above 1 rescales; p_str_tituloY receives it as text, e.g.
                    ' "1000000".
                    If t_dbl_valor > 1 Then
                        p_str_tituloY = t_dbl_valor

                        For Each t_dtr_fila As DataRow In p_dtt.Rows
                            t_dtr_fila("valores") = CDbl(t_dtr_fila("valor")) / t_dbl_valor
                            t_dtr_fila("valor") = CDbl(t_dtr_fila("valor") / t_dbl_valor)
                            If p_dtt.Columns.Contains("total") Then
                                If t_dtr_fila("total").ToString <> DBNull.Value.ToString Then
                                    If Miscelanea.EsNumero(t_dtr_fila("total")) Then
                                        ' Numeric totals are divided by the same divisor so they
                                        ' stay on the values' scale.
                                        t_dtr_fila("total") = CDbl(t_dtr_fila("total")) / t_dbl_valor
                                    End If
                                End If
                            End If
                        Next
                    Else
                        For Each t_dtr_fila As DataRow In p_dtt.Rows
                            t_dtr_fila("valores") = CDbl(t_dtr_fila("valor"))
                        Next

                    End If

                End If

            End If
            ' Rounding reads "valores", so it must run after that column is added above.
            p_dtt = f_dtt_establecerValoresDecimales(p_dtt)
        End If
        Return p_dtt
    End Function
    ''' <summary>
    ''' Keeps labels to at most 15 characters: an existing "etiqueta" is cut to its first 15, and
    ''' otherwise one is created from serie1, so "Mantenimiento preventivo" becomes "Mantenimiento
    ''' p".
    ''' </summary>
    Private Shared Function f_dtt_validarEtiqueta(ByVal p_dtt As DataTable) As DataTable
        If p_dtt.Columns.Contains("etiqueta") Then
            For Each t_dtr_fila As DataRow In p_dtt.Rows
                If t_dtr_fila("etiqueta").ToString.Length > 15 Then
                    t_dtr_fila("etiqueta") = t_dtr_fila("etiqueta").ToString.Substring(0, 15)
                End If
            Next
        Else
            p_dtt.Columns.Add("etiqueta", GetType(String))
            For Each t_dtr_fila As DataRow In p_dtt.Rows

                If t_dtr_fila("serie1").ToString.Length > 15 Then
                    t_dtr_fila("etiqueta") = t_dtr_fila("serie1").ToString.Substring(0, 15)
                Else
                    t_dtr_fila("etiqueta") = t_dtr_fila("serie1")
                End If
            Next
        End If
        Return p_dtt

    End Function

    ''' <summary>
    ''' Removes from p_dtt_tiempo every row whose serie1 appears in p_dtt_serie at position
    ''' p_int_top or later, keeping the top names. With p_bol_calculaOtros, an "Otros" row is
    ''' appended first and collects the removed values. p_int_top 0, or a ranking with fewer than
    ''' p_int_top rows, returns the table unchanged; both arguments may be the same table.
    ''' </summary>
    Private Shared Function f_dtt_efectuarTOP(ByRef p_dtt_tiempo As DataTable, ByRef p_dtt_serie As DataTable, ByVal p_int_top As Integer, ByVal p_bol_calculaOtros As Boolean) As DataTable
        If p_int_top = 0 Then
            Return p_dtt_tiempo
        End If
        ' With exactly p_int_top ranked rows the removal list stays empty, but an "Otros" row with
        ' valor 0 is still appended when requested.
        If p_dtt_serie.Rows.Count >= p_int_top Then
            Dim t_alt_datosPrincipales As New ArrayList
            Dim t_dtr_fila As DataRow
            Dim t_dtr_otros As DataRow
            Dim t_int_Contador As Integer = 0
            ' Names are gathered before the "Otros" row is added, so that row is never in the
            ' removal list even when both arguments are the same table; with 5 ranked rows A to E
            ' and a top of 3, D and E are removed.
            For t_int_Contador = p_int_top To p_dtt_serie.Rows.Count - 1
                t_alt_datosPrincipales.Add(p_dtt_serie.Rows(t_int_Contador)("serie1"))
            Next
            If p_bol_calculaOtros Then
                t_dtr_otros = p_dtt_tiempo.NewRow
                t_dtr_otros("serie1") = "Otros"
                t_dtr_otros("etiqueta") = "Otros"
                t_dtr_otros("valor") = 0
                p_dtt_tiempo.Rows.Add(t_dtr_otros)
            End If


            t_int_Contador = 0
            ' The index moves on only when no row was removed, since a removal shifts the next row
            ' into the current position.
            Do While t_int_Contador < p_dtt_tiempo.Rows.Count
                t_dtr_fila = p_dtt_tiempo.Rows(t_int_Contador)
                If t_alt_datosPrincipales.Contains(t_dtr_fila("serie1")) Then
                    If p_bol_calculaOtros Then
                        ' The "Otros" row stays last, because only rows before it are removed, so
                        ' Count - 1 keeps pointing at it.
                        p_dtt_tiempo.Rows(p_dtt_tiempo.Rows.Count - 1)("valor") += t_dtr_fila("valor")
                    End If
                    p_dtt_tiempo.Rows.Remove(t_dtr_fila)
                Else
                    t_int_Contador += 1
                End If
            Loop
            Return p_dtt_tiempo
        End If

        Return p_dtt_tiempo
    End Function
    ''' <summary>
    ''' Rounds valor, valores and, when present, total to the number of decimals in the general
    ''' parameter "decimalesFloat", or to 2 when that parameter is not numeric; with 2 decimals
    ''' 3.14159 becomes 3.14.
    ''' </summary>
    Private Shared Function f_dtt_establecerValoresDecimales(ByVal p_dtt As DataTable) As DataTable
        Dim t_int_decimales As Integer = 2
        Dim t_str_decimales = Aplicacion.f_str_parametroGeneral("decimalesFloat", "general", "01")
        If Miscelanea.EsNumero(t_str_decimales) Then
            t_int_decimales = CInt(t_str_decimales)
        End If
        For Each t_dtr_fila As DataRow In p_dtt.Rows
            If t_dtr_fila("valor").ToString <> DBNull.Value.ToString Then
                ' The cell itself is passed to TryParse by reference, and VB copies the parsed
                ' Double back into the row before rounding.
                If Double.TryParse(t_dtr_fila("valor"), t_dtr_fila("valor")) Then
                    t_dtr_fila("valor") = Math.Round(CDbl(t_dtr_fila("valor")), t_int_decimales)
                End If

            End If
            If t_dtr_fila("valores").ToString <> DBNull.Value.ToString Then
                If Double.TryParse(t_dtr_fila("valores"), t_dtr_fila("valores")) Then
                    t_dtr_fila("valores") = Math.Round(CDbl(t_dtr_fila("valores")), t_int_decimales)
                End If
            End If
            ' AndAlso keeps the "total" cell from being read when the column does not exist.
            If p_dtt.Columns.Contains("total") AndAlso t_dtr_fila("total").ToString <> DBNull.Value.ToString Then
                If Double.TryParse(t_dtr_fila("total"), t_dtr_fila("total")) Then
                    t_dtr_fila("total") = Math.Round(CDbl(t_dtr_fila("total")), t_int_decimales)
                End If
            End If
        Next
        Return p_dtt
    End Function

End Class
End Namespace
