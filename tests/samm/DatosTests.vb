''' <summary>
''' Exercises the data layer against the samm database. Entity classes insert with a uid and a
''' company and return an empty string on success. They reload by id through a two-argument
''' constructor, update in place and list rows through their view's columns filtered by company.
''' Each test writes its own rows and reads them back through a different reader: Aplicacion's
''' general parameters, Documento's state change, Catalogo's code check or Seguridad's permissions.
''' Rows written for company 01 do not show when company 02 is asked.
''' </summary>
Public Class DatosTests

    <Fact>
    Public Sub UnItemSeInsertaActualizaYSeLeeConLasColumnasDeSuVista()
        Dim obj_documento As New doc_documento(0)
        obj_documento.a_str_prefijo = "TST"
        obj_documento.a_int_documento_numero = 501
        Assert.Equal("", obj_documento.f_strInsertar("uid-prueba", "01", Nothing))
        Dim item As New doc_itemDocumento(0)
        ' a_int_id was filled by the insert above, and it ties the item to its document.
        item.a_int_id_documento = obj_documento.a_int_id
        item.a_str_itemDocumento = "filtro"
        Assert.Equal("", item.f_strInsertar("uid-prueba", "01", Nothing))
        ' Reloading by id reads back what the database stored, including the uid given on insert.
        item = New doc_itemDocumento(item.a_int_id, 0)
        Assert.Equal("uid-prueba", item.f_str_getUid())
        item.a_dbl_cantidadPlaneado = 4
        Assert.Equal("", item.f_strActualizar(Nothing))

        ' Filter and columns use the view's names, such as doc_documento_prefijo; the column list
        ' may carry a top clause and aliases.
        Dim dtt As DataTable = doc_itemDocumento.f_dttdoc_itemDocumentos("doc_documento_prefijo='TST' and doc_documento_documento_numero=501", "id", "top 5 id,itemDocumento,cantidadPlaneado,doc_documento_prefijo as prefijo,doc_itemdocumento_padre_id_documento", "01")
        Assert.Equal(1, dtt.Rows.Count)
        Assert.Equal(4.0, dtt.Rows(0)("cantidadPlaneado"))
        Assert.Equal("TST", dtt.Rows(0)("prefijo"))
        ' The item has no parent, and its parent's document id comes back as 0.
        Assert.Equal(0, dtt.Rows(0)("doc_itemdocumento_padre_id_documento"))
        ' Company 02 sees none of company 01's rows.
        Assert.Equal(0, doc_itemDocumento.f_dttdoc_itemDocumentos("doc_documento_prefijo='TST'", "", "id", "02").Rows.Count)
    End Sub

    <Fact>
    Public Sub UnSubtipoDeCatalogoGuardaSuFilaYLaDelCatalogoConElMismoId()
        Dim repuesto As New cat_catalogo_repuesto(0)
        repuesto.a_str_catalogo_codigo = "R-900"
        repuesto.a_str_catalogo_repuesto = "rodamiento"
        repuesto.a_bol_vigente = True
        Assert.Equal("", repuesto.f_strInsertar("u", "01", Nothing))
        ' The part and its catalog row share one id, so loading cat_catalogo with it finds the
        ' part's code.
        Dim obj_catalogo As New cat_catalogo(repuesto.a_int_id, 0)
        Assert.Equal("R-900", obj_catalogo.a_str_catalogo_codigo)
        Assert.True(New cat_catalogo_repuesto(repuesto.a_int_id, 0).a_bol_vigente)
        ' For id 0 the code is reported as taken; passing the part's own id excludes its row and
        ' gives an empty string.
        Assert.NotEqual("", Catalogo.f_str_validarCodigo("R-900", 0, "01"))
        Assert.Equal("", Catalogo.f_str_validarCodigo("R-900", repuesto.a_int_id, "01"))
    End Sub

    <Fact>
    Public Sub ElParametroGeneralSeLeePorConfigModuloYEmpresa()
        Dim config As New gen_config(0)
        config.a_str_modulo = "general"
        config.a_str_config = "prueba_parametro"
        config.a_str_valor = "42"
        config.f_strInsertar("u", "01", Nothing)
        Assert.Equal("42", Aplicacion.f_str_parametroGeneral("prueba_parametro", "general", "01"))
        Assert.Equal("", Aplicacion.f_str_parametroGeneral("prueba_parametro", "general", "02"))
        Dim cambio As New gen_config(0)
        ' Only the id and the new value are set, yet the next read by module and name still finds
        ' the row.
        cambio.a_int_id = config.a_int_id
        cambio.a_str_valor = "43"
        cambio.f_strActualizar(Nothing)
        Assert.Equal("43", Aplicacion.f_str_parametroGeneral("prueba_parametro", "general", "01"))
    End Sub

    <Fact>
    Public Sub ElCambioDeEstadoMueveElDocumentoYGuardaSuNota()
        tablas.f_int_ejecutar("insert into doc_estadotipodocumento (eid, estadotipodocumento, estadotipodocumento_codigo, id_tipodocumento) values ('01', 'cerrado', 'CEP', 40)")
        Dim obj_documento As New doc_documento(0)
        obj_documento.a_int_id_tipodocumento = 40
        obj_documento.f_strInsertar("u", "01", Nothing)
        Dim int_estado As Integer = Documento.f_int_estadoDocumento("CEP", 40, "01")
        ' States are looked up per document type, so the same code under type 41 gives 0.
        Assert.Equal(0, Documento.f_int_estadoDocumento("CEP", 41, "01"))
        Assert.Equal("", New Documento().f_str_cambiarEstadoDocumento(obj_documento, int_estado, "01", "u", 0, "01", "01", "nota de cierre"))
        Assert.Equal(int_estado, New doc_documento(obj_documento.a_int_id, 0).a_int_id_estadoTipoDocumento)
        Assert.Equal("nota de cierre", tablas.f_dtt_ejecutarcomando("select descripcion from doc_historialestado where id_documento=@p0", obj_documento.a_int_id).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub LosPermisosDelRolSeLeenDeLaBase()
        tablas.f_int_ejecutar("insert into seg_permiso (eid, id_rol, funcionalidad, accion, id_tipodocumento) values ('01', 30, 'doc_itemDocumento', 'verCosto', 2)")
        Dim seguridad As New Seguridad()
        seguridad.s_setPermisos(30)
        Assert.True(seguridad.f_bol_tienePermisoItemDocumento(enu_tipoDocumento.ordenTrabajo, "verCosto"))
        ' Only verCosto was granted, so verValores is refused for the same type.
        Assert.False(seguridad.f_bol_tienePermisoItemDocumento(enu_tipoDocumento.ordenTrabajo, "verValores"))
        Assert.False(seguridad.f_bol_permisosASPX("maestros", "01"))
        seguridad.s_setPermisos(1)
        ' Unlike role 30, role 1 passes the maestros check for company 01.
        Assert.True(seguridad.f_bol_permisosASPX("maestros", "01"))
    End Sub

End Class
