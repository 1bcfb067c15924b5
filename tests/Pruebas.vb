Imports System.IO
Imports System.Net
Imports capadatos
Imports Xunit

' Against the sites of `./start test`; one class, so the tests take turns.
Public Class Pruebas
    ''' <summary>
    ''' The site folders sit two levels above the test binaries.
    ''' </summary>
    Shared raiz As String = AppDomain.CurrentDomain.BaseDirectory & "/../../"
    ''' <summary>
    ''' Base id is a random multiple of 1000 and sitio adds 1 per test, so each test gets new ids;
    ''' Next giving 42 means the first test uses 42001.
    ''' </summary>
    Shared id As Integer = New Random().Next(1, 99999) * 1000
    Const pagina = "http://127.0.0.1:8080/servicios/reporte/rep_indicador.aspx?qry="
    ''' <summary>
    ''' Matches the sign button when it is rendered disabled.
    ''' </summary>
    Const sinFirma = "btn_firmar""[^>]*disabled"

    Shared Sub sitio(nombre As String)
        ' Points DataDirectory at the site's App_Data so conexion opens the same SQLite files as
        ' the running site.
        AppDomain.CurrentDomain.SetData("DataDirectory", raiz & nombre & "/src/App_Data")
        id += 1
    End Sub

    Shared Function pedir(url As String, Optional html As String = Nothing, Optional campo As String = "", Optional valor As String = "", Optional boton As String = "") As String
        Dim cliente As New WebClient With {.Encoding = Text.Encoding.UTF8}
        ' With no earlier page given, this is a plain GET.
        If html Is Nothing Then Return cliente.DownloadString(url)
        ' Posting the button's name with a value makes ASP.NET raise that button's click.
        Dim valores As New Specialized.NameValueCollection From {{campo, valor}, {boton, "x"}}
        ' Copies the hidden __ fields, such as the view state, from the earlier response so the
        ' server can restore the controls' state.
        For Each oculto In Text.RegularExpressions.Regex.Matches(html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            valores.Add(oculto.Groups(1).Value, oculto.Groups(2).Value)
        Next
        Return Text.Encoding.UTF8.GetString(cliente.UploadValues(url, valores))
    End Function

    ' A new record, whose document has one mandatory evaluation item.
    Shared Function enlace(tabla As String) As String
        sitio("002_part")
        ' The same id serves as the programming record (both columns) and as the document of one
        ' mandatory item, "Hecho".
        conexion.f_dtt_ejecutar("INSERT INTO ort_programacion VALUES(@p0, @p0); INSERT INTO doc_evaluacion VALUES(NULL, @p0, 'Hecho', 1)", "01", id)
        ' The query is encrypted with the empty key and URL-escaped because Base64 can contain +,
        ' / and =.
        Return pagina & Uri.EscapeDataString(New samcore.CriptografiaAes().f_str_encriptar("r=ind&id=" & id & "&t=" & tabla, ""))
    End Function

    Shared Function firmar(url As String, html As String) As String
        Return pedir(url, html, "Firma1$txt_nombre", "Ana", "Firma1$btn_firmar")
    End Function

    Shared Function filas(tabla As String, Optional filtro As String = "idobjeto=@p0") As DataRowCollection
        ' Defaults to filtering on idobjeto equal to the current id.
        Return conexion.f_dtt_consultar(tabla, filtro, "", "", "01", id).Rows
    End Function

    <Fact>
    Sub Ejemplo()
        sitio("001_sammcontroles")
        conexion.f_dtt_ejecutar("INSERT INTO cat_listaPrecio VALUES(@p0, 'General', 15), (@p0, 'Mayor', 12)", "01", id)
        Dim url = "http://127.0.0.1:8080/sammcontroles/ejemplo.aspx?catalogo=" & id
        Dim html = pedir(url)
        Assert.Matches("<td>General</td><td>15</td>[\s\S]*<td>Mayor</td><td>12</td>", html)
        Assert.Contains(">aceptar<", pedir(url, html, boton:="valorLista1$btn_aceptar"))
    End Sub

    <Fact>
    Sub Consulta()
        sitio("002_part")
        ' "top 2 name" sorted by name descending should become LIMIT 2 and return the last two
        ' table names.
        Dim datos = conexion.f_dtt_consultar("sqlite_master", "type='table'", "name desc", "top 2 name", "01")
        Assert.Equal("seg_usuario ort_programacion", String.Join(" ", datos.Select.Select(Function(r) r.ItemArray.Single)))
        ' sqlite_master has five columns, which shows that an empty field list becomes *.
        Assert.Equal(5, conexion.f_dtt_consultar("sqlite_master", "", "", "", "01").Columns.Count)
    End Sub

    <Fact>
    Sub Cifrado()
        Dim cripto = samcore.FabricaCriptografia.f_obj_obtenerCriptografia()
        Assert.Equal("r=a&id=7", cripto.f_str_decriptar(cripto.f_str_encriptar("r=a&id=7", ""), ""))
        Assert.ThrowsAny(Of Exception)(Function() cripto.f_str_decriptar("basura", ""))
        Assert.ThrowsAny(Of Exception)(Function() cripto.f_str_decriptar(Nothing, ""))
    End Sub

    <Fact>
    Sub Reporte_abreConEvaluacionYSinFirma()
        ' A fresh link shows the page title, the mandatory item and a disabled sign button.
        Assert.Matches("(?s)Firma del reporte\s*</title>.*Hecho \(obligatoria\).*" & sinFirma, pedir(enlace("ort_reporteTecnico")))
    End Sub

    <Fact>
    Sub Evaluacion_enBlancoNoSeGuarda()
        Dim url = enlace("ort_reporteTecnico")
        ' A blank answer gives the warning, keeps signing disabled and stores no answer rows.
        Assert.Matches("(?s)Responda las preguntas obligatorias.*" & sinFirma, pedir(url, pedir(url), "evaluacionOT$rpt_items$ctl00$txt_respuesta", "", "evaluacionOT$btn_guardar"))
        Assert.Empty(filas("doc_evaluacionRespuesta", "id_documento=@p0"))
    End Sub

    <Fact>
    Sub Firma_pdfEnArchivosOEnGenArchivo()
        Dim url = enlace("ort_reporteTecnico")
        ' After "Sí" is saved and the page is signed, the item no longer shows; a second signing
        ' from a fresh GET should leave two signatures and a PDF in the record's folder under
        ' archivos.
        Assert.DoesNotContain("Hecho", firmar(url, pedir(url, pedir(url), "evaluacionOT$rpt_items$ctl00$txt_respuesta", "Sí", "evaluacionOT$btn_guardar")))
        firmar(url, pedir(url))
        Assert.Equal(2, filas("gen_firma").Count)
        Assert.StartsWith("%PDF", File.ReadAllText(Directory.GetFiles(raiz & "002_part/src/archivos/ort_reporteTecnico/" & id)(1)))
        url = enlace("ort_ot")
        ' With rutadocumentos set to '1', the ort_ot PDF is expected in gen_archivo instead; the
        ' setting is deleted afterwards so later tests run without it.
        conexion.f_dtt_ejecutar("INSERT INTO gen_parametro VALUES('rutadocumentos', 'general', '1')", "01")
        firmar(url, pedir(url))
        conexion.f_dtt_ejecutar("DELETE FROM gen_parametro", "01")
        Assert.Single(filas("gen_archivo"))
    End Sub

    <Fact>
    Sub Enlace_invalidoOFueraDeArchivos()
        ' An undecodable qry renders no evaluation control.
        Assert.DoesNotContain("evaluacionOT", pedir(pagina & "basura"))
        ' A table name of "../bin" should still store the signature but create no folder outside
        ' archivos.
        Dim url = enlace("../bin")
        firmar(url, pedir(url))
        Assert.Single(filas("gen_firma"))
        Assert.False(Directory.Exists(raiz & "002_part/src/bin/" & id))
    End Sub
End Class
