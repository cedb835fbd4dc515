''' <summary>
''' Shared helpers that turn colors into "#rrggbb" text and back, coerce objects to booleans, and
''' build quoted literals and column expressions for SQL text. The ToDB overloads wrap dates,
''' strings, integers and doubles in single quotes. The overload that takes a decimales value picks
''' a number format from the company's configured decimal places through FormatearNumero, and it may
''' swap the decimal symbol. The column helpers take a field name that includes a dot, such as
''' "t.campo", and use the text after the last dot as the column alias.
''' </summary>
Public Class cVt

    Public Shared Function ToColor_IsHexa(hexColor As String) As Color
        ' Only the first six hex digits after the "#" is removed are read, so "#FF8000" gives
        ' 255,128,0. Short or non-hex input throws inside the Try and comes back as Color.Empty.
        Try
            hexColor = hexColor.Replace("#", "")
            Dim r As String = hexColor.Substring(0, 2)
            Dim g As String = hexColor.Substring(2, 2)
            Dim b As String = hexColor.Substring(4, 2)
            Dim newColor As Color = Color.Empty

            Dim nR As Integer = Int32.Parse(r, System.Globalization.NumberStyles.HexNumber)
            Dim nG As Integer = Int32.Parse(g, System.Globalization.NumberStyles.HexNumber)
            Dim nB As Integer = Int32.Parse(b, System.Globalization.NumberStyles.HexNumber)

            newColor = Color.FromArgb(nR, nG, nB)
            Return newColor
        Catch ex As Exception
            Return Color.Empty
        End Try
    End Function

    Public Shared Function ToHexa_IsColor(actColor As Color) As String
        Dim Res, vR, vG, vB As String
        ' Each channel is lowercase hex padded to two digits, so 255,8,0 gives "#ff0800". The
        ' alpha channel is dropped.
        vR = Convert.ToString(actColor.R, 16)
        If vR.Length = 1 Then vR = "0" & vR
        vG = Convert.ToString(actColor.G, 16)
        If vG.Length = 1 Then vG = "0" & vG
        vB = Convert.ToString(actColor.B, 16)
        If vB.Length = 1 Then vB = "0" & vB
        Res = "#" & vR & vG & vB
        Return Res
    End Function


    Public Shared Function EsNumerico(ByVal o As Object) As Boolean
        ' This test is False only for Nothing. The 511 is overwritten by TryParse.
        If TypeOf (o) Is Object Then
            Dim dbl As Double = 511
            Return Double.TryParse(o.ToString(), dbl)
        Else
            Return False
        End If
    End Function

    Public Shared Function ToBool(ByVal o As Object) As Boolean
        ' Numbers win first, so "0" and "-0.0" give False and "2" gives True. Non-numeric text
        ' counts only if it reads as "True" or "False". Anything else gives False.
        If EsNumerico(o) Then
            Return Convert.ToDouble(o) <> 0
        Else
            Dim b As Boolean
            If o IsNot Nothing AndAlso Boolean.TryParse(o.ToString(), b) Then Return b
            Return False
        End If
    End Function
    Public Shared Function ToDBHora(ByVal d As Object) As String
        ' Convert.ToDateTime throws on text it cannot parse. These three helpers differ only in
        ' the format placed between the quotes.
        Return "'" & Convert.ToDateTime(d).ToString("HH:mm:ss") & "'"
    End Function

    Public Shared Function ToDBFyH(ByVal d As Object) As String
        Return "'" & Convert.ToDateTime(d).ToString("yyyy-MM-dd HH:mm:ss") & "'"
    End Function

    Public Shared Function ToDBFecha(ByVal d As Object) As String
        Return "'" & Convert.ToDateTime(d).ToString("yyyy-MM-dd") & "'"
    End Function

    Public Shared Function ToDB(ByVal x As String) As String

        ' Backslashes become forward slashes before quotes are escaped. This keeps the backslash
        ' added for each quote from being rewritten.
        x = x.Replace("\", "/").ToString()
        x = x.Replace("'", "\'").ToString()
        x = "'" & x & "'"
        Return x
    End Function

    Public Shared Function ToDB(ByVal x As Int64) As String
        ' Whole numbers are also sent quoted.
        Return "'" & x & "'"
    End Function


    Public Shared Function ToDB(ByVal x As Double) As String
        Dim nx As Int64

        ' Fractional part rounded to two places. For x = 3.25, ndec is 0.25 and nx is 3, so the
        ' result is '3.25'. For x = -0.5, nx stays 0 and the branch below adds the minus sign,
        ' giving '-0.5'.
        Dim ndec As Double = Math.Abs(x Mod 1).ToString("##0.00")
        If x < 0 Then
            If Math.Abs(x) <> ndec Then
                nx = x + ndec
            End If
        Else
            nx = x - ndec
        End If
        ' A whole number yields ndec 0, whose text "0" is too short, so x is returned as it is.
        If ndec.ToString().Length > 2 Then
            If nx = 0 And x < 0 Then
                Return "'-" & nx & "." & ndec.ToString().Substring(2, ndec.ToString().Length - 2) & "'"
            Else
                Return "'" & nx & "." & ndec.ToString().Substring(2, ndec.ToString().Length - 2) & "'"
            End If
        Else
            Return "'" & x & "'"
        End If
    End Function

    Public Shared Function ToDB(ByVal x As Double, ByVal f As MyEnums.decimales) As String
        Dim sF As String = ""
        ' Values not listed leave sF empty, so ToString uses its default format.
        Select Case f
            Case MyEnums.decimales.Bulto
                sF = FormatearNumero(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.decimales_bulto)
            Case MyEnums.decimales.Cantidad
                sF = FormatearNumero(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.decimalesCantidad)
            Case MyEnums.decimales.Empresa
                sF = FormatearNumero(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.decimales_empresa)
            Case MyEnums.decimales.Peso
                sF = FormatearNumero(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.decimalesPesoEmpresa)
            Case MyEnums.decimales.Piezas
                sF = FormatearNumero(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.decimalesPiezasEmpresa)
            Case MyEnums.decimales.Precio
                sF = FormatearNumero(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.decimalesPrecio)
            Case MyEnums.decimales.Tasa
                sF = FormatearNumero(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.decimalesTasasEmpresa)
            Case MyEnums.decimales.Volumen
                sF = FormatearNumero(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.decimalesVolumenEmpresa)
            Case MyEnums.decimales.d0
                sF = FormatearNumero(0)
            Case MyEnums.decimales.d1
                sF = FormatearNumero(1)
            Case MyEnums.decimales.d2
                sF = FormatearNumero(2)
            Case MyEnums.decimales.d3
                sF = FormatearNumero(3)
            Case MyEnums.decimales.d4
                sF = FormatearNumero(4)
            Case MyEnums.decimales.d5
                sF = FormatearNumero(5)
            Case MyEnums.decimales.d6
                sF = FormatearNumero(6)
            Case MyEnums.decimales.d7
                sF = FormatearNumero(7)
            Case MyEnums.decimales.d8
                sF = FormatearNumero(8)
        End Select
        ' With a defined decimal symbol, the company's symbol in the formatted text is swapped for
        ' xConeMyDvr.d.
        If MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.Decimal_Definido Then
            Return "'" & Convert.ToDecimal(x).ToString(sF).Replace(MdlMyDVR.xConeMyDvr.aMyDAF.oEmpresa.Simbolo_Decimal, MdlMyDVR.xConeMyDvr.d) & "'"
        Else
            Return "'" & Convert.ToDecimal(x).ToString(sF) & "'"
        End If
    End Function
    ''' <summary>
    ''' "#00" forces at least two integer digits, so 5.5 with two decimals formats as "05.50".
    ''' Inputs outside 0 to 8 return an empty format.
    ''' </summary>
    Public Shared Function FormatearNumero(ByVal xVal As Integer) As String
        Dim f As String = ""
        Select Case xVal
            Case 0
                Return "#00"
            Case 1
                Return "#00.0"
            Case 2
                Return "#00.00"
            Case 3
                Return "#00.000"
            Case 4
                Return "#00.0000"
            Case 5
                Return "#00.00000"
            Case 6
                Return "#00.000000"
            Case 7
                Return "#00.0000000"
            Case 8
                Return "#00.00000000"
        End Select
        Return f
    End Function

    Public Shared Function ToStr_IsBool(ByVal xDBFl As String, ByVal xTxtFalse As String, ByVal xTxtTrue As String, ByVal xAS As String) As String
        ' The field must contain a dot. Otherwise LastIndexOf returns -1 and Remove throws.
        Dim f As String = xDBFl.Remove(0, xDBFl.LastIndexOf("."))
        f = f.Replace(".", "").Trim
        ' A non-blank xAS replaces the alias taken from the field name.
        If xAS.Trim <> "" Then f = xAS
        ' MySQL ELT is one-based. Adding 1 to Abs of the flag maps 0 to the false text and 1 or -1
        ' to the true text. For "a.activo" the result is "Elt(Abs(a.activo) + 1,'No','Si') AS
        ' activo".
        f = "Elt(Abs(" & xDBFl.Trim & ") + 1,'" & xTxtFalse.Trim & "','" & xTxtTrue.Trim & "') AS " & f
        Return f
    End Function

    Public Shared Function ToStr_IsDateTime(ByVal xDBFl As String, Optional ByVal xAlias As String = "") As String
        Dim f As String = xDBFl.Remove(0, xDBFl.LastIndexOf("."))
        f = f.Replace(".", "").Trim
        If xAlias.Trim <> "" Then f = xAlias
        ' Renders as day/month/year with the time appended.
        f = "(date_format(" & xDBFl.Trim & ", '%d/%m/%Y %T')) as " & f
        Return f
    End Function
    Public Shared Function ToStr_IsDate(ByVal xDBFl As String) As String
        Dim f As String = xDBFl.Remove(0, xDBFl.LastIndexOf("."))
        f = f.Replace(".", "").Trim
        f = "date_format(" & xDBFl.Trim & ", '%d/%m/%Y') as " & f
        Return f
    End Function


    Public Shared Function ToNoSi_IsBool(ByVal xDBFl As String, Optional ByVal xNOSI As String = "") As String
        Dim f As String = xDBFl.Remove(0, xDBFl.LastIndexOf("."))
        ' xNOSI is a quoted SQL list inserted as written, so its items need their own quotes.
        If xNOSI.Trim = "" Then xNOSI = "'No','Si'"
        f = f.Replace(".", "").Trim
        f = "ELT(Abs(" & xDBFl.Trim & ") +1 ," & xNOSI.Trim & ") AS " & f
        Return f
    End Function

    Public Shared Function ToTrueFalse_IsBool(ByVal xDBFl As String) As String
        Dim f As String = xDBFl.Remove(0, xDBFl.LastIndexOf("."))
        f = f.Replace(".", "").Trim
        f = "Elt(Abs(" & xDBFl.Trim & ") + 1,'False','True') AS " & f
        Return f
    End Function

    Public Shared Function ToPres_IsNum(ByVal xDBFl As String, ByVal xPre_Txt As String) As String
        Dim f As String = xDBFl.Remove(0, xDBFl.LastIndexOf("."))
        f = f.Replace(".", "").Trim
        ' With no +1 here, a value of 1 selects the first text in xPre_Txt. A value of 0 matches
        ' no item.
        f = "ELT(Abs(" & xDBFl.Trim & ") , " & xPre_Txt & ") AS " & f
        Return f
    End Function

    Public Shared Function wStrBoolean(ByVal xDBFl As String) As String
        Dim f As String = xDBFl.Remove(0, xDBFl.LastIndexOf("."))
        f = f.Replace(".", "").Trim
        ' The field is cast to a binary string and takes the alias derived from its name.
        f = "Cast(" & xDBFl.Trim & " AS BINARY) as " & f
        Return f
    End Function


End Class
