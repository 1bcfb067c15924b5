Imports System.Web.UI.WebControls

Namespace samm_componentes

Public Class servicios_reporte_Firma
    Inherits System.Web.UI.UserControl

    Protected txt_nombre As TextBox
    Protected WithEvents btn_firmar As Button

    Public a_str_empresaActual As String
    Public a_str_rolActual As String
    Public a_int_idUsuarioActual As Integer
    Public a_dic_keyParametros As Dictionary(Of String, String)
    Public a_bol_exigirEvaluacion As Boolean
    Public a_bol_evaluacionDiligenciada As Boolean

    Public Event guardar As EventHandler

    ''' <summary>
    ''' The button state changes only when this is called, so the host must set both flags first.
    ''' </summary>
    Public Sub s_actualizarEstadoRequisitoEvaluacion()
        btn_firmar.Enabled = Not a_bol_exigirEvaluacion OrElse a_bol_evaluacionDiligenciada
    End Sub

    Protected Sub btn_firmar_Click(sender As Object, e As EventArgs) Handles btn_firmar.Click
        ' A blank or whitespace-only name saves nothing and raises no event.
        If txt_nombre.Text.Trim = "" Then Exit Sub
        ' The dictionary must hold the keys "id" and "t", or a KeyNotFoundException is thrown; the
        ' "id" text is converted to Integer.
        With New capadatos.samm_datos.gen_firma(a_int_idUsuarioActual)
            .a_int_idObjeto = a_dic_keyParametros("id")
            .a_str_tabla = a_dic_keyParametros("t")
            .a_str_nombre = txt_nombre.Text.Trim
            .f_strInsertar("", a_str_empresaActual, Nothing)
        End With
        ' Raised only after the insert has returned.
        RaiseEvent guardar(Me, EventArgs.Empty)
    End Sub
End Class

End Namespace
