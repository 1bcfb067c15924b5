Namespace samm_datos

''' <summary>
''' Loads the user's row once at construction; the getters read from that cached row.
''' </summary>
Public Class seg_usuario
    Private m_dtr_usuario As DataRow
    Public a_int_id As Integer
    Public a_int_id_perfil As Integer

    ''' <summary>
    ''' Thin wrapper that runs f_dtt_consultar on seg_usuario.
    ''' </summary>
    Public Shared Function f_dttseg_usuarios(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_empresa As String) As DataTable
        Return conexion.f_dtt_consultar("seg_usuario", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function

    Public Sub New(p_int_id As Integer, p_int_idUsuarioActual As Integer)
        ' Always reads company "01"; if no user has this id, Rows(0) throws.
        m_dtr_usuario = conexion.f_dtt_consultar("seg_usuario", "id=@p0", "", "", "01", p_int_id).Rows(0)
        a_int_id = p_int_id
        a_int_id_perfil = m_dtr_usuario("id_perfil")
    End Sub

    ''' <summary>
    ''' Reflects the row as it was at construction, not the current database state.
    ''' </summary>
    Public Function f_str_getEid() As String
        Return m_dtr_usuario("empresa")
    End Function

    Public Function f_str_getUid() As String
        Return m_dtr_usuario("uid")
    End Function
End Class

Public Class gen_archivo
    Private m_int_idUsuario As Integer
    Public a_int_idObjeto As Integer
    Public a_str_archivo As String
    Public a_str_archivoBinario As Byte()
    Public a_str_descripcion As String
    Public a_str_archivo_codigo As String
    Public a_str_tabla As String

    Public Sub New(p_int_idUsuarioActual As Integer)
        m_int_idUsuario = p_int_idUsuarioActual
    End Sub

    ''' <summary>
    ''' Values bind in column order: object id, file name, bytes, description, code, table, user.
    ''' The trailing SELECT returns this insert's rowid, which is taken from the first cell and
    ''' converted to String.
    ''' </summary>
    Public Function f_strInsertar(p_str_licencia As String, p_str_empresa As String, p_obj_transaccion As IDbTransaction) As String
        Return conexion.f_dtt_ejecutar("INSERT INTO gen_archivo VALUES(@p0, @p1, @p2, @p3, @p4, @p5, @p6); SELECT last_insert_rowid()", p_str_empresa,
                                       a_int_idObjeto, a_str_archivo, a_str_archivoBinario, a_str_descripcion, a_str_archivo_codigo, a_str_tabla, m_int_idUsuario).Rows(0)(0)
    End Function
End Class

''' <summary>
''' Holds one signature row: the signed object, its table, the signer's name and the acting user.
''' </summary>
Public Class gen_firma
    Private m_int_idUsuario As Integer
    Public a_int_idObjeto As Integer
    Public a_str_tabla As String
    Public a_str_nombre As String

    Public Shared Function f_dttgen_firmas(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_empresa As String) As DataTable
        Return conexion.f_dtt_consultar("gen_firma", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function

    Public Sub New(p_int_idUsuarioActual As Integer)
        m_int_idUsuario = p_int_idUsuarioActual
    End Sub

    Public Function f_strInsertar(p_str_licencia As String, p_str_empresa As String, p_obj_transaccion As IDbTransaction) As String
        ' The first column gets NULL, and the returned value is last_insert_rowid of this insert,
        ' converted to String.
        Return conexion.f_dtt_ejecutar("INSERT INTO gen_firma VALUES(NULL, @p0, @p1, @p2, @p3); SELECT last_insert_rowid()", p_str_empresa,
                                       a_int_idObjeto, a_str_tabla, a_str_nombre, m_int_idUsuario).Rows(0)(0)
    End Function
End Class

Public Class ort_programacion
    ''' <summary>
    ''' Thin wrapper that runs f_dtt_consultar on ort_programacion.
    ''' </summary>
    Public Shared Function f_dttort_programaciones(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_empresa As String) As DataTable
        Return conexion.f_dtt_consultar("ort_programacion", p_str_filtro, p_str_orden, p_str_campos, p_str_empresa)
    End Function
End Class

End Namespace
