<%@ Control Language="VB" Inherits="samm_componentes.servicios_reporte_ort_firmarReporte" %>
