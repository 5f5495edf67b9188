Imports System.Net
Imports System.Net.Http

''' <summary>
''' The tests make their own rows in DB samm (through the data layer, connection string "samm" of
''' App.config) and use the site at SAMM_URL, signed in through /ingreso.ashx.
''' </summary>
Public Module Sitio
    Public ReadOnly Url As String = If(Environment.GetEnvironmentVariable("SAMM_URL"), "http://127.0.0.1:8080").TrimEnd("/"c)
    Private ReadOnly Marca As String = DateTime.Now.Ticks.ToString()

    ''' <summary>The first cell of the query's answer (Nothing when it has no rows).</summary>
    Public Function Sql(ByVal p_str_sql As String, ByVal ParamArray valores() As Object) As Object
        Dim dtt As DataTable = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando(p_str_sql, valores)
        Return If(dtt.Rows.Count > 0, dtt.Rows(0)(0), Nothing)
    End Function

    ''' <summary>Inserts a row of company '01' and gives its id.</summary>
    Public Function Ins(ByVal tabla As String, ByVal columnas As String, ByVal ParamArray valores() As Object) As Integer
        Dim parametros = Enumerable.Range(0, valores.Length).Select(Function(i) "@p" & i)
        Return CInt(Sql("insert into " & tabla & " (eid," & columnas & ") values ('01'," & String.Join(",", parametros) & ") returning id", valores))
    End Function

    ''' <summary>The document types the code uses, by their ids (2 work order, 3 quotation, 9 sale).</summary>
    Public Sub Tipos()
        Sql("insert into doc_tipodocumento (id,eid,tipodocumento,tipodocumento_codigo,essalida) values (2,'01','Orden','doc_ot',false),(3,'01','Cotización','doc_cotizacion',true),(9,'01','Venta','doc_venta',true) on conflict (id) do nothing")
        Sql("select setval('doc_tipodocumento_id_seq', (select max(id) from doc_tipodocumento))")
    End Sub

    ''' <summary>A new user of a new role with the permissions "funcionalidad:accion:tipo", signed in.</summary>
    Public Function Usuario(ByVal ParamArray permisos() As String) As Navegador
        Dim rol As Integer = Ins("seg_rol", "rol", "rol" & Marca)
        For Each p As String In permisos
            Dim v() As String = p.Split(":"c)
            Ins("seg_permiso", "id_rol,funcionalidad,accion,id_tipodocumento", rol, v(0), v(1), CInt(v(2)))
        Next
        Dim nav As New Navegador With {.Id = Ins("seg_usuario", "usuario,id_rol", "u" & rol & "_" & Marca, rol)}
        Assert.Equal("ok", nav.Leer("/ingreso.ashx?usuario=u" & rol & "_" & Marca))
        Return nav
    End Function
End Module

''' <summary>One browser session: cookies kept between requests.</summary>
Public Class Navegador
    Public Id As Integer
    Private ReadOnly cli As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})

    Public Function Leer(ByVal ruta As String) As String
        Dim r As HttpResponseMessage = cli.GetAsync(Url & ruta).Result
        Dim html As String = r.Content.ReadAsStringAsync().Result
        Assert.True(r.IsSuccessStatusCode, html)
        Assert.Equal("utf-8", r.Content.Headers.ContentType.CharSet)
        Return html
    End Function

    ''' <summary>
    ''' Posts the page back with its hidden fields and the given ticked boxes, as a click on the image button:
    ''' each box under its name with its value attribute, or "on" where it has none, as a browser does.
    ''' </summary>
    Public Function Enviar(ByVal ruta As String, ByVal html As String, ByVal boton As String, ByVal ParamArray campos() As String) As String
        Dim lst As New List(Of String)
        For Each c As String In campos
            Dim valor As Match = Regex.Match(Regex.Match(html, "<input[^>]* name=""" & Regex.Escape(c) & """[^>]*>").Value, " value=""([^""]*)""")
            lst.Add(WebUtility.UrlEncode(c) & "=" & If(valor.Success, WebUtility.UrlEncode(WebUtility.HtmlDecode(valor.Groups(1).Value)), "on"))
        Next
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            lst.Add(WebUtility.UrlEncode(m.Groups(1).Value) & "=" & WebUtility.UrlEncode(WebUtility.HtmlDecode(m.Groups(2).Value)))
        Next
        lst.Add(WebUtility.UrlEncode(boton) & ".x=1&" & WebUtility.UrlEncode(boton) & ".y=1")
        Dim r As HttpResponseMessage = cli.PostAsync(Url & ruta, New StringContent(String.Join("&", lst), Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result
        Dim respuesta As String = r.Content.ReadAsStringAsync().Result
        Assert.True(r.IsSuccessStatusCode, respuesta)
        Return respuesta
    End Function
End Class
