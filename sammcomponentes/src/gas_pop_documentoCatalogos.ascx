<%@ Control Language="C#" Inherits="samm_componentes.controles_gas_pop_documentoCatalogos" %>
<asp:Label ID="lblDocumentos" runat="server" Text="Documentos anteriores del cliente" />
<asp:GridView ID="grvCatalogos" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:TemplateField>
            <HeaderTemplate><asp:CheckBox ID="chb_habilitar" runat="server" /></HeaderTemplate>
            <ItemTemplate><asp:CheckBox ID="chb_habilitar" runat="server" /><asp:Label ID="lblId" runat="server" Text='<%# Eval("id") %>' /></ItemTemplate>
        </asp:TemplateField>
        <asp:BoundField DataField="catalogo_codigo" HeaderText="res_campoGrilla,cat_catalogo_catalogo_codigo" />
        <asp:BoundField DataField="Catalogo" HeaderText="res_campoGrilla,cat_catalogo_catalogo" />
        <asp:BoundField DataField="cat_subtipoCatalogo_subtipoCatalogo" HeaderText="res_metadata,cat_subtipocatalogo_subtipocatalogo" />
        <asp:BoundField DataField="fechaCreacion" HeaderText="res_campoGrilla,cat_catalogo_fechacreacion" />
        <asp:BoundField DataField="precioVenta" HeaderText="res_campoGrilla,cat_catalogo_precioventa" />
        <asp:BoundField DataField="documentos" HeaderText="Documentos" HtmlEncode="false" />
    </Columns>
</asp:GridView>
<asp:Label ID="lblDocCreado" runat="server" />
<asp:Label ID="lblNoDoc" runat="server" />
<asp:Label ID="lblMensaje" runat="server" />
<ctl:BotonImagen ID="bti_aceptar" runat="server" AlternateText="Aceptar" Visible="false" />
