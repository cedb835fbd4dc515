' Stand-in for the suite's GoDoc plug-in (GoDoc.dll, documents module), not in this repo.
' MyDAF.oDocumentosDev creates Daf.Documento.ToDoc (aBegins), the calculation objects and the forms below.
' The calculations work on the company database named by the caller (e.g. "emp1").
Public Class ToDoc
    Friend Shared oCnx As MyDvr3.MyDVR
    Public Sub aBegins(ByVal pCone As MyDvr3.MyDVR)
        oCnx = pCone
    End Sub
End Class

' Accounting entries: each one takes the next note number of its journal (account_entry) and is
' dated as its document; the DataTables are what the entry is made from.
Public Class CApuntesContable
    Private Function Apunte(ByVal db As String, ByVal clave As String, ByVal fecha As Object) As Integer
        If fecha Is Nothing Then Return 0
        Dim n As Integer = CInt(Tabla(ToDoc.oCnx, "SELECT COALESCE(MAX(note_num), 0) + 1 FROM " & db & ".account_entry WHERE cod_journal = @p0", clave).Rows(0)(0))
        Exec(ToDoc.oCnx, "INSERT INTO " & db & ".account_entry (cod_journal, note_num, entry_date) VALUES (@p0, @p1, @p2)", clave, n, fecha)
        Return n
    End Function
    Private Function Fecha(ByVal s As String, ByVal oid As String) As Object
        Dim dt = Tabla(ToDoc.oCnx, s, oid)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
    End Function
    Public Function GeneraApunteContableDocumento(ByVal pOidDoc As String, ByVal db As String, ByVal clave As String) As Integer
        Return Apunte(db, clave, Fecha("SELECT fecha_doc FROM " & db & ".svdoc WHERE oid_doc = @p0", pOidDoc))
    End Function
    Public Function GeneraApunteContablePrevision(ByVal pOidPre As String, ByVal db As String, ByVal clave As String) As Integer
        Return Apunte(db, clave, Fecha("SELECT d.fecha_doc FROM " & db & ".svpre p JOIN " & db & ".svdoc d ON d.oid_doc = p.oid_doc WHERE p.oid_pre = @p0", pOidPre))
    End Function
    Public Function GeneraApunteContableAmortizacion(ByVal pOid As String, ByVal db As String, ByVal clave As String, ByVal agrupa As Boolean, ByVal tipo As String) As Integer
        Return Apunte(db, clave, Date.Today)
    End Function
    Public Function GetDatableApunteContableDocumento(ByVal pOidDoc As String, ByVal db As String) As DataTable
        Return Tabla(ToDoc.oCnx, "SELECT d.oid_cue, SUM(l.importe) AS importe FROM " & db & ".svdoc d JOIN " & db & ".svldoc l ON l.oid_doc = d.oid_doc WHERE d.oid_doc = @p0 GROUP BY d.oid_cue", pOidDoc)
    End Function
    Public Function GetDatableApunteContableRemesa(ByVal pOidRem As String, ByVal db As String) As DataTable
        Return Tabla(ToDoc.oCnx, "SELECT oid_pre, oid_doc, importe FROM " & db & ".svpre WHERE oid_rem = @p0", pOidRem)
    End Function
    Public Function GetDatableApunteContableAmortizacion(ByVal pOid As String, ByVal agrupa As Boolean, ByVal tipo As String, ByVal db As String) As DataTable
        Return Tabla(ToDoc.oCnx, "SELECT @p0 AS oid, @p1 AS agrupa, @p2 AS tipo", pOid, agrupa, tipo)
    End Function
End Class

' Recalculates the document's line amounts (quantity by price) and saves them.
Public Class CCalcDocumento
    Public Sub CalculoGrabacionDocumento(ByVal pOidDoc As String, ByVal db As String, ByVal pTipoCalc As Char, ByVal p1 As String, ByVal p2 As String, ByVal p3 As String, ByVal p4 As String, ByVal p5 As String, ByVal p6 As String, ByVal pOidOrigen As String)
        Exec(ToDoc.oCnx, "UPDATE " & db & ".svldoc SET importe = ROUND(cantidad * precio, 2) WHERE oid_doc = @p0", pOidDoc)
    End Sub
End Class

' Exports the document's lines (database xEmpresa) to an Excel workbook in the temp folder.
Public Class ExpLinsDocExcel
    Public xOid_doc As String = "", xEmpresa As String = ""
    Public xFichero As String = ""
    Public Sub Inicio()
        Dim dt = Tabla(ToDoc.oCnx, "SELECT orden_linea, oid_art, cantidad, precio, importe FROM " & xEmpresa & ".svldoc WHERE oid_doc = @p0 ORDER BY orden_linea", xOid_doc)
        Dim xl = CreateObject("Excel.Application")
        Dim sh = xl.Workbooks.Add().ActiveSheet
        For c = 0 To dt.Columns.Count - 1
            sh.Cells(1, c + 1).Value = dt.Columns(c).ColumnName
            For r = 0 To dt.Rows.Count - 1 : sh.Cells(r + 2, c + 1).Value = dt.Rows(r)(c) : Next
        Next
        xFichero = IO.Path.Combine(IO.Path.GetTempPath(), "LineasDoc_" & xEmpresa & "_" & xOid_doc & ".xls")
        xl.ActiveWorkbook.SaveAs(xFichero)
        xl.Quit()
    End Sub
End Class

Public Class ProcImpDocXls : Inherits Frm
    Public xtipo As String = ""
End Class
Public Class IntroDescuentos : Inherits Frm
    Public sNomTabla As String = "", MiTipoPantalla As Integer
End Class
Public Class SelCrit : Inherits Frm
    Public xTipo As String = "", xTabla As String = ""
End Class
Public Class DescripCab : Inherits Frm
    Public xdescrip As String = "", xnum_doc As Long
End Class
Public Class IntroductorDoc : Inherits Frm
    Public _BaseDatos As String = "", _TipoDoc As Char
End Class
Public Class EditPrevisionDoc : Inherits Frm
    Public _Canal As Boolean, _OidDoc As Integer
End Class
Public Class EditContabDoc : Inherits EditPrevisionDoc : End Class
