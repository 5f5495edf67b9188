/*
 * Serves a settings page whose controls are grouped into View controls of a MultiView, with four
 * image buttons that each save their own group through a click handler hooked in the button's
 * property setter. On every request Page_Init runs first: it loads the current role's rights,
 * keeps the user only if the role has rights on both the page named in the URL and "gen_config",
 * sets the headers of three validation summaries and builds the tabs. Page_Load then binds the
 * "gen" section on the first request only and stores popup1 in the popup member on every request.
 * IRequiresSessionState gives the page read and write access to session state.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using samm_logica;

namespace samm_web {
  public partial class forms_gen_maestros : FormularioASPX, System.Web.SessionState.IRequiresSessionState {
    /// <summary>
    /// The setters are marked Synchronized, so assignments to a control field lock the page
    /// instance. The getters are not locked.
    /// </summary>
    protected virtual System.Web.UI.WebControls.RequiredFieldValidator rfv_rendirViewState {
      // Every control wrapper in this class is virtual and returns its backing field as is. A
      // Synchronized instance member locks on the page object itself, so any other code that locks
      // this same page instance waits while a setter runs.
      get { return _rfv_rendirViewState; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rfv_rendirViewState = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_registrosDrop {
      get { return _lbl_registrosDrop; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_registrosDrop = value; }
    }
    /// <summary>
    /// A RequiredFieldValidator marks the page invalid while the control it checks is empty or
    /// holds only its initial value, and the page's IsValid stays false until every such check
    /// passes.
    /// </summary>
    protected virtual System.Web.UI.WebControls.TextBox txt_registrosDrop {
      get { return _txt_registrosDrop; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_registrosDrop = value; }
    }
    protected virtual System.Web.UI.WebControls.RequiredFieldValidator rfv_registrosDrop {
      get { return _rfv_registrosDrop; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rfv_registrosDrop = value; }
    }
    /// <summary>
    /// A RangeValidator treats empty input as valid and checks only non-empty text, so on its own
    /// it lets a blank value through; rejecting blanks is the job of a required validator.
    /// </summary>
    protected virtual System.Web.UI.WebControls.RangeValidator rgv_registrosDrop {
      get { return _rgv_registrosDrop; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rgv_registrosDrop = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_correoServidor {
      get { return _lbl_correoServidor; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_correoServidor = value; }
    }
    /// <summary>
    /// The mail fields from txt_correoServidor to txt_correoPuerto each have a
    /// RequiredFieldValidator property declared beside them, so the page carries a required check
    /// for each of those inputs.
    /// </summary>
    protected virtual System.Web.UI.WebControls.TextBox txt_correoServidor {
      get { return _txt_correoServidor; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_correoServidor = value; }
    }
    protected virtual System.Web.UI.WebControls.RequiredFieldValidator rfv_correoServidor {
      get { return _rfv_correoServidor; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rfv_correoServidor = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_correoRemitente {
      get { return _lbl_correoRemitente; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_correoRemitente = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_correoRemitente {
      get { return _txt_correoRemitente; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_correoRemitente = value; }
    }
    protected virtual System.Web.UI.WebControls.RequiredFieldValidator rfv_correoRemitente {
      get { return _rfv_correoRemitente; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rfv_correoRemitente = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_correoCertificado {
      get { return _lbl_correoCertificado; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_correoCertificado = value; }
    }
    /// <summary>
    /// When a RequiredFieldValidator checks a RadioButtonList, it fails while no item is selected,
    /// because the list's selected value is then an empty string.
    /// </summary>
    protected virtual System.Web.UI.WebControls.RadioButtonList rbl_correoCertificado {
      get { return _rbl_correoCertificado; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rbl_correoCertificado = value; }
    }
    protected virtual System.Web.UI.WebControls.RequiredFieldValidator rfv_correoCertificado {
      get { return _rfv_correoCertificado; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rfv_correoCertificado = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_correoPuerto {
      get { return _lbl_correoPuerto; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_correoPuerto = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_correoPuerto {
      get { return _txt_correoPuerto; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_correoPuerto = value; }
    }
    protected virtual System.Web.UI.WebControls.RequiredFieldValidator rfv_correoPuerto {
      get { return _rfv_correoPuerto; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rfv_correoPuerto = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_correoCredenciales {
      get { return _lbl_correoCredenciales; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_correoCredenciales = value; }
    }
    /// <summary>
    /// Unlike the mail fields above it, the credentials box has no validator property declared
    /// beside it in this class.
    /// </summary>
    protected virtual System.Web.UI.WebControls.TextBox txt_correoCredenciales {
      get { return _txt_correoCredenciales; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_correoCredenciales = value; }
    }
    /// <summary>
    /// None of the fields from txt_servidor to txt_caracterBusquedaMultiple has a validator
    /// property in this class; only the port box gets any input control, through the extender below
    /// it.
    /// </summary>
    protected virtual System.Web.UI.WebControls.Label lbl_servidor {
      get { return _lbl_servidor; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_servidor = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_servidor {
      get { return _txt_servidor; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_servidor = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_puerto {
      get { return _lbl_puerto; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_puerto = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_puerto {
      get { return _txt_puerto; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_puerto = value; }
    }
    /// <summary>
    /// A FilteredTextBoxExtender restricts which characters can be typed into its target box in the
    /// browser only. A request posted without the page's script can still carry any text, so the
    /// value reaching the server is not guaranteed to be numeric.
    /// </summary>
    protected virtual AjaxControlToolkit.FilteredTextBoxExtender ftb_puerto {
      get { return _ftb_puerto; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _ftb_puerto = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_usuario {
      get { return _lbl_usuario; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_usuario = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_usuario {
      get { return _txt_usuario; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_usuario = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_clave {
      get { return _lbl_clave; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_clave = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_clave {
      get { return _txt_clave; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_clave = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_dominio {
      get { return _lbl_dominio; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_dominio = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_dominio {
      get { return _txt_dominio; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_dominio = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_tiempoejecucion {
      get { return _lbl_tiempoejecucion; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_tiempoejecucion = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_tiempoejecucion {
      get { return _txt_tiempoejecucion; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_tiempoejecucion = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_caracterBusquedaMultiple {
      get { return _lbl_caracterBusquedaMultiple; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_caracterBusquedaMultiple = value; }
    }
    protected virtual System.Web.UI.WebControls.TextBox txt_caracterBusquedaMultiple {
      get { return _txt_caracterBusquedaMultiple; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _txt_caracterBusquedaMultiple = value; }
    }
    /// <summary>
    /// This button saves the settings in the "otros" view. Its click handler is attached in the
    /// setter, not in markup.
    /// </summary>
    protected virtual controles.BotonImagen btn_guardarOtros {
      get { return _btn_guardarOtros; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set {
        // The handler is removed from the old control before the new one is stored. Without this,
        // reassigning the field would leave the click wired to a stale control or attached twice.
        if ((_btn_guardarOtros != null)) {
          // A fresh delegate can be used with -= because delegate removal matches on the target
          // object and method, not on the delegate instance, so this removes the handler that the
          // previous call to += added.
          _btn_guardarOtros.Click -= new System.Web.UI.ImageClickEventHandler(this.btn_guardarOtros_Click);
        }
        _btn_guardarOtros = value;
        // A null value only unhooks the handler, so the field can be cleared without a null
        // reference.
        if ((_btn_guardarOtros != null)) {
          _btn_guardarOtros.Click += new System.Web.UI.ImageClickEventHandler(this.btn_guardarOtros_Click);
        }
      }
    }
    /// <summary>
    /// svw_otros, svw_mobile, svm_alquiler and svw_param are View controls. A View's children are
    /// rendered only while that View is its MultiView's active one.
    /// </summary>
    protected virtual System.Web.UI.WebControls.View svw_otros {
      get { return _svw_otros; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _svw_otros = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_recordarComentarios {
      get { return _lbl_recordarComentarios; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_recordarComentarios = value; }
    }
    /// <summary>
    /// A RadioButtonList allows at most one selected item. Its SelectedValue is an empty string
    /// while none is chosen, and neither this list nor rad_recordarRecomendaciones has a validator
    /// property in this class.
    /// </summary>
    protected virtual System.Web.UI.WebControls.RadioButtonList rad_recordarComentarios {
      get { return _rad_recordarComentarios; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rad_recordarComentarios = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_recordarRecomendaciones {
      get { return _lbl_recordarRecomendaciones; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_recordarRecomendaciones = value; }
    }
    protected virtual System.Web.UI.WebControls.RadioButtonList rad_recordarRecomendaciones {
      get { return _rad_recordarRecomendaciones; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rad_recordarRecomendaciones = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_formatoSolicitud {
      get { return _lbl_formatoSolicitud; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_formatoSolicitud = value; }
    }
    /// <summary>
    /// Both format searches, bus_formatoSol and bus_formatoOt, share the controles_busquedaAvanzada
    /// type, so any change to that control's behaviour affects both fields alike.
    /// </summary>
    protected virtual samm_controles.controles_busquedaAvanzada bus_formatoSol {
      get { return _bus_formatoSol; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _bus_formatoSol = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_formatoOt {
      get { return _lbl_formatoOt; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_formatoOt = value; }
    }
    protected virtual samm_controles.controles_busquedaAvanzada bus_formatoOt {
      get { return _bus_formatoOt; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _bus_formatoOt = value; }
    }
    /// <summary>
    /// This button saves the mobile options view. Its click handler is attached in the setter.
    /// </summary>
    protected virtual controles.BotonImagen btn_guardarMobile {
      get { return _btn_guardarMobile; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set {
        // Same unhook-then-hook order as the other buttons, so only the current mobile save button
        // raises btn_guardarMobile_Click.
        if ((_btn_guardarMobile != null)) {
          _btn_guardarMobile.Click -= new System.Web.UI.ImageClickEventHandler(this.btn_guardarMobile_Click);
        }
        _btn_guardarMobile = value;
        if ((_btn_guardarMobile != null)) {
          _btn_guardarMobile.Click += new System.Web.UI.ImageClickEventHandler(this.btn_guardarMobile_Click);
        }
      }
    }
    protected virtual System.Web.UI.WebControls.View svw_mobile {
      get { return _svw_mobile; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _svw_mobile = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_reservarequalq {
      get { return _lbl_reservarequalq; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_reservarequalq = value; }
    }
    /// <summary>
    /// The rental view holds three radio lists and one multiple-selection search. No validator
    /// property in this class covers any of them, so an empty choice passes page validation.
    /// </summary>
    protected virtual System.Web.UI.WebControls.RadioButtonList rbl_reservarequalq {
      get { return _rbl_reservarequalq; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rbl_reservarequalq = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_efectuarAlquiler {
      get { return _lbl_efectuarAlquiler; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_efectuarAlquiler = value; }
    }
    protected virtual System.Web.UI.WebControls.RadioButtonList rbl_efectuarAlquiler {
      get { return _rbl_efectuarAlquiler; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rbl_efectuarAlquiler = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_detalleliquidacion {
      get { return _lbl_detalleliquidacion; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_detalleliquidacion = value; }
    }
    protected virtual System.Web.UI.WebControls.RadioButtonList rbl_detalleliquidaicon {
      get { return _rbl_detalleliquidaicon; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _rbl_detalleliquidaicon = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_bodegaperdidos {
      get { return _lbl_bodegaperdidos; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_bodegaperdidos = value; }
    }
    /// <summary>
    /// This is a multiple-selection search, unlike the single-selection searches used for the
    /// request and work order formats.
    /// </summary>
    protected virtual samm_controles.controles_general_busquedaAvanzadaMultiple bus_bodegaPerdidos {
      // The getter returns the multiple-selection control itself, so code reading the chosen
      // warehouses has to go through that control's own members rather than a single selected
      // value.
      get { return _bus_bodegaPerdidos; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _bus_bodegaPerdidos = value; }
    }
    /// <summary>
    /// This button saves the rental rules view. Its click handler is attached in the setter.
    /// </summary>
    protected virtual controles.BotonImagen btn_alquiler {
      get { return _btn_alquiler; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set {
        // Same unhook-then-hook order, so each click on the current rental button runs
        // btn_alquiler_Click exactly once.
        if ((_btn_alquiler != null)) {
          _btn_alquiler.Click -= new System.Web.UI.ImageClickEventHandler(this.btn_alquiler_Click);
        }
        _btn_alquiler = value;
        if ((_btn_alquiler != null)) {
          _btn_alquiler.Click += new System.Web.UI.ImageClickEventHandler(this.btn_alquiler_Click);
        }
      }
    }
    protected virtual System.Web.UI.WebControls.View svm_alquiler {
      get { return _svm_alquiler; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _svm_alquiler = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_camposEquipos {
      get { return _lbl_camposEquipos; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_camposEquipos = value; }
    }
    /// <summary>
    /// A CheckBoxList lets any number of items be checked, and each ListItem keeps its own Selected
    /// flag. SelectedValue returns only the first checked item, so reading all choices means
    /// walking the Items collection.
    /// </summary>
    protected virtual System.Web.UI.WebControls.CheckBoxList chb_camposEquipos {
      get { return _chb_camposEquipos; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _chb_camposEquipos = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_camposSolicitud {
      get { return _lbl_camposSolicitud; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_camposSolicitud = value; }
    }
    /// <summary>
    /// The six check-box lists from chb_camposEquipos to chb_camposALQ share the same type and have
    /// no validator properties, so a list with nothing checked passes validation.
    /// </summary>
    protected virtual System.Web.UI.WebControls.CheckBoxList chb_camposSolicitud {
      get { return _chb_camposSolicitud; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _chb_camposSolicitud = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_camposOT {
      get { return _lbl_camposOT; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_camposOT = value; }
    }
    protected virtual System.Web.UI.WebControls.CheckBoxList chb_camposOT {
      get { return _chb_camposOT; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _chb_camposOT = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_camposOC {
      get { return _lbl_camposOC; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_camposOC = value; }
    }
    protected virtual System.Web.UI.WebControls.CheckBoxList chb_camposOC {
      get { return _chb_camposOC; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _chb_camposOC = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_camposSolFormn {
      get { return _lbl_camposSolFormn; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_camposSolFormn = value; }
    }
    protected virtual System.Web.UI.WebControls.CheckBoxList chb_camposSolFormn {
      get { return _chb_camposSolFormn; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _chb_camposSolFormn = value; }
    }
    protected virtual System.Web.UI.WebControls.Label lbl_camposALQ {
      get { return _lbl_camposALQ; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _lbl_camposALQ = value; }
    }
    protected virtual System.Web.UI.WebControls.CheckBoxList chb_camposALQ {
      get { return _chb_camposALQ; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _chb_camposALQ = value; }
    }
    /// <summary>
    /// This button saves the per-record-type field choices. Its click handler is attached in the
    /// setter.
    /// </summary>
    protected virtual controles.BotonImagen btn_guardarParametros {
      get { return _btn_guardarParametros; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set {
        // Same unhook-then-hook order, so each click on the current parameters button runs
        // btn_guardarParametros_Click exactly once.
        if ((_btn_guardarParametros != null)) {
          _btn_guardarParametros.Click -= new System.Web.UI.ImageClickEventHandler(this.btn_guardarParametros_Click);
        }
        _btn_guardarParametros = value;
        if ((_btn_guardarParametros != null)) {
          _btn_guardarParametros.Click += new System.Web.UI.ImageClickEventHandler(this.btn_guardarParametros_Click);
        }
      }
    }
    /// <summary>
    /// A ValidationSummary collects the error messages of failed validators in its validation
    /// group. Page_Init sets the headers of vls_ort, vls_doc and vls_con, but it leaves this
    /// summary's header untouched.
    /// </summary>
    protected virtual System.Web.UI.WebControls.ValidationSummary ValidationSummary1 {
      get { return _ValidationSummary1; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _ValidationSummary1 = value; }
    }
    protected virtual System.Web.UI.WebControls.View svw_param {
      get { return _svw_param; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _svw_param = value; }
    }
    /// <summary>
    /// Holds the settings views, so only one section's controls are shown at a time.
    /// </summary>
    protected virtual System.Web.UI.WebControls.MultiView mvw_modulos {
      get { return _mvw_modulos; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _mvw_modulos = value; }
    }
    protected virtual samm_controles.controles_general_popup popup1 {
      // popup1 is the popup control placed on this page, and Page_Load copies this reference into
      // the popup member on every request.
      get { return _popup1; }
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
      set { _popup1 = value; }
    }
    /// <summary>
    /// Casts the context profile to DefaultProfile, so it only works when the site uses the default
    /// profile type.
    /// </summary>
    protected global::System.Web.Profile.DefaultProfile Profile {
      // The explicit cast throws InvalidCastException when the property is read if Context.Profile
      // is of another type; it does not return null.
      get { return ((global::System.Web.Profile.DefaultProfile)(this.Context.Profile)); }
    }
    
    protected global::System.Web.HttpApplication ApplicationInstance {
      // Reads the HttpApplication serving the current request from Context each time it is
      // accessed; it keeps no copy between calls.
      get { return this.Context.ApplicationInstance; }
    }
    
    /// <summary>
    /// Runs on every request, postbacks included, so the rights check and the tab setup happen
    /// before any load or click handler can act.
    /// </summary>
    protected void Page_Init(object sender, System.EventArgs e) {
			// Starts false and is overwritten by each rights check, so after the second check it
			// holds only that check's result.
			bool bol_permisosASPX = false;
      // A new Seguridad is created on each request, and the current role's rights are loaded into
      // it before either page check runs. Both checks below use this one instance.
      Seguridad loc_seg = new Seguridad();
			// Conversions.ToInteger throws if the current role string is not numeric, so an empty
			// or non-numeric role fails here before any rights check.
			loc_seg.s_setPermisos(Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(web.f_str_rolActual()));

			// Request.Path holds only the virtual path. Splitting
			// "/modulos/gen/forms/maestros.aspx" on '/' gives "", "modulos", "gen", "forms" and
			// "maestros.aspx", and the last element is the file name. A path ending in '/' would
			// leave an empty last element.
			string[] loc_partesUrl = Request.Path.Split('/');
			// Takes the last segment of the path, without the query string, and keeps what comes
			// before ".aspx". For example, "/modulos/gen/forms/maestros.aspx?x=a/b" gives "maestros".
			// The split is case-sensitive, so "MAESTROS.ASPX" is passed whole.
			bol_permisosASPX = loc_seg.f_bol_permisosASPX(Microsoft.VisualBasic.Strings.Split(loc_partesUrl[loc_partesUrl.Length - 1], ".aspx", -1, Microsoft.VisualBasic.CompareMethod.Binary)[0]
			, web.f_str_empresaActual("gui_funcionalidad"));
			// Two checks must both pass: rights on the page named in the URL, then rights on
			// "gen_config". Failing either one ends in the same redirect.
			if (bol_permisosASPX) {
				//GENERAL MAESTROS 
				bol_permisosASPX = loc_seg.f_bol_permisosASPX("gen_config", web.f_str_empresaActual("gui_funcionalidad"));
				// The same variable is reused, so at this point it holds only the "gen_config"
				// result, and the page-level result no longer matters.
				if (! bol_permisosASPX) {
					// On .NET Framework, Response.Redirect(url) ends the response by aborting the
					// thread, so the header and tab setup below never run for a user without
					// rights.
					Response.Redirect("../../forms/publica/actualizacion.htm");

				}
			}	else {
				
				//SI PRETENDEN ACCEDER POR DIRECCIÓN
				Response.Redirect("../../forms/publica/actualizacion.htm");
				
			}
			
      // The three summaries share one header, built from resource strings, so it follows the
      // current UI culture on each request.
      vls_ort.HeaderText = Resources.res_mensajes.verificarInformacion + ". " + Resources.res_mensajes.camposObligatorios;
      // All three headers are the same concatenation. With resources "A" and "B", each summary
      // shows "A. B".
      vls_doc.HeaderText = Resources.res_mensajes.verificarInformacion + ". " + Resources.res_mensajes.camposObligatorios;
      vls_con.HeaderText = Resources.res_mensajes.verificarInformacion + ". " + Resources.res_mensajes.camposObligatorios;
      // Called in Init rather than Load so the tabs exist before view state and postback events
      // are processed.
      s_crearTabs();
    }
    
    /// <summary>
    /// Page_Load runs after Page_Init in the page life cycle, so when it executes, both rights
    /// checks have passed and the tabs already exist.
    /// </summary>
    protected void Page_Load(object sender, System.EventArgs e) {
      // Data is bound only on the first request. On postbacks the controls keep their values from
      // view state, so edits are not overwritten before the save handlers read them.
      if (!IsPostBack) {
        // Loads the general section, and the active tab is set to the same "gen" key so the shown
        // tab matches the bound data.
        s_enlazar("gen");
        // s_enlazar is called with the literal key "gen" and the active tab is set to the same
        // literal, so changing the starting section means changing both strings together.
        this.Tabs.a_str_tabActivo = "gen";
      }
      // Assigned on every request, postbacks included, because this reference is not kept between
      // requests and handlers that show messages need it.
      this.popup = this.popup1;
    }
  }
}
