/*
 * Backs the general-settings page. It shows one of four sections at a time, fills its controls
 * from gen_config, and writes them back per control. A tab click reaches Tabs_CambioTab, which
 * runs s_enlazar. Each save button runs s_guardar for its own section. Both walk the same control
 * arrays from f_dic_secciones, so a control listed there is read and saved under one config name.
 * The tabs' key list lives in a plain field, not ViewState, so s_crearTabs must run on every
 * request, before postback events are raised.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using capadatos.samm_datos;
using samm_logica;

namespace samm_web {
  /// <summary>
  /// The general-settings page's sections, with the controls that its properties wrap and the tabs:
  /// four sections, each saved in gen_config under its tab's key as modulo and the control's name
  /// without its prefix as config (txt_correoPuerto -> "correoPuerto").
  /// </summary>
  public partial class forms_gen_maestros {
    private RequiredFieldValidator _rfv_rendirViewState;
    private Label _lbl_registrosDrop;
    private TextBox _txt_registrosDrop;
    private RequiredFieldValidator _rfv_registrosDrop;
    private RangeValidator _rgv_registrosDrop;
    private Label _lbl_correoServidor;
    private TextBox _txt_correoServidor;
    private RequiredFieldValidator _rfv_correoServidor;
    private Label _lbl_correoRemitente;
    private TextBox _txt_correoRemitente;
    private RequiredFieldValidator _rfv_correoRemitente;
    private Label _lbl_correoCertificado;
    private RadioButtonList _rbl_correoCertificado;
    private RequiredFieldValidator _rfv_correoCertificado;
    private Label _lbl_correoPuerto;
    private TextBox _txt_correoPuerto;
    private RequiredFieldValidator _rfv_correoPuerto;
    private Label _lbl_correoCredenciales;
    private TextBox _txt_correoCredenciales;
    private Label _lbl_servidor;
    private TextBox _txt_servidor;
    private Label _lbl_puerto;
    private TextBox _txt_puerto;
    private AjaxControlToolkit.FilteredTextBoxExtender _ftb_puerto;
    private Label _lbl_usuario;
    private TextBox _txt_usuario;
    private Label _lbl_clave;
    private TextBox _txt_clave;
    private Label _lbl_dominio;
    private TextBox _txt_dominio;
    private Label _lbl_tiempoejecucion;
    private TextBox _txt_tiempoejecucion;
    private Label _lbl_caracterBusquedaMultiple;
    private TextBox _txt_caracterBusquedaMultiple;
    private controles.BotonImagen _btn_guardarOtros;
    private View _svw_otros;
    private Label _lbl_recordarComentarios;
    private RadioButtonList _rad_recordarComentarios;
    private Label _lbl_recordarRecomendaciones;
    private RadioButtonList _rad_recordarRecomendaciones;
    private Label _lbl_formatoSolicitud;
    private samm_controles.controles_busquedaAvanzada _bus_formatoSol;
    private Label _lbl_formatoOt;
    private samm_controles.controles_busquedaAvanzada _bus_formatoOt;
    private controles.BotonImagen _btn_guardarMobile;
    private View _svw_mobile;
    private Label _lbl_reservarequalq;
    private RadioButtonList _rbl_reservarequalq;
    private Label _lbl_efectuarAlquiler;
    private RadioButtonList _rbl_efectuarAlquiler;
    private Label _lbl_detalleliquidacion;
    private RadioButtonList _rbl_detalleliquidaicon;
    private Label _lbl_bodegaperdidos;
    private samm_controles.controles_general_busquedaAvanzadaMultiple _bus_bodegaPerdidos;
    private controles.BotonImagen _btn_alquiler;
    private View _svm_alquiler;
    private Label _lbl_camposEquipos;
    private CheckBoxList _chb_camposEquipos;
    private Label _lbl_camposSolicitud;
    private CheckBoxList _chb_camposSolicitud;
    private Label _lbl_camposOT;
    private CheckBoxList _chb_camposOT;
    private Label _lbl_camposOC;
    private CheckBoxList _chb_camposOC;
    private Label _lbl_camposSolFormn;
    private CheckBoxList _chb_camposSolFormn;
    private Label _lbl_camposALQ;
    private CheckBoxList _chb_camposALQ;
    private controles.BotonImagen _btn_guardarParametros;
    private ValidationSummary _ValidationSummary1;
    private View _svw_param;
    private MultiView _mvw_modulos;
    private samm_controles.controles_general_popup _popup1;
    protected ValidationSummary vls_ort;
    protected ValidationSummary vls_doc;
    protected ValidationSummary vls_con;

    /// <summary>The controls of each section, by the key of its tab.</summary>
    private Dictionary<string, Control[]> f_dic_secciones() {
      // Built anew on each call. The keys must match the tab keys in s_crearTabs and the views in
      // s_enlazar. Indexing with any other key throws KeyNotFoundException, which is why s_enlazar
      // first maps unknown keys to "gen".
      Dictionary<string, Control[]> dic = new Dictionary<string, Control[]>();
      dic["gen"] = new Control[] { txt_registrosDrop, txt_correoServidor, txt_correoRemitente, rbl_correoCertificado, txt_correoPuerto,
        txt_correoCredenciales, txt_servidor, txt_puerto, txt_usuario, txt_clave, txt_dominio, txt_tiempoejecucion, txt_caracterBusquedaMultiple };
      dic["mobile"] = new Control[] { rad_recordarComentarios, rad_recordarRecomendaciones, bus_formatoSol, bus_formatoOt };
      dic["alquiler"] = new Control[] { rbl_reservarequalq, rbl_efectuarAlquiler, rbl_detalleliquidaicon, bus_bodegaPerdidos };
      dic["parametros"] = new Control[] { chb_camposEquipos, chb_camposSolicitud, chb_camposOT, chb_camposOC, chb_camposSolFormn, chb_camposALQ };
      return dic;
    }

    /// <summary>
    /// The tabs control keeps its list in memory only. Without this on a postback, nothing is
    /// rendered, and a click has no handler to rebind the section.
    /// </summary>
    private void s_crearTabs() {
      samm_controles.tabs tbs = this.Tabs;
      tbs.s_agregarTab("gen", "General");
      tbs.s_agregarTab("mobile", "Móvil");
      tbs.s_agregarTab("alquiler", "Alquiler");
      tbs.s_agregarTab("parametros", "Parámetros");
      tbs.CambioTab += new CommandEventHandler(this.Tabs_CambioTab);
    }

    protected void Tabs_CambioTab(object sender, CommandEventArgs e) {
      // The popup's visibility persists in ViewState. Without this reset, the last save message
      // would reappear over the newly chosen section.
      popup1.a_bol_visible = false;
      s_enlazar(e.CommandArgument.ToString());
    }

    /// <summary>Shows the section of the tab and fills its controls from gen_config.</summary>
    private void s_enlazar(string p_str_modulo) {
      Dictionary<string, View> dic_vistas = new Dictionary<string, View>();
      dic_vistas["gen"] = svw_otros;
      dic_vistas["mobile"] = svw_mobile;
      dic_vistas["alquiler"] = svm_alquiler;
      dic_vistas["parametros"] = svw_param;
      // Any key outside the four, such as the "" of a first request, shows General.
      if (!dic_vistas.ContainsKey(p_str_modulo)) {
        p_str_modulo = "gen";
      }
      mvw_modulos.SetActiveView(dic_vistas[p_str_modulo]);
      // Uses the key after the fallback, so the highlighted tab always matches the shown view.
      this.Tabs.a_str_tabActivo = p_str_modulo;
      // The Parametros lists are bound before the selection loop below. DataBind replaces the
      // items, so binding after selecting would lose the selection.
      if (p_str_modulo == "parametros") {
        s_llenarCampos(chb_camposEquipos, "equ_equipo");
        foreach (CheckBoxList chb in new CheckBoxList[] { chb_camposSolicitud, chb_camposOT, chb_camposOC, chb_camposSolFormn, chb_camposALQ }) {
          s_llenarCampos(chb, "doc_documento");
        }
      }
      // The overload ignores the table name and returns the signed-in user's company from the
      // Session.
      string str_eid = web.f_str_empresaActual("gen_config");
      foreach (Control ctl in f_dic_secciones()[p_str_modulo]) {
        // Reads the stored value under config name, section key and company. For example,
        // txt_correoPuerto in "gen" is read as ("correoPuerto", "gen", eid).
        string str_valor = Aplicacion.f_str_parametroGeneral(f_str_config(ctl), p_str_modulo, str_eid);
        // The search boxes derive from TextBox and take this branch, so a stored list such as
        // "7,9,alquiler" is shown as raw text.
        if (ctl is TextBox) {
          ((TextBox)ctl).Text = str_valor;
        } else {
          // A stored "7,9" selects exactly the items whose Value is "7" or "9" and deselects every
          // other item. The same applies to radio lists holding one value.
          List<string> lst_valores = new List<string>(str_valor.Split(','));
          foreach (ListItem itm in ((ListControl)ctl).Items) {
            itm.Selected = lst_valores.Contains(itm.Value);
          }
        }
      }
    }

    /// <summary>The record's own columns (all but id, uid, eid, active) as the choices of the list.</summary>
    private void s_llenarCampos(CheckBoxList p_chb_lista, string p_str_tabla) {
      // Lists only columns of the dbo schema, in table order. Text and value are both the column
      // name, so the saved value is a comma list of column names.
      p_chb_lista.DataSource = tablas.f_dtt_ejecutarcomando("select column_name from information_schema.columns where table_schema='dbo' and table_name=@p0 and column_name not in ('id','uid','eid','active') order by ordinal_position", p_str_tabla);
      p_chb_lista.DataTextField = "column_name";
      p_chb_lista.DataValueField = "column_name";
      p_chb_lista.DataBind();
    }

    private static string f_str_config(Control p_ctl) {
      // "chb_camposSolFormn" gives "camposSolFormn". With no underscore, IndexOf returns -1, and
      // the whole ID is used.
      return p_ctl.ID.Substring(p_ctl.ID.IndexOf('_') + 1);
    }

    /// <summary>
    /// Stores the section's values in gen_config and shows the result. An empty password keeps the
    /// stored one, since a password box never shows it back.
    /// </summary>
    private void s_guardar(string p_str_modulo) {
      // If any validator failed, no row of the section is written and the popup is left as it was.
      // For example, a txt_registrosDrop value rejected by its range validator stops the whole
      // save.
      if (!IsValid) {
        return;
      }
      string str_eid = web.f_str_empresaActual("gen_config");
      string str_errores = "";
      foreach (Control ctl in f_dic_secciones()[p_str_modulo]) {
        string str_valor;
        if (ctl is TextBox) {
          str_valor = ((TextBox)ctl).Text.Trim();
          // Only the password box has this exception; every other empty text is saved as "".
          if (ctl == txt_clave && str_valor == "") {
            continue;
          }
        } else {
          List<string> lst_valores = new List<string>();
          foreach (ListItem itm in ((ListControl)ctl).Items) {
            if (itm.Selected) {
              lst_valores.Add(itm.Value);
            }
          }
          // Selected values are joined in item order, and no selection is saved as "".
          str_valor = string.Join(",", lst_valores.ToArray());
        }
        // Looks for the active row of this section, config name and company; the lowest id wins if
        // there are several.
        DataTable dtt = tablas.f_dtt_ejecutarcomando("select id from gen_config where modulo=@p0 and config=@p1 and eid=@p2 and active=1 order by id", p_str_modulo, f_str_config(ctl), str_eid);
        gen_config obj_config = dtt.Rows.Count > 0 ? new gen_config(Convert.ToInt32(dtt.Rows[0]["id"]), web.f_int_usuarioActual()) : new gen_config(web.f_int_usuarioActual());
        obj_config.a_str_modulo = p_str_modulo;
        obj_config.a_str_config = f_str_config(ctl);
        obj_config.a_str_valor = str_valor;
        // Each control is written on its own. A failure on one is appended to the messages and the
        // loop goes on, so earlier controls stay saved.
        str_errores += obj_config.a_int_id == 0 ? obj_config.f_strInsertar(web.f_int_usuarioActual().ToString(), str_eid, null) : obj_config.f_strActualizar(null);
      }
      // An empty concatenation means every write returned no message.
      popup1.a_str_mensaje = str_errores == "" ? Resources.res_mensajes.datosGuardados : str_errores;
      popup1.a_bol_visible = true;
    }

    /// <summary>
    /// Each button saves only its own section; controls of the other sections are not read or
    /// written.
    /// </summary>
    protected void btn_guardarOtros_Click(object sender, ImageClickEventArgs e) {
      s_guardar("gen");
    }

    protected void btn_guardarMobile_Click(object sender, ImageClickEventArgs e) {
      s_guardar("mobile");
    }

    protected void btn_alquiler_Click(object sender, ImageClickEventArgs e) {
      s_guardar("alquiler");
    }

    protected void btn_guardarParametros_Click(object sender, ImageClickEventArgs e) {
      s_guardar("parametros");
    }
  }
}
