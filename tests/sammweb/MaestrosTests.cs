/*
 * Drives the general-settings page over HTTP as a browser would. Each test creates a role, user
 * and permissions directly in the database, signs in through /ingreso.ashx, and keeps the session
 * cookie. Postbacks are rebuilt by scraping the page's inputs with regular expressions, including
 * the hidden ViewState fields. Results are checked by reopening the page in a fresh session, so
 * values come from gen_config and not ViewState, or by querying gen_config directly.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Data;
using capadatos.samm_datos;
using Xunit;

namespace sammweb.Tests {
  /// <summary>
  /// The general-settings page (forms/gen/maestros.aspx) over HTTP, on the site that site.sh starts
  /// (env SAMM_URL), signed in through /ingreso.ashx. Each run uses a company of its own.
  /// </summary>
  public class MaestrosTests {
    static readonly string Url = Environment.GetEnvironmentVariable("SAMM_URL") ?? "http://127.0.0.1:8080";
    /// <summary>
    /// Static, so every test of a run shares this company and its gen_config rows. Rows from
    /// earlier runs carry other eids and are not matched.
    /// </summary>
    static readonly string Eid = "t" + DateTime.Now.Ticks;
    const string Pagina = "/forms/gen/maestros.aspx";

    /// <summary>The first cell of the query's answer (null when it has no rows), through the data layer.</summary>
    static object Sql(string sql, params object[] valores) {
      // The values are bound in order as @p0, @p1 and so on.
      DataTable dtt = tablas.f_dtt_ejecutarcomando(sql, valores);
      // Returns the new id for "returning id" inserts and null for plain inserts.
      return dtt.Rows.Count > 0 ? dtt.Rows[0][0] : null;
    }

    /// <summary>A new role with these page permissions and a user of it in the test company.</summary>
    static string Usuario(params string[] permisos) {
      // Twelve hex digits of a GUID, used both as the role name and the user name.
      string nombre = "u" + Guid.NewGuid().ToString("N").Substring(0, 12);
      int rol = Convert.ToInt32(Sql("insert into seg_rol (eid, rol) values (@p0, @p1) returning id", Eid, nombre));
      Sql("insert into seg_usuario (eid, usuario, id_rol) values (@p0, @p1, @p2)", Eid, nombre, rol);
      foreach (string p in permisos) {
        // The tests grant "maestros" and "gen_config" together. SinPermisoLlegaAActualizacion
        // shows that either one alone is refused.
        Sql("insert into seg_permiso (eid, id_rol, funcionalidad, accion, id_tipodocumento) values (@p0, @p1, @p2, '', 0)", Eid, rol, p);
      }
      return nombre;
    }

    class Sesion {
      /// <summary>
      /// The cookie container carries the session set by sign-in into every later request of this
      /// client.
      /// </summary>
      readonly HttpClient cli = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() });
      public string UltimaUrl;

      public Sesion(string usuario) {
        Assert.Equal("ok", Pedir(new HttpRequestMessage(HttpMethod.Get, Url + "/ingreso.ashx?usuario=" + usuario)));
      }

      public string Pedir(HttpRequestMessage req) {
        HttpResponseMessage res = cli.SendAsync(req).Result;
        // After a redirect this is the final request's path, which the permission test checks.
        UltimaUrl = res.RequestMessage.RequestUri.AbsolutePath;
        string html = res.Content.ReadAsStringAsync().Result;
        // The page body is the failure message, so a server error shows its text.
        Assert.True(res.IsSuccessStatusCode, html);
        return html;
      }

      public string Abrir() {
        return Pedir(new HttpRequestMessage(HttpMethod.Get, Url + Pagina));
      }

      /// <summary>Posts the form of the page as a browser would, with the changed values.</summary>
      public string Enviar(string html, Dictionary<string, string> cambios) {
        Dictionary<string, string> campos = Campos(html);
        foreach (KeyValuePair<string, string> c in cambios) {
          // A null value removes the field, and any other value adds or replaces it.
          if (c.Value == null) campos.Remove(c.Key); else campos[c.Key] = c.Value;
        }
        return Pedir(new HttpRequestMessage(HttpMethod.Post, Url + Pagina) { Content = new FormUrlEncodedContent(campos) });
      }

      /// <summary>Opens the page and clicks the tab.</summary>
      public string Seccion(string tab) {
        string html = Abrir();
        // "gen" is the section shown on opening. Other sections are reached by posting the tab key
        // as the argument of target "Tabs", the control's UniqueID.
        return tab == "gen" ? html : Enviar(html, new Dictionary<string, string> { { "__EVENTTARGET", "Tabs" }, { "__EVENTARGUMENT", tab } });
      }
    }

    static string Atributo(string tag, string nombre) {
      // Matches only double-quoted attributes preceded by whitespace; the value is HTML-decoded.
      Match m = Regex.Match(tag, "\\s" + nombre + "=\"([^\"]*)\"");
      return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value) : null;
    }

    /// <summary>What the browser would post: named inputs, checked boxes only, no image buttons.</summary>
    static Dictionary<string, string> Campos(string html) {
      Dictionary<string, string> campos = new Dictionary<string, string>();
      foreach (Match m in Regex.Matches(html, "<input [^>]*>")) {
        string tipo = Atributo(m.Value, "type"), nombre = Atributo(m.Value, "name");
        // Unnamed inputs are skipped, as are image buttons, which post only when clicked. Radios
        // and checkboxes are dropped unless their tag contains "checked". Only <input> tags are
        // read.
        if (nombre == null || tipo == "image" || ((tipo == "radio" || tipo == "checkbox") && !m.Value.Contains("checked"))) continue;
        // A checkbox without a value posts "on", as browsers do.
        campos[nombre] = Atributo(m.Value, "value") ?? (tipo == "checkbox" ? "on" : "");
      }
      return campos;
    }

    static string Valor(string html, string nombre) {
      // Returns null when no input has that name, since an empty match has no attribute.
      return Atributo(Regex.Match(html, "<input [^>]*name=\"" + Regex.Escape(nombre) + "\"[^>]*>").Value, "value");
    }

    static Dictionary<string, string> Boton(string boton) {
      // An image click posts name.x and name.y; the coordinates are arbitrary. The empty event
      // target keeps the post from being read as a tab click.
      return new Dictionary<string, string> { { "__EVENTTARGET", "" }, { boton + ".x", "4" }, { boton + ".y", "6" } };
    }

    [Fact]
    public void ConPermisoVeLasPestanasYLaSeccionGeneral() {
      string html = new Sesion(Usuario("maestros", "gen_config")).Abrir();
      Assert.Contains("<h2>General</h2>", html);
      // The tab links hold attribute-encoded postback script, hence &#39; for the quotes.
      Assert.Contains("__doPostBack(&#39;Tabs&#39;,&#39;parametros&#39;)", html);
      Assert.Contains("name=\"txt_correoServidor\"", html);
    }

    [Theory]
    [InlineData("")]
    [InlineData("maestros")]
    [InlineData("gen_config")]
    public void SinPermisoLlegaAActualizacion(string permiso) {
      // No permission, or only one of the two, must redirect to the public page.
      Sesion s = new Sesion(permiso == "" ? Usuario() : Usuario(permiso));
      string html = s.Abrir();
      Assert.Equal("/forms/publica/actualizacion.htm", s.UltimaUrl);
      Assert.Contains("Sin acceso", html);
    }

    /// <summary>
    /// Builds a valid save of the General section; the empty password means "keep the stored one".
    /// </summary>
    static Dictionary<string, string> General(string registros, string servidor) {
      Dictionary<string, string> c = Boton("btn_guardarOtros");
      c["txt_registrosDrop"] = registros;
      c["txt_correoServidor"] = servidor;
      c["txt_correoRemitente"] = "avisos@" + servidor;
      c["rbl_correoCertificado"] = "1";
      c["txt_correoPuerto"] = "587";
      c["txt_puerto"] = "8081";
      c["txt_clave"] = "";
      return c;
    }

    [Fact]
    public void GuardarGeneralYAbrirDeNuevo() {
      string usuario = Usuario("maestros", "gen_config");
      Sesion s = new Sesion(usuario);
      Dictionary<string, string> c = General("25", "smtp" + Eid);
      c["txt_clave"] = "secreto";
      Assert.Contains("Datos guardados", s.Enviar(s.Abrir(), c));
      // Saved again with the password box empty: the stored password stays.
      Assert.Contains("Datos guardados", s.Enviar(s.Abrir(), General("30", "smtp" + Eid)));

      // A new session, so the values shown must have been read back from gen_config.
      Dictionary<string, string> campos = Campos(new Sesion(usuario).Abrir());
      Assert.Equal("30", campos["txt_registrosDrop"]);
      Assert.Equal("smtp" + Eid, campos["txt_correoServidor"]);
      // Present only if the radio with value "1" is rendered checked.
      Assert.Equal("1", campos["rbl_correoCertificado"]);
      Assert.Equal("8081", campos["txt_puerto"]);
      Assert.Equal("secreto", Sql("select valor from gen_config where modulo='gen' and config='clave' and eid=@p0", Eid));
    }

    [Fact]
    public void UnValorFueraDeRangoNoSeGuarda() {
      string usuario = Usuario("maestros", "gen_config");
      Sesion s = new Sesion(usuario);
      s.Enviar(s.Abrir(), General("40", "correo" + Eid));
      // "0" fails validation on the server, so the whole section is dropped, and the server name
      // stays unchanged too.
      Assert.DoesNotContain("Datos guardados", s.Enviar(s.Abrir(), General("0", "otro" + Eid)));
      Dictionary<string, string> campos = Campos(new Sesion(usuario).Abrir());
      Assert.Equal("40", campos["txt_registrosDrop"]);
      Assert.Equal("correo" + Eid, campos["txt_correoServidor"]);
    }

    [Theory]
    [InlineData("mobile", "btn_guardarMobile", "rad_recordarComentarios", "bus_formatoOt")]
    [InlineData("alquiler", "btn_alquiler", "rbl_detalleliquidaicon", "bus_bodegaPerdidos")]
    public void GuardarSeccionYAbrirDeNuevo(string tab, string boton, string radio, string busqueda) {
      string usuario = Usuario("maestros", "gen_config");
      Sesion s = new Sesion(usuario);
      string html = s.Seccion(tab);
      Assert.Contains("name=\"" + busqueda + "\"", html);
      Dictionary<string, string> c = Boton(boton);
      c[radio] = "0";
      // The search box keeps the comma list as plain text.
      c[busqueda] = "7,9," + tab;
      Assert.Contains("Datos guardados", s.Enviar(html, c));

      Dictionary<string, string> campos = Campos(new Sesion(usuario).Seccion(tab));
      Assert.Equal("0", campos[radio]);
      Assert.Equal("7,9," + tab, campos[busqueda]);
    }

    [Fact]
    public void GuardarParametrosYAbrirDeNuevo() {
      string usuario = Usuario("maestros", "gen_config");
      Sesion s = new Sesion(usuario);
      string html = s.Seccion("parametros");
      // The first item's value is the first column name of equ_equipo, as listed by
      // s_llenarCampos.
      string equipo = Valor(html, "chb_camposEquipos$0");
      Dictionary<string, string> c = Boton("btn_guardarParametros");
      c["chb_camposEquipos$0"] = equipo;
      c["chb_camposSolicitud$1"] = Valor(html, "chb_camposSolicitud$1");
      Assert.Contains("Datos guardados", s.Enviar(html, c));

      // Only one equipment item was checked, so the stored list is that single column name.
      Assert.Equal(equipo, Sql("select valor from gen_config where modulo='parametros' and config='camposEquipos' and eid=@p0", Eid));
      Dictionary<string, string> campos = Campos(new Sesion(usuario).Seccion("parametros"));
      Assert.True(campos.ContainsKey("chb_camposEquipos$0") && campos.ContainsKey("chb_camposSolicitud$1"));
      // Exactly two checkboxes come back checked across all six lists, so the lists left unchecked
      // were saved empty.
      Assert.Equal(2, Regex.Matches(string.Join(" ", campos.Keys), "chb_").Count);
    }
  }
}
