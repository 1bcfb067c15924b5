Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

' SQL on App_Data/<company>.db (SQLite); values go in as @p0, @p1, ...
Public Class conexion

    ''' <summary>
    ''' A leading "top N" in the field list becomes a trailing LIMIT N, and an empty list becomes *;
    ''' "top 2 name" gives "SELECT name FROM t ... LIMIT 2". The filter and order are pasted in as
    ''' SQL text, and only the values are bound as parameters.
    ''' </summary>
    Public Shared Function f_dtt_consultar(p_str_tabla As String, p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_empresa As String, ParamArray p_obj_valores() As Object) As DataTable
        Dim t_obj_campos = Regex.Match(p_str_campos, "^\s*(top\s+(\d+)\s+)?(.*)", RegexOptions.IgnoreCase)
        Return f_dtt_ejecutar("SELECT " & If(t_obj_campos.Groups(3).Value = "", "*", t_obj_campos.Groups(3).Value) & " FROM " & p_str_tabla &
                              If(p_str_filtro = "", "", " WHERE " & p_str_filtro) & If(p_str_orden = "", "", " ORDER BY " & p_str_orden) &
                              If(t_obj_campos.Groups(2).Success, " LIMIT " & t_obj_campos.Groups(2).Value, ""), p_str_empresa, p_obj_valores)
    End Function

    Public Shared Function f_dtt_ejecutar(p_str_sql As String, p_str_empresa As String, ParamArray p_obj_valores() As Object) As DataTable
        Dim t_obj_comando As New SqliteCommand(p_str_sql, New SqliteConnection("Data Source=|DataDirectory|/" & p_str_empresa & ".db"))
        For i As Integer = 0 To p_obj_valores.Length - 1
            t_obj_comando.Parameters.AddWithValue("@p" & i, p_obj_valores(i))
        Next
        Dim t_dtt_datos As New DataTable
        Call New SqliteDataAdapter(t_obj_comando).Fill(t_dtt_datos)
        Return t_dtt_datos
    End Function

End Class
