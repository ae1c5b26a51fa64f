Namespace Global.capadatos.samm_datos
    ''' <summary>
    ''' A filter of a report: campoReporte names the parameter of the report's procedures, and the
    ''' caller gives it its value.
    ''' </summary>
    Public Class rep_campoReporte
        ''' <summary>
        ''' The value starts as "" and changes only through setA_str_valor; rep_reporte's procedure
        ''' builder sends it as the parameter value, so a filter never given a value is sent as an
        ''' empty string.
        ''' </summary>
        Private m_str_valor As String = ""
        Public ReadOnly Property a_int_id As Integer
        Public ReadOnly Property a_str_campoReporte As String = ""
        Public ReadOnly Property a_bol_parametroTotal As Boolean
        ''' <summary>
        ''' With no row for the id, a_int_id stays 0 and a_str_campoReporte stays "", and that empty
        ''' text is the name the procedure builder then gives the parameter.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_idUsuario As Integer)
            Dim t_dtr As DataRow = tablas.f_dtr_fila("rep_campoReporte", p_int_id)
            If t_dtr IsNot Nothing Then
                a_int_id = t_dtr("id")
                a_str_campoReporte = t_dtr("campoReporte")
                a_bol_parametroTotal = t_dtr("parametroTotal")
            End If
        End Sub
        Public Function getA_str_valor() As String
            Return m_str_valor
        End Function
        Public Sub setA_str_valor(ByVal p_str_valor As String)
            m_str_valor = p_str_valor
        End Sub
        ''' <summary>
        ''' Programa calls this with "id_reporte=" and the report's id and with order "id", so it
        ''' gets the filters in id order.
        ''' </summary>
        Public Shared Function f_dttrep_campoReportes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_campos As String = "*", Optional ByVal p_str_eid As String = "") As DataTable
            Return tablas.f_dtt_listar("rep_campoReporte", p_str_filtro, p_str_orden, p_str_campos)
        End Function
    End Class
End Namespace
