<%@ Control Language="VB" Inherits="samm_controles.controles_general_valorLista" %>
<asp:GridView ID="grd_precios" runat="server" />
<asp:Button ID="btn_aceptar" runat="server" Text="Aceptar" OnClick="OnAceptar" />
