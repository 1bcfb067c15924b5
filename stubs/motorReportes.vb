' Stand-in for the report engine: a one-page PDF naming the report, record, user and company.
Public Module motorReportes
    Public Function f_by_generarPdf(p_str_reporte As String, p_int_id As Integer, p_int_idUsuario As Integer, p_str_empresa As String) As Byte()
        Dim t_str_texto = String.Format("Reporte {0}, registro {1}, usuario {2}, empresa {3}", p_str_reporte, p_int_id, p_int_idUsuario, p_str_empresa)
        t_str_texto = "BT /F1 12 Tf 72 720 Td (" & Text.RegularExpressions.Regex.Replace(t_str_texto, "[\\()]", "\$0") & ") Tj ET"
        Dim t_str_pdf = "%PDF-1.4" & vbLf & "1 0 obj <</Type/Catalog/Pages 2 0 R>> endobj" & vbLf & "2 0 obj <</Type/Pages/Kids[3 0 R]/Count 1>> endobj" & vbLf &
            "3 0 obj <</Type/Page/Parent 2 0 R/MediaBox[0 0 612 792]/Resources<</Font<</F1 4 0 R>>>>/Contents 5 0 R>> endobj" & vbLf &
            "4 0 obj <</Type/Font/Subtype/Type1/BaseFont/Helvetica/Encoding/WinAnsiEncoding>> endobj" & vbLf &
            "5 0 obj <</Length " & t_str_texto.Length & ">> stream" & vbLf & t_str_texto & vbLf & "endstream endobj" & vbLf
        Dim t_str_xref = "xref" & vbLf & "0 6" & vbLf & "0000000000 65535 f " & vbLf
        For i As Integer = 1 To 5
            t_str_xref &= t_str_pdf.IndexOf(i & " 0 obj").ToString("D10") & " 00000 n " & vbLf
        Next
        Return Text.Encoding.GetEncoding(1252).GetBytes(t_str_pdf & t_str_xref & "trailer <</Size 6/Root 1 0 R>>" & vbLf & "startxref" & vbLf & t_str_pdf.Length & vbLf & "%%EOF")
    End Function
End Module
