''' <summary>gas_pop_documentoCatalogos on its host page forms/doc/catalogos.aspx?c=&amp;d=.</summary>
Public Class CatalogosTests
    ''' <summary>
    ''' Ids of Motor, Filtro and Correa, in that order, from the latest Documento call; each test
    ''' calls Documento again, which replaces them.
    ''' </summary>
    Private Shared cats() As Integer

    ''' <summary>
    ''' A sale (type 9) in euros whose subtype reads work orders and quotations (which the tests' role may
    ''' not read), for a customer and a supplier. cats(0), Motor (200), has an earlier work order OT - 51
    ''' (equipment "Bomba A&amp;B") and quotation COT - 53 for the customer; cats(1), Filtro (50), whose
    ''' item in OT - 51 was removed (inactive), is in the
    ''' supplier's purchase price list with 10% off; cats(2), Correa (30), has neither. All pay 19% tax.
    ''' </summary>
    Private Shared Function Documento() As Integer
        Tipos()
        Dim subOt As Integer = Ins("doc_subtipodocumento", "subtipodocumento,id_tipodocumento", "ot", 2)
        Dim subVenta As Integer = Ins("doc_subtipodocumento", "subtipodocumento,id_tipodocumento,valurgente", "venta", 9, True)
        Ins("doc_subtipolectura", "id_subtipodocumento,id_subtipodocumento_origen", subVenta, subOt)
        Dim cliente As Integer = Ins("ter_tercero", "tercero", "Cliente")
        Dim proveedor As Integer = Ins("ter_tercero", "tercero", "Proveedor")
        Dim moneda As Integer = Ins("gen_moneda", "moneda,abreviatura", "Euro", "EUR")
        Dim iva As Integer = Ins("gen_impuesto", "impuesto,valor", "IVA", 19.0)
        cats = {Ins("cat_catalogo", "catalogo,precioventa,id_impuesto", "Motor", 200.0, iva), Ins("cat_catalogo", "catalogo,precioventa,id_impuesto", "Filtro", 50.0, iva), Ins("cat_catalogo", "catalogo,precioventa,id_impuesto", "Correa", 30.0, iva)}
        Dim ot As Integer = Ins("doc_documento", "id_tipodocumento,id_subtipodocumento,id_tercero_cliente,id_equipo,prefijo,documento_numero", 2, subOt, cliente, Ins("equ_equipo", "equipo", "Bomba A&B"), "OT", 51)
        Ins("doc_itemdocumento", "id_documento,id_catalogo,itemdocumento,valorunitarioplaneado", ot, cats(0), "Motor", 180.0)
        ' active 0 makes Filtro's item in OT - 51 inactive.
        Ins("doc_itemdocumento", "id_documento,id_catalogo,itemdocumento,active", ot, cats(1), "Filtro", 0)
        Dim subCot As Integer = Ins("doc_subtipodocumento", "subtipodocumento,id_tipodocumento", "cot", 3)
        Ins("doc_subtipolectura", "id_subtipodocumento,id_subtipodocumento_origen", subVenta, subCot)
        ' COT - 53 has the same customer and the Motor catalogue as OT - 51.
        Ins("doc_itemdocumento", "id_documento,id_catalogo,itemdocumento", Ins("doc_documento", "id_tipodocumento,id_subtipodocumento,id_tercero_cliente,prefijo,documento_numero", 3, subCot, cliente, "COT", 53), cats(0), "Motor")
        Dim lista As Integer = Ins("cat_listaprecio", "listaprecio,id_moneda,paracompra", "compras", moneda, True)
        Ins("ter_tercero_listaprecio", "id_tercero,id_listaprecio", proveedor, lista)
        ' The 10% discount exists only in the supplier's purchase list and only for Filtro.
        Ins("cat_catalogo_listaprecio", "id_listaprecio,id_catalogo,porcdto", lista, cats(1), 10.0)
        Return Ins("doc_documento", "id_tipodocumento,id_subtipodocumento,id_tercero_cliente,id_tercero_proveedor,id_moneda,prefijo,documento_numero", 9, subVenta, cliente, proveedor, moneda, "FV", 52)
    End Function

    Private Shared Function Items(ByVal d As Integer) As String
        ' Each item becomes name:unit price:tax:discount:rounded total, joined with "|" in id
        ' order; coalesce makes a document without items give "".
        Return CStr(Sql("select coalesce(string_agg(itemdocumento||':'||valorunitarioplaneado||':'||porciva||':'||porcdto||':'||round(totalplaneado::numeric,2), '|' order by id),'') from doc_itemdocumento where id_documento=@p0", d))
    End Function

    ''' <summary>Ticks the rows of the given catalogue positions and presses accept.</summary>
    Private Shared Sub Aceptar(ByVal d As Integer, ByVal ParamArray filas() As Integer)
        Dim nav As Navegador = Usuario("itemDocumento::2")
        Dim ruta As String = "/forms/doc/catalogos.aspx?c=" & cats(0) & "," & cats(1) & "&d=" & d
        Dim html As String = nav.Leer(ruta)
        ' Collects the names of the checkboxes whose name ends in chb_habilitar, in page order.
        Dim casillas = Regex.Matches(html, "name=""([^""]+chb_habilitar)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal(3, casillas.Length)
        ' Position f ticks the checkbox at f + 1, so the first of the three is never ticked; the
        ' post presses bti_aceptar.
        nav.Enviar(ruta, html, "ctl_catalogos$bti_aceptar", filas.Select(Function(f) casillas(f + 1)).ToArray())
    End Sub

    <Fact> Public Sub ListaLosCatalogosConLosDocumentosAnterioresDelCliente()
        Dim d As Integer = Documento()
        Dim html As String = Usuario("itemDocumento::2").Leer("/forms/doc/catalogos.aspx?c=" & cats(0) & "," & cats(1) & "&d=" & d)
        ' OT - 51 holds items for both listed catalogues but must appear only once.
        Assert.Single(Regex.Matches(html, ">OT - 51</a>"))
        Assert.Contains(">Bomba A&amp;B<", html)
        ' The quotation is absent, although the sale subtype reads quotations.
        Assert.DoesNotContain("COT - 53", html)
        Assert.Contains(">Filtro<", html)
        ' Only viewing the page must add no item while the catalogues have earlier documents.
        Assert.Equal("", Items(d))
    End Sub

    <Fact> Public Sub SinDocumentosAnterioresLosAgregaDeUna()
        Dim d As Integer = Documento()
        ' Correa has no earlier documents, so loading the page alone adds it: 30 × 1.19 = 35.70
        ' with no discount.
        Usuario("itemDocumento::2").Leer("/forms/doc/catalogos.aspx?c=" & cats(2) & "&d=" & d)
        Assert.Equal("Correa:30:19:0:35.70", Items(d))
    End Sub

    <Fact> Public Sub AgregaLosMarcadosConPrecioImpuestoYDescuento()
        Dim d As Integer = Documento()
        Aceptar(d, 1)
        ' Filtro: 50 less 10% is 45, and 45 × 1.19 = 53.55.
        Assert.Equal("Filtro:50:19:10:53.55", Items(d))
    End Sub

    <Fact> Public Sub DescuentoSoloDeLaListaDePreciosDelProveedor()
        Dim d As Integer = Documento()
        Aceptar(d, 0, 1)
        ' Motor is not in the supplier's list, so it gets 0% and 200 × 1.19 = 238.00; its item
        ' comes first because it was ticked first in page order.
        Assert.Equal("Motor:200:19:0:238.00|Filtro:50:19:10:53.55", Items(d))
    End Sub

    <Fact> Public Sub ListaDeCatalogosQueNoSonNumerosSeRechaza()
        Dim d As Integer = Documento()
        ' "x" is not a number; the host page shows the ArgumentException's message, and nothing is
        ' added.
        Dim html As String = Usuario("itemDocumento::2").Leer("/forms/doc/catalogos.aspx?c=1,x&d=" & d)
        Assert.Contains("Lista de catálogos no válida.", html)
        Assert.Equal("", Items(d))
    End Sub
End Class
