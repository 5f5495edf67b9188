Imports System.IO
Imports capadatos
Imports capadatos.samm_datos
Imports samm_logica

Namespace UNO
    ''' <summary>
    ''' Moves data between this system and an external source in both directions.
    ''' s_enviarInformacion writes a dataset to a fixed-width text file. The file is first created
    ''' empty, with a name built from a key field. Each data row then becomes one line, with fields
    ''' laid out from the type dataset and padded by f_str_formatoAnchoFijo. The import methods run
    ''' ODBC queries built from the connection string field, fill numbered placeholders through
    ''' f_str_queryTotal, and insert clients or spare parts not yet present. After a run finishes
    ''' without error, s_guardarFechaActualizacion stamps the current time into a config row for
    ''' that master.
    ''' </summary>
    Public Class jalvenia
        Inherits clienteSincronizacion
        '===============================================
#Region "declaraciones"
        '===============================================
        Private m_str_cadenaConexion As String = Aplicacion.f_str_parametroGeneral("sincronizacion", "general", "01")
        Public Const STR_NUMEROCLIENTES As String = "numeroclientes.txt"
        Public Const STR_NUMEROEQUIPOS As String = "numeroequipos.txt"
        Public Const STR_NUMEROREPUESTOS As String = "numerorepuestos.txt"
        Public Const STR_TRAERCLIENTES As String = "traerclientes.txt"
        Public Const STR_TRAEREQUIPOS As String = "traerequipos.txt"
        Public Const STR_TRAERREPUESTOS As String = "traerrepuestos.txt"
        Public Const STR_INVENTARIO As String = "inventario.txt"
        Public Const STR_TRASLADOS As String = "traslados.txt"

        ''' <summary>
        ''' Member names become part of a config key in s_guardarFechaActualizacion: ToString of
        ''' clientes gives the config 'fechaclientes', so renaming a member changes which config row
        ''' gets stamped.
        ''' </summary>
        Private Enum m_enu_maestros
            equipos
            clientes
            repuestos
        End Enum
#End Region

#Region "publicos"

        '-----------------------------------------------
        Public Overrides Sub s_enviarInformacion(ByVal p_dts_datos As System.Data.DataSet, ByVal p_dts_tipoDatos As System.Data.DataSet, ByVal p_dtr_configuracionSinc As System.Data.DataRow, ByVal p_enu As clienteSincronizacion.enu_tipoEnvio)
            '-----------------------------------------------
            Dim v_int_tabla As Integer = 0
            Dim v_arch As IO.StreamWriter
            Dim v_str_dato As String
            Dim v_dtv_todosLasTablas As New DataView
            Dim v_str_tablaReplica As String
            ' TablaReplica is used twice: as the extension of the export file, and inside
            ' f_str_nombreArchivo as the text whose RI, ES or RM part picks the file name suffix.
            v_str_tablaReplica = p_dtr_configuracionSinc.Item("TablaReplica")
            Dim v_dtr_datos As DataRow
            Dim v_int_id_tablaPadre As Integer
            ' str_seleccionarArchivoExportacion creates or empties the file before AppendText
            ' reopens it, so each call gives a fresh file rather than adding to an earlier export.
            ' The name comes from the key field of the first data table and the subfolder comes
            ' from syn_tabla.
            v_arch = File.AppendText(str_seleccionarArchivoExportacion(v_str_tablaReplica, f_str_nombreArchivo(p_dts_datos.Tables(0), p_dts_tipoDatos.Tables(0), p_dtr_configuracionSinc.Item("TablaReplica")), p_dtr_configuracionSinc.Item("syn_tabla")))
            Try
                For Each v_dtt_datos As DataTable In p_dts_datos.Tables
                    ' With more than one data table, the first is treated as a header: it is
                    ' skipped and only moves the counter on. Data table k (counted from 0) is then
                    ' written with layout table k+1 merged onto layout table 1. A single data
                    ' table is written with layout table 1 alone.
                    If v_int_tabla = 0 And p_dts_datos.Tables.Count > 1 Then
                        ' Both branches take the configuration row's id; f_str_buscarDato's flag
                        ' comes from comparing it with each layout row's id_tabla.
                        v_int_id_tablaPadre = p_dtr_configuracionSinc("id")
                        v_int_tabla += 1
                    Else
                        v_int_id_tablaPadre = p_dtr_configuracionSinc("id")
                        ' The view gets a fresh clone on each call, so the layouts of earlier
                        ' child tables do not pile up; it comes back sorted by orden.
                        s_unirTablas(p_dts_tipoDatos, v_dtv_todosLasTablas, v_int_tabla + 1)
                        ' One output line per data row: fields are written back to back in orden
                        ' order with no separator, and the WriteLine below ends the record.
                        For Each v_dtr_datos In v_dtt_datos.Rows
                            '----si tiene mas datos se hacen otro for each
                            Dim i As Integer = 0
                            For i = 0 To v_dtv_todosLasTablas.Count - 1
                                ' Layout rows with orden 0 are left out of the file.
                                If v_dtv_todosLasTablas(i).Item("orden") <> 0 Then
                                    ' The flag is True when the layout row belongs to the
                                    ' configured table; then a value missing from the current row
                                    ' is searched from the first data table on, otherwise the
                                    ' first table is skipped.
                                    v_str_dato = f_str_buscarDato(v_dtv_todosLasTablas(i)("campoReplica"), IIf(v_int_id_tablaPadre = v_dtv_todosLasTablas(i)("id_tabla"), True, False), p_dts_datos, v_dtr_datos)
                                    ' tipoDato picks the padding rule and longitud the width, so a
                                    ' record's length is the sum of longitud over the written
                                    ' layout rows, except where a type 3 value outgrows its width.
                                    v_str_dato = f_str_formatoAnchoFijo(v_str_dato, v_dtv_todosLasTablas(i)("tipoDato"), v_dtv_todosLasTablas(i)("longitud"), v_dtv_todosLasTablas(i)("longitudDecimal"))
                                    v_arch.Write(v_str_dato)
                                End If
                            Next
                            v_arch.WriteLine("")
                        Next
                        v_int_tabla += 1
                    End If
                Next
            Finally
                ' Closing in Finally flushes the writer and frees the file even when a lookup or
                ' format call throws partway, in which case the file holds only the lines written
                ' so far.
                v_arch.Close()
            End Try
        End Sub

        '-----------------------------------------------
        Private Function f_str_buscarDato(ByRef p_campoReplicaABuscar As String, ByRef p_bol_idPadre As Boolean, ByRef p_dts_datos As DataSet, ByVal p_dtr_fila As DataRow) As String
            '-----------------------------------------------
            If p_dtr_fila.Table.Columns.Contains(p_campoReplicaABuscar) Then
                ' Fast path, taken when the column is in the row being written; DBNull becomes an
                ' empty string, which the formatter then pads with spaces or fills with zeros.
                Return IIf(IsDBNull(p_dtr_fila(p_campoReplicaABuscar)), "", p_dtr_fila(p_campoReplicaABuscar))
            End If
            ' Returned as ordinary data when no table has the column, so this text is cut or
            ' padded to the field width and written into the record.
            Dim v_str_respuesta As String = "Error No se encontro ese Dato"
            Dim v_dtr_datos As DataRow
            For Each v_dtt_datos As DataTable In p_dts_datos.Tables
                ' With the flag False, the first pass only flips it and so skips the first table.
                ' The caller passes an IIf expression to this ByRef parameter, so the caller's
                ' value is not changed.
                If p_bol_idPadre = False Then
                    p_bol_idPadre = True
                Else
                    ' Lookup is by column name only: the value comes from the first row of the
                    ' first searched table that has the column, whatever row is being written.
                    For Each v_dtr_datos In v_dtt_datos.Rows
                        For Each v_dtc_columna As DataColumn In v_dtr_datos.Table.Columns
                            If p_campoReplicaABuscar = v_dtc_columna.ColumnName Then
                                Return IIf(v_dtr_datos(v_dtc_columna.ColumnName).GetType = GetType(System.DBNull), "", v_dtr_datos(v_dtc_columna.ColumnName))
                            End If
                        Next
                    Next
                End If
            Next
            Return v_str_respuesta
        End Function

        '-----------------------------------------------
        Private Sub s_unirTablas(ByRef p_dts_tipoDatos As DataSet, ByRef p_dtv_todas_tablas As DataView, ByRef p_int_tablahijo As String)
            '-----------------------------------------------
            s_copiarEstructuraTabla(p_dtv_todas_tablas, p_dts_tipoDatos.Tables(0))
            ' Tables are counted from 1. Table 1, the common layout, is always merged, and the
            ' table whose position equals p_int_tablahijo is merged too; when p_int_tablahijo is
            ' 1, only table 1 goes in.
            Dim v_int_tablaRecorrer As Integer = 1
            For Each v_dtt_tabla As DataTable In p_dts_tipoDatos.Tables
                If v_int_tablaRecorrer = 1 Or v_int_tablaRecorrer = p_int_tablahijo Then
                    p_dtv_todas_tablas.Table.Merge(v_dtt_tabla)
                End If
                v_int_tablaRecorrer += 1
            Next
            ' Ascending orden fixes the column order of every exported record.
            p_dtv_todas_tablas.Sort = "orden asc"
        End Sub

        '-----------------------------------------------
        Private Sub s_copiarEstructuraTabla(ByRef p_dtt_sinEstructura As DataView, ByRef p_dts_conEstructura As DataTable)
            '-----------------------------------------------
            p_dtt_sinEstructura.Table = p_dts_conEstructura.Clone
        End Sub

        '-----------------------------------------------
        Private Function f_str_nombreArchivo(ByRef p_dtt_Datos As DataTable, ByRef p_dtt_tipoDatos As DataTable, ByRef p_str_extension As String) As String
            '-----------------------------------------------
            Dim v_str_nombre As String = ""
            Dim v_str_LLaveCampoReplica As String = ""
            Dim v_dtr_tipoDatos As DataRow
            Dim v_dtr_datos As DataRow
            Dim v_dtc_columna As DataColumn
            '-----------------busca tabla llave
            For Each v_dtr_tipoDatos In p_dtt_tipoDatos.Rows
                ' Only the first layout row flagged esllave counts; without one, the name stays
                ' empty.
                If v_dtr_tipoDatos.Item("esllave") Then
                    v_str_LLaveCampoReplica = v_dtr_tipoDatos.Item("campoReplica")
                    Exit For
                End If
            Next
            '------------------si existe llave sigue 
            If v_str_LLaveCampoReplica <> "" Then
                ' In practice only the first data row is used, because the loop returns at the
                ' first match on a column name; an empty table gives an empty name.
                For Each v_dtr_datos In p_dtt_Datos.Rows
                    For Each v_dtc_columna In v_dtr_datos.Table.Columns
                        If v_dtc_columna.ColumnName = v_str_LLaveCampoReplica Then
                            ' The suffix is chosen from the TablaReplica text, tested for RI, then
                            ' ES, then RM. When none matches, the name is empty and the padding
                            ' below turns it into eight spaces.
                            If p_str_extension.Contains("RI") Then
                                v_str_nombre = v_dtr_datos(v_dtc_columna.ColumnName) & "RVSAMM0"
                            ElseIf p_str_extension.Contains("ES") Then
                                v_str_nombre = v_dtr_datos(v_dtc_columna.ColumnName) & "ESSAMM0"
                            ElseIf p_str_extension.Contains("RM") Then
                                v_str_nombre = v_dtr_datos(v_dtc_columna.ColumnName) & "RASAMM0"
                            End If
                            ' The width is forced to 8 by the type 0 rule: key 123 gives
                            ' 123RVSAMM0, which is cut to 123RVSAM. A key of 8 or more characters
                            ' leaves no room for any suffix.
                            v_str_nombre = f_str_formatoAnchoFijo(v_str_nombre, 0, 8, 0)
                            Return v_str_nombre
                        End If
                    Next
                Next
            End If
            Return v_str_nombre
        End Function

        ''' <summary>
        ''' Makes a field exactly p_int_long characters wide for types 0, 1, 2, 4 and 5. Longer text
        ''' is cut; shorter text is padded with spaces on the right, so 'ABC' at width 5 becomes
        ''' 'ABC  '. Type 3 gives a zero-filled number with no separator, and any other type gives
        ''' an empty string.
        ''' </summary>
        Private Function f_str_formatoAnchoFijo(ByVal p_str_dato As String, _
                                                ByVal p_int_tipoDato As Integer, _
                                                ByVal p_int_long As Integer, _
                                                ByVal p_int_longDecimal As Integer) As String
            Dim v_int_longDato As Integer
            Dim v_str_resultado As String = ""
            ' Passing Nothing throws here; f_str_buscarDato turns DBNull into an empty string
            ' before this point.
            v_int_longDato = p_str_dato.Length
            Select Case p_int_tipoDato
                Case 0 'Numerico
                    If v_int_longDato > p_int_long Then
                        v_str_resultado = p_str_dato.Substring(0, p_int_long)
                    Else
                        v_str_resultado = p_str_dato.PadRight(p_int_long)
                    End If
                Case 1 'Datatime 8
                    If v_int_longDato > p_int_long Then
                        v_str_resultado = p_str_dato.Substring(0, p_int_long)
                    Else
                        v_str_resultado = p_str_dato.PadRight(p_int_long)
                    End If
                Case 2 'Carácter
                    If v_int_longDato > p_int_long Then
                        v_str_resultado = p_str_dato.Substring(0, p_int_long)
                    Else
                        v_str_resultado = p_str_dato.PadRight(p_int_long)
                    End If
                ' Implied decimals: the comma splits integer and fraction, the fraction is cut or
                ' right-filled with zeros to p_int_longDecimal, and the joined digits are
                ' left-filled with zeros. With width 9 and 2 decimals, '12,5' becomes '1250' and
                ' then '000001250'.
                Case 3 'Decimales 7 decimales 0
                    Dim v_str_parteEntera, v_str_parteDecimal, v_str_aux As String
                    v_str_parteDecimal = ""
                    If p_str_dato <> "" Then
                        ' Only a comma counts as the separator, so text with a dot stays whole in
                        ' the integer part; anything after a second comma is dropped by taking
                        ' Split element 1.
                        If p_str_dato.Contains(",") Then
                            v_str_parteEntera = p_str_dato.Split(",")(0)
                            v_str_parteDecimal = p_str_dato.Split(",")(1)
                            If v_str_parteDecimal.Length > p_int_longDecimal Then
                                v_str_parteDecimal = v_str_parteDecimal.Substring(0, p_int_longDecimal)
                            Else
                                v_str_parteDecimal = v_str_parteDecimal.PadRight(p_int_longDecimal, "0")
                            End If
                        Else
                            v_str_parteEntera = p_str_dato
                            If p_int_longDecimal > 0 Then
                                ' With no comma, the fraction is all zeros, so '7' with 2 decimals
                                ' becomes '700' before the left fill.
                                v_str_parteDecimal = v_str_parteDecimal.PadLeft(p_int_longDecimal, "0")
                            Else
                                v_str_parteDecimal = ""
                            End If
                        End If
                        v_str_resultado = v_str_parteEntera & v_str_parteDecimal
                        ' PadLeft never cuts, so digits longer than p_int_long keep their full
                        ' length and widen the record.
                        v_str_resultado = v_str_resultado.PadLeft(p_int_long, "0")
                    Else
                        v_str_resultado = ""
                        ' Empty input gives a field of p_int_long zeros.
                        v_str_resultado = v_str_resultado.PadLeft(p_int_long, "0")
                    End If
                Case 4 'timestamp 26
                    If v_int_longDato > p_int_long Then
                        v_str_resultado = p_str_dato.Substring(0, p_int_long)
                    Else
                        v_str_resultado = p_str_dato.PadRight(p_int_long)
                    End If
                Case 5 'raw(10)
                    If v_int_longDato > p_int_long Then
                        v_str_resultado = p_str_dato.Substring(0, p_int_long)
                    Else
                        v_str_resultado = p_str_dato.PadRight(p_int_long)
                    End If
            End Select
            Return v_str_resultado
        End Function

        '-----------------------------------------------
        Private Function str_seleccionarArchivoExportacion(ByVal p_str_extension As String, ByVal p_str_nombre As String, ByVal p_str_subcarpeta As String) As String
            '-----------------------------------------------
            Dim v_str_nombreArchivoExportar As String
            ' carpetaArchivos is joined straight onto the subfolder, so it must end with a path
            ' separator; the subfolder directory must already exist or File.Create throws.
            v_str_nombreArchivoExportar = New Configuration.AppSettingsReader().GetValue("carpetaArchivos", GetType(System.String)) & p_str_subcarpeta & "/" & p_str_nombre & "." & p_str_extension
            Dim v_arch As FileStream = File.Create(v_str_nombreArchivoExportar)

            ' File.Create makes or truncates the file, and the stream is closed at once so
            ' s_enviarInformacion can reopen the file for appending.
            v_arch.Close()
            Return v_str_nombreArchivoExportar
        End Function

        '-----------------------------------------------
        Public Overrides Sub s_extraerInfo()
            '-----------------------------------------------
        End Sub
#End Region

        '----------------------------------------------
#Region "publicos ODBC"
        '-----------------------------------------------
        Public Function f_int_numeroRegistros(ByVal p_str_query As String, ByVal p_strV_parametros() As String) As Integer
            '-----------------------------------------------
            Dim v_odbc As New ODBCConexion(m_str_cadenaConexion)
            ' -1 is returned when the query gives no table or no rows; otherwise the first cell of
            ' the first row is converted to Integer, which throws if it is not numeric.
            Dim v_int_retorno As Integer = -1
            Dim v_dtt_tabla As DataTable
            v_dtt_tabla = v_odbc.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))
            If Not v_dtt_tabla Is Nothing Then
                If v_dtt_tabla.Rows.Count > 0 Then
                    Return v_dtt_tabla.Rows(0)(0)
                End If
            End If
            Return v_int_retorno
        End Function

        '-----------------------------------------------
        Public Function f_dtt_datos(ByVal p_str_query As String) As DataTable
            '-----------------------------------------------
            Dim v_odbc As New ODBCConexion(m_str_cadenaConexion)
            ' Passing Nothing as the parameters leaves the query text unchanged.
            Return v_odbc.f_dtt_select(f_str_queryTotal(p_str_query, Nothing))
        End Function

        '-----------------------------------------------
        Public Function f_dtt_datos(ByVal p_str_query As String, ByVal p_strV_parametros() As String) As DataTable
            '-----------------------------------------------
            Dim v_odbc As New ODBCConexion(m_str_cadenaConexion)
            Return v_odbc.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))
        End Function

        '--------------------------------------
        Private Function f_str_queryTotal(ByVal p_str_query As String, ByVal p_strV_parametros() As String) As String
            '--------------------------------------
            Dim v_int_iterador As Integer = 0
            If p_strV_parametros IsNot Nothing Then
                For Each v_str_parametro As String In p_strV_parametros
                    ' Placeholders are numbered by position: element 0 replaces every '<$0$>' and
                    ' element 1 every '<$1$>'. For example, 'A=<$0$> AND B=<$1$>' with {"5","7"}
                    ' gives 'A=5 AND B=7'. Values go in as they are, so any quoting has to be in
                    ' the template. The closing '$>' keeps '<$1$>' from matching inside '<$10$>'.
                    p_str_query = p_str_query.Replace("<$" & v_int_iterador & "$>", v_str_parametro)
                    v_int_iterador = v_int_iterador + 1
                Next
            End If
            Return p_str_query
        End Function

#End Region

#Region "clientes"


        '-----------------------------------------------
        Public Function f_bln_traerClientes(ByVal p_str_query As String, ByVal p_strV_parametros() As String, ByVal p_str_eidActual As String, ByVal p_str_eidCliente As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String) As Boolean
            '-----------------------------------------------
            Dim v_odbc As New ODBCConexion(m_str_cadenaConexion)
            Dim v_dtt_datos As DataTable
            v_dtt_datos = v_odbc.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))
            Dim v_obj_tercero As ter_tercero
            Dim v_str_msjError As String = ""
            For Each v_dtr_datos As DataRow In v_dtt_datos.Rows
                ' A client is created only when no third party in eidCliente already has the
                ' NATREG value; existing third parties are left as they are.
                If Tercero.f_str_nitExistente(0, v_dtr_datos("NATREG"), p_str_eidCliente, False) = "" Then
                    v_obj_tercero = New ter_tercero(0)
                    With v_obj_tercero
                        .a_bol_esCliente = True
                        ' A blank NASTAT marks the client inactive; any other value marks it
                        ' active.
                        .a_int_id_estadoTercero = IIf(v_dtr_datos("NASTAT").ToString.Trim = "", enu_estadoTercero.INACTIVO, enu_estadoTercero.ACTIVO)
                        .a_int_id_naturalezaTercero = 0
                        .a_int_id_zona = 0
                        ' Unlike f_obj_crearUnCliente, source values are assigned here without
                        ' trimming.
                        .a_str_direccion = v_dtr_datos("NAADR2")
                        .a_str_tercero = v_dtr_datos("NANAME")
                        .a_str_tercero_nit = v_dtr_datos("NATREG")
                        .a_str_contacto = v_dtr_datos("CMCONT")
                        .a_str_telefono = v_dtr_datos("NFPHNO")
                        ' The new client is stored under eidActual, while the existence check
                        ' above used eidCliente.
                        v_str_msjError = .f_strInsertar(p_str_uid, p_str_eidActual, Nothing)
                    End With
                End If
                ' The error text keeps its last value across rows, but any non-empty value throws
                ' at once and stops the import.
                If v_str_msjError <> "" Then
                    Throw New Exception("" & Me.GetType.ToString & " f_bln_traerClientes " & v_str_msjError)
                End If
            Next
            ' The timestamp is written only after every row has passed, so a thrown error leaves
            ' the previous fechaclientes value in place.
            s_guardarFechaActualizacion(p_str_eidConfig, p_str_uid, m_enu_maestros.clientes)
            Return True
        End Function

        '-----------------------------------------------
        Private Function f_int_crearUnModelo(ByVal p_str_refModelo As String, ByVal p_str_refFamilia As String, ByVal p_str_descripcionModelo As String, ByVal p_str_licencia As String, ByVal p_str_eidModelo As String) As Integer
            '-----------------------------------------------
            Dim v_obj_catalogoEquipo As New cat_catalogo_equipo(0)
            ' The catalog name, equipment name, code and inventory code all come from two inputs;
            ' the family id is 0 unless f_int_familia finds exactly one match.
            With v_obj_catalogoEquipo
                .a_str_catalogo = p_str_descripcionModelo
                .a_str_catalogo_equipo = p_str_descripcionModelo
                .a_int_id_subTipoCatalogo = enu_subTipoCatalogo.Equipo
                .a_int_id_familia = f_int_familia(p_str_refFamilia)
                .a_str_catalogo_codigo = p_str_refModelo
                .a_str_codigoInventario = p_str_refModelo
                .f_strInsertar(p_str_licencia, p_str_eidModelo, Nothing)
            End With
        End Function

        '-----------------------------------------------
        Private Function f_int_familia(ByVal p_str_refFamilia As String) As Integer
            '-----------------------------------------------
            Dim v_dtt_familias As DataTable = gen_familia.f_dttgen_familias("familia_codigo='" & p_str_refFamilia.Replace("'", "''") & "'", "", "id", "01")
            ' Exactly one match is required: a missing family and a duplicated code both give 0.
            If v_dtt_familias.Rows.Count = 1 Then
                Return v_dtt_familias.Rows(0).Item("id")
            Else
                Return 0
                ''NO EXISTE ESA FAMILIA
            End If
        End Function

        '-----------------------------------------------
        Private Sub s_guardarFechaActualizacion(ByVal p_str_eidConfig As String, ByVal p_str_uid As String, ByVal p_enu_maestros As m_enu_maestros)
            '-----------------------------------------------
            Dim v_obj_config As New gen_config(0)
            Dim v_dtt_configs As DataTable
            ' The key is 'fecha' plus the enum member name, looked up within eid p_str_eidConfig.
            v_dtt_configs = gen_config.f_dttgen_configes("modulo='interfaz' and config='fecha" & p_enu_maestros.ToString & "'", "eid", "id, config", p_str_eidConfig)
            If v_dtt_configs.Rows.Count > 0 Then
                ' Every matching config row gets the same local timestamp in yyyyMMddHHmmss form;
                ' one gen_config object is reused, and only its id changes per row.
                For Each v_dtr_fila As DataRow In v_dtt_configs.Rows
                    v_obj_config.a_int_id = v_dtr_fila.Item("id")
                    With v_obj_config
                        .a_str_valor = Now.ToString("yyyyMMddHHmmss")
                        .f_strActualizar(Nothing)
                    End With
                Next
            Else
                ' First run for this master: a new config row is inserted under the module
                ' interfaz.
                Dim v_obj_configNuevo As New gen_config(0)
                With v_obj_configNuevo
                    .a_str_config = "fecha" & p_enu_maestros.ToString
                    .a_str_modulo = "interfaz"
                    .a_str_valor = Now.ToString("yyyyMMddHHmmss")
                    .f_strInsertar(p_str_uid, p_str_eidConfig, Nothing)
                End With
            End If
        End Sub

        '-----------------------------------------------
        Private Function f_str_validarSerialequipo(ByVal p_str_serial As String, ByVal p_str_eidEquipo As String) As String
            '-----------------------------------------------
            Dim v_dtt_equipos As DataTable
            ' Quotes in the serial are doubled before it goes into the filter text.
            v_dtt_equipos = equ_equipo.f_dttequ_equipos("equipo_serial='" & p_str_serial.Replace("'", "''") & "'", "", "id,equipo", p_str_eidEquipo)
            ' Gives the id of the first equipment with this serial, or an empty string when there
            ' is none.
            If v_dtt_equipos.Rows.Count > 0 Then
                Return v_dtt_equipos.Rows(0).Item("id")
            Else
                Return ""
            End If
        End Function

        '-----------------------------------------------
        Private Function f_int_validarModeloEquipo(ByVal p_str_codigo As String, ByVal p_str_eidCatalogo As String) As Integer
            '-----------------------------------------------
            Dim v_dtt_catalogos As DataTable
            ' Held as a String starting at "0" and converted on return, so a code with no catalog
            ' gives 0.
            Dim v_str_idModelo As String = 0
            v_dtt_catalogos = cat_catalogo.f_dttcat_catalogos("catalogo_codigo='" & p_str_codigo.Replace("'", "''") & "'", "", "id,catalogo", p_str_eidCatalogo)
            If v_dtt_catalogos.Rows.Count > 0 Then
                v_str_idModelo = v_dtt_catalogos.Rows(0).Item("id")
            End If
            Return v_str_idModelo
        End Function

        '-----------------------------------------------
        Private Function f_obj_crearUnCliente(ByVal p_str_query As String, ByVal p_str_nit As String, ByVal p_str_uid As String, ByVal p_str_eidActual As String, ByRef p_int_idSucursal As Integer) As ter_tercero
            '-----------------------------------------------
            Dim v_dtt_tabla As DataTable
            Dim v_obj_datos As ter_tercero
            Dim v_obj_datos_sucursal As ter_sucursal
            Dim v_dtr_datos As DataRow
            Dim v_odbc As New ODBCConexion(m_str_cadenaConexion)
            ' The template gets a fixed value for <$0$> and the NIT for <$1$>; only the first
            ' returned row is used.
            v_dtt_tabla = v_odbc.f_dtt_select(f_str_queryTotal(p_str_query, {"19000101", p_str_nit}))
            If v_dtt_tabla.Rows.Count > 0 Then
                v_dtr_datos = v_dtt_tabla.Rows(0)
                v_obj_datos = New ter_tercero(0)
                With v_obj_datos
                    .a_bol_esCliente = True
                    .a_int_id_estadoTercero = IIf(v_dtr_datos("NASTAT").ToString.Trim = "", enu_estadoTercero.INACTIVO, enu_estadoTercero.ACTIVO)
                    .a_int_id_naturalezaTercero = 0
                    .a_int_id_zona = 0
                    ' Each source value is trimmed before it is stored.
                    .a_str_direccion = v_dtr_datos("NAADR2").ToString.Trim
                    .a_str_tercero = v_dtr_datos("NANAME").ToString.Trim
                    .a_str_tercero_nit = v_dtr_datos("NATREG").ToString.Trim
                    .a_str_contacto = v_dtr_datos("CMCONT").ToString.Trim
                    .a_str_telefono = v_dtr_datos("NFPHNO").ToString.Trim
                    Dim v_str_msjError As String = .f_strInsertar(p_str_uid, p_str_eidActual, Nothing)
                    ' A failed insert throws before any branch is created.
                    If v_str_msjError <> "" Then
                        Throw New Exception("" & Me.GetType.ToString & " f_obj_crearUnCliente " & v_str_msjError)
                    End If
                End With
                ' The branch is built from the new client's fields and takes a_int_id as it stands
                ' after the insert above, so that insert must run first.
                v_obj_datos_sucursal = New ter_sucursal(0)
                With v_obj_datos_sucursal
                    .a_int_id_tercero = v_obj_datos.a_int_id
                    .a_int_id_zona = v_obj_datos.a_int_id_zona
                    .a_str_contacto = v_obj_datos.a_str_contacto
                    .a_str_Direccion = v_obj_datos.a_str_direccion
                    .a_str_Email = v_obj_datos.a_str_email
                    .a_str_Fax = v_obj_datos.a_str_fax
                    .a_str_sucursal = v_obj_datos.a_str_tercero
                    .a_str_telefono = v_obj_datos.a_str_telefono
                    .f_strInsertar(p_str_uid, p_str_eidActual, Nothing)
                    ' The new branch id goes back through the ByRef parameter; when the query
                    ' returns no rows, the method returns Nothing and leaves this parameter
                    ' unchanged.
                    p_int_idSucursal = .a_int_id
                End With
                Return v_obj_datos
            End If
            Return Nothing
        End Function

#End Region

#Region "repuestos"
        '-----------------------------------------------
        Public Function f_bln_traerRepuestos(ByVal p_str_query As String, ByVal p_strV_parametros() As String, ByVal p_str_eidActual As String, ByVal p_str_eidCatalogo As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String) As Boolean
            '-----------------------------------------------
            Dim v_odbc As New ODBCConexion(m_str_cadenaConexion)
            Dim v_dtt_datos As DataTable
            v_dtt_datos = v_odbc.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))
            Dim v_obj_repuesto As cat_catalogo_repuesto
            Dim v_str_msjError As String = ""
            For Each v_dtr_datos As DataRow In v_dtt_datos.Rows
                ' A part is created only when f_str_validarCodigo returns empty for its PGPRDC
                ' code in eidCatalogo; parts whose codes are already known are skipped, not
                ' updated.
                If Catalogo.f_str_validarCodigo(v_dtr_datos("PGPRDC"), 0, p_str_eidCatalogo) = "" Then
                    v_obj_repuesto = New cat_catalogo_repuesto(0)
                    With v_obj_repuesto
                        ' A part is national only when PGCOUN equals COL exactly; the value is not
                        ' trimmed before the comparison.
                        .a_bol_esNacional = (v_dtr_datos("PGCOUN") = "COL")
                        .a_dbl_precioVenta = v_dtr_datos("PSASP1")
                        .a_int_id_impuesto = 0
                        ' The family comes from the trimmed PGPCA4 and is 0 unless exactly one
                        ' family has that code.
                        .a_int_id_familia = f_int_familia(v_dtr_datos("PGPCA4").ToString.Trim)
                        .a_int_id_marca = 0
                        .a_int_id_subTipoCatalogo = enu_subTipoCatalogo.Repuesto
                        .a_str_codigoInventario = v_dtr_datos("PGPRDC")
                        ' The code and the inventory code share PGPRDC, and the catalog name
                        ' repeats PGDESC.
                        .a_str_catalogo_codigo = .a_str_codigoInventario
                        .a_str_catalogo_repuesto = v_dtr_datos("PGDESC")
                        .a_str_catalogo = .a_str_catalogo_repuesto
                        v_str_msjError = .f_strInsertar(p_str_uid, p_str_eidActual, Nothing)
                    End With
                End If
                ' Any insert error throws at once, so later rows are not processed.
                If v_str_msjError <> "" Then
                    Throw New Exception("" & Me.GetType.ToString & " f_bln_traerRepuestos " & v_str_msjError)
                End If
            Next
            ' fecharepuestos is stamped only after the whole loop has finished without an error.
            s_guardarFechaActualizacion(p_str_eidConfig, p_str_uid, m_enu_maestros.repuestos)
            Return True
        End Function
#End Region

    End Class
End Namespace
