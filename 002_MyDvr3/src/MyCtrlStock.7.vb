' Checks whether a set of stock documents can be posted. It normalises the document id list, fills
' signed stock, reservation and value columns in the line table xTblArtDoc, then runs three checks
' in order through oCone. The checks are: lines dated on or before the last close, lines dated on
' or before the latest 'Z' document outside the list for the same article combination, and
' negative resulting stock for stock-controlled articles. Each check writes Spanish text into
' Msg01, and a later check runs only while Msg01 is still empty. The shortage check also hands
' per-line breakdown strings back through DesgloseArticulos.
Imports MySql.Data.Types
Imports MySql.Data.MySqlClient

Imports MyDvr3.MyCfg


Partial Public Class MyCtrlStock

    ''' <summary>
    ''' Returns an empty string when no check fails, otherwise the message text. DesgloseArticulos
    ''' ends as Nothing unless the shortage check ran and found at least one short line.
    ''' </summary>
    Public Function CtrlStockValidar(ByVal documentos As String, Optional ByRef DesgloseArticulos As Object = Nothing, Optional ByVal ValidarCierre As Boolean = True, Optional ByVal ValidarStockNeg As Boolean = True, Optional ByVal ValidarRegularizacion As Boolean = True) As Object
        Dim Msg$, Msg01$, utmp$
        ' desglso collects one space-separated breakdown string per short line, in query row
        ' order.
        Dim desglso As ArrayList, xPos As Short
        Dim dt As DataTable, dtt As DataTable, dta As DataTable, dttA As DataTable, dttAx As DataTable
        Dim i As Integer
        Dim dtaa As DataTable, dttaa As DataTable, dttaaa As DataTable


        Msg01 = "" : Msg = ""
        desglso = New ArrayList : xPos = 0

        ' Every id is reparsed as a number before being spliced into the IN (...) clauses below,
        ' so the list holds only digits, signs and commas.
        documentos = ListaOidsDocumentos(documentos)

        ' These updates touch every row of xTblArtDoc, not just the listed documents. Outgoing
        ' types get negative stock and incoming types positive, so SUM(stock) below gives the net
        ' movement.
        oCone.ESql("UPDATE " & xTblArtDoc & " SET stock=-cantidad WHERE tipo_doc IN ('A','F','K','M-')")
        oCone.ESql("UPDATE " & xTblArtDoc & " SET stock=cantidad WHERE tipo_doc IN ('R','M+','Z','C')")

        ' Only R, M+ and Z lines keep a value, so the importe sums below count
        ' (stock*precio)-descuento+portes only for them. For example, a C line still moves stock
        ' but adds nothing to importe.
        oCone.ESql("UPDATE " & xTblArtDoc & " SET precio=0,descuento=0,portes=0 WHERE tipo_doc NOT IN ('R','M+','Z')")

        ' Reservation columns are filled per document type, with B negated, so the close check can
        ' see any nonzero reservation total.
        oCone.ESql("UPDATE " & xTblArtDoc & " SET res_cli=cantidad WHERE tipo_doc='E'")
        oCone.ESql("UPDATE " & xTblArtDoc & " SET res_pro=cantidad WHERE tipo_doc='D'")
        oCone.ESql("UPDATE " & xTblArtDoc & " SET res_fab=-cantidad WHERE tipo_doc='B'")

        If ValidarRegularizacion Then
            ' Produces one row per date and article combination for listed lines dated on or
            ' before the last close. The date comes from the first row of DTUltCierre, which must
            ' therefore hold at least one row.
            xSTSQL = "SELECT tipo_doc, SUM(res_cli) AS rescli, SUM(res_pro) AS respro, SUM(stock) AS stock, SUM(res_fab) resfab, SUM((stock*precio)-descuento+portes) AS importe FROM " & xTblArtDoc & _
              " WHERE oid_doc IN (" & documentos & ") AND fecha_doc <= " & cVt.ToDBFyH(DTUltCierre.Rows(0).Item("fecha")) & _
              " GROUP BY fecha_doc,oid_art,oid_formafac,oid_concefac,oid_almacen "
            dta = oCone.LDT(xSTSQL)
            If Not dta Is Nothing Then
                For i = 0 To dta.Rows.Count - 1
                    ' Quantities round to the company quantity decimals and the amount to price
                    ' decimals, so with 2 decimals a residue of 0.0001 counts as zero. Any nonzero
                    ' group blocks the whole set, and the loop stops at the first one.
                    If Math.Round(dta.Rows(i)("rescli"), oCone.aMyDAF.oEmpresa.decimalesCantidad) <> 0 _
                        Or Math.Round(dta.Rows(i)("respro"), oCone.aMyDAF.oEmpresa.decimalesCantidad) <> 0 _
                        Or Math.Round(dta.Rows(i)("resfab"), oCone.aMyDAF.oEmpresa.decimalesCantidad) <> 0 _
                        Or Math.Round(dta.Rows(i)("stock"), oCone.aMyDAF.oEmpresa.decimalesCantidad) <> 0 _
                        Or Math.Round(dta.Rows(i)("importe"), oCone.aMyDAF.oEmpresa.decimalesPrecio) <> 0 Then

                        Msg01 = "No se puede realizar ningún movimiento que afecte algún almacén" & Environment.NewLine & _
                            "anterior al último cierre (" & Convert.ToDateTime(DTUltCierre.Rows(0).Item("fecha").ToString) & ")"
                        Exit For
                    End If
                Next
            End If
            dta = Nothing
        End If


        If Msg01 = "" Then

            ' The MEMORY table holds, per article, formafac, concefac and warehouse found in the
            ' listed lines, the latest date of a 'Z' document outside the list. It is dropped
            ' first so a leftover table cannot add rows.
            oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpultimareg")
            xSTSQL = "CREATE TEMPORARY TABLE " & oCone.aDB.Mantener & "tmpultimareg ("
            xSTSQL &= "oid_art      INT(11) NOT NULL DEFAULT '0',"
            xSTSQL &= "oid_formafac INT(11) NOT NULL DEFAULT '0',"
            xSTSQL &= "oid_concefac INT(11) NOT NULL DEFAULT '0', "
            xSTSQL &= "oid_almacen  INT(11) NOT NULL DEFAULT '0', "
            xSTSQL &= "fecha        DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00') ENGINE=MEMORY "
            oCone.ESql(xSTSQL)
            xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpultimareg (oid_art, oid_formafac, oid_concefac, oid_almacen, fecha) "
            xSTSQL &= "SELECT " _
            & xTblArtDoc & ".oid_art, " & xTblArtDoc & ".oid_formafac, " & xTblArtDoc & ".oid_concefac, " & xTblArtDoc & ".oid_almacen, "
            xSTSQL &= "MAX(svdoc.fecha_doc) "
            xSTSQL &= "FROM " & xTblArtDoc & ", " & xDBProyecto & ".svdoc, " & xDBProyecto & ".svldoc "
            xSTSQL &= "WHERE svdoc.tipo_doc = 'Z' "
            xSTSQL &= "AND " & xTblArtDoc & ".oid_doc IN (" & documentos & ") "
            ' Excluding the listed documents means a Z document being validated never sets its own
            ' cutoff.
            xSTSQL &= "AND (NOT (svdoc.oid_doc IN (" & documentos & "))) "
            xSTSQL &= "AND svldoc.oid_doc = svdoc.oid_doc "
            xSTSQL &= "AND " & xTblArtDoc & ".oid_art = svldoc.oid_art "
            xSTSQL &= "AND " & xTblArtDoc & ".oid_concefac = svldoc.oid_concefac "
            xSTSQL &= "AND " & xTblArtDoc & ".oid_formafac = svldoc.oid_ffac "
            xSTSQL &= "AND " & xTblArtDoc & ".oid_almacen = svldoc.oid_almacen "
            xSTSQL &= "GROUP BY " & xTblArtDoc & ".oid_art," & xTblArtDoc & ".oid_concefac," & xTblArtDoc & ".oid_formafac," & xTblArtDoc & ".oid_almacen "

            oCone.ESql(xSTSQL)

            '* Alteraciones de stock.
            If ValidarRegularizacion Then
                ' Joins each listed line to the cutoff for its combination and keeps lines dated
                ' on or before it. A combination with no outside Z document has no row in
                ' tmpultimareg and is never flagged.
                xSTSQL = "SELECT tmpultimareg.fecha," & xTblArtDoc & ".oid_art," &
                  xTblArtDoc & ".oid_formafac," & xTblArtDoc & ".oid_concefac," & xTblArtDoc & ".oid_almacen, SUM(stock) AS stock, SUM((stock*precio)-descuento+portes) AS importe  FROM " &
                  xTblArtDoc & "," & oCone.aDB.Mantener & "tmpultimareg  WHERE " & xTblArtDoc & ".oid_doc IN (" & documentos & ") " &
                  " AND " & xTblArtDoc & ".fecha_doc <= tmpultimareg.fecha " &
                  " AND " & xTblArtDoc & ".oid_art     =tmpultimareg.oid_art " &
                  " AND " & xTblArtDoc & ".oid_concefac=tmpultimareg.oid_concefac " &
                  " AND " & xTblArtDoc & ".oid_formafac=tmpultimareg.oid_formafac " &
                  " AND " & xTblArtDoc & ".oid_almacen =tmpultimareg.oid_almacen " &
                  " GROUP BY " & xTblArtDoc & ".fecha_doc," & xTblArtDoc & ".oid_art," & xTblArtDoc & ".oid_formafac," & xTblArtDoc & ".oid_concefac," & xTblArtDoc & ".oid_almacen "
                dtaa = oCone.LDT(xSTSQL)
                If Not dtaa Is Nothing Then
                    For i = 0 To dtaa.Rows.Count - 1
                        ' The first nonzero group reports the article code, the concefac code only
                        ' when the ArtCom module is on, and the cutoff date, then the loop stops.
                        If Math.Round(dtaa.Rows(i)("stock"), oCone.aMyDAF.oEmpresa.decimalesCantidad) <> 0 _
                           Or Math.Round(dtaa.Rows(i)("importe"), oCone.aMyDAF.oEmpresa.decimalesPrecio) <> 0 Then

                            dttaa = oCone.LDT("SELECT * FROM " & xDBProyecto & ".svart WHERE oid_art = " & dtaa.Rows(i)("oid_art"))
                            dttaaa = oCone.LDT("SELECT * FROM " & xDBProyecto & ".svalmacen WHERE oid_almacen = " & dtaa.Rows(i)("oid_almacen"))
                            dttAx = oCone.LDT("SELECT * FROM " & oCone.aDB.DraritecComun & "svconcefac WHERE oid_concefac = " & dtaa.Rows(i)("oid_concefac"))
                            Msg = Msg & "Artículo: " & dttaa.Rows(0).Item("cod_art").ToString & " "
                            If oCone.aMyDAF.oModulos.ArtCom Then
                                Msg = Msg & dttAx.Rows(0).Item("codigo").ToString & " "
                            End If
                            Msg = Msg & " Fecha: " & dtaa.Rows(i)("fecha") & Environment.NewLine

                            Exit For
                        End If
                    Next
                    dtaa = Nothing
                End If

                ' The temporary table is dropped here, inside the ValidarRegularizacion branch.
                oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpultimareg")
                If Msg <> "" Then
                    ' Msg01 is still empty at this point, so the text starts with a line break
                    ' before the banner.
                    Msg01 = Msg01 & Environment.NewLine & "  ** NO SE PUEDEN REALIZAR OPERACIONES DE STOCK ANTERIORES A LA ULTIMA REGULARIZACIÓN **" & Environment.NewLine
                    Msg01 = Msg01 & Environment.NewLine & Msg & Environment.NewLine
                End If
            End If
        End If

        If Msg01 = "" Then

            Dim faltan As Double
            ' Net movement per article, formafac, concefac and warehouse. Only combinations that
            ' svconcefacart marks with ctrlstock set and stocknegativo = 0 are included.
            xSTSQL = "SELECT SUM(stock) AS stock,SUM(res_cli) AS res_cli, SUM(res_pro) AS res_pro, " _
                  & "svconcefacart.stocknegativo,svconcefacart.oid_art,svconcefacart.oid_formafac,svconcefacart.oid_concefac," & xTblArtDoc & ".oid_almacen  " _
                  & "FROM " & xTblArtDoc & ", " & xDBProyecto & ".svconcefacart  WHERE svconcefacart.oid_art=" & xTblArtDoc & ".oid_art  " _
                  & "AND svconcefacart.oid_formafac=" & xTblArtDoc & ".oid_formafac  " _
                  & "AND svconcefacart.oid_concefac=" & xTblArtDoc & ".oid_concefac  " _
                  & "AND oid_doc IN (" & documentos & ")  AND svconcefacart.ctrlstock!=0  AND svconcefacart.stocknegativo=0  " _
                  & "GROUP BY " & xTblArtDoc & ".oid_art," & xTblArtDoc & ".oid_formafac," & xTblArtDoc & ".oid_concefac," & xTblArtDoc & ".oid_almacen "

            dt = oCone.LDT(xSTSQL)
            If Not dt Is Nothing Then
                faltan = 0
                For i = 0 To dt.Rows.Count - 1
                    faltan = 0
                    ' Reads the stored stock for the combination. If the lookup returns no row or
                    ' more than one, faltan stays 0 and only the movement itself is tested.
                    dtt = oCone.LDT("SELECT stock FROM " & xDBProyecto & ".hsffcfstock WHERE oid_art=" & dt.Rows(i).Item("oid_art") & _
                       " AND oid_formafac=" & dt.Rows(i).Item("oid_formafac") & _
                       " AND oid_concefac=" & dt.Rows(i).Item("oid_concefac") & _
                       " AND oid_almacen =" & dt.Rows(i).Item("oid_almacen"))

                    If Not dtt Is Nothing Then
                        If dtt.Rows.Count = 1 Then faltan = Math.Round(dtt.Rows(0).Item("stock"), oCone.aMyDAF.oEmpresa.decimalesCantidad)
                    End If
                    dtt = Nothing

                    ' A line is short when its net movement is negative and would take stock below
                    ' zero. With stored stock 3 and movement -5, 3 + -5 = -2, so it is reported;
                    ' with stored stock 8 the result is 3 and passes. Positive net movements are
                    ' never flagged.
                    If Math.Round(dt.Rows(i).Item("stock"), oCone.aMyDAF.oEmpresa.decimalesCantidad) < 0 _
                      And faltan + Math.Round(dt.Rows(i).Item("stock"), oCone.aMyDAF.oEmpresa.decimalesCantidad) < 0 _
                      And dt.Rows(i).Item("stocknegativo") = 0 Then

                        dtt = oCone.LDT("SELECT * FROM " & xDBProyecto & ".svart WHERE oid_art = " & dt.Rows(i).Item("oid_art"))
                        dta = oCone.LDT("SELECT * FROM " & xDBProyecto & ".svalmacen WHERE oid_almacen = " & dt.Rows(i).Item("oid_almacen"))
                        dttA = oCone.LDT("SELECT * FROM " & oCone.aDB.DraritecComun & "svformafac WHERE oid_formafac = " & dt.Rows(i).Item("oid_formafac"))
                        dttAx = oCone.LDT("SELECT * FROM " & oCone.aDB.DraritecComun & "svconcefac WHERE oid_concefac = " & dt.Rows(i).Item("oid_concefac"))
                        ' A shortage is skipped only when Carga_Alma_Multi_Cli is set and the
                        ' warehouse equals Carga_Alma_Multi_Pro; in every other case it is
                        ' reported.
                        If Not oCone.cnx.aDatosSession.Carga_Alma_Multi_Cli _
                          Or oCone.cnx.aDatosSession.Carga_Alma_Multi_Pro <> dt.Rows(i).Item("oid_almacen") Then
                            ' The breakdown string holds the article, formafac, concefac and
                            ' warehouse codes, then the resulting balance, for example -2 from the
                            ' case above.
                            utmp = dtt.Rows(0).Item("cod_art").ToString & " "
                            utmp = utmp & dttA.Rows(0).Item("codigo").ToString & " "
                            utmp = utmp & dttAx.Rows(0).Item("codigo").ToString & " "
                            utmp = utmp & dta.Rows(0).Item("cod_almacen").ToString & " "
                            utmp = utmp & ""
                            utmp = utmp & Math.Round(faltan + dt.Rows(i).Item("stock"), oCone.aMyDAF.oEmpresa.decimalesCantidad)

                            desglso.Add(utmp)

                            Msg01 = Msg01 & Environment.NewLine & "Artículo: " & dtt.Rows(0).Item("cod_art").ToString & " " & dtt.Rows(0).Item("descripcion_art").ToString
                            If oCone.aMyDAF.oModulos.ArtCom Then
                                Msg01 = Msg01 & " " & dttA.Rows(0).Item("codigo").ToString & "-" & dttAx.Rows(0).Item("codigo").ToString & Environment.NewLine
                            End If
                            Msg01 = Msg01 & "Almacén: " & dta.Rows(0).Item("cod_almacen").ToString & " " & dta.Rows(0).Item("almacen") & Environment.NewLine
                            ' FALTAN shows the missing amount as a positive figure, 2 in that
                            ' example, rounded to a whole number because no digit count is passed.
                            Msg01 = Msg01 & "FALTAN: " & Math.Round(-faltan - dt.Rows(i).Item("stock")) & Environment.NewLine

                        End If

                    End If
                Next
            End If
            dt = Nothing

            ' desglso is never Nothing here, so an empty list alone means no shortage was found.
            If desglso Is Nothing Or desglso.Count = 0 Then
                CtrlStockValidar = ""
                DesgloseArticulos = Nothing
            Else
                CtrlStockValidar = "No hay stock disponible para las siguientes líneas: " & Environment.NewLine & Msg01
                ' The ByRef Object receives a zero-based String array with one entry per short
                ' line.
                DesgloseArticulos = New String(desglso.Count - 1) {}
                For pos As Integer = 0 To desglso.Count - 1
                    DesgloseArticulos(pos) = desglso(pos)
                Next
            End If

        Else
            DesgloseArticulos = Nothing
        End If
        ' The returned value is assigned again here: the Msg01 text from whichever check produced
        ' it, or an empty string.
        If Msg01 <> "" Then
            CtrlStockValidar = Msg01
        Else
            CtrlStockValidar = ""
        End If

    End Function

    ''' <summary>
    ''' Normalises a comma-separated id list. Blank items are skipped, and each other item must
    ''' parse as a Long in invariant culture with an optional leading sign. For example, " 12,
    ''' 7,,-3" gives "12,7,-3", "12,a" throws ArgumentException, and Nothing returns an empty
    ''' string.
    ''' </summary>
    Private Shared Function ListaOidsDocumentos(ByVal documentos As String) As String
        Dim oids As New System.Collections.Generic.List(Of String)
        If documentos Is Nothing Then Return ""
        For Each parte As String In documentos.Split(","c)
            If parte.Trim() = "" Then Continue For
            Dim oid As Long
            If Not Long.TryParse(parte.Trim(), Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, oid) Then
                Throw New ArgumentException("Lista de documentos no válida.", "documentos")
            End If
            ' Writing back the parsed value rather than the input text drops leading zeros and a
            ' plus sign, so "+007" becomes "7".
            oids.Add(oid.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", oids)
    End Function

End Class
