Namespace samm_logica

    Public Enum enu_estadoTercero
        activo = 1
        inactivo = 2
    End Enum

    ''' <summary>
    ''' The members are 1, 3 and 5. The values 2 and 4 are not defined, so either one converts to an
    ''' unnamed value.
    ''' </summary>
    Public Enum enu_subTipoCatalogo
        Equipo = 1
        Repuesto = 3
        Actividad = 5
    End Enum

    Public Enum enu_tiposDato
        cadena = 0
        entero = 1
        fecha = 2
    End Enum

    ''' <summary>
    ''' These numbers are passed as id_tipodocumento in Seguridad's permission checks, so they must
    ''' equal the document-type ids stored in seg_permiso. The values 4, 5, 6 and 8 have no member.
    ''' </summary>
    Public Enum enu_tipoDocumento
        solicitud = 1
        ordenTrabajo = 2
        cotizacion = 3
        compra = 7
        venta = 9
    End Enum

    Public Enum enu_preferencias
        GrdDefectoItemsDoc
    End Enum

    Public Class Aplicacion
        ''' <summary>The value of a gen_config row, or "" when there is none.</summary>
        Public Shared Function f_str_parametroGeneral(ByVal p_str_config As String, ByVal p_str_modulo As String, ByVal p_str_eid As String) As String
            ' Takes the lowest id among active matches, so duplicate keys resolve to that row.
            ' CStr throws if that row's valor is DBNull.
            Dim dtt As DataTable = tablas.f_dtt_ejecutarcomando("select valor from gen_config where config=@p0 and modulo=@p1 and eid=@p2 and active=1 order by id", p_str_config, p_str_modulo, p_str_eid)
            Return If(dtt.Rows.Count > 0, CStr(dtt.Rows(0)(0)), "")
        End Function

        ''' <summary>
        ''' This method takes its parameters as filtro, campos, orden but passes them to
        ''' f_dtt_seleccionar in the base's order (filtro, orden, campos), together with an empty
        ''' eid.
        ''' </summary>
        Public Shared Function f_dtt_datosXtabla(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_campos As String, ByVal p_str_orden As String) As DataTable
            Return tablas.f_dtt_seleccionar(p_str_tabla, p_str_filtro, p_str_orden, p_str_campos, "")
        End Function
    End Class

    Public Class Documento
        ''' <summary>
        ''' Works out the item's subtotal, discount, tax and total, inserts it (id 0) or updates it, and sums the
        ''' document's totals from its items. Returns "" or the error; with p_bol_validar, an item with no
        ''' document is refused and not saved.
        ''' </summary>
        Public Shared Function f_str_guardarItemDocumento(ByVal p_obj_item As doc_itemDocumento, ByVal p_bol_validar As Boolean, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_usuario As Integer, ByVal p_bol_actualizarDocumento As Boolean, ByVal p_int_idPadre As Integer, ByVal p_str_nota As String) As String
            ' Checked before any field changes, so a refused item keeps its values and nothing is
            ' written.
            If p_bol_validar AndAlso p_obj_item.a_int_id_documento = 0 Then Return "el ítem no tiene documento"
            With p_obj_item
                ' Example: cantidadPlaneado 2 and valorUnitarioPlaneado 50 give a subtotal of 100.
                ' A porcdto of 10 gives a discount of 10, and a porciva of 19 on the remaining 90
                ' gives tax of 17.1. The total is 100 - 10 + 17.1 = 107.1.
                .a_dbl_subtotalPlaneado = .a_dbl_cantidadPlaneado * .a_dbl_valorUnitarioPlaneado
                .a_dbl_dtoPlaneado = .a_dbl_subtotalPlaneado * .a_dbl_porcdto / 100
                .a_dbl_ivaPlaneado = (.a_dbl_subtotalPlaneado - .a_dbl_dtoPlaneado) * .a_dbl_porciva / 100
                .a_dbl_totalPlaneado = .a_dbl_subtotalPlaneado - .a_dbl_dtoPlaneado + .a_dbl_ivaPlaneado
                ' Executed values use the same planned unit price and percentages, with only
                ' cantidadEjecutado swapped in. Executing 1 of the 2 above gives 50, 5, 8.55 and
                ' 53.55.
                .a_dbl_subtotalEjecutado = .a_dbl_cantidadEjecutado * .a_dbl_valorUnitarioPlaneado
                .a_dbl_dtoEjecutado = .a_dbl_subtotalEjecutado * .a_dbl_porcdto / 100
                .a_dbl_ivaEjecutado = (.a_dbl_subtotalEjecutado - .a_dbl_dtoEjecutado) * .a_dbl_porciva / 100
                .a_dbl_totalEjecutado = .a_dbl_subtotalEjecutado - .a_dbl_dtoEjecutado + .a_dbl_ivaEjecutado
            End With
            ' An id of 0 means the item is inserted with uid and eid; any other id is updated in
            ' place.
            Dim str_error As String = If(p_obj_item.a_int_id = 0, p_obj_item.f_strInsertar(p_str_uid, p_str_eid, Nothing), p_obj_item.f_strActualizar(Nothing))
            If str_error = "" Then
                ' Runs only after a successful save. It rebuilds the header totals from all active
                ' items of the document rather than adding this item's values, so repeated saves
                ' and deactivated items do not make the sums drift.
                tablas.f_int_ejecutar("update doc_documento d set totalplaneado=s.tp, costoplaneado=s.cp, ivaplaneado=s.ip, total=s.te, costo=s.ce from (select coalesce(sum(totalplaneado),0) tp, coalesce(sum(costoplaneado),0) cp, coalesce(sum(ivaplaneado),0) ip, coalesce(sum(totalejecutado),0) te, coalesce(sum(costoejecutado),0) ce from doc_itemdocumento where id_documento=@p0 and active=1) s where d.id=@p0", p_obj_item.a_int_id_documento)
            End If
            Return str_error
        End Function

        ''' <summary>Moves the document to the state and records the note. Returns "" or the error.</summary>
        Public Function f_str_cambiarEstadoDocumento(ByVal p_obj_documento As doc_documento, ByVal p_int_idEstado As Integer, ByVal p_str_accionPermiso As String, ByVal p_str_uid As String, ByVal p_int_item As Integer, ByVal p_str_tipoDestino As String, ByVal p_str_idDestino As String, ByVal p_str_descripcion As String, Optional ByVal p_dat_fechaHora As Date = Nothing, Optional ByVal p_bol_validar As Boolean = False, Optional ByVal p_obj_1 As Object = Nothing, Optional ByVal p_obj_2 As Object = Nothing, Optional ByVal p_obj_3 As Object = Nothing) As String
            ' f_int_estadoDocumento returns 0 for an unknown code, so its result can be passed
            ' here directly and produces this message.
            If p_int_idEstado = 0 Then Return "estado no encontrado"
            ' The state is set on the object before saving, so if the save fails the caller's
            ' object still holds the new state.
            p_obj_documento.a_int_id_estadoTipoDocumento = p_int_idEstado
            Dim str_error As String = p_obj_documento.f_strActualizar(Nothing)
            If str_error = "" Then
                ' The history row is written only when the save succeeded. A Nothing uid or
                ' description is stored as an empty string.
                tablas.f_int_ejecutar("insert into doc_historialestado (uid, eid, id_documento, id_estadotipodocumento, descripcion) values (@p0, @p1, @p2, @p3, @p4)", If(p_str_uid, ""), p_obj_documento.f_str_getEid(), p_obj_documento.a_int_id, p_int_idEstado, If(p_str_descripcion, ""))
            End If
            Return str_error
        End Function

        ''' <summary>The id of the state with that code for the document type, or 0.</summary>
        Public Shared Function f_int_estadoDocumento(ByVal p_str_codigo As String, ByVal p_int_idTipoDocumento As Integer, ByVal p_str_eid As String) As Integer
            ' Returns the lowest id among active matches, or 0 when there is none;
            ' f_str_cambiarEstadoDocumento rejects that 0.
            Dim dtt As DataTable = tablas.f_dtt_ejecutarcomando("select id from doc_estadotipodocumento where estadotipodocumento_codigo=@p0 and id_tipodocumento=@p1 and eid=@p2 and active=1 order by id", p_str_codigo, p_int_idTipoDocumento, p_str_eid)
            Return If(dtt.Rows.Count > 0, CInt(dtt.Rows(0)(0)), 0)
        End Function
    End Class

    ''' <summary>The role's permissions: rows of seg_permiso (funcionalidad, accion, id_tipodocumento).</summary>
    Public Class Seguridad
        ''' <summary>
        ''' Filled by s_setPermisos. Every check reads it, so calling a check before s_setPermisos
        ''' throws on the Nothing table.
        ''' </summary>
        Private m_dtt_permisos As DataTable

        Public Sub s_setPermisos(ByVal p_int_rol As Integer)
            ' The two text columns are lower-cased here and the arguments are lower-cased in
            ' f_bol_tienePermiso, so permission names match regardless of case.
            m_dtt_permisos = tablas.f_dtt_ejecutarcomando("select lower(funcionalidad) funcionalidad, lower(accion) accion, id_tipodocumento from seg_permiso where id_rol=@p0 and active=1", p_int_rol)
        End Sub

        Private Function f_bol_tienePermiso(ByVal p_str_funcionalidad As String, ByVal p_str_accion As String, ByVal p_int_idTipoDocumento As Integer) As Boolean
            ' Builds a DataTable.Select expression in which single quotes in the arguments are
            ' doubled so they stay inside the string literals. A permission counts only when all
            ' three columns match exactly, including the type id.
            Return m_dtt_permisos.Select("funcionalidad='" & p_str_funcionalidad.ToLower().Replace("'", "''") & "' and accion='" & p_str_accion.ToLower().Replace("'", "''") & "' and id_tipodocumento=" & p_int_idTipoDocumento).Length > 0
        End Function

        Public Function f_bol_permisosASPX(ByVal p_str_pagina As String, ByVal p_str_eid As String) As Boolean
            ' Page permissions are rows with an empty accion and an id_tipodocumento of 0.
            Return f_bol_tienePermiso(p_str_pagina, "", 0)
        End Function

        Public Function f_bol_tienePermisoItemDocumento(ByVal p_enu_tipoDocumento As enu_tipoDocumento, ByVal p_str_accion As String) As Boolean
            ' The enum converts to its Integer value, so cotizacion checks rows with
            ' id_tipodocumento 3.
            Return f_bol_tienePermiso("doc_itemdocumento", p_str_accion, p_enu_tipoDocumento)
        End Function

        Public Function f_bol_permisoPaginaEspecial(ByVal p_int_idTipoDocumento As Integer, ByVal p_str_pagina As String) As Boolean
            Return f_bol_tienePermiso(p_str_pagina, "", p_int_idTipoDocumento)
        End Function
    End Class

    Public Class Miscelanea
        Public Shared Function f_str_espacios(ByVal p_int_cantidad As Integer) As String
            ' Space throws an ArgumentException for a negative count.
            Return Space(p_int_cantidad)
        End Function

        ''' <summary>The values of one column joined with the separator.</summary>
        Public Shared Function f_str_campoToComas(ByVal p_dtt_datos As DataTable, ByVal p_str_campo As String, ByVal p_str_separador As String) As String
            Dim lst_valores As New List(Of String)
            For Each fila As DataRow In p_dtt_datos.Rows
                ' DBNull becomes an empty entry through ToString, so rows 1, null, 3 with "," give
                ' "1,,3". An empty table gives no entries.
                lst_valores.Add(fila(p_str_campo).ToString())
            Next
            Return String.Join(p_str_separador, lst_valores)
        End Function

        Public Shared Function EsNumero(ByVal p_str_valor As String) As Boolean
            Return IsNumeric(p_str_valor)
        End Function
    End Class

    Public Class Catalogo
        ''' <summary>"" when no other catalogue item of the company has the code, else the message.</summary>
        Public Shared Function f_str_validarCodigo(ByVal p_str_codigo As String, ByVal p_int_id As Integer, ByVal p_str_eid As String) As String
            ' Excluding p_int_id lets an edited item keep its own code, and only active rows of
            ' the same eid count.
            Dim dtt As DataTable = tablas.f_dtt_ejecutarcomando("select id from cat_catalogo where catalogo_codigo=@p0 and id<>@p1 and eid=@p2 and active=1", p_str_codigo, p_int_id, p_str_eid)
            Return If(dtt.Rows.Count > 0, "ya existe un catálogo con el código " & p_str_codigo, "")
        End Function

        ''' <summary>
        ''' The discount (porcDto) of the catalogue item in a purchase price list of the document's supplier in the
        ''' document's currency, or "".
        ''' </summary>
        Public Shared Function dtt_preciosCompraXCatalogoDTO(ByVal p_int_idDocumento As Integer, ByVal p_int_idCatalogo As Integer, ByVal p_int_idMoneda As Integer) As String
            ' The query goes from the document to its supplier, then to that supplier's active
            ' purchase lists in the given currency, then to the item's entry with a porcdto above
            ' 0. The lowest such entry id wins, and the value comes back as text.
            Dim dtt As DataTable = tablas.f_dtt_ejecutarcomando("select cl.porcdto from doc_documento d join ter_tercero_listaprecio tl on tl.id_tercero=d.id_tercero_proveedor and tl.active=1 join cat_listaprecio l on l.id=tl.id_listaprecio and l.paracompra and l.id_moneda=@p2 and l.active=1 join cat_catalogo_listaprecio cl on cl.id_listaprecio=l.id and cl.id_catalogo=@p1 and cl.active=1 and cl.porcdto>0 where d.id=@p0 order by cl.id limit 1", p_int_idDocumento, p_int_idCatalogo, p_int_idMoneda)
            Return If(dtt.Rows.Count > 0, CStr(dtt.Rows(0)(0)), "")
        End Function
    End Class

    Public Class Tercero
        ''' <summary>"" when no other third party of the company has the NIT, else the message.</summary>
        Public Shared Function f_str_nitExistente(ByVal p_int_id As Integer, ByVal p_str_nit As String, ByVal p_str_eid As String, ByVal p_bol_validar As Boolean) As String
            ' Same rule as the catalogue code check: the row's own id is excluded and only active
            ' rows of the same eid count.
            Dim dtt As DataTable = tablas.f_dtt_ejecutarcomando("select id from ter_tercero where tercero_nit=@p0 and id<>@p1 and eid=@p2 and active=1", p_str_nit, p_int_id, p_str_eid)
            Return If(dtt.Rows.Count > 0, "ya existe un tercero con el NIT " & p_str_nit, "")
        End Function
    End Class

End Namespace
