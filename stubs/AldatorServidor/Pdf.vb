' Sustituto del servicio web ALDATOR: el PDF de cada versión, de una página con el texto del
' documento en Helvetica.
Imports System.Text

Module Pdf

    Function Generar(lineas As List(Of String)) As Byte()
        ' Latin-1: un byte por carácter, así las posiciones de la tabla xref son longitudes de texto.
        Dim latin1 = Encoding.GetEncoding("iso-8859-1")
        Dim contenido As New StringBuilder("BT /F1 11 Tf 50 800 Td 15 TL")
        For Each linea In lineas
            contenido.Append(" (").Append(linea.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")).Append(") Tj T*")
        Next
        contenido.Append(" ET")
        Dim objetos = New String() {
            "<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
            "<< /Length " & contenido.Length & " >>" & vbLf & "stream" & vbLf & contenido.ToString() & vbLf & "endstream"}
        Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
        Dim posiciones As New List(Of Integer)()
        For i = 0 To objetos.Length - 1
            posiciones.Add(pdf.Length)
            pdf.Append(i + 1).Append(" 0 obj" & vbLf).Append(objetos(i)).Append(vbLf & "endobj" & vbLf)
        Next
        Dim inicioXref = pdf.Length
        pdf.Append("xref" & vbLf & "0 ").Append(objetos.Length + 1).Append(vbLf & "0000000000 65535 f " & vbLf)
        For Each posicion In posiciones
            pdf.Append(posicion.ToString("D10")).Append(" 00000 n " & vbLf)
        Next
        pdf.Append("trailer << /Size ").Append(objetos.Length + 1).Append(" /Root 1 0 R >>" & vbLf)
        pdf.Append("startxref" & vbLf).Append(inicioXref).Append(vbLf & "%%EOF" & vbLf)
        Return latin1.GetBytes(pdf.ToString())
    End Function

End Module
