<%@ Page Language="C#" Inherits="samm_componentes.forms_doc_catalogos" %>
<%@ Register TagPrefix="uc" TagName="catalogos" Src="~/controles/gas/pop_documentoCatalogos.ascx" %>
<html><head><title>Catálogos</title><script type="text/javascript" src="../../scripts/samm.js"></script></head><body>
<form id="form1" runat="server">
<samm:popup ID="popup" runat="server" />
<asp:Label ID="lbl_error" runat="server" />
<uc:catalogos ID="ctl_catalogos" runat="server" />
</form>
</body></html>
