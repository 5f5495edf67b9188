<%@ Page Language="C#" Inherits="samm_componentes.forms_doc_detalle" %>
<%@ Register TagPrefix="uc" TagName="detalle" Src="~/controles/doc/inc_detalle.ascx" %>
<html><head><title>Detalle</title><script type="text/javascript" src="../../scripts/samm.js"></script></head><body>
<form id="form1" runat="server">
<uc:detalle ID="ctl_detalle" runat="server" />
</form>
</body></html>
