Namespace samm_componentes

''' <summary>
''' Holds only public context fields for the host page to fill; no logic here reads them.
''' </summary>
Public Class servicios_reporte_ort_firmarReporte
    Inherits System.Web.UI.UserControl

    Public a_str_empresaActual As String
    Public a_int_idUsuarioActual As Integer
    Public a_str_rolActual As String
    Public a_int_idRegistro As Integer
    Public a_dic_keyParametros As Dictionary(Of String, String)
End Class

End Namespace
