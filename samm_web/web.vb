''' <summary>
''' Forwards web-layer calls: resource text goes to samcore, and report PDF bytes come from
''' motorReportes, with the arguments reordered to fit its signature.
''' </summary>
Public Class web
    Public Shared Function f_str_textoDesdeArchivoRecurso(p_str_archivo As String, p_str_llave As String) As String
        Return samcore.Aplicacion.f_str_textoRecurso(p_str_archivo, p_str_llave)
    End Function

    Public Shared Function f_by_reporte(p_int_id As Integer, p_str_reporte As String, p_int_idUsuario As Integer, p_str_empresa As String) As Byte()
        Return motorReportes.f_by_generarPdf(p_str_reporte, p_int_id, p_int_idUsuario, p_str_empresa)
    End Function
End Class
