' Writes the tax rows of an outgoing data set to an XML file on each sync send; extraction does
' nothing. s_enviarInformacion first stamps every row of the second table with the third-party
' identification and document date taken from the first row of the first table. It then asks
' str_seleccionarArchivoExportacion for a freshly emptied file path and appends the tax table to
' it without a schema. The path is built from the "carpetaArchivos" setting, the configuration
' row's "syn_tabla" value and the fixed name from f_str_nombreArchivo, so each send overwrites the
' previous file for that table.
Option Strict Off
Option Explicit On 

Imports System.Configuration
Imports System.IO

Namespace SIIGO

Public Class Lanvemex
    Inherits clienteSincronizacion
    
    Public Overrides Sub s_enviarInformacion(ByVal p_dts_datos As System.Data.DataSet, ByVal p_dts_tipoDatos As System.Data.DataSet, ByVal p_dtr_configuracionSinc As System.Data.DataRow, ByVal p_enu As Global.interfaces.QUAVAVAN.interfaces.clienteSincronizacion.enu_tipoEnvio)
        Dim dt_productos As System.Data.DataTable
        Dim dt_impuestos As System.Data.DataTable
        Dim str_nombreArchivo As String
        Dim swt_Archivo As StreamWriter
        Dim drw_fila As DataRow
        
        dt_productos = p_dts_datos.Tables(0)
        dt_impuestos = p_dts_datos.Tables(1)
        
        ' The first table must have at least one row, otherwise Rows(0) throws before anything is
        ' written.
        For Each drw_fila In dt_impuestos.Rows
            drw_fila("identificacion_tercero") = dt_productos.Rows(0)("identificacion_tercero")
            drw_fila("fecha_documento") = dt_productos.Rows(0)("fecha_documento")
        Next
        
        'Se guarda todo en el archivo
        str_nombreArchivo = str_seleccionarArchivoExportacion( _
                                "xml", _
                                f_str_nombreArchivo(p_dts_datos.Tables(0)), _
                                CStr(p_dtr_configuracionSinc("syn_tabla")) _
                            )
        
        ' File.Create has just truncated this file, so appending writes only this send's rows.
        swt_Archivo = File.AppendText(str_nombreArchivo)
        dt_impuestos.WriteXml(swt_Archivo, XmlWriteMode.IgnoreSchema)
        swt_Archivo.Close()
    End Sub
    
    Public Overrides Sub s_extraerInfo()
    End Sub

    Private Function str_seleccionarArchivoExportacion(ByVal p_str_extension As String, ByVal p_str_nombre As String, ByVal p_str_subcarpeta As String) As String
        Dim fs_archivo As FileStream

        Dim str_carpeta As String
        Dim str_archivo As String
        ' No separator is added before the subfolder, so the folder setting must end with a
        ' separator.
        str_carpeta = New AppSettingsReader().GetValue("carpetaArchivos", GetType(String)) & p_str_subcarpeta
        ' For example, "C:\out\" plus "ventas" gives the folder "C:\out\ventas" and the file
        ' "C:\out\ventas/Cotizacion.xml".
        str_archivo = New AppSettingsReader().GetValue("carpetaArchivos", GetType(String)) & p_str_subcarpeta & "/" & p_str_nombre & "." & p_str_extension
        If Not My.Computer.FileSystem.DirectoryExists(str_carpeta) Then
            My.Computer.FileSystem.CreateDirectory(str_carpeta)
        End If
        fs_archivo = File.Create(str_archivo)
        fs_archivo.Close()
        Return str_archivo
    End Function

    Private Function f_str_nombreArchivo(ByRef p_dtt_Datos As System.Data.DataTable) As String
        Return "Cotizacion"
    End Function
End Class

End Namespace
