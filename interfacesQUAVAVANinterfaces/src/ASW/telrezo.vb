' Imports customers, catalogue items, invoice costs and stock transfers from an AS400Connection
' into the local ter_*, cat_* and doc_* entities, and sends local DataSet rows back as INSERT
' statements. Every import builds its query from a template through f_str_queryTotal, walks the
' returned rows, and finds existing local records by code with int_ExisteCodigo before it inserts
' or updates. After a whole import passes, it stores a run stamp in gen_config under "fecha" plus
' an m_enu_maestros name. s_extraerInfo reads the stored transfer date and replays
' s_extraerInfoTraslado day by day. Each processed transfer row moves that stored date forward.
Imports System.Configuration
Imports capadatos.samm_datos
Imports samm_logica

Namespace ASW
    Public Class telrezo
        Inherits clienteSincronizacion

        ''' <summary>
        ''' Compared with the matched item's document prefix in s_extraerInfoTraslado. An RQS item
        ''' adds quantity and cost and takes its warehouse from ITSROM. A DVS item subtracts
        ''' quantity and cost.
        ''' </summary>
        Const STR_PREFIJORQ As String = "RQS"
        Const STR_PREFIJODV As String = "DVS"

        ''' <summary>
        ''' Only ToString of these names is used, to build gen_config keys such as "fechaclientes"
        ''' or "fechatraslados", so the member order carries no meaning.
        ''' </summary>
        Private Enum m_enu_maestros
            equipos
            clientes
            repuestos
            traslados
            facturas
        End Enum
        ''' <summary>
        ''' Names of query template files. Within this class only STR_TRASLADOS is read, appended to
        ''' the folder held in the "log" app setting.
        ''' </summary>
        Public Const STR_NUMEROCLIENTES As String = "numeroclientes.txt"
        Public Const STR_NUMEROEQUIPOS As String = "numeroequipos.txt"
        Public Const STR_NUMEROREPUESTOS As String = "numerorepuestos.txt"
        Public Const STR_TRAERCLIENTES As String = "traerclientes.txt"
        Public Const STR_TRAEREQUIPOS As String = "traerequipos.txt"
        Public Const STR_TRAERREPUESTOS As String = "traerrepuestos.txt"
        Public Const STR_INVENTARIO As String = "inventario.txt"
        Public Const STR_TRASLADOS As String = "traslados.txt"

        Public Const STR_TRAERFACTURAS As String = "factura.txt"
        Public Const STR_NUMEROFACTURAS As String = "numerofactura.txt"

        Public Const STR_NUMEROACTUALIZARCLIENTES As String = "numeroactualizarclientes.txt"
        Public Const STR_NUMEROACTUALIZARPRECIOS As String = "numeroactualizarprecios.txt"
        Public Const STR_ACTUALIZARCLIENTES As String = "actualizarclientes.txt"
        Public Const STR_ACTUALIZARPRECIOS As String = "actualizarprecios.txt"

        ''' <summary>
        ''' Read once in the constructor. Every method that queries creates its own AS400Connection
        ''' from it.
        ''' </summary>
        Private m_str_cadenaConexion As String

        Private Shared m_dat_horaInicio As Date = Now

        Public Sub New()
            m_str_cadenaConexion = Aplicacion.f_str_parametroGeneral("sincronizacion", "general", "01")
        End Sub

        ''' <summary>
        ''' Replaces each placeholder "&lt;$n$&gt;" with the parameter at index n, doubling single
        ''' quotes first. For example "A='&lt;$0$&gt;' AND B=&lt;$1$&gt;" with {"O'K","5"} becomes
        ''' "A='O''K' AND B=5". A Nothing parameter removes its placeholder, because String.Replace
        ''' deletes the match when the new value is null. A Nothing array returns the template
        ''' unchanged.
        ''' </summary>
        Private Function f_str_queryTotal(ByVal p_str_query As String, ByVal p_strV_parametros() As String) As String
            Dim i As Integer = 0
            If p_strV_parametros IsNot Nothing Then
                For Each parametro As String In p_strV_parametros
                    p_str_query = p_str_query.Replace("<$" & i & "$>", If(parametro Is Nothing, parametro, parametro.Replace("'", "''")))
                    i = i + 1
                Next
            End If
            Return p_str_query
        End Function

        ''' <summary>
        ''' Expects a query whose first column of the first row holds a count. Returns that value as
        ''' Integer, or -1 when the select yields no table or no rows.
        ''' </summary>
        Public Function f_int_numeroRegistros(ByVal p_str_query As String, ByVal p_strV_parametros() As String) As Integer
            Dim as400 As New AS400Connection(m_str_cadenaConexion)
            Dim int_numeroRegistros As Integer = -1
            Dim dtt_tabla As DataTable = as400.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))
            If dtt_tabla IsNot Nothing Then
                If dtt_tabla.Rows.Count > 0 Then
                    Return CType(dtt_tabla.Rows(0)(0), Integer)
                End If
            End If
            Return int_numeroRegistros

        End Function

        ''' <summary>
        ''' For each row whose branch code NANUM is not yet in ter_sucursal, finds the third party
        ''' by NATREG or creates it, then creates the branch under it. Rows whose branch already
        ''' exists are skipped. The "fechaclientes" stamp is written only after every row succeeds,
        ''' because any failure throws.
        ''' </summary>
        Public Function f_bln_traerClientes(ByVal p_str_query As String, ByVal p_strV_parametros() As String, ByVal p_str_eidActual As String, ByVal p_str_eidCliente As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String) As Boolean
            Dim as400 As New AS400Connection(m_str_cadenaConexion)

            Dim dtt_tabla As DataTable = as400.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))

            Dim int_id_tercero As Integer = 0
            For Each fila As DataRow In dtt_tabla.Rows
                If int_ExisteCodigo(fila("NANUM"), "ter_sucursal") = 0 Then
                    int_id_tercero = int_ExisteCodigo(fila("NATREG"), "ter_tercero")
                    If int_id_tercero = 0 Then
                        ' The new third party is stored under p_str_eidCliente. int_crearTercero
                        ' throws on an insert error, so this path never leaves a silent 0.
                        int_id_tercero = int_crearTercero(fila, p_str_uid, p_str_eidCliente)
                    End If
                    If int_id_tercero > 0 Then
                        ' A returned id of 0 is how int_crearSucursal signals that the insert did
                        ' not produce a record.
                        If int_crearSucursal(fila, int_id_tercero, Trim(fila("NANUM"))) = 0 Then
                            Throw New Exception("problema al crear la sucursal en samm")
                        End If
                    End If

                End If
            Next
            s_guardarFechaActualizacion(p_str_eidConfig, p_str_uid, m_enu_maestros.clientes)
            Return True
        End Function

        ''' <summary>
        ''' Loads the owning third party to copy its id, zone and email. It also takes the uid and
        ''' eid used for the insert from that third party. The branch name joins the code and
        ''' NANAME, for example code "123" and "CENTRO" give "123-CENTRO". Returns the new id, which
        ''' stays 0 when nothing was inserted.
        ''' </summary>
        Private Function int_crearSucursal(ByVal fila As DataRow, ByVal p_int_idtercero As Integer, ByVal p_str_codigoSucursal As String) As Integer
            Dim tercero As New ter_tercero(p_int_idtercero, 0)
            Dim sucursal As New ter_sucursal(0)
            Dim str_Error As String = ""
            If str_Error = "" Then
                With sucursal
                    .a_int_id_tercero = tercero.a_int_id
                    .a_int_id_zona = tercero.a_int_id_zona
                    .a_str_contacto = fila("CMCONT")
                    .a_str_Direccion = fila("NAADR2")
                    .a_str_Email = tercero.a_str_email
                    .a_str_Fax = fila("NOSHAN")
                    .a_str_sucursal = p_str_codigoSucursal & "-" & fila("NANAME")
                    .a_str_sucursal_codigo = p_str_codigoSucursal
                    ' A null NFPHNO is stored as the text "No Aplica" rather than left empty.
                    .a_str_telefono = IIf(Not IsDBNull(fila("NFPHNO")), fila("NFPHNO"), "No Aplica")
                    str_Error = .f_strInsertar(tercero.f_str_getUid(), tercero.f_str_getEid(), Nothing)
                End With
            End If
            Return sucursal.a_int_id
        End Function

        ''' <summary>
        ''' Creates a customer third party from the row with zone 0 and nature 0. The trimmed NATREG
        ''' is used as both NIT and code, so later lookups by code can find it. An insert error is
        ''' rethrown with the class name, and success returns the new id.
        ''' </summary>
        Private Function int_crearTercero(ByVal fila As DataRow, ByVal p_str_uid As String, ByVal p_str_eidActual As String) As Integer
            Dim tercero As New ter_tercero(0)
            Dim str_Error As String = ""
            With tercero
                .a_bol_esCliente = True
                ' An empty NASTAT marks the third party active, and any other value marks it
                ' inactive.
                .a_int_id_estadoTercero = IIf(fila("NASTAT") = "", enu_estadoTercero.activo, enu_estadoTercero.inactivo)
                .a_int_id_naturalezaTercero = 0
                .a_int_id_zona = 0
                .a_str_direccion = fila("NAADR2")
                .a_str_tercero = fila("NANAME")
                .a_str_tercero_nit = Trim(fila("NATREG"))
                .a_str_tercero_codigo = Trim(fila("NATREG"))
                .a_str_contacto = fila("CMCONT")
                .a_str_telefono = IIf(Not IsDBNull(fila("NFPHNO")), fila("NFPHNO"), "No Aplica")
                .a_str_clasificacion = fila("NOSHAN")
                str_Error = .f_strInsertar(p_str_uid, p_str_eidActual, Nothing)
            End With
            If str_Error <> "" Then
                Throw New Exception(Me.GetType.ToString & " problema al crear el tercero " & str_Error)
            End If
            Return tercero.a_int_id
        End Function

        ''' <summary>
        ''' Derives the code column from the table name: it drops the first four characters and
        ''' anything after a dot, then appends "_codigo". "ter_sucursal" searches sucursal_codigo,
        ''' and "gen_familia" searches familia_codigo. Returns the id of a single match and 0 when
        ''' there is none. Several matches throw, so duplicated codes stop the whole import instead
        ''' of picking one.
        ''' </summary>
        Private Function int_ExisteCodigo(ByVal p_str_codigo As String, ByVal p_str_nombreTabla As String) As Integer
            Dim dtt_datos As DataTable = Aplicacion.f_dtt_datosXtabla(p_str_nombreTabla, p_str_nombreTabla.Substring(4).Split(".")(0) & "_codigo='" & p_str_codigo.Replace("'", "''") & "'", "id", "")
            Dim int_idExistente As Integer = 0
            If dtt_datos.Rows.Count = 1 Then
                int_idExistente = CType(dtt_datos.Rows(0)("id"), Integer)
            ElseIf dtt_datos.Rows.Count > 1 Then
                Throw New Exception("existe en samm más de un registro en " & p_str_nombreTabla & " con el código " & p_str_codigo)
            End If
            Return int_idExistente
        End Function

        ''' <summary>
        ''' Inserts an equipment catalogue entry whose description serves as both names. The
        ''' reference becomes the catalogue and inventory code, and the family is found by code (0
        ''' when unknown). Returns the new id.
        ''' </summary>
        Private Function f_int_crearUnModelo(ByVal p_str_refModelo As String, ByVal p_str_refFamilia As String, ByVal p_str_descripcionModelo As String, ByVal p_str_licencia As String, ByVal p_str_eidModelo As String) As Integer

            Dim modelo As New cat_catalogo_equipo(0)
            With modelo
                .a_str_catalogo = p_str_descripcionModelo
                .a_str_catalogo_equipo = p_str_descripcionModelo
                .a_int_id_subTipoCatalogo = enu_subTipoCatalogo.Equipo
                .a_int_id_familia = int_ExisteCodigo(p_str_refFamilia, "gen_familia")
                .a_str_catalogo_codigo = p_str_refModelo
                .a_str_codigoInventario = p_str_refModelo
                .f_strInsertar(p_str_licencia, p_str_eidModelo, Nothing)
            End With
            Return modelo.a_int_id
        End Function

        ''' <summary>
        ''' Stores the given transfer timestamp, not the current time, as "fechatraslados" under eid
        ''' "01". Every matching config row is updated, or one is inserted when none exists.
        ''' s_extraerInfo reads this value to know where the next run starts.
        ''' </summary>
        Private Sub s_guardarFechaTraslado(ByVal p_str_fecha As String, ByVal p_str_uid As String)
            ' One object is reused for all matches, and only its id and value are set before each
            ' update.
            Dim config_actualizar As New gen_config(0)
            Dim dtt_config As DataTable = gen_config.f_dttgen_configes("modulo='interfaz' and config='fecha" & m_enu_maestros.traslados.ToString & "'", "eid", "id, config", "01")
            If dtt_config.Rows.Count > 0 Then
                For Each fila As DataRow In dtt_config.Rows
                    config_actualizar.a_int_id = fila("id")
                    config_actualizar.a_str_valor = p_str_fecha
                    config_actualizar.f_strActualizar(Nothing)
                Next
            Else
                Dim config_nuevo As New gen_config(0)
                config_nuevo.a_str_config = "fecha" & m_enu_maestros.traslados.ToString
                config_nuevo.a_str_modulo = "interfaz"
                config_nuevo.a_str_valor = p_str_fecha
                config_nuevo.f_strInsertar(p_str_uid, "01", Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Same update-or-insert as s_guardarFechaTraslado, scoped to p_str_eidConfig. The stored
        ''' value is the current time as yyyyMMddHHmmss, for example "20240115093000".
        ''' </summary>
        Private Sub s_guardarFechaActualizacion(ByVal p_str_eidConfig As String, ByVal p_str_uid As String, ByVal p_enu_maestros As m_enu_maestros)
            Dim config_actualizar As New gen_config(0)
            Dim dtt_config As DataTable = gen_config.f_dttgen_configes("modulo='interfaz' and config='fecha" & p_enu_maestros.ToString & "'", "eid", "id, config", p_str_eidConfig)
            If dtt_config.Rows.Count > 0 Then
                For Each fila As DataRow In dtt_config.Rows
                    config_actualizar.a_int_id = fila("id")
                    config_actualizar.a_str_valor = Now.ToString("yyyyMMddHHmmss")
                    config_actualizar.f_strActualizar(Nothing)
                Next
            Else
                Dim config_nuevo As New gen_config(0)
                config_nuevo.a_str_config = "fecha" & p_enu_maestros.ToString
                config_nuevo.a_str_modulo = "interfaz"
                config_nuevo.a_str_valor = Now.ToString("yyyyMMddHHmmss")
                config_nuevo.f_strInsertar(p_str_uid, p_str_eidConfig, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Returns the id of the first equipment with that serial as a string, or "" when none
        ''' exists in that eid.
        ''' </summary>
        Private Function f_str_validarSerialequipo(ByVal p_str_serial As String, ByVal p_str_eidEquipo As String) As String
            Dim dtt_equipos As DataTable = equ_equipo.f_dttequ_equipos("equipo_serial='" & p_str_serial.Replace("'", "''") & "'", "", "id,equipo", p_str_eidEquipo)
            If dtt_equipos.Rows.Count > 0 Then
                Return dtt_equipos.Rows(0)("id")
            Else
                Return ""
            End If

        End Function


        ''' <summary>
        ''' Fills the template with a fixed first parameter "19000101" and the branch code as
        ''' &lt;$1$&gt;. Returns the first row, or Nothing when the query returns no rows.
        ''' </summary>
        Private Function dtr_filaTercero(ByVal p_str_query As String, ByVal p_str_codigoSucursal As String) As DataRow

            Dim as400 As New AS400Connection(m_str_cadenaConexion)
            Dim dtt_tercero As DataTable = as400.f_dtt_select(f_str_queryTotal(p_str_query, New String() {"19000101", p_str_codigoSucursal}))
            If dtt_tercero.Rows.Count > 0 Then
                Return dtt_tercero.Rows(0)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Only codes missing from cat_catalogo are inserted. PGFICC "Y" creates an activity
        ''' (subtype Actividad, family from PGPCA4). Anything else creates a spare part (family PGPCA6,
        ''' brand PGPCA3). An unknown family or brand code yields id 0.
        ''' </summary>
        Public Function f_bln_traerRepuestos(ByVal p_str_query As String, ByVal p_strV_parametros() As String, ByVal p_str_eidActual As String, ByVal p_str_eidCatalogo As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String) As Boolean
            Dim as400 As New AS400Connection(m_str_cadenaConexion)

            Dim dtt_tabla As DataTable = as400.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))

            Dim str_Error As String = ""
            For Each fila As DataRow In dtt_tabla.Rows
                ' Codes already present in cat_catalogo are left untouched. Price changes for them
                ' go through f_bln_actualizarPrecios instead.
                If int_ExisteCodigo(fila("PGPRDC"), "cat_catalogo") = 0 Then
                    If fila("PGFICC") = "Y" Then
                        Dim actividad As New cat_catalogo_actividad(0)
                        With actividad
                            ' Only a PGCOUN of exactly "COL" counts as national.
                            .a_bol_esNacional = fila("PGCOUN") = "COL"
                            .a_dbl_precioVenta = fila("PSASP1")
                            .a_int_id_impuesto = 0
                            .a_int_id_familia = int_ExisteCodigo(fila("PGPCA4").ToString.Trim, "gen_familia")
                            .a_int_id_subTipoCatalogo = enu_subTipoCatalogo.Actividad
                            .a_str_codigoInventario = fila("PGPRDC")
                            .a_str_catalogo_codigo = .a_str_codigoInventario
                            .a_str_catalogo_actividad = fila("PGDESC")
                            .a_str_catalogo = .a_str_catalogo_actividad
                            str_Error = .f_strInsertar(p_str_uid, p_str_eidActual, Nothing)
                        End With
                    Else
                        Dim repuesto As New cat_catalogo_repuesto(0)
                        With repuesto
                            .a_bol_esNacional = fila("PGCOUN") = "COL"
                            .a_dbl_precioVenta = fila("PSASP1")
                            .a_int_id_impuesto = 0
                            .a_int_id_familia = int_ExisteCodigo(fila("PGPCA6").ToString.Trim, "gen_familia")
                            .a_int_id_marca = int_ExisteCodigo(fila("PGPCA3").ToString.Trim, "cat_marca")
                            .a_int_id_subTipoCatalogo = enu_subTipoCatalogo.Repuesto
                            .a_str_codigoInventario = fila("PGPRDC")
                            .a_str_catalogo_codigo = .a_str_codigoInventario
                            .a_str_catalogo_repuesto = fila("PGDESC")
                            .a_str_catalogo = .a_str_catalogo_repuesto
                            ' A PGSTAT of "D" stores the part as not current, and every other
                            ' status stores it as current.
                            .a_bol_vigente = IIf(fila("PGSTAT") = "D", False, True)
                            str_Error = .f_strInsertar(p_str_uid, p_str_eidActual, Nothing)
                        End With
                    End If
                End If
                ' An error stops the import at the failing row, so the "fecharepuestos" stamp is
                ' written only when all rows were inserted or skipped.
                If str_Error <> "" Then
                    Throw New Exception(Me.GetType.ToString & " f_bln_traerRepuestos " & str_Error)
                End If
            Next
            s_guardarFechaActualizacion(p_str_eidConfig, p_str_uid, m_enu_maestros.repuestos)
            Return True
        End Function

        ''' <summary>
        ''' OLCORN is a three-character document prefix followed by its number; a shorter one is
        ''' reported like one without a number. The item is matched on prefix, number and product
        ''' OLPRDC. Rows with no matching item are skipped.
        ''' </summary>
        Public Function f_bln_traerFacturas(ByVal p_str_query As String, ByVal p_strV_parametros() As String, ByVal p_str_eidActual As String, ByVal p_str_eidCatalogo As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String) As Boolean
            Dim as400 As New AS400Connection(m_str_cadenaConexion)

            Dim dtt_tabla As DataTable = as400.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))

            Dim str_Error As String = ""
            For Each fila As DataRow In dtt_tabla.Rows
                ' Example: "ABC45" splits into prefix "ABC" and number 45. IsNumeric guards the
                ' unquoted number placed in the filter.
                If fila("OLCORN").ToString.Length > 3 AndAlso IsNumeric(fila("OLCORN").ToString.Substring(3)) Then
                    Dim dtt_item As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("doc_documento_prefijo='" & fila("OLCORN").ToString.Substring(0, 3).Replace("'", "''") & "' and doc_documento_documento_numero=" & fila("OLCORN").ToString.Substring(3) & " and cat_catalogo_catalogo_codigo='" & fila("OLPRDC").ToString.Replace("'", "''") & "'", "", "id,doc_documento_prefijo as prefijo", "01")
                    If dtt_item.Rows.Count > 0 Then
                        Dim item As New doc_itemDocumento(dtt_item.Rows(0)("id"), 0)
                        ' Planned cost becomes unit cost times the item's planned quantity, for
                        ' example OLCOSP 2.5 with 4 planned gives 10.
                        item.a_dbl_costoPlaneado = fila("OLCOSP") * item.a_dbl_cantidadPlaneado

                        ' The licence comes from the "licencia" app setting, and the item's own
                        ' eid is passed through.
                        Documento.f_str_guardarItemDocumento(item, False, New System.Configuration.AppSettingsReader().GetValue("licencia", GetType(String)), item.f_str_getEid, 0, True, 0, "")
                        Dim doc_documento As New doc_documento(item.a_int_id_documento, 0)

                        Dim obj_documento As New Documento
                        ' Moves the item's document to the state resolved for "FAC" for its
                        ' document type, passing the IHINVN invoice number along. Every matched
                        ' row triggers this change again for its document.
                        obj_documento.f_str_cambiarEstadoDocumento(doc_documento, Documento.f_int_estadoDocumento("FAC", doc_documento.a_int_id_tipodocumento, doc_documento.f_str_getEid), doc_documento.f_str_getEid, doc_documento.f_str_getUid, 0, doc_documento.f_str_getEid, doc_documento.f_str_getEid, fila("IHINVN"))
                    End If
                Else
                    str_Error &= "No se confirmó el item en OT alguna. " & fila("ITTEXT") & ", ítem: " & fila("ITPRDC") & vbNewLine
                    Throw New Exception(str_Error)

                End If

            Next
            If str_Error <> "" Then
                Throw New Exception(str_Error)
            End If

            ' Reached only when no row threw, so the "fechafacturas" stamp marks a complete run.
            s_guardarFechaActualizacion(p_str_eidConfig, p_str_uid, m_enu_maestros.facturas)
            Return True

        End Function

        ''' <summary>
        ''' Only codes already in cat_catalogo are updated, and unknown codes are skipped without
        ''' error. The same id is updated twice: first as the base catalogue row (nationality and
        ''' price), then as a spare part with family, description and current flag. The stamp is
        ''' stored as "fecharepuestos", the same key f_bln_traerRepuestos writes.
        ''' </summary>
        Public Function f_bln_actualizarPrecios(ByVal p_str_query As String, ByVal p_strV_parametros() As String, ByVal p_str_eidActual As String, ByVal p_str_eidCatalogo As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String) As Boolean
            Dim as400 As New AS400Connection(m_str_cadenaConexion)

            Dim dtt_tabla As DataTable = as400.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))

            Dim str_Error As String = ""

            Dim int_id_catalogo As Long = 0
            For Each fila As DataRow In dtt_tabla.Rows
                ' Reassigned on every row, so a skipped row leaves str_Error as the previous row's
                ' result, which was empty or already thrown.
                int_id_catalogo = int_ExisteCodigo(fila("PGPRDC"), "cat_catalogo")
                If int_id_catalogo > 0 Then
                    Dim catalogo As New cat_catalogo(int_id_catalogo, 0)
                    With catalogo
                        .a_bol_esNacional = fila("PGCOUN") = "COL"
                        .a_dbl_precioVenta = fila("PSASP1")
                        str_Error = .f_strActualizar(Nothing)
                    End With

                    Dim repuesto As New cat_catalogo_repuesto(int_id_catalogo, 0)
                    With repuesto
                        .a_bol_esNacional = fila("PGCOUN") = "COL"
                        .a_dbl_precioVenta = fila("PSASP1")
                        .a_int_id_familia = int_ExisteCodigo(fila("PGPCA6").ToString.Trim, "gen_familia")
                        .a_str_catalogo_repuesto = fila("PGDESC")
                        .a_bol_vigente = IIf(fila("PGSTAT") = "D", False, True)
                        ' Added to the catalogue row's error, so that a failure of either update is reported.
                        str_Error &= .f_strActualizar(Nothing)
                    End With
                End If

                If str_Error <> "" Then
                    Throw New Exception(Me.GetType.ToString & " f_bln_actualizarPrecios " & str_Error)
                End If
            Next
            s_guardarFechaActualizacion(p_str_eidConfig, p_str_uid, m_enu_maestros.repuestos)
            Return True
        End Function

        ''' <summary>
        ''' Updates contact, address, NOSHAN and phone on branches found by NANUM. The owning third
        ''' party is left unchanged, and unknown branch codes are skipped. After all rows pass,
        ''' "fechaclientes" is stamped.
        ''' </summary>
        Public Function f_bln_actualizarClientes(ByVal p_str_query As String, ByVal p_strV_parametros() As String, ByVal p_str_eidActual As String, ByVal p_str_eidCatalogo As String, ByVal p_str_eidConfig As String, ByVal p_str_uid As String) As Boolean
            Dim as400 As New AS400Connection(m_str_cadenaConexion)

            Dim dtt_tabla As DataTable = as400.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))

            Dim str_Error As String = ""

            Dim int_id_sucursal As Long = 0
            For Each fila As DataRow In dtt_tabla.Rows
                int_id_sucursal = int_ExisteCodigo(fila("NANUM"), "ter_sucursal")
                If int_id_sucursal > 0 Then

                    Dim sucursal As New ter_sucursal(int_id_sucursal, 0)
                    With sucursal
                        .a_str_contacto = fila("CMCONT")
                        .a_str_Direccion = fila("NAADR2")
                        .a_str_Fax = fila("NOSHAN")
                        .a_str_telefono = IIf(Not IsDBNull(fila("NFPHNO")), fila("NFPHNO"), "No Aplica")
                        str_Error = .f_strActualizar(Nothing)
                    End With
                End If
                If str_Error <> "" Then
                    Throw New Exception(Me.GetType.ToString & " f_bln_actualizarClientes " & str_Error)
                End If
            Next
            s_guardarFechaActualizacion(p_str_eidConfig, p_str_uid, m_enu_maestros.clientes)
            Return True
        End Function


        ''' <summary>
        ''' The template runs without substitution, so any "&lt;$n$&gt;" placeholder stays in the
        ''' query text.
        ''' </summary>
        Public Function f_dtt_datos(ByVal p_str_query As String) As DataTable
            Dim as400 As New AS400Connection(m_str_cadenaConexion)
            Return as400.f_dtt_select(f_str_queryTotal(p_str_query, Nothing))
        End Function

        Public Function f_dtt_datos(ByVal p_str_query As String, ByVal p_strV_parametros() As String) As DataTable
            Dim as400 As New AS400Connection(m_str_cadenaConexion)
            Return as400.f_dtt_select(f_str_queryTotal(p_str_query, p_strV_parametros))
        End Function


        ''' <summary>
        ''' Tables in p_dts_datos are paired by position with tables in p_dts_tipoDatos. Each type
        ''' table lists campoReplica, tipodato, tablaAuxiliar and campoenlace for every column. Each
        ''' source row gives one INSERT into the table's own name. Columns mapped to SROBSA or
        ''' SRBBSSH add a parent or child INSERT for the same row. All statements are collected
        ''' first, then either written to a file or executed.
        ''' </summary>
        Public Overrides Sub s_enviarInformacion(ByVal p_dts_datos As DataSet, ByVal p_dts_tipoDatos As DataSet, ByVal p_dtr_configuracionSinc As DataRow, ByVal p_enu As enu_tipoEnvio)
            Dim booEsRepuestoSSH As Boolean
            Dim arl_consultas As New ArrayList

            Dim aS400 As New AS400Connection(m_str_cadenaConexion)
            Dim i_tabla As Integer = 0
            For Each table As DataTable In p_dts_datos.Tables
                booEsRepuestoSSH = IIf(p_dts_tipoDatos.Tables(i_tabla).Select("tablaauxiliar<>''").Length > 0, True, False)
                ' SROBSP rows are filtered and reformatted in place before any statement is built
                ' from them.
                excepcionesTabla(table)
                For Each filaOrigen In table.Rows
                    Dim str_inicioInsert As String = "INSERT INTO " & table.TableName & " ("
                    Dim str_Valores As String = ") values ("

                    Dim str_inicioInsertPadre As String = ""
                    Dim str_ValoresPadre As String = ""
                    Dim str_inicioInsertHijo As String = ""
                    Dim str_ValoresHijo As String = ""

                    For Each colum As DataColumn In table.Columns
                        Dim tipoDatocampoReplica As DataRow() = p_dts_tipoDatos.Tables(i_tabla).Select("tablaAuxiliar<>'' and campoReplica='" & colum.ColumnName & "'")
                        ' Every column must have a row with the same campoReplica in its type
                        ' table. Otherwise the (0) index fails on an empty view.
                        Dim int_tipoDato As Integer = CType((New DataView(p_dts_tipoDatos.Tables(i_tabla), "campoReplica='" & colum.ColumnName & "'", "", DataViewRowState.CurrentRows))(0)("tipodato"), Integer)
                        If tipoDatocampoReplica.Length > 0 Then
                            Select Case tipoDatocampoReplica(0)("tablaAuxiliar")
                                Case "SROBSA"
                                    'pedido padre
                                    If str_inicioInsertPadre = "" And str_ValoresPadre = "" Then
                                        str_inicioInsertPadre = "INSERT INTO " & tipoDatocampoReplica(0)("tablaAuxiliar") & " ("
                                        str_ValoresPadre = ") values ("
                                    End If
                                    ' The first six characters of the column name are dropped to
                                    ' get the SROBSA column. SRBBSSH columns below drop seven.
                                    str_inicioInsertPadre &= colum.ColumnName.Substring(6) & ","
                                    str_ValoresPadre &= "'" & f_str_datoConFormato(filaOrigen(colum.ColumnName), int_tipoDato) & "',"
                                Case "SRBBSSH"
                                    'pedidos hijo
                                    If str_inicioInsertHijo = "" And str_ValoresHijo = "" Then
                                        str_inicioInsertHijo = "INSERT INTO " & tipoDatocampoReplica(0)("tablaAuxiliar") & " ("
                                        str_ValoresHijo = ") values ("
                                    End If
                                    str_inicioInsertHijo &= colum.ColumnName.Substring(7) & ","
                                    str_ValoresHijo &= "'" & f_str_datoConFormato(filaOrigen(colum.ColumnName), int_tipoDato) & "',"
                                Case Else
                                    ' A column mapped to another auxiliary table joins the main
                                    ' insert only when its campoenlace is set. Otherwise it is
                                    ' left out of every statement.
                                    If tipoDatocampoReplica(0)("campoenlace") <> "" Then
                                        str_inicioInsert &= colum.ColumnName & ","
                                        str_Valores &= "'" & f_str_datoConFormato(filaOrigen(colum.ColumnName), int_tipoDato) & "',"
                                    End If
                            End Select
                        Else
                            str_inicioInsert &= colum.ColumnName & ","
                            ' Every value is sent quoted as text, whatever its type, after
                            ' f_str_datoConFormato escapes it.
                            str_Valores &= "'" & f_str_datoConFormato(filaOrigen(colum.ColumnName), int_tipoDato) & "',"
                        End If
                    Next
                    ' Removes the trailing comma and closes the values list. "INSERT INTO T (A,B,"
                    ' with ") values ('1','2'," becomes "INSERT INTO T (A,B) values ('1','2')".
                    str_inicioInsert = str_inicioInsert.Substring(0, str_inicioInsert.Length - 1)
                    str_Valores = str_Valores.Substring(0, str_Valores.Length - 1) & ")"
                    arl_consultas.Add(str_inicioInsert & str_Valores)

                    ' For each row, the order in the list is main insert, then parent, then child.
                    ' That order is kept when the list is written or executed.
                    If str_inicioInsertPadre <> "" And str_ValoresPadre <> "" Then
                        str_inicioInsertPadre = str_inicioInsertPadre.Substring(0, str_inicioInsertPadre.Length - 1)
                        str_ValoresPadre = str_ValoresPadre.Substring(0, str_ValoresPadre.Length - 1) & ")"
                        arl_consultas.Add(str_inicioInsertPadre & str_ValoresPadre)
                    End If
                    If str_inicioInsertHijo <> "" And str_ValoresHijo <> "" Then
                        str_inicioInsertHijo = str_inicioInsertHijo.Substring(0, str_inicioInsertHijo.Length - 1)
                        str_ValoresHijo = str_ValoresHijo.Substring(0, str_ValoresHijo.Length - 1) & ")"
                        arl_consultas.Add(str_inicioInsertHijo & str_ValoresHijo)
                    End If

                Next
                i_tabla += 1
            Next
            ' When the "carpetaArchivos" app setting is non-empty, statements are appended to
            ' INSASW.txt in that folder and nothing runs against the connection. When it is empty,
            ' they are executed one by one in collection order.
            Dim str_ruta As String = New System.Configuration.AppSettingsReader().GetValue("carpetaArchivos", GetType(String))
            If str_ruta <> "" Then
                Dim writer As System.IO.StreamWriter

                writer = System.IO.File.AppendText(str_ruta & "/INSASW.txt")
                For Each consulta As String In arl_consultas
                    writer.WriteLine(consulta)
                Next
                writer.Close()
            Else
                For Each consulta As String In arl_consultas
                    aS400.f_int_executeNonQuery(consulta)
                Next
            End If
        End Sub

        ''' <summary>
        ''' ByRef and in place. Only "SROBSP" has special handling, and every other table passes
        ''' through unchanged.
        ''' </summary>
        Private Sub excepcionesTabla(ByRef p_tabla As DataTable)
            Select Case p_tabla.TableName
                Case "SROBSP"
                    excepcionesDetallePedido(p_tabla)
                Case Else
            End Select

        End Sub

        ''' <summary>
        ''' Drops rows whose OLOQTY is 0 and reformats the rest. The loop runs once per original
        ''' row, while cont tracks the current index. After a removal, cont goes down then up again,
        ''' so it stays on the row that shifted into that slot. Example: with rows [qty 0, qty 2],
        ''' the first pass removes row 0 and the second pass handles the former row 1 at index 0.
        ''' </summary>
        Private Sub excepcionesDetallePedido(ByRef p_tabla As DataTable)

            Dim dtt_nuevo As DataTable = p_tabla.Copy
            Dim num_filas As Integer = p_tabla.Rows.Count
            Dim cont As Integer = 0
            For i As Integer = 0 To num_filas - 1 Step 1
                If p_tabla.Rows(cont)("OLOQTY") = 0 Then
                    p_tabla.Rows.Remove(p_tabla.Rows(cont))
                    p_tabla.AcceptChanges()
                    cont = cont - 1
                Else
                    ' Example: OLLIN6 of 3 becomes 30.
                    p_tabla.Rows(cont)("OLLIN6") = p_tabla.Rows(cont)("OLLIN6") * 10
                    ' Decimal commas become points, for example "12,5" becomes "12.5", so the
                    ' values read as decimals in the generated SQL text.
                    p_tabla.Rows(cont)("OLSALP") = p_tabla.Rows(cont)("OLSALP").ToString.Replace(",", ".")
                    p_tabla.Rows(cont)("OLDCPR") = p_tabla.Rows(cont)("OLDCPR").ToString.Replace(",", ".")
                    p_tabla.Rows(cont)("OLCOSP") = p_tabla.Rows(cont)("OLCOSP").ToString.Replace(",", ".")
                    p_tabla.Rows(cont)("OLQT15") = p_tabla.Rows(cont)("OLQT15").ToString.Replace(",", ".")
                End If
                cont = cont + 1
            Next

        End Sub
        ''' <summary>
        ''' Integer-typed values keep at most their first eight characters ("2024011512" becomes
        ''' "20240115"); shorter values ("4") are sent whole.
        ''' </summary>
        Private Function f_str_datoConFormato(ByVal p_str_valor As String, ByVal p_int_tipoDato As Integer) As String
            Select Case p_int_tipoDato
                Case enu_tiposDato.entero
                    ' Truncation happens before quote doubling, so the eight-character limit
                    ' counts the original characters.
                    Return Left(p_str_valor, 8).Replace("'", "''")
                Case Else
                    Return p_str_valor.Replace("'", "''")
            End Select
        End Function

        ''' <summary>
        ''' Parses the first eight characters of the stored "fechatraslados" as yyyyMMdd and runs
        ''' one extraction per day up to today. The first call passes the full stored string so it
        ''' resumes from the stored time. Later days start at midnight. Example: a stored
        ''' "20240114153000" on the 16th gives "20240114153000", "20240115000000" and
        ''' "20240116000000". A stored date after today runs nothing.
        ''' </summary>
        Public Overrides Sub s_extraerInfo()
            Dim str_fechaSincronizarTodosTraslados As String = Aplicacion.f_str_parametroGeneral("fecha" & m_enu_maestros.traslados.ToString, "interfaz", "01")
            Dim dat_fechaTraslado As New Date(CType(str_fechaSincronizarTodosTraslados.Substring(0, 4), Integer), CType(str_fechaSincronizarTodosTraslados.Substring(4, 2), Integer), CType(str_fechaSincronizarTodosTraslados.Substring(6, 2), Integer))

            If (dat_fechaTraslado <= Now.Date) Then
                Dim bln_fechacompleta As Boolean = True
                While dat_fechaTraslado.Date <= Now.Date
                    If bln_fechacompleta Then
                        s_extraerInfoTraslado(str_fechaSincronizarTodosTraslados)
                        bln_fechacompleta = False
                    Else
                        s_extraerInfoTraslado(Format(dat_fechaTraslado, "yyyyMMddHHmmss"))
                    End If
                    dat_fechaTraslado = dat_fechaTraslado.AddDays(1).Date
                End While
            End If
        End Sub

        ''' <summary>
        ''' The query template is read from a file, and the timestamp is split into date (first 8
        ''' characters) and time (characters 8 to 13). The timestamp must therefore have at least 14
        ''' characters. Each matched row adds ITQTY to the executed quantity and sets the planned
        ''' cost to ITCOVA. The updated stored date follows each processed row.
        ''' </summary>
        Private Sub s_extraerInfoTraslado(ByVal p_str_fechaSincronizar As String)
            Dim as400 As New AS400Connection(m_str_cadenaConexion)
            Dim str_consulta As String = My.Computer.FileSystem.ReadAllText(New System.Configuration.AppSettingsReader().GetValue("log", GetType(String)) & STR_TRASLADOS)
            Dim dtt_traslados As DataTable = as400.f_dtt_select(f_str_queryTotal(str_consulta, New String() {p_str_fechaSincronizar.Substring(0, 8), p_str_fechaSincronizar.Substring(8, 6)}))

            Dim str_Error As String = ""
            Dim int_bodega As Integer = 0
            For Each fila As DataRow In dtt_traslados.Rows
                If fila("ITTEXT").ToString.Length > 3 AndAlso IsNumeric(fila("ITTEXT").ToString.Substring(3)) Then
                    ' Matching follows the invoice import: a three-character prefix and number
                    ' from ITTEXT, plus product ITPRDC.
                    Dim dtt_item As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("doc_documento_prefijo='" & fila("ITTEXT").ToString.Substring(0, 3).Replace("'", "''") & "' and doc_documento_documento_numero=" & fila("ITTEXT").ToString.Substring(3) & " and cat_catalogo_catalogo_codigo='" & fila("ITPRDC").ToString.Replace("'", "''") & "'", "", "id,doc_documento_prefijo as prefijo", "01")
                    If dtt_item.Rows.Count > 0 Then
                        Dim item As New doc_itemDocumento(dtt_item.Rows(0)("id"), 0)
                        Dim bln_traer As Boolean = dtt_item.Rows(0)("prefijo") = STR_PREFIJORQ
                        Dim bln_devolucion As Boolean = dtt_item.Rows(0)("prefijo") = STR_PREFIJODV
                        With item
                            .a_dbl_cantidadEjecutado += fila("ITQTY")
                        End With
                        item.a_dbl_costoPlaneado = fila("ITCOVA")

                        If bln_traer Then
                            ' A missing warehouse does not stop the row; the item is still saved
                            ' with warehouse 0 and the message is raised after the loop.
                            int_bodega = int_ExisteCodigo(fila("ITSROM"), "gen_bodega")
                            item.a_int_id_bodega = int_bodega
                            If item.a_int_id_bodega = 0 Then
                                str_Error &= "No se encontró la bodega para documento " & fila("ITTEXT") & ", ítem: " & fila("ITPRDC") & vbNewLine
                            End If
                        End If
                        Documento.f_str_guardarItemDocumento(item, False, New System.Configuration.AppSettingsReader().GetValue("licencia", GetType(String)), item.f_str_getEid, 0, True, 0, "")

                        ' When the saved item points to a related item, that one is reloaded. For
                        ' an RQS document it gets the same quantity and cost added along with the
                        ' warehouse; for a DVS document they are subtracted. It is then saved
                        ' again. Without a related item, the row is reported as not confirmed.
                        If item.a_int_id_itemDocumento > 0 Then
                            item = New doc_itemDocumento(item.a_int_id_itemDocumento, 0)
                            If bln_traer Then
                                item.a_dbl_cantidadEjecutado += fila("ITQTY")
                                item.a_dbl_costoPlaneado += fila("ITCOVA")
                                item.a_int_id_bodega = int_bodega
                            ElseIf bln_devolucion Then
                                item.a_dbl_cantidadEjecutado -= fila("ITQTY")
                                item.a_dbl_costoPlaneado -= fila("ITCOVA")
                            End If
                            Documento.f_str_guardarItemDocumento(item, False, New System.Configuration.AppSettingsReader().GetValue("licencia", GetType(String)), item.f_str_getEid(), 0, True, 0, "")
                        Else
                            str_Error &= "No se confirmó el item en OT alguna. " & fila("ITTEXT") & ", ítem: " & fila("ITPRDC") & vbNewLine
                        End If

                        ' ITDATE plus the padded ITTIME, for example "20240115" and "93000", gives
                        ' "20240115093000". Stored per row, it lets a rerun start after the last
                        ' transfer handled.
                        s_guardarFechaTraslado(fila("ITDATE") & str_completaHora(fila("ITTIME")), item.f_str_getUid)
                    End If
                Else
                    str_Error &= "No se confirmó el item en OT alguna. " & fila("ITTEXT") & ", ítem: " & fila("ITPRDC") & vbNewLine
                    ' The date is saved before throwing, so a rerun resumes at this row's
                    ' timestamp.
                    s_guardarFechaTraslado(fila("ITDATE") & str_completaHora(fila("ITTIME")), "0000-0000-0000-0000-0000_38")

                    Throw New Exception(str_Error)

                End If
            Next
            ' Accumulated warehouse and confirmation messages are raised together after all rows,
            ' by which time the stored date has already advanced.
            If str_Error <> "" Then
                Throw New Exception(str_Error)
            End If
        End Sub

        ''' <summary>
        ''' Restores the leading zero of a five-digit time, so "93000" becomes "093000". Any other
        ''' length is returned unchanged.
        ''' </summary>
        Private Function str_completaHora(ByVal p_str_hora As String) As String
            If p_str_hora.Length = 5 Then
                Return "0" & p_str_hora
            End If
            Return p_str_hora
        End Function

    End Class

End Namespace
