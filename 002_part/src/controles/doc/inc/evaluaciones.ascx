<%@ Control Language="VB" Inherits="samm_componentes.controles_doc_inc_evaluaciones" %>
<asp:Repeater ID="rpt_items" runat="server"><ItemTemplate>
    <p><%# Eval("descripcion") & If(Eval("obligatoria") = 1, " (obligatoria)", "") %> <asp:TextBox ID="txt_respuesta" runat="server" /></p>
</ItemTemplate></asp:Repeater>
<asp:Label ID="lbl_mensaje" runat="server" EnableViewState="false" />
<asp:Button ID="btn_guardar" runat="server" Text="Guardar evaluación" />
