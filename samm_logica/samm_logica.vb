''' <summary>
''' Reads general settings and catalog price lists from company databases, each call running a
''' single parameterized query through capadatos.
''' </summary>
Public Enum enu_config
    rutadocumentos
End Enum

Public Class Aplicacion
    Public Shared Function f_str_parametroGeneral(p_str_parametro As String, p_str_seccion As String, p_str_empresa As String) As String
        ' The aggregate returns one row even when nothing matches, so a missing setting yields ""
        ' rather than an index error.
        Return capadatos.conexion.f_dtt_consultar("gen_parametro", "parametro=@p0 and seccion=@p1", "", "ifnull(max(valor), '')", p_str_empresa, p_str_parametro, p_str_seccion).Rows(0)(0)
    End Function
End Class

Public Class Catalogo
    Public Shared Function f_dtt_listasDePrecioXCatalogo(p_int_catalogo As Integer, p_int_tipoCatalogo As Integer, p_int_idLista As Integer) As DataTable
        Return capadatos.conexion.f_dtt_consultar("cat_listaPrecio", "id_catalogo=@p0", "lista", "lista, valor", "01", p_int_catalogo)
    End Function
End Class
