Imports System.Web.UI.WebControls

Partial Public Class controles_gas_pop_documentoCatalogos
    Inherits samm_componentes.Componente
#Region "Constantes"

#End Region
#Region "Propiedades"
    ''' <summary>
    ''' Casts the request context's profile to the default profile type for use by the page code
    ''' around this control.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Exposes the HttpApplication that is handling the current request.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    ''' <summary>
    ''' Stored in ViewState so the value survives postbacks. If it was never stored, the getter
    ''' returns Nothing, which Visual Basic converts to 0, so f_int_itemSuperior then skips its
    ''' lookup.
    ''' </summary>
    Private Property a_int_idItem() As Integer
        Get
            Return ViewState("a_int_idItem")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idItem") = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in ViewState so it survives postbacks. Like a_int_idItem, it reads as 0 until something
    ''' stores a value.
    ''' </summary>
    Private Property a_int_idDocumento() As Integer
        Get
            Return ViewState("a_int_idDocumento")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idDocumento") = value
        End Set
    End Property

#End Region
#Region "Metodos Generador"
    ''' <summary>
    ''' Expects the parameter as "documentId|catalogList". For example, "125|4,7,9" gives document
    ''' "125" and catalogs "4,7,9". Split(...)(1) throws when the text has no pipe. The grid is
    ''' built first, so the header check below sees the freshly bound rows.
    ''' </summary>
    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        Dim p_str_Catalogo As String = p_str.Split("|")(1)
        Dim p_int_idDocumentoActual As String = p_str.Split("|")(0)
        s_mostrarCatalogos(p_int_idDocumentoActual, p_str_Catalogo)

        bti_aceptar.Visible = True
        ' HeaderRow is read only after rows were bound. The header checkbox gets a client handler
        ' with the grid's client id and the row count, for example
        ' habilitarTodos(this,'...grvCatalogos',3) for three rows, so one click can toggle every
        ' row checkbox.
        If grvCatalogos.Rows.Count > 0 Then
            CType(grvCatalogos.HeaderRow.FindControl("chb_habilitar"), CheckBox).Attributes("onclick") = "javascript:habilitarTodos(this,'" & grvCatalogos.ClientID & "'," & grvCatalogos.Rows.Count & ");"
        End If


    End Sub
    ''' <summary>
    ''' Picks the parent for new items. It returns the current item's id only when that item is not
    ''' tied to a catalog. With a_int_idItem = 42 and id_catalogo = 0 the result is 42. With
    ''' id_catalogo = 15 it is 0. With a_int_idItem = 0 nothing is loaded and the result is 0.
    ''' </summary>
    Private Function f_int_itemSuperior() As Integer
        Dim a_int_itemPadre As Integer
        a_int_itemPadre = 0
        If Me.a_int_idItem > 0 Then
            Dim a_doc_itemDocumento As New capadatos.samm_datos.doc_itemDocumento(Me.a_int_idItem, samm_web.web.f_int_usuarioActual)
            If a_doc_itemDocumento.a_int_id_catalogo = 0 Then
                a_int_itemPadre = Me.a_int_idItem
            End If
        End If
        Return a_int_itemPadre
    End Function
    ''' <summary>
    ''' Rebuilds a comma list so it holds only parsed integers in invariant form. For example, " 4,
    ''' 07 ,9" becomes "4,7,9". Any piece that fails to parse raises ArgumentException. This
    ''' includes an empty string, whose Split yields one empty piece, and a trailing comma.
    ''' </summary>
    Private Shared Function f_str_listaEnteros(ByVal p_str_lista As String) As String
        Dim a_lst_ids As New System.Collections.Generic.List(Of String)
        For Each a_str_valor As String In p_str_lista.Split(","c)
            Dim a_int_valor As Integer
            If Not Integer.TryParse(a_str_valor.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, a_int_valor) Then
                Throw New ArgumentException("Lista de catálogos no válida.", "p_str_lista")
            End If
            a_lst_ids.Add(a_int_valor.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", a_lst_ids.ToArray())
    End Function
    ''' <summary>
    ''' Builds the grid, one row per requested catalog. Each row carries an HTML table of the recent
    ''' earlier items for that catalog, taken from the origin subtypes the current role may use.
    ''' When no earlier item turns up, the catalogs are inserted straight away. When no origin
    ''' subtype is permitted, a message is shown instead of the grid.
    ''' </summary>
    Private Sub s_mostrarCatalogos(ByVal p_int_idDocumentoActual As String, ByVal p_str_Catalogo As String)
        'variable para guardar los estados del lector para eliminar
        Dim p_dtt_estadosLector As DataTable

        ' Permissions are loaded for the current role. They are checked once per origin subtype
        ' below.
        Dim a_seg_seguridad As New samm_logica.Seguridad()
        a_seg_seguridad.s_setPermisos(samm_web.web.f_str_rolActual)

        ' The current document supplies the type, the subtype and the customer id used by every
        ' later filter.
        Dim p_doc_documento As New capadatos.samm_datos.doc_documento(p_int_idDocumentoActual, "01")

        'buscar si el documento es de salida para traer o no clientes
        Dim p_bol_esSalida As Boolean
        ' a_bol_esSalida of the document type decides whether the per-document lookup further down
        ' must also match this document's customer.
        Dim p_int_idTipoDocumento As Integer = p_doc_documento.a_int_id_tipodocumento
        Dim p_doc_tipoDocumento As New capadatos.samm_datos.doc_tipoDocumento(p_int_idTipoDocumento, -1)
        p_bol_esSalida = p_doc_tipoDocumento.a_bol_esSalida

        'buscar los estados que van en lector y sus tipos de documentos
        p_dtt_estadosLector = capadatos.samm_datos.doc_subtipoLectura.f_dttdoc_subtipoLecturas("id_subtipoDocumento = " & p_doc_documento.a_int_id_subtipoDocumento & " and active = 1", "", "id_subtipoDocumento_origen,doc_subtipoDocumento_origen_id_tipoDocumento", "")
        'cambio julio 15 2010
        Dim str_estadosLector As String = ""
        'Validar que tenga permisos a los estados, si no, removerlos de la lista
        For Each a_dtr_fila As DataRow In p_dtt_estadosLector.Rows
            ' Rows for origin types that the role lacks the "itemDocumento" special permission for
            ' are marked with Delete. AcceptChanges afterwards removes the marked rows, so the
            ' Rows.Count test that follows counts only permitted subtypes.
            If Not a_seg_seguridad.f_bol_permisoPaginaEspecial(a_dtr_fila("doc_subtipoDocumento_origen_id_tipoDocumento"), "itemDocumento") Then
                a_dtr_fila.Delete()
            End If
        Next
        p_dtt_estadosLector.AcceptChanges()

        ' The catalog list is normalized before any query uses it. A malformed list throws here,
        ' before the grid or the database is touched.
        Dim str_catalogo As String = f_str_listaEnteros(p_str_Catalogo)
        Dim id_documento As String = p_int_idDocumentoActual
        ' No permitted origin subtype sends control to the Else branch, which shows a message
        ' instead of the grid.
        If p_dtt_estadosLector.Rows.Count > 0 Then
            ' The number of earlier items fetched per query comes from gen_config and defaults to
            ' 10 when no active row exists. For example, valor 25 makes each query below take the
            ' top 25.
            Dim p_dtt_configCantidadReg As DataTable = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando("select valor from gen_config where modulo='documentos' and config='cantidadRegistros' and active = 1")
            Dim p_int_cantidadRegistros As Integer
            p_int_cantidadRegistros = 10
            If p_dtt_configCantidadReg.Rows.Count > 0 Then
                p_int_cantidadRegistros = p_dtt_configCantidadReg.Rows(0).Item("valor")
            End If
            ' Catalog details for every listed id in the current company, ordered by id. Ids not
            ' found here get no grid row later.
            Dim dtd_datosCatalogo As DataTable = capadatos.samm_datos.cat_catalogo.f_dttcat_catalogos("id in (" & str_catalogo & ")", "id", "id,catalogo,catalogo_codigo,codigoInventario,fechaCreacion,cat_subtipoCatalogo_subtipoCatalogo,cat_subtipoCatalogo_id_tipoCatalogo,precioVenta", samm_web.web.f_str_empresaActual)
            ' Grid source: one row per catalog. The "documentos" column receives ready-made HTML.
            ' Columns are added without a type, so they hold text.
            Dim tableItem As New DataTable
            tableItem.Columns.Add("id")
            tableItem.Columns.Add("Catalogo")
            tableItem.Columns.Add("catalogo_codigo")
            tableItem.Columns.Add("codigoInventario")
            tableItem.Columns.Add("fechaCreacion")
            tableItem.Columns.Add("cat_subtipoCatalogo_subtipoCatalogo")
            tableItem.Columns.Add("cat_subtipoCatalogo_id_tipoCatalogo")
            tableItem.Columns.Add("precioVenta")
            tableItem.Columns.Add("documentos")
            ' Collects distinct earlier items across all subtypes and catalogs. Its column names
            ' match the select list of the query below, so ImportRow copies values by name.
            Dim dttDocumentos As New DataTable
            dttDocumentos.Columns.Add("id")
            dttDocumentos.Columns.Add("itemDocumento")
            dttDocumentos.Columns.Add("doc_documento_id_estadoTipoDocumento")
            dttDocumentos.Columns.Add("doc_documento_fecha_fh")
            dttDocumentos.Columns.Add("id_documento")
            dttDocumentos.Columns.Add("doc_documento_prefijo")
            dttDocumentos.Columns.Add("cat_catalogo_catalogo")
            dttDocumentos.Columns.Add("cat_catalogo_codigoinventario")
            dttDocumentos.Columns.Add("id_catalogo")
            dttDocumentos.Columns.Add("estado")
            dttDocumentos.Columns.Add("doc_documento_documento_numero")

            'Se cuentan los documentos que este catalogo tiene en la base de datos
            Dim doc_enDB As New capadatos.samm_datos.doc_documento(id_documento, samm_web.web.f_int_usuarioActual)
            ' Runs one query per subtype and catalog pair. Each query takes the newest N active
            ' items (ordered id desc) for that catalog in that origin subtype, for the same
            ' customer as the current document. Two subtypes and three catalogs with N = 10 give
            ' six queries and at most 60 rows before duplicates are dropped.
            For Each dtrTipoDocumento As DataRow In p_dtt_estadosLector.Rows
                For Each str_datosCat As String In str_catalogo.Split(",")
                    Dim dttLecturas As DataTable = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_catalogo in (" & str_datosCat & ") and doc_documento_id_subtipoDocumento in (" & dtrTipoDocumento("id_subtipoDocumento_origen") & ") and doc_documento_id_tercero_cliente =" & doc_enDB.a_int_id_tercero_cliente & " and active=1", "id desc", "top " & p_int_cantidadRegistros & " id,itemDocumento,doc_documento_id_estadoTipoDocumento,doc_documento_fecha_fh,id_documento,doc_documento_prefijo,cat_catalogo_catalogo,cat_catalogo_codigoinventario,id_catalogo,(select estadotipodocumento from doc_estadotipodocumento where id = doc_documento_id_estadoTipoDocumento) as estado ,doc_documento_documento_numero", samm_web.web.f_str_empresaActual)
                    For Each dtrDatosLecturas As DataRow In dttLecturas.Rows
                        ' Drops duplicates by item id. A DataView filter on the rows collected so
                        ' far decides whether this item is already present, so an item returned
                        ' under two subtypes is kept once.
                        Dim dttViewDocs As New DataView(dttDocumentos)
                        dttViewDocs.RowFilter = "id = " & dtrDatosLecturas("id")
                        If dttViewDocs.ToTable.Rows.Count = 0 Then
                            dttDocumentos.ImportRow(dtrDatosLecturas)
                        End If
                    Next
                Next
            Next

            ' Walks the ids in the caller's order, not the id order of the catalog table. A list
            ' "9,4" therefore shows catalog 9 first. Select returns nothing for ids missing from
            ' the catalog table, and those catalogs are skipped.
            Dim dtrcatalogo As DataRow
            For Each str_idCatalogo As String In str_catalogo.Split(",")
                dtrcatalogo = dtd_datosCatalogo.[Select]("id=" & str_idCatalogo).FirstOrDefault()
                If dtrcatalogo IsNot Nothing Then
                    Dim datosRow As DataRow = tableItem.NewRow
                    datosRow("id") = dtrcatalogo("id")
                    datosRow("Catalogo") = dtrcatalogo("Catalogo")
                    datosRow("catalogo_codigo") = dtrcatalogo("catalogo_codigo")
                    datosRow("fechaCreacion") = dtrcatalogo("fechaCreacion")
                    datosRow("cat_subtipoCatalogo_subtipoCatalogo") = dtrcatalogo("cat_subtipoCatalogo_subtipoCatalogo")
                    datosRow("cat_subtipoCatalogo_id_tipoCatalogo") = dtrcatalogo("cat_subtipoCatalogo_id_tipoCatalogo")
                    datosRow("precioVenta") = dtrcatalogo("precioVenta")
                    ' Opens the nested HTML table with the header row. The header cells are
                    ' document, state, creation date, unit value and equipment/provider. One data
                    ' row per earlier item is appended below.
                    datosRow("Documentos") = "<table><tr class='gri_titulo'><td style='width:200px;'><p>Documentos</p></td><td style='width:200px;'><p>Estado</p></td><td><p>Fecha Crea</p></td><td><p>Valor.Unt</p></td></td><td><p>Equipo/Prov</p></td></tr>"
                    For Each dtrDocumentos As DataRow In dttDocumentos.Rows
                        ' Both sides are text columns, so this compares the id values as strings,
                        ' for example "7" with "7".
                        If dtrDocumentos("id_catalogo") = datosRow("id") Then
                            ' Re-reads the source document, active only. For outgoing document
                            ' types the lookup also requires the same customer as the current
                            ' document. An item whose document no longer qualifies adds no line.
                            Dim strDocumento As String = "id=(select id from view_doc_documento where id=" & dtrDocumentos("id_documento") & ")and active=1"
                            If p_bol_esSalida Then
                                strDocumento &= " and id_tercero_cliente = " & p_doc_documento.a_int_id_tercero_cliente & ""
                            End If
                            Dim dttDocumento As DataTable = capadatos.samm_datos.doc_documento.f_dttdoc_documentos(strDocumento, "id", "id,fecha_fh,id_subtipoDocumento", samm_web.web.f_str_empresaActual)
                            If dttDocumento.Rows.Count > 0 Then
                                ' Takes the creation date from the last row of the ordered result.
                                Dim dtrUltimoDocumento As DataRow = dttDocumento.Rows(dttDocumento.Rows.Count - 1)
                                Dim fechaEstado As String = dtrUltimoDocumento("fecha_fh")
                                ' Takes the unit value from the last active item for this catalog
                                ' in that document. Format with "c" renders it as currency in the
                                ' current culture, for example 1500 as "$1,500.00" under en-US.
                                Dim dttitemDocumentos As DataTable = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_catalogo=(" & dtrDocumentos("id_catalogo") & ") and id_documento=(select id from view_doc_documento where id=" & dtrDocumentos("id_documento") & ") and active=1", "id", "valorUnitarioPlaneado as valorUnt", samm_web.web.f_str_empresaActual)
                                Dim dtrItemDocuemento As DataRow = dttitemDocumentos.Rows(dttitemDocumentos.Rows.Count - 1)
                                Dim precioCatalogo As String = Format(dtrItemDocuemento("valorUnt"), "c")
                                If dttDocumento.Rows.Count > 0 Then
                                    Dim dtrdocumento As DataRow = dttDocumento.Rows(dttDocumento.Rows.Count - 1)
                                    Dim idDocumento As Integer = dtrdocumento("id_subtipoDocumento")
                                    Dim nombreCliente As String = ""
                                    ' For purchase documents the last column shows the source
                                    ' document's provider name. Otherwise it shows the equipment
                                    ' name.
                                    If p_int_idTipoDocumento = samm_logica.enu_tipoDocumento.compra Then
                                        nombreCliente = New capadatos.samm_datos.ter_tercero(New capadatos.samm_datos.doc_documento(CInt(dtrDocumentos("id_documento")), -1).a_int_id_tercero_proveedor, -1).a_str_tercero
                                    Else
                                        Dim dttnombreEquipo As DataTable
                                        ' The CASE yields the equipment of whichever of the OT,
                                        ' request or quotation views contains the document id. It
                                        ' yields '' when none does. The last row of the result is
                                        ' used.
                                        dttnombreEquipo = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando(" select (CASE  doc.id " & _
                                                            " When  ot.id then ot.equ_equipo_equipo" & _
                                                            " When  sol.id then sol.equ_equipo_equipo" & _
                                                            " When  cot.id then cot.equ_equipo_equipo " & _
                                                            " Else '' END) as equipo" & _
                                                            " from   dbo.view_doc_documento AS doc " & _
                                                            " left join dbo.view_doc_documento_ot AS ot ON doc.id = ot.id" & _
                                                            " LEFT OUTER JOIN dbo.view_doc_documento_solicitud AS sol ON doc.id = sol.id" & _
                                                            " LEFT OUTER JOIN dbo.view_doc_documento_cotizacion AS cot ON doc.id = cot.id where doc.id = " & dtrDocumentos("id_documento"))
                                        Dim dtrEquipo As DataRow
                                        dtrEquipo = dttnombreEquipo.Rows(dttnombreEquipo.Rows.Count - 1)
                                        nombreCliente = dtrEquipo("equipo")
                                    End If
                                    ' Appends one line per item. The link opens the source
                                    ' document page in a new window and shows "prefix - number".
                                    ' Prefix, state and client or equipment text pass through
                                    ' HtmlEncode. The key handler in the price cell receives the
                                    ' current culture's currency decimal separator.
                                    datosRow("Documentos") &= "<tr><td style='width:300px;'><a target=""_blank"" href='../../forms/doc/doc_documento.aspx?id=" & dtrDocumentos("id_documento") & "'>" & HttpUtility.HtmlEncode(dtrDocumentos("doc_documento_prefijo")) & " - " & dtrDocumentos("doc_documento_documento_numero") & "</a></td>" & _
                                                                "<td style='width:200px;'>" & HttpUtility.HtmlEncode(dtrDocumentos("estado")) & "</td>" & _
                                                                "<td>" & fechaEstado & "</td>" & _
                                                                 "<td onkeypress=""return pulsaNumero(event,this.id,true,false,'" & System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator & "');"" style='width:200px;'>" & precioCatalogo & "</td><td style='width:200px;'>" & HttpUtility.HtmlEncode(nombreCliente) & "</td></tr>"
                                End If
                            End If
                        End If
                    Next
                    ' The nested table is closed even when no item line was added. The catalog row
                    ' is added either way, so every found catalog appears in the grid.
                    datosRow("Documentos") &= "</table>"
                    tableItem.Rows.Add(datosRow)
                End If
            Next

            'Se cambian los nombres de las columnas desde el Resource executable
            With grvCatalogos
                Dim columnasDTT As DataControlFieldCollection = .Columns
                ' A header of the form "file,key" is replaced by the text from that resource file
                ' and key. For example, "recursos,catalogo" becomes
                ' f_str_textoDesdeArchivoRecurso("recursos","catalogo"). Empty headers and headers
                ' without a comma stay as they are.
                For Each Campo As DataControlField In columnasDTT
                    If Campo.HeaderText <> "" Then
                        If Campo.HeaderText.Contains(",") Then
                            Campo.HeaderText = samm_web.web.f_str_textoDesdeArchivoRecurso(Campo.HeaderText.Split(",")(0), Campo.HeaderText.Split(",")(1))
                        End If
                    End If

                Next
                ' The column headers are translated before binding, so the bound grid shows the
                ' resource texts.
                .DataSource = tableItem
                .DataBind()
            End With


            ' When no earlier item was found for any catalog, the grid rows whose checkbox is
            ' unchecked are saved at once. The popup is hidden on success, otherwise the errors
            ' are shown. The same "itemDocumento" Aceptar event as the button handler is raised,
            ' without waiting for a click.
            If dttDocumentos.Rows.Count = 0 Then
                Dim p_str_error As String = f_str_insertarCatalogosCero()
                If p_str_error = "" Then
                    CType(Page, samm_web.FormularioASPX).popup.a_bol_visible = False
                Else
                    lblMensaje.Text = p_str_error
                End If
                MyBase.OnAceptar(New System.Web.UI.WebControls.CommandEventArgs("itemDocumento", ""))
            End If
        Else
            ' This branch is reached when no origin subtype is permitted. It saves a new item
            ' built only with the current user and shows the message followed by whatever text the
            ' save returns.
            Dim str_mensaje As String = " no hay documentos habilitados"
            Dim p_str_error As String = ""
            Dim a_doc_itemDocumento As New capadatos.samm_datos.doc_itemDocumento(samm_web.web.f_int_usuarioActual)
            p_str_error = samm_logica.Documento.f_str_guardarItemDocumento(a_doc_itemDocumento, True, samm_web.web.f_str_licencia(True), samm_web.web.f_str_empresaActual("doc_itemdocumento"), samm_web.web.f_int_usuarioActual, True, 0, "")
            lblMensaje.Text = str_mensaje & ": " & p_str_error
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Saves every checked grid row. The popup closes only when the concatenated error text is
    ''' empty. The Aceptar event with command "itemDocumento" is raised in both cases.
    ''' </summary>
    Protected Sub bti_aceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_aceptar.Click
        Dim p_str_error As String = f_str_insertarCatalogos()
        If p_str_error = "" Then
            CType(Page, samm_web.FormularioASPX).popup.a_bol_visible = False
        Else
            lblMensaje.Text = p_str_error
        End If
        MyBase.OnAceptar(New System.Web.UI.WebControls.CommandEventArgs("itemDocumento", ""))
    End Sub
    ''' <summary>
    ''' Builds and saves one item per checked grid row. It returns the save errors appended one
    ''' after another, or "" when every save succeeded or no row was checked. The pricing steps run
    ''' in a fixed order, and later steps override earlier ones.
    ''' </summary>
    Function f_str_insertarCatalogos() As String
        Dim p_str_idCatalogo As Integer = 0
        Dim p_itd_numFilas As Integer = 0
        Dim p_str_error As String = ""
        Dim str_idCatalogosLector As String = ""
        ' Both the query string and the raw URL are read for the "d" parameter. The raw URL split
        ' takes everything after the first "d=". For "...?d=125" both give "125". The query string
        ' value becomes the item's document id, and the raw URL value loads the document.
        Dim idDOcumentoLec As String = System.Web.HttpContext.Current.Request.QueryString("d")
        Dim p_doc_documentoLector As New capadatos.samm_datos.doc_documento(Split(Request.RawUrl, "d=")(1), samm_web.web.f_int_usuarioActual)
        ' The subtype of the target document supplies the urgency flag for every item saved in
        ' this loop.
        Dim p_doc_subtipoDocumento As New capadatos.samm_datos.doc_subtipoDocumento(p_doc_documentoLector.a_int_id_subtipoDocumento, samm_web.web.f_int_usuarioActual)
        For Each gdr_fila As GridViewRow In grvCatalogos.Rows
            p_itd_numFilas = grvCatalogos.Rows.Count
            str_idCatalogosLector = ""
            If CType(gdr_fila.FindControl("chb_habilitar"), CheckBox).Checked = True Then
                ' The hidden id label is appended with a comma, then trimmed and converted. "7"
                ' becomes "7,", then "7", then 7. A label that is not numeric makes CInt throw.
                str_idCatalogosLector &= "" & CType(gdr_fila.FindControl("lblId"), Label).Text & ","
                str_idCatalogosLector = str_idCatalogosLector.TrimEnd(",")
                p_str_idCatalogo = CInt(str_idCatalogosLector)
                Dim p_doc_itemDocumento As New capadatos.samm_datos.doc_itemDocumento(samm_web.web.f_int_usuarioActual)
                Dim p_cat_catalogo As New capadatos.samm_datos.cat_catalogo(p_str_idCatalogo, samm_web.web.f_int_usuarioActual)
                With p_doc_itemDocumento
                    .a_int_id_catalogo = CInt(str_idCatalogosLector)
                    ' Catalog type 3 takes its planned quantity from the estimated duration of the
                    ' matching activity record. Every other type gets 1.
                    If p_cat_catalogo.a_int_id_tipoCatalogo() = 3 Then
                        Dim p_Act_Catalogo_act As New capadatos.samm_datos.cat_catalogo_actividad(p_str_idCatalogo, -1)
                        .a_dbl_cantidadPlaneado = p_Act_Catalogo_act.a_dbl_duracionEstimada
                    Else
                        .a_dbl_cantidadPlaneado = 1
                    End If

                    .a_int_id_documento = CInt(idDOcumentoLec)
                    ' The parent item is the control's current item when that item has no catalog,
                    ' otherwise 0.
                    .a_int_id_itemDocumento_superior = f_int_itemSuperior()
                    ' The description starts as the catalog name. A price list entry name found in
                    ' the provider pass below replaces it.
                    .a_str_itemDocumento = p_cat_catalogo.a_str_catalogo

                    'cambio valor unitario por venta.
                    If p_doc_documentoLector.a_int_id_tipodocumento = samm_logica.enu_tipoDocumento.venta Then
                        .a_dbl_valorUnitarioPlaneado = p_cat_catalogo.a_dbl_precioVenta
                        .a_dbl_porciva = (New capadatos.samm_datos.gen_impuesto(p_cat_catalogo.a_int_id_impuesto, -1)).a_dbl_valor
                    End If

                    Dim verDescuento As String = ""
                    Dim p_dtt_catalogolistaprecios As DataTable = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("id_listaPrecio = " & p_doc_itemDocumento.a_int_id_listaprecio & " and id_catalogo=" & p_doc_itemDocumento.a_int_id_catalogo, "", "", samm_web.web.f_str_empresaActual)

                    ' First pass, for purchases: it walks the price lists of the document's client
                    ' third party. Only lists in the document's currency and marked for purchase
                    ' count. The first entry for this catalog with porcDto above 0 is stored, and
                    ' the outer loop then stops.
                    If p_doc_documentoLector.a_int_id_tipodocumento = samm_logica.enu_tipoDocumento.compra Then
                        Dim p_ter_sucursalCompra As New capadatos.samm_datos.ter_sucursal(p_doc_documentoLector.a_int_id_tercero_cliente, samm_web.web.f_str_empresaActual)
                        Dim p_str_listasPrecio As String = samm_logica.Miscelanea.f_str_campoToComas(capadatos.samm_datos.ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero in (" & p_doc_documentoLector.a_int_id_tercero_cliente & ")", "", "", ""), "id_listaprecio", ",")

                        If p_str_listasPrecio <> "" Then
                            For Each p_str_id_listaprecio As String In p_str_listasPrecio.Split(",")
                                ' EsNumero skips non-numeric pieces of the comma list before they
                                ' are used to load a price list.
                                If samm_logica.Miscelanea.EsNumero(p_str_id_listaprecio) Then
                                    Dim a_cat_listaPrecio As New capadatos.samm_datos.cat_listaPrecio(p_str_id_listaprecio, "01")

                                    If (a_cat_listaPrecio.a_int_id_moneda() = p_doc_documentoLector.a_int_id_moneda) And a_cat_listaPrecio.a_bol_paraCompra Then
                                        Dim dttListasPrecios As DataTable
                                        dttListasPrecios = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("active=1 and id_listaprecio=" & a_cat_listaPrecio.a_int_id & " and id_catalogo =" & p_str_idCatalogo, "", "id,porcDto", "01")
                                        For Each dtr_lista As DataRow In dttListasPrecios.Rows
                                            If Not IsDBNull(dtr_lista("porcDto")) Then
                                                If dtr_lista("porcDto") > 0 Then
                                                    verDescuento = dtr_lista("porcDto")
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                If verDescuento <> "" Then Exit For
                            Next
                        End If
                    End If

                    ' Discount from the purchase-price lookup for this document, catalog and
                    ' currency. A non-empty result is assigned to a_dbl_porcdto through Visual
                    ' Basic's implicit string-to-double conversion.
                    Dim p_str_descuento As String = samm_logica.Catalogo.dtt_preciosCompraXCatalogoDTO(p_doc_documentoLector.a_int_id, p_str_idCatalogo, p_doc_documentoLector.a_int_id_moneda)

                    If p_str_descuento <> "" Then
                        .a_dbl_porcdto = p_str_descuento
                    End If

                    Dim verListaPrecio As String = ""
                    ' Second pass, over the provider's price lists with the same currency and
                    ' purchase tests. It also captures the entry name. If the first pass already
                    ' set verDescuento, the Exit For after the first list ends this loop after one
                    ' list. Only that list can then replace the discount and supply a name.
                    If p_doc_documentoLector.a_int_id_tipodocumento = samm_logica.enu_tipoDocumento.compra Then
                        Dim p_ter_tercero As New capadatos.samm_datos.ter_tercero(p_doc_documentoLector.a_int_id_tercero_proveedor, samm_web.web.f_int_usuarioActual)
                        Dim p_str_listasPrecio As String = samm_logica.Miscelanea.f_str_campoToComas(capadatos.samm_datos.ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero in (" & p_ter_tercero.a_int_id & ")", "", "", ""), "id_listaprecio", ",")

                        If p_str_listasPrecio <> "" Then
                            For Each p_str_id_listaprecio As String In p_str_listasPrecio.Split(",")
                                If samm_logica.Miscelanea.EsNumero(p_str_id_listaprecio) Then
                                    Dim a_cat_listaPrecio As New capadatos.samm_datos.cat_listaPrecio(p_str_id_listaprecio, "01")
                                    If (a_cat_listaPrecio.a_int_id_moneda() = p_doc_documentoLector.a_int_id_moneda) And a_cat_listaPrecio.a_bol_paraCompra Then
                                        Dim dttListasPrecios As DataTable
                                        dttListasPrecios = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("active=1 and id_listaprecio=" & a_cat_listaPrecio.a_int_id & " and id_catalogo =" & p_str_idCatalogo, "", "id,porcDto,catalogo_listaPrecio", "01")
                                        For Each dtr_lista As DataRow In dttListasPrecios.Rows
                                            If Not IsDBNull(dtr_lista("porcDto")) Then
                                                If dtr_lista("porcDto") > 0 Then
                                                    verDescuento = dtr_lista("porcDto")
                                                    verListaPrecio = dtr_lista("catalogo_listaPrecio")
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                If verDescuento <> "" Then Exit For
                            Next
                        End If
                    End If
                    ' A discount found in either list pass overrides the value from the lookup
                    ' above. For example, a lookup value of 5 and a list porcDto of 8 give 8.
                    If verDescuento <> "" Then .a_dbl_porcdto = Convert.ToDouble(verDescuento)

                    ' The item text becomes the provider price list entry name only when the
                    ' second pass found a discounted entry.
                    If verListaPrecio <> "" Then .a_str_itemDocumento = verListaPrecio

                    ' The urgency flag is copied from the target document's subtype before saving.
                    .a_bol_esUrgente = p_doc_subtipoDocumento.a_bol_valUrgente
                    'guardar
                    p_str_error &= samm_logica.Documento.f_str_guardarItemDocumento(p_doc_itemDocumento, True, samm_web.web.f_str_licencia(True), samm_web.web.f_str_empresaActual("doc_itemdocumento"), samm_web.web.f_int_usuarioActual, True, 0, "")
                End With
            End If
        Next
        Return p_str_error
    End Function


    'Debido a la solicitud realizada por un cliente se incluye esta opcion
    'para que elija los catalogos que desea traer en algunos de los documentos
    Function f_str_insertarCatalogosCero() As String
        ' Same steps as f_str_insertarCatalogos, applied to the grid rows whose checkbox is not
        ' checked. s_mostrarCatalogos calls this right after binding when no earlier item was
        ' found. It returns the concatenated save errors, or "" when every save succeeded or no
        ' row qualified.
        Dim p_str_idCatalogo As Integer = 0
        Dim p_itd_numFilas As Integer = 0
        Dim p_str_error As String = ""
        Dim str_idCatalogosLector As String = ""
        ' The document id is read from both the query string and the raw URL, as in
        ' f_str_insertarCatalogos.
        Dim idDOcumentoLec As String = System.Web.HttpContext.Current.Request.QueryString("d")
        Dim p_doc_documentoLector As New capadatos.samm_datos.doc_documento(Split(Request.RawUrl, "d=")(1), samm_web.web.f_int_usuarioActual)
        Dim p_doc_subtipoDocumento As New capadatos.samm_datos.doc_subtipoDocumento(p_doc_documentoLector.a_int_id_subtipoDocumento, samm_web.web.f_int_usuarioActual)

        For Each gdr_fila As GridViewRow In grvCatalogos.Rows
            p_itd_numFilas = grvCatalogos.Rows.Count
            str_idCatalogosLector = ""
            ' This is the inverse of the checked test in f_str_insertarCatalogos, so a row is
            ' handled by exactly one of the two functions.
            If CType(gdr_fila.FindControl("chb_habilitar"), CheckBox).Checked = False Then
                str_idCatalogosLector &= "" & CType(gdr_fila.FindControl("lblId"), Label).Text & ","
                str_idCatalogosLector = str_idCatalogosLector.TrimEnd(",")
                ' The label text goes through the same append, trim and CInt steps, so "7" yields
                ' catalog 7.
                p_str_idCatalogo = CInt(str_idCatalogosLector)
                Dim p_doc_itemDocumento As New capadatos.samm_datos.doc_itemDocumento(samm_web.web.f_int_usuarioActual)
                Dim p_cat_catalogo As New capadatos.samm_datos.cat_catalogo(p_str_idCatalogo, samm_web.web.f_int_usuarioActual)

                With p_doc_itemDocumento
                    .a_int_id_catalogo = CInt(str_idCatalogosLector)
                    ' Type 3 catalogs take their quantity from the activity's estimated duration.
                    ' Others get 1.
                    If p_cat_catalogo.a_int_id_tipoCatalogo() = 3 Then
                        Dim p_Act_Catalogo_act As New capadatos.samm_datos.cat_catalogo_actividad(p_str_idCatalogo, -1)
                        .a_dbl_cantidadPlaneado = p_Act_Catalogo_act.a_dbl_duracionEstimada
                    Else
                        .a_dbl_cantidadPlaneado = 1
                    End If

                    .a_int_id_documento = CInt(idDOcumentoLec)
                    ' The parent item uses the same rule as the checked path: the current item
                    ' only when it has no catalog.
                    .a_int_id_itemDocumento_superior = f_int_itemSuperior()
                    .a_str_itemDocumento = p_cat_catalogo.a_str_catalogo
                    'cambio valor unitario por venta.
                    If p_doc_documentoLector.a_int_id_tipodocumento = samm_logica.enu_tipoDocumento.venta Then
                        .a_dbl_valorUnitarioPlaneado = p_cat_catalogo.a_dbl_precioVenta
                        .a_dbl_porciva = (New capadatos.samm_datos.gen_impuesto(p_cat_catalogo.a_int_id_impuesto, -1)).a_dbl_valor
                    End If
                    Dim verDescuento As String = ""
                    Dim p_dtt_catalogolistaprecios As DataTable = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("id_listaPrecio = " & p_doc_itemDocumento.a_int_id_listaprecio & " and id_catalogo=" & p_doc_itemDocumento.a_int_id_catalogo, "", "", samm_web.web.f_str_empresaActual)

                    ' First purchase pass over the client's price lists in the document currency.
                    ' It stops at the first entry with porcDto above 0.
                    If p_doc_documentoLector.a_int_id_tipodocumento = samm_logica.enu_tipoDocumento.compra Then
                        Dim p_ter_sucursalCompra As New capadatos.samm_datos.ter_sucursal(p_doc_documentoLector.a_int_id_tercero_cliente, samm_web.web.f_str_empresaActual)
                        Dim p_str_listasPrecio As String = samm_logica.Miscelanea.f_str_campoToComas(capadatos.samm_datos.ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero in (" & p_doc_documentoLector.a_int_id_tercero_cliente & ")", "", "", ""), "id_listaprecio", ",")

                        If p_str_listasPrecio <> "" Then
                            For Each p_str_id_listaprecio As String In p_str_listasPrecio.Split(",")
                                If samm_logica.Miscelanea.EsNumero(p_str_id_listaprecio) Then
                                    Dim a_cat_listaPrecio As New capadatos.samm_datos.cat_listaPrecio(p_str_id_listaprecio, "01")

                                    If (a_cat_listaPrecio.a_int_id_moneda() = p_doc_documentoLector.a_int_id_moneda) And a_cat_listaPrecio.a_bol_paraCompra Then
                                        Dim dttListasPrecios As DataTable
                                        dttListasPrecios = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("active=1 and id_listaprecio=" & a_cat_listaPrecio.a_int_id & " and id_catalogo =" & p_str_idCatalogo, "", "id,porcDto", "01")
                                        For Each dtr_lista As DataRow In dttListasPrecios.Rows
                                            If Not IsDBNull(dtr_lista("porcDto")) Then
                                                If dtr_lista("porcDto") > 0 Then
                                                    verDescuento = dtr_lista("porcDto")
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                If verDescuento <> "" Then Exit For
                            Next
                        End If
                    End If

                    ' Discount from the purchase-price lookup, assigned only when non-empty. A
                    ' list discount found below overrides it.
                    Dim p_str_descuento As String = samm_logica.Catalogo.dtt_preciosCompraXCatalogoDTO(p_doc_documentoLector.a_int_id, p_str_idCatalogo, p_doc_documentoLector.a_int_id_moneda)

                    If p_str_descuento <> "" Then
                        .a_dbl_porcdto = p_str_descuento
                    End If

                    Dim verListaPrecio As String = ""
                    ' Provider pass. When the client pass already found a discount, this pass
                    ' stops after the first list. When it finds a discounted entry, it also
                    ' supplies the entry name used as the item text.
                    If p_doc_documentoLector.a_int_id_tipodocumento = samm_logica.enu_tipoDocumento.compra Then
                        Dim p_ter_tercero As New capadatos.samm_datos.ter_tercero(p_doc_documentoLector.a_int_id_tercero_proveedor, samm_web.web.f_int_usuarioActual)
                        Dim p_str_listasPrecio As String = samm_logica.Miscelanea.f_str_campoToComas(capadatos.samm_datos.ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero in (" & p_ter_tercero.a_int_id & ")", "", "", ""), "id_listaprecio", ",")

                        If p_str_listasPrecio <> "" Then
                            For Each p_str_id_listaprecio As String In p_str_listasPrecio.Split(",")
                                If samm_logica.Miscelanea.EsNumero(p_str_id_listaprecio) Then
                                    Dim a_cat_listaPrecio As New capadatos.samm_datos.cat_listaPrecio(p_str_id_listaprecio, "01")
                                    If (a_cat_listaPrecio.a_int_id_moneda() = p_doc_documentoLector.a_int_id_moneda) And a_cat_listaPrecio.a_bol_paraCompra Then
                                        Dim dttListasPrecios As DataTable
                                        dttListasPrecios = capadatos.samm_datos.cat_catalogo_listaPrecio.f_dttcat_catalogo_listaPrecios("active=1 and id_listaprecio=" & a_cat_listaPrecio.a_int_id & " and id_catalogo =" & p_str_idCatalogo, "", "id,porcDto,catalogo_listaPrecio", "01")
                                        For Each dtr_lista As DataRow In dttListasPrecios.Rows
                                            If Not IsDBNull(dtr_lista("porcDto")) Then
                                                If dtr_lista("porcDto") > 0 Then
                                                    verDescuento = dtr_lista("porcDto")
                                                    verListaPrecio = dtr_lista("catalogo_listaPrecio")
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                If verDescuento <> "" Then Exit For
                            Next
                        End If
                    End If

                    ' The list discount takes precedence over the lookup value.
                    If verDescuento <> "" Then .a_dbl_porcdto = Convert.ToDouble(verDescuento)

                    ' The entry name replaces the catalog name only when the provider pass found
                    ' one.
                    If verListaPrecio <> "" Then .a_str_itemDocumento = verListaPrecio

                    ' The urgency flag comes from the target subtype. Errors from each save are
                    ' appended to the returned text.
                    .a_bol_esUrgente = p_doc_subtipoDocumento.a_bol_valUrgente
                    'guardar
                    p_str_error &= samm_logica.Documento.f_str_guardarItemDocumento(p_doc_itemDocumento, True, samm_web.web.f_str_licencia(True), samm_web.web.f_str_empresaActual("doc_itemdocumento"), samm_web.web.f_int_usuarioActual, True, 0, "")
                End With
            End If
        Next
        ' An empty return tells s_mostrarCatalogos to hide the popup. Any other text is shown in
        ' lblMensaje.
        Return p_str_error
    End Function
End Class
