using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Reflection;
using System.Resources;
using System.Web;
using capadatos.samm_datos;

namespace samm_web {
  /// <summary>
  /// The signed-in user, role and company (put in the Session by the sign-in), the site's resource
  /// texts and the user's preferences.
  /// </summary>
  public static class web {
    private static object f_obj_sesion(string p_str_clave) {
      HttpContext ctx = HttpContext.Current;
      return (ctx == null || ctx.Session == null) ? null : ctx.Session[p_str_clave];
    }

    public static int f_int_usuarioActual() {
      object obj = f_obj_sesion("id_usuario");
      return obj == null ? 0 : Convert.ToInt32(obj);
    }

    /// <summary>The role id as text; "0" (a role with no rights) when nobody signed in.</summary>
    public static string f_str_rolActual() {
      object obj = f_obj_sesion("id_rol");
      return obj == null ? "0" : obj.ToString();
    }

    public static string f_str_empresaActual() {
      object obj = f_obj_sesion("eid");
      return obj == null ? "" : obj.ToString();
    }

    /// <summary>The company whose rows of the table the user works with: the user's own company.</summary>
    public static string f_str_empresaActual(string p_str_tabla) {
      return f_str_empresaActual();
    }

    /// <summary>The site's licence code, appSettings "licencia" in web.config ("" when unset).</summary>
    public static string f_str_licencia(bool p_bol_completa) {
      return ConfigurationManager.AppSettings["licencia"] ?? "";
    }

    /// <summary>
    /// The text of a key in the resource file "Resources.&lt;archivo&gt;.resources" of any loaded
    /// assembly, or "" when there is none.
    /// </summary>
    public static string f_str_textoDesdeArchivoRecurso(string p_str_archivo, string p_str_clave) {
      string str_recurso = "Resources." + p_str_archivo + ".resources";
      foreach (Assembly asm in AppDomain.CurrentDomain.GetAssemblies()) {
        if (asm.IsDynamic || Array.IndexOf(asm.GetManifestResourceNames(), str_recurso) < 0) {
          continue;
        }
        string str_texto = new ResourceManager("Resources." + p_str_archivo, asm).GetString(p_str_clave);
        if (str_texto != null) {
          return str_texto;
        }
      }
      return "";
    }

    /// <summary>The user's preferences (gen_preferencia), read once per session.</summary>
    private static Dictionary<string, string> f_dic_preferencias() {
      HttpContext ctx = HttpContext.Current;
      Dictionary<string, string> dic = ctx.Session["preferencias"] as Dictionary<string, string>;
      if (dic == null) {
        dic = new Dictionary<string, string>();
        DataTable dtt = tablas.f_dtt_ejecutarcomando("select preferencia, valor from gen_preferencia where id_usuario=@p0 and active=1 order by id", f_int_usuarioActual());
        foreach (DataRow fila in dtt.Rows) {
          dic[fila["preferencia"].ToString()] = fila["valor"].ToString();
        }
        ctx.Session["preferencias"] = dic;
      }
      return dic;
    }

    public static string f_str_leerPreferencia(string p_str_codigo) {
      string str_valor;
      return f_dic_preferencias().TryGetValue(p_str_codigo, out str_valor) ? str_valor : "";
    }

    public static void s_guardarPreferencia(string p_str_codigo, string p_str_valor) {
      int int_usuario = f_int_usuarioActual();
      if (tablas.f_int_ejecutar("update gen_preferencia set valor=@p2 where id_usuario=@p0 and preferencia=@p1 and active=1", int_usuario, p_str_codigo, p_str_valor) == 0) {
        tablas.f_int_ejecutar("insert into gen_preferencia (uid, eid, id_usuario, preferencia, valor) values (@p3, @p4, @p0, @p1, @p2)", int_usuario, p_str_codigo, p_str_valor, int_usuario.ToString(), f_str_empresaActual());
      }
      f_dic_preferencias()[p_str_codigo] = p_str_valor;
    }
  }
}
