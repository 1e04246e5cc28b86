' Builds a relative path for a temporary file from a company, branch, date and folio, and computes
' a check digit for a string of decimal digits. The two functions share no state and can be called
' in any order.
Imports DT_WeldevanSucursal.Tablas
Imports DT_WeldevanSucursal.Catalogos
Imports DT_WeldevanSucursal.ProcesoVS

Public Class Utilerias

    Public Function ArchivoRisc(ByVal intEmpresa As Integer, ByVal intSucursal As Integer, ByVal dtFecha As Date, ByVal dblFolio As Double)
        ' Each part is padded with zeros to a fixed width: company 2, branch 4, month 2, folio 8.
        ' The year is written as it is, and the day of the date is not used. For example, company
        ' 3, branch 12 and folio 7 give the pieces "03", "0012" and "00000007".
        Dim strArchivo As String = "Temp\T" & intEmpresa.ToString.Trim.PadLeft(2, "0") & intSucursal.ToString.Trim.PadLeft(4, "0") & dtFecha.Year.ToString.Trim & dtFecha.Month.ToString.Trim.PadLeft(2, "0") & dblFolio.ToString.Trim.PadLeft(8, "0") & ".Risc"

        Return strArchivo

    End Function

    Public Function CalculaDigitoV(ByVal strCadena As String) As Integer
        Dim strCaracter As String = ""
        Dim dblCifra As Integer = 0
        Dim dblCifraR As Integer = 0
        Dim intMatriz As Integer = 0
        Dim intMultiplicador As Integer = 2
        Dim dblSumaP As Integer = 0
        ' The loop runs from the rightmost digit leftward, so the weight 2 always falls on the
        ' last digit. An empty or blank string skips the loop and returns 0.
        For i As Integer = strCadena.Trim.Length - 1 To 0 Step -1
            strCaracter = strCadena.Trim.Substring(i, 1)
            ' Any character that is not a digit makes Convert.ToInt16 throw a FormatException,
            ' which reaches the caller.
            dblCifra = Convert.ToInt16(strCaracter)
            intMatriz = dblCifra * intMultiplicador
            intMultiplicador = If(intMultiplicador = 1, 2, 1)
            If intMatriz > 9 Then
                ' A weighted digit is at most 9 × 2 = 18, so it has two digits, and their sum is
                ' used instead. For example, 16 becomes 1 + 6 = 7.
                intMatriz = Convert.ToInt16(intMatriz.ToString.Trim.Substring(0, 1)) + Convert.ToInt16(intMatriz.ToString.Trim.Substring(1, 1))
            End If
            dblSumaP += intMatriz
        Next
        ' Example "4528": 16→7, 2, 10→1 and 4 sum to 14, and (1+1)*10 − 14 = 6; a sum that is a
        ' multiple of 10 gives 0.
        Dim dblCalc As Integer = (dblSumaP \ 10 + 1) * 10
        dblCifraR = (dblCalc - dblSumaP) Mod 10
        Return dblCifraR

    End Function

End Class
