' Abstract base for sync clients: derived classes implement sending a data set and extracting
' data, and may override result handling, which does nothing by default, and use the protected
' result string.
Option Strict Off
Option Explicit On

Imports System

Public MustInherit Class clienteSincronizacion
    Protected m_str_resultadoEnvioDatos As String

    Public MustOverride Sub s_enviarInformacion _
    ( _
        ByVal p_dts_datos As System.Data.DataSet, _
        ByVal p_dts_tipoDatos As System.Data.DataSet, _
        ByVal p_dtr_configuracionSinc As System.Data.DataRow, _
        ByVal p_enu_tipoEnvio As Global.interfaces.QUAVAVAN.interfaces.clienteSincronizacion.enu_tipoEnvio _
    )
    
    Public MustOverride Sub s_extraerInfo()
    
    Public Overridable Sub s_manejaResultado _
    ( _
        ByVal p_int_idSamm As Integer, _
        ByVal p_str_tablaSamm As String _
    )
    End Sub
    
    ''' <summary>
    ''' The values are 1, 2 and 3.
    ''' </summary>
    Public Enum enu_tipoEnvio As Integer
        insercion = 1
        actualizacion
        eliminacion
    End Enum
    
End Class
