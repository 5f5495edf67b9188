''' <summary>inc_detalle on its host page forms/doc/detalle.aspx?id=.</summary>
Public Class DetalleTests
    ''' <summary>
    ''' A quotation (type 3, so the auxiliary quantity is discarded; its subtype hides the incoterm) in
    ''' euros with the items Motor > Bomba > Sello and Viaticos, entered as Motor, Viaticos, Bomba, Sello.
    ''' Viaticos comes from work order OT - 41; Motor is pending in sale FV - 42 and has an attachment.
    ''' </summary>
    Private Shared Function Ruta() As String
        Tipos()
        ' Ins fills the listed columns in order: subtipodocumento "cot", id_tipodocumento 3,
        ' mostrarvaloresejecutados True, verincoterm False.
        Dim subtipo As Integer = Ins("doc_subtipodocumento", "subtipodocumento,id_tipodocumento,mostrarvaloresejecutados,verincoterm", "cot", 3, True, False)
        ' The inner Ins makes document OT 41 of type 2 and hands its id to the outer one, which
        ' adds the item "origen" to it; origen keeps that item's id for Viaticos.
        Dim origen As Integer = Ins("doc_itemdocumento", "id_documento,itemdocumento", Ins("doc_documento", "id_tipodocumento,prefijo,documento_numero", 2, "OT", 41), "origen")
        Dim moneda As Integer = Ins("gen_moneda", "moneda,abreviatura", "Euro", "EUR")
        ' The totals 1234.5, 800.25 and 190.0 are the values the tests later look for in the
        ' footer labels, as EUR amounts with either decimal separator.
        Dim d As Integer = Ins("doc_documento", "id_tipodocumento,id_subtipodocumento,id_moneda,prefijo,documento_numero,totalplaneado,costoplaneado,ivaplaneado", 3, subtipo, moneda, "COT", 43, 1234.5, 800.25, 190.0)
        ' Motor's catalog row is made inline. Its quantity 2 and total 100 are what
        ' DineroConLaAbreviaturaDeLaMoneda expects to see as <td>2</td> and EUR 100.00.
        Dim motor As Integer = Ins("doc_itemdocumento", "id_documento,id_catalogo,itemdocumento,cantidadplaneado,totalplaneado", d, Ins("cat_catalogo", "catalogo,catalogo_codigo", "Motor", "M-1"), "Motor", 2.0, 100.0)
        ' Viaticos has no parent but points through id_itemdocumento at the OT 41 item, which
        ' gives its row the OT - 41 origin.
        Ins("doc_itemdocumento", "id_documento,id_itemdocumento,itemdocumento", d, origen, "Viaticos")
        ' Bomba and Sello hang from Motor through id_itemdocumento_superior and are inserted after
        ' Viaticos. The page must therefore order by hierarchy, not by insertion, to give Motor,
        ' Bomba, Sello, Viaticos.
        Dim bomba As Integer = Ins("doc_itemdocumento", "id_documento,id_itemdocumento_superior,itemdocumento", d, motor, "Bomba")
        Ins("doc_itemdocumento", "id_documento,id_itemdocumento_superior,itemdocumento", d, bomba, "Sello")
        ' A type 9 document FV 42 with a pending record; the next insert ties Motor to it, and
        ' Motor's row shows it as FV - 42.
        Dim pendiente As Integer = Ins("doc_pendientedocumento", "id_documento", Ins("doc_documento", "id_tipodocumento,prefijo,documento_numero", 9, "FV", 42))
        Ins("doc_pendientedocumento_doc_itemdocumento", "id_pendientedocumento,id_itemdocumento", pendiente, motor)
        ' The attachment is keyed by table name and Motor's id, and its file name appears as a
        ' link in Motor's row.
        Ins("gen_adjunto", "tabla,id_registro,adjunto,ruta", "doc_itemDocumento", motor, "foto.jpg", "/adjuntos/foto.jpg")
        Return "/forms/doc/detalle.aspx?id=" & d
    End Function

    Private Shared Function Fila(ByVal html As String, ByVal texto As String) As String
        ' Returns the whole <tr> holding a cell whose text is exactly texto, or an empty string
        ' when no row has one. The tempered token keeps the match from starting in an earlier row
        ' and running past its </tr>. texto goes in as a pattern, so leading spaces must match the
        ' tree indentation, as with "   Bomba".
        Return Regex.Match(html, "<tr>(?:(?!</tr>).)*>" & texto & "<.*?</tr>", RegexOptions.Singleline).Value
    End Function

    Private Shared Function Columnas(ByVal html As String) As String()
        ' Header texts in page order; a header whose text holds markup does not match and is left
        ' out.
        Return Regex.Matches(html, "<th scope=""col"">([^<]*)</th>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>The name of the column chooser's box whose value is the column's number.</summary>
    Private Shared Function Casilla(ByVal html As String, ByVal columna As Integer) As String
        ' Matches a name attribute directly followed by value="n"; gives an empty string when the
        ' page has no such box.
        Return Regex.Match(html, "name=""([^""]+)"" value=""" & columna & """").Groups(1).Value
    End Function

    <Fact> Public Sub MuestraLosItemsDelDocumento()
        ' Both permissions are on document type 3, the quotation's type, so this user sees all 18
        ' columns.
        Dim html As String = Usuario("doc_itemdocumento:vercosto:3", "doc_itemdocumento:vervalores:3").Leer(Ruta())
        Assert.Contains("foto.jpg</a>", Fila(html, "Motor"))
        Assert.Contains("FV - 42", Fila(html, "Motor"))
        Assert.Contains("OT - 41", Fila(html, "Viaticos"))
        ' The three spaces are Bomba's indentation. Bomba has no origin of its own, so its row
        ' must not show OT - 41.
        Assert.DoesNotContain("OT - 41", Fila(html, "   Bomba"))
        ' [.,] accepts either decimal separator, so the check holds whatever number format the
        ' server uses.
        Assert.Matches("lbl_TOTIvaPlaneado[^>]*>EUR 190[.,]00<", html)
        Assert.Equal(New String() {"Código inventario", "Código", "Ítem", "Cant. planeada", "Cant. ejecutada", "Total planeado", "Total ejecutado", "Costo planeado", "Costo ejecutado", "IVA planeado", "IVA ejecutado", "Subtotal planeado", "Subtotal ejecutado", "Dto. planeado", "Dto. ejecutado", "Valor unitario", "Adjuntos", "Origen"}, Columnas(html))
    End Sub

    <Fact> Public Sub ArbolEnOrdenConTresEspaciosPorNivel()
        Dim html As String = Usuario().Leer(Ruta())
        ' The lbl_item labels' texts in page order, indentation included.
        Dim textos = Regex.Matches(html, "lbl_item[^>]*>([^<]*)<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        Assert.Equal(New String() {"Motor", "   Bomba", "      Sello", "Viaticos"}, textos.ToArray())
    End Sub

    <Fact> Public Sub DineroConLaAbreviaturaDeLaMoneda()
        Dim html As String = Usuario().Leer(Ruta())
        ' The optional group accepts 1234.50 with or without a thousands separator.
        Assert.Matches("lbl_TOTTotalPlaneado[^>]*>EUR 1[,.]?234[.,]50<", html)
        Assert.Matches("lbl_TOTcostoPlaneado[^>]*>EUR 800[.,]25<", html)
        Assert.Matches("<td>EUR 100[.,]00</td>", Fila(html, "Motor"))
        ' quantities are not money
        Assert.Contains("<td>2</td>", Fila(html, "Motor"))
    End Sub

    <Fact> Public Sub SinVerCostoNiVerValoresSeOcultanSusCasillas()
        Dim ruta As String = DetalleTests.Ruta()
        Dim con As String = Usuario("doc_itemdocumento:vercosto:3", "doc_itemdocumento:vervalores:3").Leer(ruta)
        Dim sin As String = Usuario().Leer(ruta)
        ' Both pages render the same boxes; only the display style of their wrapper changes with
        ' the permissions.
        For Each columna As Integer In {2, 6, 7}
            Assert.Matches("display:block""><input[^>]* value=""" & columna & """", con)
            Assert.Matches("display:none""><input[^>]* value=""" & columna & """", sin)
        Next
    End Sub

    <Fact> Public Sub GuardaLaEleccionDeColumnasYLaLeeDeNuevo()
        Dim ruta As String = DetalleTests.Ruta()
        Dim nav As Navegador = Usuario()
        Dim html As String = nav.Leer(ruta)
        ' Ticks boxes 1, 2 and 16 and clicks ctl_detalle's accept button, carrying the page's
        ' hidden fields along.
        nav.Enviar(ruta, html, "ctl_detalle$bti_aceptar", Casilla(html, 1), Casilla(html, 2), Casilla(html, 16))
        ' The choice is stored per user as the ticked values joined by commas.
        Assert.Equal("1,2,16", Sql("select valor from gen_preferencia where id_usuario=@p0 and preferencia='GrdDefectoItemsDoc_detalle'", nav.Id))
        html = nav.Leer(ruta)
        ' Reading the page again applies the stored preference. Valor unitario, Adjuntos and
        ' Origen appear under every preference these tests store.
        Assert.Equal(New String() {"Código", "Ítem", "Valor unitario", "Adjuntos", "Origen"}, Columnas(html))
        Assert.Matches("checked=""checked""[^>]* value=""16""", html)
    End Sub

    <Fact> Public Sub PreferenciaOcultaColumnasSalvoSiSoloNombraDescartadas()
        Dim ruta As String = DetalleTests.Ruta()
        Dim nav As Navegador = Usuario()
        ' The preference is written straight to the table, so only the page's reading of it is
        ' tested.
        Ins("gen_preferencia", "id_usuario,preferencia,valor", nav.Id, "GrdDefectoItemsDoc_detalle", "8")
        Assert.Equal(New String() {"Costo planeado", "Valor unitario", "Adjuntos", "Origen"}, Columnas(nav.Leer(ruta)))
        ' A new user, so the first preference no longer applies.
        nav = Usuario()
        Ins("gen_preferencia", "id_usuario,preferencia,valor", nav.Id, "GrdDefectoItemsDoc_detalle", "3,17")
        ' 3 and 17 name only columns the page discards, so the preference is not applied and all
        ' 18 columns come back.
        Assert.Equal(18, Columnas(nav.Leer(ruta)).Length)
    End Sub
End Class
