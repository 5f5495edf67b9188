<%@ Control Language="C#" Inherits="samm_componentes.controles_doc_inc_detalle" %>
<div>
    <asp:CheckBoxList ID="chbValores" runat="server" RepeatColumns="6" />
    <ctl:BotonImagen ID="bti_aceptar" runat="server" AlternateText="Aceptar" />
</div>
<asp:GridView ID="grd_items" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
        <asp:BoundField DataField="cat_catalogo_codigoinventario" HeaderText="Código inventario" />
        <asp:BoundField DataField="cat_catalogo_catalogo_codigo" HeaderText="Código" />
        <asp:TemplateField HeaderText="Ítem"><ItemTemplate><asp:Label ID="lbl_item" runat="server" Text='<%# Eval("itemdocumento") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="doc_incoterm_incoterm" HeaderText="Incoterm" />
        <asp:BoundField DataField="cantidadplaneado" HeaderText="Cant. planeada" />
        <asp:BoundField DataField="cantidadejecutado" HeaderText="Cant. ejecutada" />
        <asp:TemplateField HeaderText="Total planeado"><ItemTemplate><%# Eval("totalplaneado") %></ItemTemplate><FooterTemplate><asp:Label ID="lbl_TOTTotalPlaneado" runat="server" /></FooterTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="Total ejecutado"><ItemTemplate><%# Eval("totalejecutado") %></ItemTemplate><FooterTemplate><asp:Label ID="lbl_TOTTotalEjecutado" runat="server" /></FooterTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="Costo planeado"><ItemTemplate><%# Eval("costoplaneado") %></ItemTemplate><FooterTemplate><asp:Label ID="lbl_TOTcostoPlaneado" runat="server" /></FooterTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="Costo ejecutado"><ItemTemplate><%# Eval("costoejecutado") %></ItemTemplate><FooterTemplate><asp:Label ID="lbl_TOTcostoEjecutado" runat="server" /></FooterTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="IVA planeado"><ItemTemplate><%# Eval("ivaplaneado") %></ItemTemplate><FooterTemplate><asp:Label ID="lbl_TOTIvaPlaneado" runat="server" /></FooterTemplate></asp:TemplateField>
        <asp:BoundField DataField="ivaejecutado" HeaderText="IVA ejecutado" />
        <asp:BoundField DataField="subtotalplaneado" HeaderText="Subtotal planeado" />
        <asp:BoundField DataField="subtotalejecutado" HeaderText="Subtotal ejecutado" />
        <asp:BoundField DataField="dtoplaneado" HeaderText="Dto. planeado" />
        <asp:BoundField DataField="dtoejecutado" HeaderText="Dto. ejecutado" />
        <asp:BoundField DataField="valorunitarioplaneado" HeaderText="Valor unitario" />
        <asp:BoundField DataField="cantauxiliar" HeaderText="Cant. auxiliar" />
        <asp:TemplateField HeaderText="Adjuntos"><ItemTemplate><asp:Label ID="lbl_uso_datos" runat="server" /><samm:adjunto ID="adjuntos" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="Origen"><ItemTemplate><asp:Label ID="lbl_id" runat="server" Text='<%# Eval("id") %>' /> <asp:Label ID="lbl_documentoOrigen" runat="server" Text="Doc." /></ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
