Imports System.Web.UI.WebControls

Namespace samm_componentes

''' <summary>
''' User control that lists a document's evaluation items in a repeater, checks that mandatory ones
''' are answered, and stores one answer row per item; it reports whether mandatory items exist and
''' whether a save happened in the current load.
''' </summary>
Public Class controles_doc_inc_evaluaciones
    Inherits System.Web.UI.UserControl

    Protected rpt_items As Repeater
    Protected lbl_mensaje As Label
    Protected WithEvents btn_guardar As Button

    Public a_bol_modoPublico As Boolean
    Public a_int_rolContexto As Integer
    Public a_str_licenciaContexto As String
    Public a_bol_soloLectura As Boolean
    Public a_bol_exigirNuevaEvaluacion As Boolean
    Public a_bol_ocultarLinkPublico As Boolean

    Public Event guardado As EventHandler

    ''' <summary>
    ''' Kept in ViewState so it survives postbacks; before it is set, the Nothing it reads converts
    ''' to 0.
    ''' </summary>
    Public Property a_int_usuarioContexto() As Integer
        Get
            Return ViewState("usuario")
        End Get
        Set(value As Integer)
            ViewState("usuario") = value
        End Set
    End Property

    Public Property a_str_empresaContexto() As String
        Get
            Return ViewState("empresa")
        End Get
        Set(value As String)
            ViewState("empresa") = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by s_enlazar; until then the Nothing in ViewState reads as False.
    ''' </summary>
    Public ReadOnly Property a_bol_hayEvaluacionesObligatorias() As Boolean
        Get
            Return ViewState("obligatorias")
        End Get
    End Property

    ''' <summary>
    ''' True after a successful save and back to False after s_iniciarNuevaCarga; False before
    ''' either runs.
    ''' </summary>
    Public ReadOnly Property a_bol_evaluacionGuardadaEnCarga() As Boolean
        Get
            Return ViewState("guardada")
        End Get
    End Property

    Public Sub s_iniciarNuevaCarga()
        ViewState("guardada") = False
    End Sub

    ''' <summary>
    ''' Re-queries by the document id kept in ViewState, ordered by id, so on postback the rows line
    ''' up by position with the repeater items bound earlier, provided the table has not changed in
    ''' between.
    ''' </summary>
    Private Function f_dtt_items() As DataTable
        Return capadatos.conexion.f_dtt_consultar("doc_evaluacion", "id_documento=@p0", "id", "", a_str_empresaContexto, ViewState("documento"))
    End Function

    Public Sub s_enlazar(p_int_documento As Integer)
        ViewState("documento") = p_int_documento
        rpt_items.DataSource = f_dtt_items()
        rpt_items.DataBind()
        ' DataSource is typed Object, so this is a late-bound DataTable.Select; with one mandatory
        ' row among three, Length is 1 and the flag is True.
        ViewState("obligatorias") = rpt_items.DataSource.Select("obligatoria = 1").Length > 0
        btn_guardar.Visible = Not a_bol_soloLectura
    End Sub

    Protected Sub btn_guardar_Click(sender As Object, e As EventArgs) Handles btn_guardar.Click
        Dim t_dtt_items = f_dtt_items()
        ' Answers come in repeater order and are trimmed, so a whitespace-only answer counts as
        ' blank.
        Dim t_str_respuestas = rpt_items.Items.Cast(Of RepeaterItem).Select(Function(i) CType(i.FindControl("txt_respuesta"), TextBox).Text.Trim).ToArray
        ' Each mandatory row's index in the fresh table picks the answer at the same position; if
        ' the row at index 2 is mandatory and its answer is "", nothing is saved.
        If t_dtt_items.Select("obligatoria = 1").Any(Function(r) t_str_respuestas(t_dtt_items.Rows.IndexOf(r)) = "") Then
            lbl_mensaje.Text = "Responda las preguntas obligatorias."
            Exit Sub
        End If
        ' One INSERT per answer with no transaction, so a failure partway keeps the earlier rows;
        ' blank optional answers are stored as empty strings.
        For i As Integer = 0 To t_str_respuestas.Length - 1
            capadatos.conexion.f_dtt_ejecutar("INSERT INTO doc_evaluacionRespuesta VALUES(@p0, @p1, @p2, @p3)", a_str_empresaContexto,
                                              t_dtt_items.Rows(i)("id"), ViewState("documento"), t_str_respuestas(i), a_int_usuarioContexto)
        Next
        ' Set before raising the event so handlers already see a_bol_evaluacionGuardadaEnCarga as
        ' True.
        ViewState("guardada") = True
        RaiseEvent guardado(Me, EventArgs.Empty)
    End Sub
End Class

End Namespace
