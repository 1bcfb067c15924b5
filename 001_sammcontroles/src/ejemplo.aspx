<%@ Page Language="VB" %>
<%@ Register TagPrefix="samm" TagName="valorLista" Src="controles_general_valorLista.ascx" %>
<%@ Register TagPrefix="samm" TagName="bocadillo" Src="controles_general_bocadillo.ascx" %>
<script runat="server">
    Sub Page_Load()
        valorLista1.a_int_Catalogo = CInt(Request.QueryString("catalogo"))
        valorLista1.s_enlazar()
    End Sub

    Sub valorLista1_aceptar(sender As Object, e As EventArgs)
        lbl_aceptado.Text = "aceptar"
    End Sub
</script>
<html><body><form runat="server">
    <samm:bocadillo runat="server" />
    <samm:valorLista ID="valorLista1" runat="server" OnAceptar="valorLista1_aceptar" />
    <asp:Label ID="lbl_aceptado" runat="server" />
</form></body></html>
