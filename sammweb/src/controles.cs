using System;
using System.Collections.Generic;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using capadatos.samm_datos;

namespace samm_controles {
  /// <summary>A message shown over the page while a_bol_visible is set.</summary>
  public class popup : WebControl {
    public bool a_bol_visible {
      get { return ViewState["visible"] != null && (bool)ViewState["visible"]; }
      set { ViewState["visible"] = value; }
    }
    public string a_str_mensaje {
      get { return (string)ViewState["mensaje"] ?? ""; }
      set { ViewState["mensaje"] = value; }
    }

    protected override void Render(HtmlTextWriter writer) {
      if (a_bol_visible) {
        writer.Write("<div id=\"" + ClientID + "\" class=\"popup\">" + HttpUtility.HtmlEncode(a_str_mensaje) + "</div>");
      }
    }
  }

  public class controles_general_popup : popup {
  }

  /// <summary>
  /// The page's tabs. The page adds them on each request; a click posts back the tab's key, which
  /// becomes the active tab and is handed to CambioTab.
  /// </summary>
  public class tabs : WebControl, IPostBackEventHandler {
    private List<string[]> m_lst_tabs = new List<string[]>();
    public event CommandEventHandler CambioTab;

    public string a_str_tabActivo {
      get { return (string)ViewState["activo"] ?? ""; }
      set { ViewState["activo"] = value; }
    }

    public void s_agregarTab(string p_str_clave, string p_str_titulo) {
      m_lst_tabs.Add(new string[] { p_str_clave, p_str_titulo });
    }

    public void RaisePostBackEvent(string eventArgument) {
      Page.ClientScript.ValidateEvent(UniqueID, eventArgument);
      a_str_tabActivo = eventArgument;
      if (CambioTab != null) {
        CambioTab(this, new CommandEventArgs("tab", eventArgument));
      }
    }

    protected override void OnPreRender(EventArgs e) {
      base.OnPreRender(e);
      Page.ClientScript.GetPostBackEventReference(this, "");
    }

    protected override void Render(HtmlTextWriter writer) {
      writer.Write("<ul id=\"" + ClientID + "\" class=\"tabs\">");
      foreach (string[] tab in m_lst_tabs) {
        writer.Write("<li" + (tab[0] == a_str_tabActivo ? " class=\"activo\"" : "") + "><a href=\""
          + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(this, tab[0], true)) + "\">" + HttpUtility.HtmlEncode(tab[1]) + "</a></li>");
      }
      writer.Write("</ul>");
    }
  }

  /// <summary>A search box that keeps the chosen value in its text.</summary>
  public class controles_busquedaAvanzada : TextBox {
  }

  /// <summary>A search box that keeps several chosen values in its text, separated by commas.</summary>
  public class controles_general_busquedaAvanzadaMultiple : TextBox {
  }

  /// <summary>The attachments (gen_adjunto rows) of one record, as links.</summary>
  public class adjunto : WebControl {
    public string str_nombre_tabla { get; set; }
    public int int_id_documento { get; set; }
    public string str_tabla { get; set; }

    /// <summary>Lists the attachments of record int_id_documento of str_tabla (of p_int_id when that is 0).</summary>
    public void s_enlazar(int p_int_id) {
      DataTable dtt = tablas.f_dtt_ejecutarcomando("select adjunto, ruta from gen_adjunto where lower(tabla)=lower(@p0) and id_registro=@p1 and active=1 order by id",
        str_tabla ?? "", int_id_documento != 0 ? int_id_documento : p_int_id);
      List<string> lst = new List<string>();
      foreach (DataRow fila in dtt.Rows) {
        lst.Add(fila["adjunto"].ToString());
        lst.Add(fila["ruta"].ToString());
      }
      ViewState["adjuntos"] = lst.ToArray();
    }

    protected override void Render(HtmlTextWriter writer) {
      string[] strV = (string[])ViewState["adjuntos"] ?? new string[0];
      writer.Write("<span id=\"" + ClientID + "\" class=\"adjuntos\">");
      for (int i = 0; i < strV.Length; i += 2) {
        writer.Write("<a href=\"" + HttpUtility.HtmlAttributeEncode(strV[i + 1]) + "\">" + HttpUtility.HtmlEncode(strV[i]) + "</a> ");
      }
      writer.Write("</span>");
    }
  }
}

namespace controles {
  public class BotonImagen : ImageButton {
  }
}

namespace Resources {
  /// <summary>The site's messages.</summary>
  public static class res_mensajes {
    public static string verificarInformacion { get { return "Verifique la información"; } }
    public static string camposObligatorios { get { return "Los campos marcados son obligatorios"; } }
    public static string datosGuardados { get { return "Datos guardados"; } }
  }
}
