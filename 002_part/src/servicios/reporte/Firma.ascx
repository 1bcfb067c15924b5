<%@ Control Language="VB" Inherits="samm_componentes.servicios_reporte_Firma" %>
Nombre: <asp:TextBox ID="txt_nombre" runat="server" />
<asp:Button ID="btn_firmar" runat="server" Text="Firmar" />
