Imports samm_componentes
Imports System.IO
Imports capadatos
Imports samcore


Partial Class servicios_reporte_rep_indicador
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled on every request by Page_Load from the loaded user record. These fields are not kept
    ''' in ViewState, so postback handlers rely on Page_Load having already run in the same request.
    ''' </summary>
    Dim a_int_idUsuarioActual As Integer
    Dim a_str_empresaActual As String
    Dim a_str_licencia As String

    Private m_str_parametroEncriptadoEval As String
    Private m_str_parametroDesencriptadoEval As String
    ''' <summary>
    ''' Taken from the factory when the page is built. sub_desencriptarURL fetches it again if it is
    ''' Nothing before any decryption.
    ''' </summary>
    Private m_obj_criptografia As ICriptografia = FabricaCriptografia.f_obj_obtenerCriptografia

    ''' <summary>
    ''' Holds the decrypted query parameters across postbacks. The keys read are "r", "id" and "t".
    ''' It stays Nothing when "qry" never decrypted, and the f_int_obtenerDocumentoOT and
    ''' f_bol_reporteFirmado guards return early in that case.
    ''' </summary>
    Public Property a_dic_keyParametros() As Dictionary(Of String, String)
        Get
            Return ViewState("a_dic_keyParametros")
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            ViewState("a_dic_keyParametros") = value
        End Set
    End Property

    Public Property a_int_idRegistroSeleccionado() As Integer
        Get
            Return ViewState("a_int_idRegistroSeleccionado")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idRegistroSeleccionado") = value
        End Set
    End Property

    ''' <summary>
    ''' Renders the report for p_int_id as PDF bytes and stores them. When the documents parameter
    ''' is "1", it inserts a gen_archivo record and returns the insert result. Otherwise it writes a
    ''' file and returns an empty string.
    ''' </summary>
    Private Function f_str_guardarregistrofirma(ByVal p_int_id As Integer) As String
        Dim t_byt_bytes As Byte()

        Dim a_str_rutadocumentos As String = samm_logica.Aplicacion.f_str_parametroGeneral(samm_logica.enu_config.rutadocumentos.ToString, "general", a_str_empresaActual)
        Dim t_str_resultado As String = ""
        ' The timestamp runs day, month, year, hour, minute, second and millisecond with no
        ' separators. A save made in a different millisecond therefore gets a different file name.
        Dim t_str_nombre As String = samcore.Aplicacion.f_str_textoRecurso("res_etiquetas_gen", "firma") & "_" & Now.ToString("ddMMyyyyHHmmssfff") & ".pdf"

        t_byt_bytes = samm_web.web.f_by_reporte(p_int_id, a_dic_keyParametros("r"), a_int_idUsuarioActual, a_str_empresaActual)

        If a_str_rutadocumentos = "1" Then
            Dim t_obj_archivo As New capadatos.samm_datos.gen_archivo(a_int_idUsuarioActual)
            t_obj_archivo.a_int_idObjeto = a_dic_keyParametros("id")
            t_obj_archivo.a_str_archivo = t_str_nombre
            t_obj_archivo.a_str_archivoBinario = t_byt_bytes
            t_obj_archivo.a_str_descripcion = t_str_nombre
            t_obj_archivo.a_str_archivo_codigo = "archivofirma"
            t_obj_archivo.a_str_tabla = a_dic_keyParametros("t")
            t_str_resultado = t_obj_archivo.f_strInsertar(a_str_licencia, a_str_empresaActual, Nothing)
        Else
            ' GetFullPath resolves any ".." segments coming from "t" or "id" first. This way the
            ' containment check below judges the folder that will actually be written.
            Dim t_str_carpeta As String = Path.GetFullPath(System.Web.HttpContext.Current.Server.MapPath("../../archivos/" & a_dic_keyParametros("t") & "/" & a_dic_keyParametros("id")))
            ' If the folder lies outside archivos, it returns an empty string and writes nothing.
            If Not f_bol_rutaDentroDeArchivos(t_str_carpeta) Then
                Return t_str_resultado
            End If

            If Not Directory.Exists(t_str_carpeta) Then
                Directory.CreateDirectory(t_str_carpeta)
            End If

            Dim fs As FileStream

            Dim t_str_ubicacion As String = Path.Combine(t_str_carpeta, t_str_nombre)

            ' FileMode.Create replaces any existing file with the same name.
            fs = New FileStream(t_str_ubicacion, FileMode.Create)
            fs.Write(t_byt_bytes, 0, t_byt_bytes.Length)
            fs.Close()
        End If
        Return t_str_resultado
    End Function

    ''' <summary>
    ''' Both paths end in exactly one separator before comparing, so a sibling such as "archivos2"
    ''' does not pass as a prefix. The length test rejects the base folder itself. For example,
    ''' ...\archivos\ort\5 becomes ...\archivos\ort\5\, which is longer than ...\archivos\ and
    ''' returns True, while ...\archivos alone has equal length and returns False. Case is ignored.
    ''' </summary>
    Private Function f_bol_rutaDentroDeArchivos(ByVal p_str_ruta As String) As Boolean
        Dim t_str_base As String = Path.GetFullPath(System.Web.HttpContext.Current.Server.MapPath("../../archivos/")).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim t_str_ruta As String = p_str_ruta.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Return t_str_ruta.StartsWith(t_str_base, StringComparison.OrdinalIgnoreCase) AndAlso t_str_ruta.Length > t_str_base.Length
    End Function


    ''' <summary>
    ''' After the signature control saves, this stores the PDF with the signature. It hides the
    ''' evaluation once a gen_firma row exists and recomputes what Firma1 requires.
    ''' </summary>
    Protected Sub Firma1_guardar(sender As Object, e As System.EventArgs) Handles Firma1.guardar

        f_str_guardarregistrofirma(a_dic_keyParametros("id"))
        If f_bol_reporteFirmado() Then
            evaluacionOT.Visible = False
        End If
        s_configurarRequisitoEvaluacionFirma()
    End Sub

    ''' <summary>
    ''' Recomputing here lets Firma1 see that the evaluation was saved in this load.
    ''' </summary>
    Protected Sub evaluacionOT_guardado(sender As Object, e As System.EventArgs) Handles evaluacionOT.guardado
        s_configurarRequisitoEvaluacionFirma()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Page.Title = samm_web.web.f_str_textoDesdeArchivoRecurso("res_etiquetas_ort", "firmaReporte")
        ' The parameter must be decrypted before anything reads a_dic_keyParametros or passes it
        ' to the child controls.
        m_str_parametroEncriptadoEval = Request.QueryString("qry")
        sub_desencriptarURL()
        ' The user context comes from the first row whose usuario is 'Superadministrador'. Rows(0)
        ' fails if no such row exists.
        Dim a_dtt_datos As DataTable = samm_datos.seg_usuario.f_dttseg_usuarios("usuario = 'Superadministrador'", "", "", "01")
        Dim a_obj_usuarioActual = New capadatos.samm_datos.seg_usuario(a_dtt_datos.Rows(0).Item("id"), a_dtt_datos.Rows(0).Item("id"))
        a_int_idUsuarioActual = a_obj_usuarioActual.a_int_id
        a_str_empresaActual = a_obj_usuarioActual.f_str_getEid
        a_str_licencia = a_obj_usuarioActual.f_str_getUid
        ort_firmarReporte1.a_str_empresaActual = a_obj_usuarioActual.f_str_getEid
        ort_firmarReporte1.a_int_idUsuarioActual = a_obj_usuarioActual.a_int_id
        ort_firmarReporte1.a_str_rolActual = a_obj_usuarioActual.a_int_id_perfil
        ort_firmarReporte1.a_int_idRegistro = a_obj_usuarioActual.a_int_id
        Firma1.a_str_empresaActual = a_obj_usuarioActual.f_str_getEid
        Firma1.a_str_rolActual = a_obj_usuarioActual.a_int_id_perfil
        Firma1.a_int_idUsuarioActual = a_obj_usuarioActual.a_int_id

        ' The evaluation is bound only on the first load. The signing requirement is recomputed on
        ' every request because Firma1's flags are set again each time.
        If Not Me.IsPostBack Then
            s_enlazarEvaluacion(a_obj_usuarioActual)
        End If
        s_configurarRequisitoEvaluacionFirma()
    End Sub

    ''' <summary>
    ''' Hides the evaluation when the report is already signed or has no OT document. Otherwise it
    ''' puts it in public, editable mode, demanding a new evaluation for that document.
    ''' </summary>
    Private Sub s_enlazarEvaluacion(ByVal p_obj_usuario As capadatos.samm_datos.seg_usuario)
        If f_bol_reporteFirmado() Then
            evaluacionOT.Visible = False
            Exit Sub
        End If

        Dim a_int_documentoOT As Integer = f_int_obtenerDocumentoOT()
        If a_int_documentoOT <= 0 Then
            evaluacionOT.Visible = False
            Exit Sub
        End If

        evaluacionOT.a_bol_modoPublico = True
        evaluacionOT.a_int_usuarioContexto = p_obj_usuario.a_int_id
        evaluacionOT.a_int_rolContexto = p_obj_usuario.a_int_id_perfil
        evaluacionOT.a_str_empresaContexto = p_obj_usuario.f_str_getEid
        evaluacionOT.a_str_licenciaContexto = p_obj_usuario.f_str_getUid
        evaluacionOT.a_bol_soloLectura = False
        evaluacionOT.a_bol_exigirNuevaEvaluacion = True
        evaluacionOT.a_bol_ocultarLinkPublico = True
        evaluacionOT.s_iniciarNuevaCarga()
        evaluacionOT.s_enlazar(a_int_documentoOT)
    End Sub

    Private Sub s_configurarRequisitoEvaluacionFirma()
        ' An evaluation is required only if the control is visible, has mandatory evaluations, and
        ' the report is unsigned. For example, a visible control with mandatory items and no
        ' signature gives True, while any signature row gives False.
        Dim t_bol_exigirEvaluacion As Boolean = evaluacionOT.Visible AndAlso evaluacionOT.a_bol_hayEvaluacionesObligatorias AndAlso Not f_bol_reporteFirmado()
        Firma1.a_bol_exigirEvaluacion = t_bol_exigirEvaluacion
        ' Counts as filled when nothing is required or when the evaluation was saved during the
        ' current load.
        Firma1.a_bol_evaluacionDiligenciada = (Not t_bol_exigirEvaluacion OrElse evaluacionOT.a_bol_evaluacionGuardadaEnCarga)
        Firma1.s_actualizarEstadoRequisitoEvaluacion()
    End Sub

    ''' <summary>
    ''' Returns 0 for a missing dictionary or key, a table other than ort_reporteTecnico, or a
    ''' non-numeric id. Otherwise it returns the first OT document id found among the report's
    ''' programaciones, ordered by that id.
    ''' </summary>
    Private Function f_int_obtenerDocumentoOT() As Integer
        If a_dic_keyParametros Is Nothing OrElse Not a_dic_keyParametros.ContainsKey("t") Then
            Return 0
        End If
        If Not a_dic_keyParametros.ContainsKey("id") Then
            Return 0
        End If
        If a_dic_keyParametros("t") <> "ort_reporteTecnico" Then
            Return 0
        End If
        If Not IsNumeric(a_dic_keyParametros("id")) Then
            Return 0
        End If

        ' CInt is applied to the id before it goes into the filter text, so only a number reaches
        ' the query.
        Dim t_dtt_programaciones As DataTable = samm_datos.ort_programacion.f_dttort_programaciones("id_reporteTecnico=" & CInt(a_dic_keyParametros("id")) & " and [id_documento.ot]>0", "[id_documento.ot]", "top 1 [id_documento.ot]", a_str_empresaActual)
        If t_dtt_programaciones.Rows.Count = 0 Then
            Return 0
        End If
        Return CInt(t_dtt_programaciones.Rows(0).Item("id_documento.ot"))
    End Function

    Private Function f_bol_reporteFirmado() As Boolean
        If a_dic_keyParametros Is Nothing OrElse Not a_dic_keyParametros.ContainsKey("t") Then
            Return False
        End If
        If Not a_dic_keyParametros.ContainsKey("id") Then
            Return False
        End If

        Dim t_int_idObjeto As Integer
        If Not Integer.TryParse(a_dic_keyParametros("id"), t_int_idObjeto) Then
            Return False
        End If

        ' Any gen_firma row for this id and table counts as signed. Quotes in the table name are
        ' doubled before they go into the filter.
        Dim t_dtt_firmas As DataTable = samm_datos.gen_firma.f_dttgen_firmas("idobjeto=" & t_int_idObjeto & " and tabla='" & a_dic_keyParametros("t").Replace("'", "''") & "'", "", "id", a_str_empresaActual)
        Return t_dtt_firmas.Rows.Count > 0
    End Function

    Public Sub sub_desencriptarURL()
        If m_obj_criptografia Is Nothing Then
            m_obj_criptografia = FabricaCriptografia.f_obj_obtenerCriptografia
        End If
        ' Parameters are rebuilt only when decryption succeeds. Otherwise a_dic_keyParametros
        ' keeps its ViewState value.
        If f_bol_validarEncriptado(m_str_parametroEncriptadoEval) Then sub_generarParametrosURL()
    End Sub

    Public Sub sub_generarParametrosURL()
        m_str_parametroDesencriptadoEval = m_obj_criptografia.f_str_decriptar(m_str_parametroEncriptadoEval, "")
        'se generan el diccionario
        Dim arrParametros() As String = m_str_parametroDesencriptadoEval.Split(New Char() {"&"c})
        Dim t_dic_keyParametros As New Dictionary(Of String, String)
        For Each str_parametro As String In arrParametros
            If str_parametro.Contains("=") Then
                ' The key is the text before the first "=", and the value is the text between the
                ' first and second "=". A repeated key makes Add throw.
                t_dic_keyParametros.Add(str_parametro.Split(New Char() {"="c})(0), str_parametro.Split(New Char() {"="c})(1))
            End If
        Next
        ' The same dictionary instance goes to the page and both controls, so they all read
        ' identical parameters.
        a_dic_keyParametros = t_dic_keyParametros
        Firma1.a_dic_keyParametros = t_dic_keyParametros
        ort_firmarReporte1.a_dic_keyParametros = t_dic_keyParametros
    End Sub

    ''' <summary>
    ''' Any exception raised while decrypting marks the text invalid. The decrypted value is
    ''' discarded here and computed again in sub_generarParametrosURL.
    ''' </summary>
    Public Function f_bol_validarEncriptado(ByVal text As String) As Boolean
        Try
            m_obj_criptografia.f_str_decriptar(text, "")
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Class
