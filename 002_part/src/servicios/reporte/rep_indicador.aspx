<%@ Page Language="VB" Inherits="servicios_reporte_rep_indicador" %>
<%@ Register TagPrefix="samm" TagName="ort_firmarReporte" Src="ort_firmarReporte.ascx" %>
<%@ Register TagPrefix="samm" TagName="evaluaciones" Src="~/controles/doc/inc/evaluaciones.ascx" %>
<%@ Register TagPrefix="samm" TagName="Firma" Src="Firma.ascx" %>
<html><head runat="server" /><body><form runat="server">
    <samm:ort_firmarReporte ID="ort_firmarReporte1" runat="server" />
    <samm:evaluaciones ID="evaluacionOT" runat="server" />
    <samm:Firma ID="Firma1" runat="server" />
</form></body></html>
