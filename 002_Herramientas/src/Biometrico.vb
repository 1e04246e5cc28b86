''' <summary>
''' Builds a numeric code from the current time as two-digit year, hour, month and day, then doubles
''' it and adds the branch number passed in.
''' </summary>
Public Class Biometrico

    Public Function CreaPass(ByVal numeroSuc As Integer)
        Dim dia, mes, anio, hora As String
        Dim codigo As String = ""
        Dim codigoi As Integer = 0
        dia = Now.Day
        mes = Now.Month
        anio = Now.Year
        hora = Now.Hour
        dia = String.Format("{0:00}", Convert.ToInt32(dia))
        mes = String.Format("{0:00}", Convert.ToInt32(mes))
        anio = String.Format("{0:00}", Convert.ToInt32(anio))
        ' The four-digit year keeps only its last two digits.
        anio = anio.Substring(2)
        hora = String.Format("{0:00}", Convert.ToInt32(hora))
        codigo = anio & hora & mes & dia
        codigoi = Convert.ToInt32(codigo)
        codigoi = codigoi * 2 + numeroSuc
        codigo = codigoi.ToString.Trim
        Return codigo
    End Function

End Class
