Namespace capadatos.samm_datos
    ''' <summary>
    ''' Holds one third-party row as auto-implemented properties. Every class in this namespace
    ''' carries its own Serializable attribute because that attribute is not inherited from a base
    ''' class. Integer fields default to 0, Booleans to False and Strings to Nothing until set.
    ''' </summary>
    <Serializable()> Public Class ter_tercero
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        ''' <summary>
        ''' Passes the id and the user object on to the base constructor.
        ''' Documento.f_str_guardarItemDocumento shows how these classes treat the id: an a_int_id
        ''' of 0 is inserted, and any other value is updated.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_bol_esCliente As Boolean
        ''' <summary>
        ''' enu_estadoTercero in samm_logica numbers the states as 1 for activo and 2 for inactivo.
        ''' 0 is not a member, so a value of 0 in this field matches neither state.
        ''' </summary>
        Public Property a_int_id_estadoTercero As Integer
        Public Property a_int_id_naturalezaTercero As Integer
        Public Property a_int_id_zona As Integer
        Public Property a_str_direccion As String
        Public Property a_str_tercero As String
        ''' <summary>
        ''' Tercero.f_str_nitExistente compares this value with tercero_nit of the other active rows
        ''' of the same eid and returns a message when one matches. A caller that checks it before
        ''' saving keeps NITs unique per company.
        ''' </summary>
        Public Property a_str_tercero_nit As String
        Public Property a_str_tercero_codigo As String
        Public Property a_str_contacto As String
        Public Property a_str_telefono As String
        Public Property a_str_clasificacion As String
        Public Property a_str_email As String
        Public Property a_str_fax As String
    End Class

    ''' <summary>
    ''' Branch row with its own code, contact and address fields. a_int_id_tercero is an Integer id,
    ''' and a_int_id_zona has the same form as the zone field of ter_tercero.
    ''' </summary>
    <Serializable()> Public Class ter_sucursal
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_int_id_tercero As Integer
        Public Property a_int_id_zona As Integer
        Public Property a_str_contacto As String
        Public Property a_str_Direccion As String
        Public Property a_str_Email As String
        Public Property a_str_Fax As String
        Public Property a_str_sucursal As String
        Public Property a_str_sucursal_codigo As String
        Public Property a_str_telefono As String
    End Class

    ''' <summary>
    ''' Query-only class with no constructors or properties of its own.
    ''' Catalogo.dtt_preciosCompraXCatalogoDTO joins the same table on id_tercero and id_listaprecio
    ''' to reach a supplier's price lists.
    ''' </summary>
    <Serializable()> Public Class ter_tercero_listaprecio
        Inherits tablas

        ''' <summary>
        ''' Each shared f_dtt... function in this namespace has this shape: a fixed table name, then
        ''' the caller's filter, order, fields and eid in that order. Renaming a table means
        ''' changing the string literal here.
        ''' </summary>
        Public Shared Function f_dttter_tercero_listaprecios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("ter_tercero_listaprecio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    ''' <summary>
    ''' Aplicacion.f_str_parametroGeneral reads the valor column of this table by config, modulo and
    ''' eid, taking the lowest id among active rows. Duplicate keys are therefore allowed, but only
    ''' the first is seen.
    ''' </summary>
    <Serializable()> Public Class gen_config
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Shared Function f_dttgen_configes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("gen_config", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        Public Property a_str_modulo As String
        Public Property a_str_config As String
        Public Property a_str_valor As String
    End Class

    <Serializable()> Public Class gen_familia
        Inherits tablas

        Public Shared Function f_dttgen_familias(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("gen_familia", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    ''' <summary>
    ''' doc_documento and cat_listaPrecio each hold an Integer a_int_id_moneda. The
    ''' purchase-discount query in Catalogo matches a price list's id_moneda with the currency id it
    ''' is given.
    ''' </summary>
    <Serializable()> Public Class gen_moneda
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_str_abreviatura As String
    End Class

    ''' <summary>
    ''' The item totals in Documento take their tax rate from doc_itemDocumento.a_dbl_porciva, not
    ''' from this value.
    ''' </summary>
    <Serializable()> Public Class gen_impuesto
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_dbl_valor As Double
    End Class

    ''' <summary>
    ''' Base for cat_catalogo_equipo, cat_catalogo_repuesto and cat_catalogo_actividad, which
    ''' inherit every property below and add their own. Catalogo.f_str_validarCodigo reports a clash
    ''' when another active row of the same eid already uses a_str_catalogo_codigo. It excludes the
    ''' row's own id, so an edit keeps its code.
    ''' </summary>
    <Serializable()> Public Class cat_catalogo
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Shared Function f_dttcat_catalogos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("cat_catalogo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        Public Property a_str_catalogo As String
        Public Property a_str_catalogo_codigo As String
        Public Property a_str_codigoInventario As String
        Public Property a_dbl_precioVenta As Double
        Public Property a_bol_esNacional As Boolean
        Public Property a_int_id_familia As Integer
        ''' <summary>
        ''' samm_logica.enu_subTipoCatalogo names the values 1, 3 and 5 after the three subclasses
        ''' below. This field is a plain Integer, so other numbers are not rejected here.
        ''' </summary>
        Public Property a_int_id_subTipoCatalogo As Integer
        Public Property a_int_id_tipoCatalogo As Integer
        Public Property a_int_id_impuesto As Integer
    End Class

    ''' <summary>
    ''' Both constructors pass straight to cat_catalogo, so this class differs from its base only by
    ''' a_str_catalogo_equipo.
    ''' </summary>
    <Serializable()> Public Class cat_catalogo_equipo
        Inherits cat_catalogo

        Public Sub New(ByVal p_obj_usuario As Object)
            MyBase.New(p_obj_usuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_str_catalogo_equipo As String
    End Class

    <Serializable()> Public Class cat_catalogo_repuesto
        Inherits cat_catalogo

        Public Sub New(ByVal p_obj_usuario As Object)
            MyBase.New(p_obj_usuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_str_catalogo_repuesto As String
        Public Property a_int_id_marca As Integer
        Public Property a_bol_vigente As Boolean
    End Class

    <Serializable()> Public Class cat_catalogo_actividad
        Inherits cat_catalogo

        Public Sub New(ByVal p_obj_usuario As Object)
            MyBase.New(p_obj_usuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_str_catalogo_actividad As String
        Public Property a_dbl_duracionEstimada As Double
    End Class

    ''' <summary>
    ''' Catalogo.dtt_preciosCompraXCatalogoDTO considers only lists whose paracompra is true and
    ''' whose id_moneda equals the currency it is given. a_bol_paraCompra and a_int_id_moneda hold
    ''' those two values.
    ''' </summary>
    <Serializable()> Public Class cat_listaPrecio
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_int_id_moneda As Integer
        Public Property a_bol_paraCompra As Boolean
    End Class

    ''' <summary>
    ''' Query-only link between catalogue items and price lists. The purchase-discount query reads
    ''' its porcdto and skips rows where it is 0 or less.
    ''' </summary>
    <Serializable()> Public Class cat_catalogo_listaPrecio
        Inherits tablas

        Public Shared Function f_dttcat_catalogo_listaPrecios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("cat_catalogo_listaPrecio", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    <Serializable()> Public Class equ_equipo
        Inherits tablas

        Public Shared Function f_dttequ_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("equ_equipo", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    ''' <summary>
    ''' Document header. Documento.f_str_guardarItemDocumento overwrites the totals below after each
    ''' saved item, and f_str_cambiarEstadoDocumento sets a_int_id_estadoTipoDocumento and saves the
    ''' whole object.
    ''' </summary>
    <Serializable()> Public Class doc_documento
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Shared Function f_dttdoc_documentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("doc_documento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' The values of samm_logica.enu_tipoDocumento (1, 2, 3, 7, 9) fit this field, and
        ''' f_int_estadoDocumento looks up states within one type id.
        ''' </summary>
        Public Property a_int_id_tipodocumento As Integer
        Public Property a_int_id_subtipoDocumento As Integer
        Public Property a_int_id_estadoTipoDocumento As Integer
        Public Property a_int_id_moneda As Integer
        Public Property a_int_id_tercero_cliente As Integer
        Public Property a_int_id_tercero_proveedor As Integer
        Public Property a_str_prefijo As String
        Public Property a_int_documento_numero As Integer
        Public Property a_str_documento_codigo As String
        ''' <summary>
        ''' These five fields are recomputed as sums over the document's active items.
        ''' totalPlaneado, costoPlaneado and ivaPlaneado come from the items' planned values,
        ''' a_dbl_total from totalEjecutado, and a_dbl_costo from costoEjecutado. A document with no
        ''' active items gets 0 in each through coalesce.
        ''' </summary>
        Public Property a_dbl_totalPlaneado As Double
        Public Property a_dbl_costoPlaneado As Double
        Public Property a_dbl_ivaPlaneado As Double
        Public Property a_dbl_total As Double
        Public Property a_dbl_costo As Double
    End Class

    ''' <summary>
    ''' Item row. f_str_guardarItemDocumento derives the subtotal, discount, tax and total fields
    ''' below from the quantities, the unit price and the percentages. Values set by hand in those
    ''' derived fields are replaced on every save.
    ''' </summary>
    <Serializable()> Public Class doc_itemDocumento
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Shared Function f_dttdoc_itemDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("doc_itemDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function

        ''' <summary>
        ''' When the caller asks for validation, an item whose a_int_id_documento is 0 is refused
        ''' before anything is computed or saved.
        ''' </summary>
        Public Property a_int_id_documento As Integer
        Public Property a_int_id_catalogo As Integer
        Public Property a_int_id_itemDocumento_superior As Integer
        Public Property a_int_id_itemDocumento As Integer
        Public Property a_int_id_bodega As Integer
        Public Property a_int_id_listaprecio As Integer
        Public Property a_str_itemDocumento As String
        Public Property a_dbl_cantidadPlaneado As Double
        Public Property a_dbl_cantidadEjecutado As Double
        Public Property a_dbl_valorUnitarioPlaneado As Double
        ''' <summary>
        ''' Both percentages are in hundreds. A porcdto of 10 removes 10% of the subtotal, and a
        ''' porciva of 19 adds 19% of the discounted amount.
        ''' </summary>
        Public Property a_dbl_porcdto As Double
        Public Property a_dbl_porciva As Double
        Public Property a_dbl_subtotalPlaneado As Double
        Public Property a_dbl_subtotalEjecutado As Double
        Public Property a_dbl_dtoPlaneado As Double
        Public Property a_dbl_dtoEjecutado As Double
        Public Property a_dbl_ivaPlaneado As Double
        Public Property a_dbl_ivaEjecutado As Double
        Public Property a_dbl_totalPlaneado As Double
        Public Property a_dbl_totalEjecutado As Double
        ''' <summary>
        ''' The save code does not derive the costs. Whatever is set here is summed into the
        ''' document's costoplaneado and costo.
        ''' </summary>
        Public Property a_dbl_costoPlaneado As Double
        Public Property a_dbl_costoEjecutado As Double
        Public Property a_bol_esUrgente As Boolean
    End Class

    <Serializable()> Public Class doc_tipoDocumento
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_str_tipoDocumento_codigo As String
        Public Property a_bol_esSalida As Boolean
    End Class

    <Serializable()> Public Class doc_subtipoDocumento
        Inherits tablas

        Public Sub New(ByVal p_obj_usuario As Object)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_obj_usuario As Object)
            MyBase.New(p_int_id, p_obj_usuario)
        End Sub

        Public Property a_bol_mostrarValoresEjecutados As Boolean
        Public Property a_bol_verIncoterm As Boolean
        Public Property a_bol_valUrgente As Boolean
    End Class

    <Serializable()> Public Class doc_subtipoLectura
        Inherits tablas

        Public Shared Function f_dttdoc_subtipoLecturas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("doc_subtipoLectura", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

    <Serializable()> Public Class doc_pendienteDocumento_doc_itemDocumento
        Inherits tablas

        Public Shared Function f_dttdoc_pendienteDocumento_doc_itemDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Return f_dtt_seleccionar("doc_pendienteDocumento_doc_itemDocumento", p_str_filtro, p_str_orden, p_str_campos, p_str_eid)
        End Function
    End Class

End Namespace
