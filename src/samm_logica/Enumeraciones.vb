Namespace Global.samm_logica
    ''' <summary>
    ''' The kind of a report: list, format, execution (code "eje") or indicator.
    ''' </summary>
    Public Enum enu_tipoReporte
        lis
        frm
        eje
        ind
    End Enum
    ''' <summary>
    ''' Ids of the rows of cat_tipoCatalogo.
    ''' </summary>
    Public Enum enu_tipoCatalogo
        TEMPARIO = 1
        EQUIPO = 2
        DETALLE_TEMPARIO = 3
    End Enum
    ''' <summary>
    ''' Ids of the rows of cat_subtipoCatalogo.
    ''' </summary>
    Public Enum enu_subtipoCatalogo
        KITS = 1
        EQUIPOS_ADICIONAL = 2
    End Enum
End Namespace
