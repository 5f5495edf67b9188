' Sends documents to a SAP replica through a SincronizacionHeinsohn object and then updates the
' matching SAMM document from the reply. s_enviarInformacion builds either a single-row dataset or
' one header-plus-detail dataset per detail table. Header tables whose name holds "|" have their
' details split into spare-part and labour sends. The replies are flattened into
' m_str_resultadoEnvioDatos as "|"-joined text, which s_manejaResultado reads and then clears, so
' it must run after each send. s_manejaResultado marks the document refused or accepted, stores
' the returned code and, for transfers, adds SAP costs to the originating order items.
Imports capadatos
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace SAP
Public Class cylanix
    Inherits clienteSincronizacion
#Region "Atributos"

    ''' <summary>
    ''' Created once per instance with the database name, and used by every send this instance
    ''' makes.
    ''' </summary>
    Private m_obj_sincronizacionZennebex As SincronizacionHeinsohn
    ''' <summary>
    ''' Column that f_bln_esRepuesto reads to tell spare parts from labour.
    ''' </summary>
    Private STR_COLUMNAAFECTAINVENTARIO As String = "afectaInventario"

#End Region

#Region "Constructor"

    Public Sub New(ByVal p_str_nombreBD As String)
        MyBase.New()
        m_obj_sincronizacionZennebex = New SincronizacionHeinsohn(p_str_nombreBD)
    End Sub

#End Region

    Public Overrides Sub s_extraerInfo()

    End Sub

#Region "E/S"

    ''' <summary>
    ''' Calls the stored procedure sp_bodegasxitem on the replica connection string through the
    ''' SqlClient provider and returns its first result table, renamed "existencias".
    ''' </summary>
    Public Overloads Shared Function f_dtt_existencias(ByVal p_str_itemCode As String, ByVal p_str_wareHouseCode As String, ByVal p_str_conexionReplica As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dtb_manejador As Database = New GenericDatabase(p_str_conexionReplica, DbProviderFactories.GetFactory("System.Data.SqlClient"))
        Dim dbcComando As DbCommand = dtb_manejador.GetSqlStringCommand("sp_bodegasxitem")
        dtb_manejador.AddInParameter(dbcComando, "@p_itemCode", DbType.String, p_str_itemCode)
        dtb_manejador.AddInParameter(dbcComando, "@p_itemWareHouse", DbType.String, p_str_wareHouseCode)

        ' GetSqlStringCommand only builds a text command. Switching to StoredProcedure makes the
        ' procedure name and the added parameters be sent as a procedure call.
        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dts_datos = dtb_manejador.ExecuteDataSet(dbcComando)
            dts_datos.Tables(0).TableName = "existencias"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            ' The text "cylanix-existencias" is placed directly before the inner message, with no
            ' separator.
            Throw New Exception("cylanix-existencias" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as f_dtt_existencias, for sp_costosXtraslado keyed by the SAP document entry.
    ''' It returns the first table renamed "costos", whose itemcode, cantidad and costoUnitario
    ''' columns s_asignarCostos reads.
    ''' </summary>
    Public Overloads Shared Function f_dtt_costosTraslado(ByVal p_int_docEntry As Integer, ByVal p_str_conexionReplica As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dtb_manejador As Database = New GenericDatabase(p_str_conexionReplica, DbProviderFactories.GetFactory("System.Data.SqlClient"))
        Dim dbcComando As DbCommand = dtb_manejador.GetSqlStringCommand("sp_costosXtraslado")
        dtb_manejador.AddInParameter(dbcComando, "@p_docentry", DbType.Int32, p_int_docEntry)

        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dts_datos = dtb_manejador.ExecuteDataSet(dbcComando)
            dts_datos.Tables(0).TableName = "costos"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("cylanix-costos" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A header table named, for example, "A|B" is a combined charge. Its spare parts are then sent
    ''' under "A" and its labour under "B".
    ''' </summary>
    Private Function f_bln_esCargoCylanix(ByVal p_dtt_datos As DataTable) As Boolean
        Return p_dtt_datos.TableName.Contains("|")
    End Function

    Public Overrides Sub s_enviarInformacion(ByVal p_dts_datos As System.Data.DataSet, _
                                             ByVal p_dts_tipoDatos As System.Data.DataSet, _
                                             ByVal p_dtr_configuracionSinc As System.Data.DataRow, _
                                             ByVal p_enu As enu_tipoEnvio)
        Dim hsh_resultados As Hashtable = Nothing

        Dim str_nombreTabla As String
        ' The single path applies only when both datasets hold one table, and it sends only when
        ' that table has exactly one row. Any other shape, such as one data table with two type
        ' tables, sends nothing and leaves hsh_resultados as Nothing.
        If p_dts_datos.Tables.Count = 1 AndAlso p_dts_tipoDatos.Tables.Count = 1 Then
            'En caso de ser un envio sencillo, se construye el dataset sencillo
            If p_dts_datos.Tables(0).Rows.Count = 1 Then
                ' IIf evaluates both branches and returns Object. Here it maps insercion to Add
                ' and any other send type to Update.
                hsh_resultados = m_obj_sincronizacionZennebex.ElaborarDatasetSencillo(IIf(p_enu = enu_tipoEnvio.insercion, SincronizacionHeinsohn.enu_tipoSincronizacion.Add, SincronizacionHeinsohn.enu_tipoSincronizacion.Update), _
                                                                                       p_dts_datos.Tables(0).Rows(0), _
                                                                                       p_dtr_configuracionSinc("tablaReplica"), _
                                                                                       f_str_campoLlave(p_dts_tipoDatos.Tables(0)))
            End If
        ElseIf p_dts_datos.Tables.Count > 1 AndAlso p_dts_tipoDatos.Tables.Count > 1 Then
            'Recorre las tablas que estan en el DataSet para ver si hay cabecera y detalle
            excepcionesTabla(p_dts_datos)

            ' The header row is always Tables(0).Rows(0). Every dependent send starts with it,
            ' followed by the rows of one detail table.
            If Me.f_bln_esCargoCylanix(p_dts_datos.Tables(0)) Then
                str_nombreTabla = p_dts_datos.Tables(0).TableName
                For int_index = 1 To p_dts_datos.Tables.Count - 1
                    Dim arr_repuestos As New ArrayList
                    Dim arr_manoDeObra As New ArrayList
                    ' Each group list starts with the header row, so a count above 1 at the checks
                    ' below means the group has at least one detail row; a group with no details
                    ' is not sent.
                    arr_repuestos.Add(p_dts_datos.Tables(0).Rows(0))
                    arr_manoDeObra.Add(p_dts_datos.Tables(0).Rows(0))
                    For Each registro As DataRow In p_dts_datos.Tables(int_index).Select()
                        If Me.f_bln_esRepuesto(registro) Then
                            arr_repuestos.Add(registro)
                        Else
                            arr_manoDeObra.Add(registro)
                        End If
                    Next
                    If arr_repuestos.Count > 1 Then
                        ' The header table is renamed before each send, so each dependent dataset
                        ' is built under its own target name. str_nombreTabla keeps the combined
                        ' name, read once before the loop, for every split of every detail table.
                        p_dts_datos.Tables(0).TableName = str_nombreTabla.Split("|")(0)
                        hsh_resultados = f_hsh_resultado(hsh_resultados, m_obj_sincronizacionZennebex.ElaborarDatasetDependiente(IIf(p_enu = clienteSincronizacion.enu_tipoEnvio.insercion, SincronizacionHeinsohn.enu_tipoSincronizacion.Add, SincronizacionHeinsohn.enu_tipoSincronizacion.Update), _
                                                                                                 arr_repuestos.ToArray(GetType(DataRow)), _
                                                                                                 p_dts_tipoDatos, _
                                                                                                 f_str_campoLlave(p_dts_tipoDatos.Tables(0))))
                    End If
                    ' When both groups are sent, this result replaces the spare-parts result in
                    ' hsh_resultados, unless that send was refused: a refusal is kept, so it
                    ' reaches m_str_resultadoEnvioDatos.
                    If arr_manoDeObra.Count > 1 Then
                        p_dts_datos.Tables(0).TableName = str_nombreTabla.Split("|")(1)
                        hsh_resultados = f_hsh_resultado(hsh_resultados, m_obj_sincronizacionZennebex.ElaborarDatasetDependiente(IIf(p_enu = clienteSincronizacion.enu_tipoEnvio.insercion, SincronizacionHeinsohn.enu_tipoSincronizacion.Add, SincronizacionHeinsohn.enu_tipoSincronizacion.Update), _
                                                                                             arr_manoDeObra.ToArray(GetType(DataRow)), _
                                                                                             p_dts_tipoDatos, _
                                                                                             f_str_campoLlave(p_dts_tipoDatos.Tables(0))))
                    End If
                Next

            Else
                ' Plain header and detail path: one send per detail table, always as Add whatever
                ' p_enu says. Replies are merged through f_hsh_resultado, so the first refusal is
                ' kept.
                For int_index = 1 To p_dts_datos.Tables.Count - 1
                    Dim arr_itemsDocumentos As New ArrayList
                    arr_itemsDocumentos.Add(p_dts_datos.Tables(0).Rows(0))
                    For Each registro As DataRow In p_dts_datos.Tables(int_index).Select
                        arr_itemsDocumentos.Add(registro)
                    Next
                    hsh_resultados = f_hsh_resultado(hsh_resultados, m_obj_sincronizacionZennebex.ElaborarDatasetDependiente(SincronizacionHeinsohn.enu_tipoSincronizacion.Add, _
                                                                                             arr_itemsDocumentos.ToArray(GetType(DataRow)), _
                                                                                             p_dts_tipoDatos, _
                                                                                             f_str_campoLlave(p_dts_tipoDatos.Tables(0))))
                Next
            End If

        End If
        ' Joins up to three reply values with "|" in the Hashtable's enumeration order. For
        ' example, values "A", "B" and "C" give "A|B|C"; a fourth value is ignored. When nothing
        ' was sent, the field keeps its earlier text.
        If Not hsh_resultados Is Nothing Then
            Dim int_contador As Integer = 0
            For Each str_dato As String In hsh_resultados.Values
                Select Case int_contador
                    Case 0
                        m_str_resultadoEnvioDatos = str_dato
                    Case 1
                        m_str_resultadoEnvioDatos = m_str_resultadoEnvioDatos & "|" & str_dato
                    Case 2
                        m_str_resultadoEnvioDatos = m_str_resultadoEnvioDatos & "|" & str_dato
                End Select
                int_contador += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only Tables(1) is filtered. Rows with an empty or missing itemcode are dropped before the
    ''' details are split and sent.
    ''' </summary>
    Private Sub excepcionesTabla(ByVal p_dts As DataSet)
        If p_dts.Tables.Count > 1 Then
            If p_dts.Tables(1).Columns.Contains("itemcode") Then
                Dim int_itemcode As Integer = 0
                ' The index advances only when no row is removed, because RemoveAt shifts the
                ' following rows up. A DBNull itemcode gives "" from ToString and is removed as
                ' well.
                While int_itemcode < p_dts.Tables(1).Rows.Count
                    If p_dts.Tables(1).Rows(int_itemcode).Item("itemcode").ToString() = "" Then
                        p_dts.Tables(1).Rows.RemoveAt(int_itemcode)
                    Else
                        int_itemcode += 1
                    End If
                End While
                ' Commits the removals so the table no longer carries pending row changes when it
                ' is split and sent.
                p_dts.Tables(1).AcceptChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the reply text left by s_enviarInformacion. An empty first "|" part means SAP refused
    ''' the document; otherwise that part is the code SAP returned.
    ''' </summary>
    Public Overrides Sub s_manejaResultado(ByVal p_int_idsamm As Integer, ByVal p_str_tablaSamm As String)
        MyBase.s_manejaResultado(p_int_idsamm, p_str_tablaSamm)
        Dim str_tipoDocumento As String = "01"
        Dim obj_documento As New capadatos.samm_datos.doc_documento(p_int_idsamm, 0)
        ' When the reply is empty, no document is touched, and the field is still reset below.
        If Me.m_str_resultadoEnvioDatos <> "" Then
            Dim str_mensajeAsociar As String

            Dim obj_logicaDocumento As New samm_logica.Documento
            If Me.m_str_resultadoEnvioDatos.Split("|")(0) = "" Then
                str_mensajeAsociar = "#fallo envío SAP: "
                ' The refusal detail is appended only when the reply has exactly three parts,
                ' taking the third part. For example, "|x|no stock" yields "#fallo envío SAP: no
                ' stock".
                If Me.m_str_resultadoEnvioDatos.Split("|").Length = 3 Then
                    str_mensajeAsociar = str_mensajeAsociar & Me.m_str_resultadoEnvioDatos.Split("|")(2)
                End If
                ' Only SAMM tables whose name starts with doc_documento get a status change to the
                ' state looked up by the code "NOE".
                If p_str_tablaSamm.StartsWith("doc_documento") Then
                    obj_logicaDocumento.f_str_cambiarEstadoDocumento(obj_documento, _
                                                                     samm_logica.Documento.f_int_estadoDocumento("NOE", obj_documento.a_int_id_tipodocumento, str_tipoDocumento), _
                                                                     str_tipoDocumento, _
                                                                     obj_documento.f_str_getUid, 0, str_tipoDocumento, _
                                                                     str_tipoDocumento, _
                                                                     str_mensajeAsociar, _
                                                                     Nothing, True, Nothing, Nothing, Nothing)
                End If

            Else
                If p_str_tablaSamm.StartsWith("doc_documento") Then
                    ' Transfers are closed with the state for "CER", then their SAP costs are
                    ' copied back. The first reply part is converted to Integer when passed to
                    ' s_asignarCostos as the document entry.
                    If p_str_tablaSamm = "doc_documento.traslado" Then
                        obj_logicaDocumento.f_str_cambiarEstadoDocumento(obj_documento, samm_logica.Documento.f_int_estadoDocumento("CER", obj_documento.a_int_id_tipodocumento, str_tipoDocumento), str_tipoDocumento, obj_documento.f_str_getUid, 0, str_tipoDocumento, str_tipoDocumento, "#Cierre de traslado por envío a SAP: " & Me.m_str_resultadoEnvioDatos.Split("|")(0), Nothing, True, Nothing, Nothing, Nothing)

                        Me.s_asignarCostos(Me.m_str_resultadoEnvioDatos.Split("|")(0), obj_documento.a_int_id)
                    End If
                    If p_str_tablaSamm = "doc_documento.cotizacion" Then
                        obj_logicaDocumento.f_str_cambiarEstadoDocumento(obj_documento, samm_logica.Documento.f_int_estadoDocumento("APR", obj_documento.a_int_id_tipodocumento, str_tipoDocumento), str_tipoDocumento, obj_documento.f_str_getUid, 0, str_tipoDocumento, str_tipoDocumento, "#Envío de orden a SAP: " & Me.m_str_resultadoEnvioDatos.Split("|")(0), Nothing, True, Nothing, Nothing, Nothing)
                    End If

                    ' For any doc_documento table, the accepted SAP code becomes the document code
                    ' and is saved, after any status change above.
                    obj_documento.a_str_documento_codigo = Me.m_str_resultadoEnvioDatos.Split("|")(0)
                    obj_documento.f_strActualizar(Nothing)
                End If
            End If
        End If
        ' Cleared on every call so a later s_manejaResultado cannot act on this reply again.
        Me.m_str_resultadoEnvioDatos = ""
    End Sub

    ''' <summary>
    ''' For each SAP cost row of the transfer, finds the transfer items whose catalogue reference
    ''' equals the row's itemcode. It then adds cantidad times costoUnitario to the executed cost of
    ''' each such item's parent item and saves it.
    ''' </summary>
    Private Sub s_asignarCostos(ByVal p_int_docEntry As Integer, ByVal p_int_idTraslado As Integer)
        Dim dtt_costosTraslado As DataTable = f_dtt_costosTraslado(p_int_docEntry, samm_logica.Aplicacion.f_str_parametroGeneral("sincronizacion", "general", "01"))
        ' The column aliases give each transfer item its id, its reference for filtering and the
        ' id of its parent item.
        Dim dvw_itemOTs As DataView = New DataView(capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & p_int_idTraslado, "", "id,cat_catalogo_catalogo_codigo as referencia,doc_itemdocumento_padre_id_itemdocumento as idItemOT", ""))
        Dim obj_itemOT As capadatos.samm_datos.doc_itemDocumento
        For Each registro As DataRow In dtt_costosTraslado.Rows
            dvw_itemOTs.RowFilter = "referencia='" & registro("itemcode") & "'"

            For int_i = 0 To dvw_itemOTs.Count - 1
                ' Items with no parent, or a parent id of 0 or less, are skipped. Each matching
                ' item with a parent adds the full product, so two matches on the same parent add
                ' it twice.
                If Not IsDBNull(dvw_itemOTs(int_i)("idItemOT")) AndAlso dvw_itemOTs(int_i)("idItemOT") > 0 Then
                    obj_itemOT = New capadatos.samm_datos.doc_itemDocumento(dvw_itemOTs(int_i)("idItemOT"), 0)

                    ' Example: cantidad 2 and costoUnitario 15.5 add 31 to the parent's executed
                    ' cost.
                    obj_itemOT.a_dbl_costoEjecutado += CDbl(registro("cantidad")) * CDbl(registro("costoUnitario"))
                    obj_itemOT.f_strActualizar(Nothing)
                End If
            Next
        Next

    End Sub

#End Region

    ''' <summary>
    ''' A row with no afectaInventario column, or no value in it, counts as labour. Otherwise the
    ''' column value decides between spare part and labour.
    ''' </summary>
    Public Function f_bln_esRepuesto(ByVal p_dtr As DataRow) As Boolean
        If p_dtr.Table.Columns.Contains(Me.STR_COLUMNAAFECTAINVENTARIO) Then
            ' The column value is converted to Boolean implicitly. AndAlso avoids converting a
            ' DBNull.
            Return Not IsDBNull(p_dtr(Me.STR_COLUMNAAFECTAINVENTARIO)) AndAlso p_dtr(Me.STR_COLUMNAAFECTAINVENTARIO)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The reply to keep after another send of the same document: a refused reply (empty first
    ''' value) stays, so that a later accepted send does not hide it.
    ''' </summary>
    Private Shared Function f_hsh_resultado(ByVal p_hsh_anterior As Hashtable, ByVal p_hsh_nuevo As Hashtable) As Hashtable
        ' Only the first value the Hashtable enumerates is checked. For example, a previous reply
        ' whose first value is "" is returned, and the new reply is dropped.
        If p_hsh_anterior IsNot Nothing Then
            For Each str_dato As String In p_hsh_anterior.Values
                If str_dato = "" Then Return p_hsh_anterior
                Exit For
            Next
        End If
        ' Also taken when there is no previous reply yet.
        Return p_hsh_nuevo
    End Function

    ''' <summary>
    ''' Reads the type table for the first row flagged esllave=1 and returns its campoReplica name.
    ''' It returns "" when no column is flagged as the key.
    ''' </summary>
    Private Function f_str_campoLlave(ByVal p_dtt_columnas As DataTable) As String
        If p_dtt_columnas.Select("esllave=1").Length > 0 Then
            Return p_dtt_columnas.Select("esllave=1")(0)("campoReplica")
        Else
            Return ""
        End If
    End Function

End Class
End Namespace
