' Shows the items of one document as an indented tree in grd_items, with amounts in the document's
' currency, links to each item's parent and suggested documents, per-item attachments and document
' totals in the footer. s_enlazar loads the document and its subtype, then s_enlazarDetalle copies
' the items into a string table through the recursive s_estructuraItemDocumento and binds it.
' After binding, s_permisoVerCostosYValores and then s_mostrarCheck decide which columns show,
' from role permissions, subtype flags and a column list saved per page. bti_aceptar_Click saves
' the columns the user ticks in chbValores under the same preference key that s_mostrarCheck
' reads.
Imports samm_web
Partial Class controles_doc_inc_detalle
    Inherits Componente

#Region "Propiedades"
    ''' <summary>
    ''' Objeto solicitud asociado
    ''' </summary>
    ''' <remarks></remarks>
    Private m_dtt_tableFinal As DataTable
    ''' <summary>
    ''' Set only by s_enlazar, and only for a positive record id. The footer, s_mostrarCheck and
    ''' s_permisoVerCostosYValores read it, so they depend on s_enlazar having run in the same
    ''' request; unlike the ViewState properties below, plain fields start empty on each request.
    ''' </summary>
    Private m_obj_documento As capadatos.samm_datos.doc_documento
    ''' <summary>
    ''' Its a_bol_mostrarValoresEjecutados and a_bol_verIncoterm flags decide which grid columns and
    ''' checkbox entries s_mostrarCheck drops.
    ''' </summary>
    Private t_obj_subTipoDocumento As capadatos.samm_datos.doc_subtipoDocumento
#End Region

#Region "Constantes"
    ''' <summary>
    ''' Grid column indexes. INT_COLUMNA_VALORUNI is also the value of the unit-value checkbox
    ''' entry, because each entry's value equals the index of the column it controls.
    ''' </summary>
    Const INT_COLUMNA_VALORPLA As Integer = 5
    Const INT_COLUMNA_VALOREJE As Integer = 6
    Const INT_COLUMNA_COSTOPLA As Integer = 7
    Const INT_COLUMNA_COSTOEJE As Integer = 8
    Const INT_COLUMNA_VALORUNI As Integer = 16
#End Region

    ''' <summary>
    ''' Objeto que representa la sesión actual
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    ''' <summary>
    ''' Objeto que se utiliza para establecer un lock sobre la aplicación
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected ReadOnly Property ApplicationInstance() As HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    Private Property m_int_ingresos() As Integer
        Get
            ' CType of a ViewState entry that was never set gives 0, so a read before any write
            ' returns 0.
            Return CType(ViewState("m_int_ingresos"), Integer)
        End Get
        Set(ByVal value As Integer)
            ViewState("m_int_ingresos") = value
        End Set
    End Property

    Private Property a_obj_moneda() As capadatos.samm_datos.gen_moneda
        Get
            ' Kept in ViewState so it survives postbacks; each call to f_str_AgregarformatoMoneda
            ' and the footer branch replace it with a freshly loaded currency.
            Return CType(ViewState("a_obj_moneda"), capadatos.samm_datos.gen_moneda)
        End Get
        Set(ByVal value As capadatos.samm_datos.gen_moneda)
            ViewState("a_obj_moneda") = value
        End Set
    End Property

    ''' <summary>
    ''' Genera una cadena de caracteres que representa un número en formato moneda
    ''' </summary>
    ''' <param name="a_str_valor">Cadena de caracteres con el número a formatear</param>
    ''' <param name="p_int_numero_digitos">Número de digitos a mostrar</param>
    ''' <returns>Cadena con el número que representa el valor en formato moneda</returns>
    ''' <remarks></remarks>
    Private Function f_str_AgregarformatoMoneda(ByRef a_str_valor As String, ByVal p_int_numero_digitos As Integer) As String
        Dim a_str_cadena As String = ""

        ' The document and its currency are loaded again on every call, so every formatted cell
        ' and footer total reads the database.
        Dim obj_documento = New capadatos.samm_datos.doc_documento(a_int_idRegistro, web.f_int_usuarioActual())
        Me.a_obj_moneda = New capadatos.samm_datos.gen_moneda(obj_documento.a_int_id_moneda, web.f_int_usuarioActual())

        ' FormatCurrency uses the current culture's currency pattern with the given number of
        ' decimals. The first character of its output is dropped and the currency abbreviation is
        ' put in front. For example, 1234.5 with 2 digits in a culture that prints "$1,234.50"
        ' becomes the abbreviation, a space and "1,234.50".
        Dim moneda As String = FormatCurrency(a_str_valor, p_int_numero_digitos)
        a_str_cadena = moneda.Substring(1)
        a_str_cadena = Me.a_obj_moneda.a_str_abreviatura + " " + a_str_cadena

        Return a_str_cadena
    End Function

#Region "Eventos"

    ''' <summary>
    ''' Actualiza los datos generales de la Politica
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub s_enlazar(ByVal p_id As Integer)
        ' The base call comes first because the check below reads a_int_idRegistro. For an id of
        ' zero or less nothing is loaded and the grid stays unbound.
        MyBase.s_enlazar(p_id)
        If Me.a_int_idRegistro > 0 Then

            m_obj_documento = New capadatos.samm_datos.doc_documento(Me.a_int_idRegistro, web.f_int_usuarioActual())
            t_obj_subTipoDocumento = New capadatos.samm_datos.doc_subtipoDocumento(m_obj_documento.a_int_id_subtipoDocumento, web.f_int_usuarioActual())
            ' Needs both fields above to be set, since the footer and the column logic read them
            ' during and after binding.
            s_enlazarDetalle()
        End If
    End Sub

    ''' <summary>
    ''' Enlaza los items de documento del documento actual
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub s_enlazarDetalle()
        Dim lbl_uso_datos As Label
        Dim lbl_documentoOrigen As Label

        ' The order of this column list matters, because s_estructuraItemDocumento formats as
        ' currency the columns from totalPlaneado (the eleventh) up to the last three.
        Dim m_dtt_items = capadatos.samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & a_int_idRegistro, "id,cat_catalogo_codigoInventario", "id,doc_incoterm_incoterm,cat_catalogo_catalogo_codigo,id_catalogo,id_itemDocumento_superior,cat_catalogo_codigoInventario,itemDocumento,detalle,cantidadPlaneado,cantidadEjecutado,totalPlaneado,totalEjecutado,costoPlaneado,costoEjecutado,IVAplaneado, dtoplaneado, VALORUNITARIOplaneado, SUBTOTALplaneado, COSTOejecutado, subtotalPlaneado,subtotalEjecutado,dtoPlaneado ,dtoEjecutado,ivaPlaneado,ivaEjecutado,doc_itemDocumento_padre_id_documento,id_documento,cantAuxiliar", web.f_str_empresaActual("doc_itemdocumento"))

        ' Every column is copied by name but typed as String, so the table can hold currency text
        ' and indentation prefixes, and the grid still binds by the same column names.
        m_dtt_tableFinal = New DataTable
        m_dtt_tableFinal.TableName = m_dtt_items.TableName
        For Each obj_DataColumn As DataColumn In m_dtt_items.Columns
            m_dtt_tableFinal.Columns.Add(obj_DataColumn.ColumnName, GetType(String))
        Next
        ' Starts at superior id 0 with no prefix, so only items with a superior id of 0 are roots.
        ' An item whose superior id matches no loaded item is never added.
        s_estructuraItemDocumento(m_dtt_items, 0, "")
        grd_items.DataSource = m_dtt_tableFinal
        grd_items.DataBind()

        If m_dtt_items.Rows.Count > 0 Then
            ' i walks m_dtt_tableFinal in step with the grid rows, pairing each grid row with the
            ' table row at the same position.
            Dim i As Integer = 0
            For Each ROW As GridViewRow In grd_items.Rows
                ' Grid rows come in tree order: take the item of this row, not the i-th loaded item.
                Dim fila As DataRow = m_dtt_items.Select("id=" & m_dtt_tableFinal.Rows(i)("id"))(0)
                Dim t_str_docOrigen As String = ""

                Dim t_str_docSugerido As String = ""


                ' A positive parent document id produces a link to the form page named by that
                ' document type's code, with the HTML-encoded prefix and the number as its text.
                If fila.Item("doc_itemDocumento_padre_id_documento") > 0 Then
                    Dim obj_documento As capadatos.samm_datos.doc_documento = New capadatos.samm_datos.doc_documento(CInt(fila.Item("doc_itemDocumento_padre_id_documento")), web.f_int_usuarioActual())
                    If obj_documento.a_int_id_tipodocumento() > 0 Then
                        Dim obj_tipoDocumento As capadatos.samm_datos.doc_tipoDocumento = New capadatos.samm_datos.doc_tipoDocumento(obj_documento.a_int_id_tipodocumento, -1)
                        t_str_docOrigen &= "<a href=""../../forms/doc/" + obj_tipoDocumento.a_str_tipoDocumento_codigo + ".aspx?id=" & obj_documento.a_int_id & """ target=""_blank"">" & HttpUtility.HtmlEncode(New capadatos.samm_datos.doc_documento(obj_documento.a_int_id, -1).a_str_prefijo) & " - " & New capadatos.samm_datos.doc_documento(obj_documento.a_int_id, -1).a_int_documento_numero & "</a><br />"
                    End If

                End If

                ' Only the first active pending record of the item is used, so at most one
                ' suggested link is built.
                If fila.Item("id_documento") > 0 Then
                    'Recorrer los items de pendienteDocumento, para obtener los documentos pendientes que se encuentran en estado pendiente=1
                    Dim docSig As DataTable = capadatos.samm_datos.doc_pendienteDocumento_doc_itemDocumento.f_dttdoc_pendienteDocumento_doc_itemDocumentos("active = 1 and id_itemDocumento = " & fila.Item("id"), "", "", web.f_str_empresaActual())

                    If docSig.Rows.Count > 0 Then
                        Dim docSugerido As Integer = CInt(docSig.Rows(0).Item("doc_pendienteDocumento_id_documento"))
                        Dim t_obj_documento As capadatos.samm_datos.doc_documento = New capadatos.samm_datos.doc_documento(docSugerido, web.f_int_usuarioActual())
                        If t_obj_documento.a_int_id_tipodocumento() > 0 Then
                            Dim obj_tipoDocumento As capadatos.samm_datos.doc_tipoDocumento = New capadatos.samm_datos.doc_tipoDocumento(t_obj_documento.a_int_id_tipodocumento, -1)
                            t_str_docSugerido &= "<a href=""../../forms/doc/" + obj_tipoDocumento.a_str_tipoDocumento_codigo + ".aspx?id=" & t_obj_documento.a_int_id & """ target=""_blank"">" & HttpUtility.HtmlEncode(t_obj_documento.a_str_prefijo) & " - " & t_obj_documento.a_int_documento_numero & "</a><br />"
                        End If
                    End If
                End If

                lbl_uso_datos = CType(ROW.FindControl("lbl_uso_datos"), Label)
                lbl_documentoOrigen = CType(ROW.FindControl("lbl_documentoOrigen"), Label)

                ' The click popup always shows both headings; a heading with no link is followed
                ' by empty text. A double click hides it.
                lbl_documentoOrigen.Attributes("onclick") = "javascript:s_mostrarBocadillo(event,'" & "Doc Padre:" & t_str_docOrigen & " <br> Sugerido de: " & t_str_docSugerido & " ')"
                lbl_documentoOrigen.Attributes("ondblclick") = "javascript:ocultar_bocadillo();"

                i += 1
            Next
        End If
        ' Order matters: s_mostrarCheck runs last and sets visibility again for the columns it
        ' covers, so its result wins over the permission settings for those indexes.
        s_permisoVerCostosYValores()
        s_mostrarCheck()
    End Sub

    'Configura los check box con su respectivo texto, borrando el span
    Private Sub s_mostrarCheck()
        ' Permissions come from the current role, and are checked per document type with the
        ' action names "verValores" and "verCosto".
        Dim seguridad As samm_logica.Seguridad = New samm_logica.Seguridad
        seguridad.s_setPermisos(CInt(samm_web.web.f_str_rolActual))

        Dim listaItemsDescartar = New List(Of Integer)

        ' Entries get values 0 to 17 in grid column order. bti_aceptar_Click finds each column's
        ' entry by that value, so the value must match the column index.
        chbValores.Items.Clear()
        Dim i As Integer = 0
        Dim t_lit_item As ListItem

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "cat_reemplazo_cat_catalogo_repuesto_1_codigoInventario"), 0)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "cat_catalogo_catalogo_codigo"), 1)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_itemdocumento"), 2)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_metadata", "doc_incoterm_incoterm"), 3)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_cantidadplaneado"), 4)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_cantidadejecutado"), 5)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_totalplaneado"), 6)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_totalejecutado"), 7)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_costoplaneado"), 8)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_costoejecutado"), 9)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_ivaplaneado"), 10)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_ivaejecutado"), 11)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_subtotalplaneado"), 12)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_subtotalejecutado"), 13)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_documento_descuentoplaneado"), 14)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_documento_descuentoejecutado"), 15)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "dis_evento_catalogo_valorunitario"), INT_COLUMNA_VALORUNI)
        chbValores.Items.Add(t_lit_item)

        t_lit_item = New ListItem(samm_web.web.f_str_textoDesdeArchivoRecurso("res_campoGrilla", "doc_itemdocumento_cantAuxiliar"), 17)
        chbValores.Items.Add(t_lit_item)

        'configura los permisos para los valores que puede ver el usuario
        If seguridad.f_bol_tienePermisoItemDocumento(CType(m_obj_documento.a_int_id_tipodocumento, samm_logica.enu_tipoDocumento), "verValores") Then
            ' Entries are hidden with a style instead of being removed, so they stay in the list
            ' and keep their positions.
            chbValores.Items(2).Attributes.Add("style", "display:block")
            chbValores.Items(3).Attributes.Add("style", "display:block")
        Else
            chbValores.Items(2).Attributes.Add("style", "display:none")
            chbValores.Items(3).Attributes.Add("style", "display:none")
        End If

        'configura los permisos para los costos que puede ver el usuario
        If seguridad.f_bol_tienePermisoItemDocumento(CType(m_obj_documento.a_int_id_tipodocumento, samm_logica.enu_tipoDocumento), "verCosto") Then
            chbValores.Items(6).Attributes.Add("style", "display:block")
            chbValores.Items(7).Attributes.Add("style", "display:block")
        Else
            chbValores.Items(6).Attributes.Add("style", "display:none")
            chbValores.Items(7).Attributes.Add("style", "display:none")
        End If
        ' Type of the current record, loaded again from the database.
        Dim int_tipoDocumento = New capadatos.samm_datos.doc_documento(Me.a_int_idRegistro, web.f_int_usuarioActual()).a_int_id_tipodocumento
        ' Only work orders keep item 17.
        If int_tipoDocumento <> samm_logica.enu_tipoDocumento.ordenTrabajo Then
            listaItemsDescartar.Add(17)
        End If

        If t_obj_subTipoDocumento.a_bol_mostrarValoresEjecutados = False Then
            ' The odd values 5 to 15 are the executed-quantity, total, cost, VAT, subtotal and
            ' discount entries, all dropped together when the subtype hides executed values.
            listaItemsDescartar.AddRange(New Integer() {15, 13, 11, 9, 7, 5})
        End If

        'configurar el incoterm   
        If t_obj_subTipoDocumento.a_bol_verIncoterm = False Then
            listaItemsDescartar.Add(3)
        End If

        Dim columnasVisibles As String()


        ' The key uses the last URL segment without its extension. A path ending in
        ' "/forms/doc/abc.aspx" gives "GrdDefectoItemsDoc_abc", so each page that hosts the
        ' control keeps its own column choice. bti_aceptar_Click builds the key the same way.
        Dim nombrePaginaArray As String() = HttpContext.Current.Request.Url.AbsolutePath.Split("/")
        Dim nombrePagina As String() = nombrePaginaArray(nombrePaginaArray.Length - 1).Split(".")
        Dim CodigoPref As String = samm_logica.enu_preferencias.GrdDefectoItemsDoc.ToString() & "_" & nombrePagina(0)

        Dim PrefPersonalizada As Boolean = False
        Dim columnas As String

        ' Read as a comma-separated list of entry values, in the same form bti_aceptar_Click
        ' saves.
        columnas = samm_web.web.f_str_leerPreferencia(CodigoPref)

        ' An empty preference splits into one empty string; the checks below treat that as no
        ' saved choice.
        columnasVisibles = columnas.Split(",")


        ' A saved preference counts as custom when at least one saved value is not in the discard list.
        If (columnasVisibles.Length <> 1 OrElse Not String.IsNullOrEmpty(columnasVisibles(0))) Then
            For Each columnavisible As String In columnasVisibles
                ' A saved piece that is not a whole number makes CType throw here.
                If Not listaItemsDescartar.Contains(CType(columnavisible, Integer)) Then
                    PrefPersonalizada = True
                    Exit For
                End If
            Next
        End If

        ' Default path: every column not in the discard list is shown. For a document that is not
        ' a work order, whose subtype hides executed values and incoterm, the list is {17, 15, 13,
        ' 11, 9, 7, 5, 3}. Columns 0, 1, 2, 4, 6, 8 and so on are shown, and nothing is ticked.
        If Not PrefPersonalizada OrElse (columnasVisibles.Length = 1 AndAlso String.IsNullOrEmpty(columnasVisibles(0))) Then
            For i = 0 To chbValores.Items.Count
                grd_items.Columns(i).Visible = Not listaItemsDescartar.Contains(i)
            Next
        Else
            ' Custom path: a column shows only when it is both allowed and in the saved list, and
            ' its checkbox is ticked to match. The last two grid columns are outside this loop.
            For i = 0 To grd_items.Columns.Count - 3
                If Not listaItemsDescartar.Contains(i) AndAlso Array.IndexOf(columnasVisibles, i.ToString) > -1 Then

                    chbValores.Items(i).Selected = True
                    grd_items.Columns(i).Visible = True
                Else
                    grd_items.Columns(i).Visible = False
                    chbValores.Items(i).Selected = False
                End If
            Next i
            'Se visualiza la columna de valor unitario
            grd_items.Columns(chbValores.Items.FindByValue(CStr(INT_COLUMNA_VALORUNI)).Value).Visible = True
        End If


        ' Runs after the grid columns are set, so discarded columns stay hidden and their entries
        ' are no longer offered.
        For Each numero As Integer In listaItemsDescartar
            chbValores.Items.RemoveAt(numero)
        Next

    End Sub


    ''' <summary>
    ''' Depth-first walk: each item is added right after its parent, before its parent's next
    ''' sibling, and siblings keep the loaded table's order. For root A with child B, and B with
    ''' child C, the rows come out A, B, C. B carries one samm_logica.Miscelanea.f_str_espacios(3)
    ''' prefix in itemDocumento and C carries two.
    ''' </summary>
    Private Sub s_estructuraItemDocumento(ByVal p_dtt_items As DataTable, ByVal p_int_idSuperior As Integer, ByVal p_str_tab As String)
        Dim dtr_nuevaFila As DataRow
        '------------------------------
        'Hacer una tabla intermedia para concatenar el item con la cantidad de espacios correspondiente al nivel que tiene el mismo.
        Dim m_dvw_filtro As New DataView(p_dtt_items, "id_itemDocumento_superior=" & p_int_idSuperior, "", DataViewRowState.CurrentRows)
        Dim m_dtt_tablaIntermedia As DataTable = m_dvw_filtro.ToTable
        '------------------------------
        Dim intDecimales As Integer = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalDigits()
        For Each m_dtw_fila As DataRow In m_dtt_tablaIntermedia.Rows
            dtr_nuevaFila = m_dtt_tableFinal.NewRow
            Dim intCamposFormatear As Integer = 0

            For Each m_dataColumn As DataColumn In m_dtt_tablaIntermedia.Columns
                ' The amounts, from the eleventh column (index 10, totalPlaneado) up to the last
                ' three, go through currency formatting; the two quantities before them and the
                ' parent document, document and auxiliary quantity after them do not. The column
                ' order of the query result therefore decides which fields appear as money.
                If intCamposFormatear >= 10 AndAlso intCamposFormatear < m_dtt_tablaIntermedia.Columns.Count - 3 Then
                    dtr_nuevaFila(m_dataColumn.ColumnName) = f_str_AgregarformatoMoneda(m_dtw_fila(m_dataColumn.ColumnName), intDecimales)
                Else
                    dtr_nuevaFila(m_dataColumn.ColumnName) = m_dtw_fila(m_dataColumn.ColumnName)
                End If
                intCamposFormatear += 1
            Next
            ' The indentation is added after the copy, so only the item text shows the tree depth.
            dtr_nuevaFila.Item("itemDocumento") = p_str_tab & dtr_nuevaFila.Item("itemDocumento")
            m_dtt_tableFinal.Rows.Add(dtr_nuevaFila)
            ' The full item table is passed down at each level; the filter by superior id picks
            ' the children of this row.
            s_estructuraItemDocumento(p_dtt_items, CInt(m_dtw_fila("id")), p_str_tab & samm_logica.Miscelanea.f_str_espacios(3))
        Next
    End Sub
    ''' <summary>
    ''' Función que dibuja los adjuntos de los items del documento
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub grd_items_DataBound(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd_items.DataBound
        Dim adj_temp As samm_controles.adjunto
        'Recorre cada item dibujando los adjuntos del mismo
        Dim obj_item As capadatos.samm_datos.doc_itemDocumento = Nothing
        ' Runs once after the whole grid is bound. Each row's attachments control is pointed at
        ' the item whose id the row's lbl_id label shows, then bound with the document's record
        ' id.
        For Each row As GridViewRow In grd_items.Rows
            obj_item = New capadatos.samm_datos.doc_itemDocumento(CType(CType(row.FindControl("lbl_id"), Label).Text, Integer), -1)
            adj_temp = CType(row.FindControl("adjuntos"), samm_controles.adjunto)
            adj_temp.str_nombre_tabla = "doc_itemDocumento"
            adj_temp.int_id_documento = obj_item.a_int_id
            adj_temp.str_tabla = "doc_itemDocumento"
            adj_temp.s_enlazar(Me.a_int_idRegistro)
        Next
    End Sub

    ''' <summary>
    ''' Fucion que adiciona un renglon en la tabla solicitud
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub grd_items_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grd_items.RowDataBound
        Dim lbl_temp As Label
        ' Footer totals come from the document object, not from summing the rows, and they use
        ' m_obj_documento, which s_enlazar sets before binding.
        If e.Row.RowType = DataControlRowType.Footer Then
            Dim obj_documento As capadatos.samm_datos.doc_documento = New capadatos.samm_datos.doc_documento(Me.a_int_idRegistro, web.f_int_usuarioActual())
            Me.a_obj_moneda = New capadatos.samm_datos.gen_moneda(obj_documento.a_int_id_moneda, web.f_int_usuarioActual())
            Dim currencyDigits = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalDigits()

            lbl_temp = CType(e.Row.FindControl("lbl_TOTTotalPlaneado"), Label)
            lbl_temp.Text = Me.f_str_AgregarformatoMoneda(m_obj_documento.a_dbl_totalPlaneado, currencyDigits)

            lbl_temp = CType(e.Row.FindControl("lbl_TOTcostoPlaneado"), Label)
            lbl_temp.Text = Me.f_str_AgregarformatoMoneda(m_obj_documento.a_dbl_costoPlaneado, currencyDigits)

            lbl_temp = CType(e.Row.FindControl("lbl_TOTTotalEjecutado"), Label)
            lbl_temp.Text = Me.f_str_AgregarformatoMoneda(m_obj_documento.a_dbl_total, currencyDigits)

            lbl_temp = CType(e.Row.FindControl("lbl_TOTcostoEjecutado"), Label)
            lbl_temp.Text = Me.f_str_AgregarformatoMoneda(m_obj_documento.a_dbl_costo, currencyDigits)

            lbl_temp = CType(e.Row.FindControl("lbl_TOTIvaPlaneado"), Label)
            lbl_temp.Text = Me.f_str_AgregarformatoMoneda(m_obj_documento.a_dbl_ivaPlaneado, currencyDigits)

        End If
        ' When the last ';'-separated part of the item text is longer than 20 characters, it is
        ' cut to 20 and the full part goes to the tooltip. "A;B;" followed by 25 characters keeps
        ' "A;B;" plus the first 20. Text without ';' is cut as a whole, since LastIndexOf gives -1
        ' and the kept prefix is empty.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim lbl_item As Label = CType(e.Row.FindControl("lbl_item"), Label)
            If lbl_item.Text.Split(";")(lbl_item.Text.Split(";").Length - 1).Length > 20 Then
                lbl_item.ToolTip = lbl_item.Text.Split(";")(lbl_item.Text.Split(";").Length - 1)
                lbl_item.Text = lbl_item.Text.Substring(0, lbl_item.Text.LastIndexOf(";") + 1) + Left(lbl_item.Text.Split(";")(lbl_item.Text.Split(";").Length - 1), 20)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Muestra lo que puede ver el usuario de la tabla de valores en tabla soportes solicitud.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub s_permisoVerCostosYValores()
        ' Columns 7 and 8 follow "verCosto" and columns 5 and 6 follow "verValores".
        ' s_mostrarCheck runs afterwards and can change the same columns.
        Dim seguridad = New samm_logica.Seguridad
        seguridad.s_setPermisos(CInt(samm_web.web.f_str_rolActual))
        'configura los permisos para los costos que puede ver el usuario
        If seguridad.f_bol_tienePermisoItemDocumento(CType(m_obj_documento.a_int_id_tipodocumento, samm_logica.enu_tipoDocumento), "verCosto") Then
            grd_items.Columns(INT_COLUMNA_COSTOEJE).Visible = True
            grd_items.Columns(INT_COLUMNA_COSTOPLA).Visible = True
        Else
            grd_items.Columns(INT_COLUMNA_COSTOEJE).Visible = False
            grd_items.Columns(INT_COLUMNA_COSTOPLA).Visible = False
        End If

        'configura los permisos para los valores que puede ver el usuario
        If seguridad.f_bol_tienePermisoItemDocumento(CType(m_obj_documento.a_int_id_tipodocumento, samm_logica.enu_tipoDocumento), "verValores") Then
            grd_items.Columns(INT_COLUMNA_VALOREJE).Visible = True
            grd_items.Columns(INT_COLUMNA_VALORPLA).Visible = True
        Else
            grd_items.Columns(INT_COLUMNA_VALOREJE).Visible = False
            grd_items.Columns(INT_COLUMNA_VALORPLA).Visible = False
        End If
    End Sub

    Protected Sub bti_aceptar_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles bti_aceptar.Click
        Dim t_lst_columnasMostrar As New List(Of String)


        'hace visible y oculta las columnas del grid de acuerdo a las columnas marcadas
        Dim i As Integer
        ' Covers every grid column except the last two. A column whose entry was removed from
        ' chbValores finds no item and is hidden.
        For i = 0 To grd_items.Columns.Count - 3
            Dim lit_item As ListItem = chbValores.Items.FindByValue(i)


            If lit_item IsNot Nothing AndAlso lit_item.Selected = True Then
                grd_items.Columns(i).Visible = True
                t_lst_columnasMostrar.Add(lit_item.Value)
            Else
                grd_items.Columns(i).Visible = False
            End If
        Next i

        ' With nothing ticked, the columns from 0 up to the entry count are shown and an empty
        ' list is saved, which s_mostrarCheck reads as no saved choice.
        If t_lst_columnasMostrar.Count = 0 Then
            For i = 0 To chbValores.Items.Count
                grd_items.Columns(i).Visible = True
            Next
        Else
            'la columna de valor unitario siempre debe ser visible
            grd_items.Columns(chbValores.Items.FindByValue(CStr(INT_COLUMNA_VALORUNI)).Value).Visible = True
        End If

        Dim nombrePaginaArray As String() = HttpContext.Current.Request.Url.AbsolutePath.Split("/")
        Dim nombrePagina As String() = nombrePaginaArray(nombrePaginaArray.Length - 1).Split(".")
        Dim CodigoPref As String = samm_logica.enu_preferencias.GrdDefectoItemsDoc.ToString() & "_" & nombrePagina(0)

        ' Saves the ticked values as comma-separated text, e.g. "0,2,4,16", under the same
        ' page-based key that s_mostrarCheck reads.
        samm_web.web.s_guardarPreferencia(CodigoPref, String.Join(",", t_lst_columnasMostrar.ToArray()))
        Page.Session("preferencias") = Nothing
    End Sub

#End Region

End Class
