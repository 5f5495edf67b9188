<%@ Page Language="C#" AutoEventWireup="true" Inherits="samm_web.forms_gen_maestros" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Configuración general</title></head>
<body>
  <form id="frm_maestros" runat="server">
    <samm:controles_general_popup ID="popup1" runat="server" />
    <samm:tabs ID="Tabs" runat="server" />
    <asp:MultiView ID="mvw_modulos" runat="server" ActiveViewIndex="0">
    <asp:View ID="svw_otros" runat="server">
      <h2>General</h2>
      <asp:ValidationSummary ID="vls_ort" runat="server" ValidationGroup="gen" />
      <asp:RequiredFieldValidator ID="rfv_rendirViewState" runat="server" ControlToValidate="txt_registrosDrop" ValidationGroup="gen" Display="None" ErrorMessage="Registros por lista" />
      <p><asp:Label ID="lbl_registrosDrop" runat="server" AssociatedControlID="txt_registrosDrop" Text="Registros por lista" />
        <asp:TextBox ID="txt_registrosDrop" runat="server" />
        <asp:RequiredFieldValidator ID="rfv_registrosDrop" runat="server" ControlToValidate="txt_registrosDrop" ValidationGroup="gen" Text="*" ErrorMessage="Registros por lista" />
        <asp:RangeValidator ID="rgv_registrosDrop" runat="server" ControlToValidate="txt_registrosDrop" Type="Integer" MinimumValue="1" MaximumValue="1000" ValidationGroup="gen" Text="*" ErrorMessage="Registros por lista: de 1 a 1000" /></p>
      <p><asp:Label ID="lbl_correoServidor" runat="server" AssociatedControlID="txt_correoServidor" Text="Servidor de correo" />
        <asp:TextBox ID="txt_correoServidor" runat="server" />
        <asp:RequiredFieldValidator ID="rfv_correoServidor" runat="server" ControlToValidate="txt_correoServidor" ValidationGroup="gen" Text="*" ErrorMessage="Servidor de correo" /></p>
      <p><asp:Label ID="lbl_correoRemitente" runat="server" AssociatedControlID="txt_correoRemitente" Text="Remitente" />
        <asp:TextBox ID="txt_correoRemitente" runat="server" />
        <asp:RequiredFieldValidator ID="rfv_correoRemitente" runat="server" ControlToValidate="txt_correoRemitente" ValidationGroup="gen" Text="*" ErrorMessage="Remitente" /></p>
      <p><asp:Label ID="lbl_correoCertificado" runat="server" AssociatedControlID="rbl_correoCertificado" Text="Conexión segura (SSL)" />
        <asp:RadioButtonList ID="rbl_correoCertificado" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
          <asp:ListItem Value="1" Text="Sí" /><asp:ListItem Value="0" Text="No" />
        </asp:RadioButtonList>
        <asp:RequiredFieldValidator ID="rfv_correoCertificado" runat="server" ControlToValidate="rbl_correoCertificado" ValidationGroup="gen" Text="*" ErrorMessage="Conexión segura" /></p>
      <p><asp:Label ID="lbl_correoPuerto" runat="server" AssociatedControlID="txt_correoPuerto" Text="Puerto del correo" />
        <asp:TextBox ID="txt_correoPuerto" runat="server" />
        <asp:RequiredFieldValidator ID="rfv_correoPuerto" runat="server" ControlToValidate="txt_correoPuerto" ValidationGroup="gen" Text="*" ErrorMessage="Puerto del correo" /></p>
      <p><asp:Label ID="lbl_correoCredenciales" runat="server" AssociatedControlID="txt_correoCredenciales" Text="Credenciales del correo" />
        <asp:TextBox ID="txt_correoCredenciales" runat="server" /></p>
      <p><asp:Label ID="lbl_servidor" runat="server" AssociatedControlID="txt_servidor" Text="Servidor" />
        <asp:TextBox ID="txt_servidor" runat="server" /></p>
      <p><asp:Label ID="lbl_puerto" runat="server" AssociatedControlID="txt_puerto" Text="Puerto" />
        <asp:TextBox ID="txt_puerto" runat="server" />
        <ajaxToolkit:FilteredTextBoxExtender ID="ftb_puerto" runat="server" TargetControlID="txt_puerto" FilterType="Numbers" /></p>
      <p><asp:Label ID="lbl_usuario" runat="server" AssociatedControlID="txt_usuario" Text="Usuario" />
        <asp:TextBox ID="txt_usuario" runat="server" /></p>
      <p><asp:Label ID="lbl_clave" runat="server" AssociatedControlID="txt_clave" Text="Clave" />
        <asp:TextBox ID="txt_clave" runat="server" TextMode="Password" /></p>
      <p><asp:Label ID="lbl_dominio" runat="server" AssociatedControlID="txt_dominio" Text="Dominio" />
        <asp:TextBox ID="txt_dominio" runat="server" /></p>
      <p><asp:Label ID="lbl_tiempoejecucion" runat="server" AssociatedControlID="txt_tiempoejecucion" Text="Tiempo de ejecución (minutos)" />
        <asp:TextBox ID="txt_tiempoejecucion" runat="server" /></p>
      <p><asp:Label ID="lbl_caracterBusquedaMultiple" runat="server" AssociatedControlID="txt_caracterBusquedaMultiple" Text="Carácter de búsqueda múltiple" />
        <asp:TextBox ID="txt_caracterBusquedaMultiple" runat="server" /></p>
      <p><ctl:BotonImagen ID="btn_guardarOtros" runat="server" ImageUrl="~/imagenes/guardar.svg" AlternateText="Guardar" ValidationGroup="gen" /></p>
    </asp:View>
    <asp:View ID="svw_mobile" runat="server">
      <h2>Móvil</h2>
      <asp:ValidationSummary ID="vls_doc" runat="server" ValidationGroup="mobile" />
      <p><asp:Label ID="lbl_recordarComentarios" runat="server" AssociatedControlID="rad_recordarComentarios" Text="Recordar comentarios" />
        <asp:RadioButtonList ID="rad_recordarComentarios" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
          <asp:ListItem Value="1" Text="Sí" /><asp:ListItem Value="0" Text="No" />
        </asp:RadioButtonList></p>
      <p><asp:Label ID="lbl_recordarRecomendaciones" runat="server" AssociatedControlID="rad_recordarRecomendaciones" Text="Recordar recomendaciones" />
        <asp:RadioButtonList ID="rad_recordarRecomendaciones" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
          <asp:ListItem Value="1" Text="Sí" /><asp:ListItem Value="0" Text="No" />
        </asp:RadioButtonList></p>
      <p><asp:Label ID="lbl_formatoSolicitud" runat="server" AssociatedControlID="bus_formatoSol" Text="Formato de solicitud" />
        <samm:controles_busquedaAvanzada ID="bus_formatoSol" runat="server" /></p>
      <p><asp:Label ID="lbl_formatoOt" runat="server" AssociatedControlID="bus_formatoOt" Text="Formato de orden de trabajo" />
        <samm:controles_busquedaAvanzada ID="bus_formatoOt" runat="server" /></p>
      <p><ctl:BotonImagen ID="btn_guardarMobile" runat="server" ImageUrl="~/imagenes/guardar.svg" AlternateText="Guardar" ValidationGroup="mobile" /></p>
    </asp:View>
    <asp:View ID="svm_alquiler" runat="server">
      <h2>Alquiler</h2>
      <asp:ValidationSummary ID="vls_con" runat="server" ValidationGroup="alquiler" />
      <p><asp:Label ID="lbl_reservarequalq" runat="server" AssociatedControlID="rbl_reservarequalq" Text="Reservar equipos al alquilar" />
        <asp:RadioButtonList ID="rbl_reservarequalq" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
          <asp:ListItem Value="1" Text="Sí" /><asp:ListItem Value="0" Text="No" />
        </asp:RadioButtonList></p>
      <p><asp:Label ID="lbl_efectuarAlquiler" runat="server" AssociatedControlID="rbl_efectuarAlquiler" Text="Efectuar el alquiler" />
        <asp:RadioButtonList ID="rbl_efectuarAlquiler" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
          <asp:ListItem Value="1" Text="Sí" /><asp:ListItem Value="0" Text="No" />
        </asp:RadioButtonList></p>
      <p><asp:Label ID="lbl_detalleliquidacion" runat="server" AssociatedControlID="rbl_detalleliquidaicon" Text="Detalle en la liquidación" />
        <asp:RadioButtonList ID="rbl_detalleliquidaicon" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
          <asp:ListItem Value="1" Text="Sí" /><asp:ListItem Value="0" Text="No" />
        </asp:RadioButtonList></p>
      <p><asp:Label ID="lbl_bodegaperdidos" runat="server" AssociatedControlID="bus_bodegaPerdidos" Text="Bodegas de equipos perdidos" />
        <samm:controles_general_busquedaAvanzadaMultiple ID="bus_bodegaPerdidos" runat="server" /></p>
      <p><ctl:BotonImagen ID="btn_alquiler" runat="server" ImageUrl="~/imagenes/guardar.svg" AlternateText="Guardar" ValidationGroup="alquiler" /></p>
    </asp:View>
    <asp:View ID="svw_param" runat="server">
      <h2>Parámetros</h2>
      <p><asp:Label ID="lbl_camposEquipos" runat="server" AssociatedControlID="chb_camposEquipos" Text="Campos de equipos" />
        <asp:CheckBoxList ID="chb_camposEquipos" runat="server" RepeatColumns="4" /></p>
      <p><asp:Label ID="lbl_camposSolicitud" runat="server" AssociatedControlID="chb_camposSolicitud" Text="Campos de la solicitud" />
        <asp:CheckBoxList ID="chb_camposSolicitud" runat="server" RepeatColumns="4" /></p>
      <p><asp:Label ID="lbl_camposOT" runat="server" AssociatedControlID="chb_camposOT" Text="Campos de la orden de trabajo" />
        <asp:CheckBoxList ID="chb_camposOT" runat="server" RepeatColumns="4" /></p>
      <p><asp:Label ID="lbl_camposOC" runat="server" AssociatedControlID="chb_camposOC" Text="Campos de la orden de compra" />
        <asp:CheckBoxList ID="chb_camposOC" runat="server" RepeatColumns="4" /></p>
      <p><asp:Label ID="lbl_camposSolFormn" runat="server" AssociatedControlID="chb_camposSolFormn" Text="Campos del formulario de solicitud" />
        <asp:CheckBoxList ID="chb_camposSolFormn" runat="server" RepeatColumns="4" /></p>
      <p><asp:Label ID="lbl_camposALQ" runat="server" AssociatedControlID="chb_camposALQ" Text="Campos del alquiler" />
        <asp:CheckBoxList ID="chb_camposALQ" runat="server" RepeatColumns="4" /></p>
      <p><ctl:BotonImagen ID="btn_guardarParametros" runat="server" ImageUrl="~/imagenes/guardar.svg" AlternateText="Guardar" ValidationGroup="parametros" /></p>
      <asp:ValidationSummary ID="ValidationSummary1" runat="server" ValidationGroup="parametros" />
    </asp:View>
    </asp:MultiView>
  </form>
</body>
</html>
