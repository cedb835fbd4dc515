' Posts a set of documents into stock and then recalculates stock and average cost for the
' articles they touch. CtrlStockGuardarStock signs each line of the working table xTblArtDoc by
' document type, sums the lines per article, payment form, concept and warehouse key, and adds
' those sums to hsffcfstock, creating missing rows. CtrlStockRecalcularPMC fills the
' selected-articles table xTblArticulos from the same lines and copies the current hsffcfstock
' totals onto them. It then calls CalcularExistencias, which runs ProcesarArticulosTemp behind a
' progress form; that method calls CalcularStock2 for each article, and CalcularStock2 replays the
' trace table in date order through CalStock. The shared builder xSTSQL and the temporary tables
' are reused between calls, and CalcularExistencias drops them and deletes the document's varffcf
' rows at the end.
Imports MyDAF
Imports MyDAFConectores


Partial Public Class MyCtrlStock

#Region "Afectar documentos (BREAK)"

    ''' <summary>
    ''' Splits on commas, drops empty entries, trims each part and parses it as a Long with an
    ''' optional leading sign in invariant culture, then joins the digits back with commas. For
    ''' example " 12, -3,,7" becomes "12,-3,7", Nothing gives "" and any part that is not a whole
    ''' number throws ArgumentException.
    ''' </summary>
    Private Function ListaOids(ByVal documentos As String) As String
        If documentos Is Nothing Then Return ""
        Dim oids As New System.Collections.Generic.List(Of String)
        For Each parte As String In documentos.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim oid As Long
            If Not Long.TryParse(parte.Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, oid) Then
                Throw New ArgumentException("Lista de documentos no válida", "documentos")
            End If
            oids.Add(oid.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", oids)
    End Function

    ''' <summary>
    ''' The five UPDATEs run over every row of xTblArtDoc, not only the listed documents. Outgoing
    ''' types A, F, K and M- get negative stock, incoming R, M+, Z and C positive stock, E feeds
    ''' res_cli, D res_pro and B a negative res_fab.
    ''' </summary>
    Public Sub CtrlStockGuardarStock(ByVal documentos As String)
        documentos = ListaOids(documentos)
        oCone.ESql("UPDATE " & xTblArtDoc & " SET stock   = -cantidad WHERE tipo_doc IN ('A','F','K','M-')")
        oCone.ESql("UPDATE " & xTblArtDoc & " SET stock   = cantidad WHERE tipo_doc IN ('R','M+','Z','C')")
        oCone.ESql("UPDATE " & xTblArtDoc & " SET res_cli = cantidad WHERE tipo_doc='E'")
        oCone.ESql("UPDATE " & xTblArtDoc & " SET res_pro = cantidad WHERE tipo_doc='D'")
        'anyadido para reserva de los documentos de fabricacion
        oCone.ESql("UPDATE " & xTblArtDoc & " SET res_fab = -cantidad WHERE tipo_doc='B'")

        ' Totals are grouped per article, payment form, concept and warehouse key. Only the types
        ' listed below are summed, so Z lines are signed above but not included here.
        xSTSQL = "SELECT SUM(stock) AS stock,SUM(res_cli) AS res_cli, SUM(res_pro) AS res_pro, SUM(res_fab) AS res_fab, oid_art, oid_formafac, oid_concefac, oid_almacen "
        xSTSQL = xSTSQL & " FROM " & xTblArtDoc & " "
        xSTSQL = xSTSQL & " WHERE oid_doc IN (" & documentos & ") "
        xSTSQL = xSTSQL & " AND tipo_doc IN ('F','A','E','R','D','M-','M+','K','C','B') "
        xSTSQL = xSTSQL & " GROUP BY oid_art,oid_formafac,oid_concefac,oid_almacen "
        xSTSQL = xSTSQL & " ORDER BY oid_art,oid_formafac,oid_concefac,oid_almacen"

        'addedd CREAR TABLAS DE STOCK PARA LOS ARTIUCLOS DEL DOCUMENTO
        Dim dtStock As DataTable
        dtStock = oCone.LDT(xSTSQL)

        Dim dtStockActual As DataTable
        If Not (dtStock Is Nothing) Then
            For Each r As DataRow In dtStock.Rows

                'comprobar si existen el registro del articulo
                dtStockActual = oCone.LDT("SELECT stock,stock_reservado_cli,stock_reservado_pro,stock_reservado_fab FROM " & xDBProyecto & ".hsffcfstock WHERE oid_art=" & oCone.cVT.ToDB(r("oid_art")) & " AND oid_formafac = " & r("oid_formafac") & " AND oid_concefac = " & r("oid_concefac") & " AND oid_almacen  = " & r("oid_almacen"))
                If dtStockActual Is Nothing OrElse dtStockActual.Rows.Count = 0 Then
                    ' stock del articulo no existe
                    xSTSQL = "INSERT INTO " & xDBProyecto & ".hsffcfstock SET "
                    xSTSQL = xSTSQL & "oid_art             = " & oCone.cVT.ToDB(r("oid_art")) & ", "
                    xSTSQL = xSTSQL & "oid_formafac        = " & oCone.cVT.ToDB(r("oid_formafac")) & ", "
                    xSTSQL = xSTSQL & "oid_concefac        = " & oCone.cVT.ToDB(r("oid_concefac")) & ", "
                    xSTSQL = xSTSQL & "oid_almacen         = " & oCone.cVT.ToDB(r("oid_almacen")) & ", "
                    ' Adding 0 makes the column value numeric before rounding to the company's
                    ' quantity decimals; with 2 decimals a sum of -2.456 is stored as -2.46. New
                    ' rows start with stock_min 0, stock_max 99999999, cost 0 and an empty
                    ' location.
                    xSTSQL = xSTSQL & "stock               = " & oCone.cVT.ToDB(Math.Round(0 + r("stock"), oCone.aMyDAF.oEmpresa.decimalesCantidad)) & ", "
                    xSTSQL = xSTSQL & "stock_min           = " & 0 & ", "
                    xSTSQL = xSTSQL & "stock_max           = " & 99999999 & ", "
                    xSTSQL = xSTSQL & "stock_reservado_cli = " & oCone.cVT.ToDB(Math.Round(0 + r("res_cli"), oCone.aMyDAF.oEmpresa.decimalesCantidad)) & ", "
                    xSTSQL = xSTSQL & "stock_reservado_pro = " & oCone.cVT.ToDB(Math.Round(0 + r("res_pro"), oCone.aMyDAF.oEmpresa.decimalesCantidad)) & ", "
                    xSTSQL = xSTSQL & "stock_reservado_fab = " & oCone.cVT.ToDB(Math.Round(0 + r("res_fab"), oCone.aMyDAF.oEmpresa.decimalesCantidad)) & ", "
                    xSTSQL = xSTSQL & "precio_m_coste      = " & 0 & ", "
                    xSTSQL = xSTSQL & "ubicacion           = '' "
                    oCone.ESql(xSTSQL)
                Else
                    ' An existing row is changed by adding the summed deltas, so running this
                    ' twice for the same documents adds them twice. The deltas are formatted in
                    ' invariant culture so a value such as 1.5 is written with a point.
                    xSTSQL = "UPDATE " & xDBProyecto & ".hsffcfstock SET "
                    xSTSQL = xSTSQL & "stock = stock + " & Convert.ToDouble(r("stock")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
                    xSTSQL = xSTSQL & "stock_reservado_cli = stock_reservado_cli + " & Convert.ToDouble(r("res_cli")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
                    xSTSQL = xSTSQL & "stock_reservado_pro = stock_reservado_pro + " & Convert.ToDouble(r("res_pro")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
                    xSTSQL = xSTSQL & "stock_reservado_fab = stock_reservado_fab + " & Convert.ToDouble(r("res_fab")).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                    xSTSQL = xSTSQL & "WHERE oid_art    = " & Convert.ToDouble(r("oid_art")) & " "
                    xSTSQL = xSTSQL & "AND oid_formafac = " & Convert.ToDouble(r("oid_formafac")) & " "
                    xSTSQL = xSTSQL & "AND oid_concefac = " & Convert.ToDouble(r("oid_concefac")) & " "
                    xSTSQL = xSTSQL & "AND oid_almacen  = " & Convert.ToDouble(r("oid_almacen")) & " "
                    oCone.ESql(xSTSQL)
                End If
                dtStockActual = Nothing

            Next
        End If

        dtStock = Nothing
    End Sub

    ''' <summary>
    ''' With an empty documentos the single OIDDoc is used as the list. The far-future default
    ''' FechaDoc lets CalcularStock2 replay every movement.
    ''' </summary>
    Public Sub CtrlStockRecalcularPMC(ByVal OIDDoc As Integer, Optional ByVal FechaDoc As String = "2999-12-31 23:59:59", Optional ByVal documentos As String = "")

        If documentos = "" Then
            documentos = OIDDoc
        End If
        documentos = ListaOids(documentos)

        ' Adds one row per distinct key of the listed documents' lines whose article, form and
        ' concept have ctrlstock non-zero, together with article and warehouse codes and names.
        ' The values are positional, so they must match the column order of xTblArticulos. The
        ' fixed start date becomes ls.Fecha for each article in ProcesarArticulosTemp.
        oCone.ESql("INSERT INTO " & xTblArticulos & "" & _
                    "  SELECT DISTINCT " & xTblArtDoc & ".oid_art, " & xTblArtDoc & ".oid_formafac, " & xTblArtDoc & ".oid_concefac, " & xTblArtDoc & ".oid_almacen, svart.cod_art, svart.descripcion_art, svalmacen.cod_almacen, svalmacen.almacen, '1980-01-01 00:00:00'  FROM " & xTblArtDoc & ", " & xDBProyecto & ".svconcefacart, " & xDBProyecto & ".svart, " & xDBProyecto & ".svalmacen  WHERE " & xTblArtDoc & ".oid_art    = svconcefacart.oid_art  AND " & xTblArtDoc & ".oid_formafac = svconcefacart.oid_formafac  AND " & xTblArtDoc & ".oid_concefac = svconcefacart.oid_concefac  AND " & xTblArtDoc & ".oid_art      = svart.oid_art  AND " & xTblArtDoc & ".oid_almacen  = svalmacen.oid_almacen  AND (svconcefacart.ctrlstock != 0)  AND oid_doc IN (" & documentos & ") AND tipo_doc IN ('F','A','R','Z','M+','M-','K','C','N')")
        ' A multi-table UPDATE copies reservations, average cost and stock from hsffcfstock onto
        ' every document line with the same key. Lines without a stock row keep their values.
        xSTSQL = "UPDATE " & xTblArtDoc & ", " & xDBProyecto & ".hsffcfstock SET "
        xSTSQL = xSTSQL & xTblArtDoc & ".res_cli      = hsffcfstock.stock_reservado_cli, "
        xSTSQL = xSTSQL & xTblArtDoc & ".res_pro      = hsffcfstock.stock_reservado_pro, "
        xSTSQL = xSTSQL & xTblArtDoc & ".res_fab      = hsffcfstock.stock_reservado_fab, "
        xSTSQL = xSTSQL & xTblArtDoc & ".precio       = hsffcfstock.precio_m_coste, "
        xSTSQL = xSTSQL & xTblArtDoc & ".stock        = hsffcfstock.stock "
        xSTSQL = xSTSQL & "WHERE "
        xSTSQL = xSTSQL & xTblArtDoc & ".oid_art       = hsffcfstock.oid_art AND "
        xSTSQL = xSTSQL & xTblArtDoc & ".oid_formafac  = hsffcfstock.oid_formafac AND "
        xSTSQL = xSTSQL & xTblArtDoc & ".oid_concefac  = hsffcfstock.oid_concefac AND "
        xSTSQL = xSTSQL & xTblArtDoc & ".oid_almacen   = hsffcfstock.oid_almacen AND "
        xSTSQL = xSTSQL & xTblArtDoc & ".oid_doc       IN (" & documentos & ")"
        oCone.ESql(xSTSQL)

        ' CrearTmpArt is False so the table filled above is used instead of being rebuilt from
        ' varffcf. CalcularExistencias does not read accion or TipoDoc.
        CalcularExistencias(OIDDoc, FechaDoc, "VARIOS", "", False, "")

    End Sub

    ''' <summary>
    ''' When CrearTmpArt is True the selected articles are rebuilt from the varffcf rows of lOid.
    ''' Recalculation runs only when _articulosaprocesar is non-zero, but the varffcf delete and the
    ''' dropping of both temporary tables at the end always run.
    ''' </summary>
    Public Sub CalcularExistencias(ByVal lOid As Integer, ByVal FechaDoc As String, ByVal accion As String, ByVal TipoDoc As String, Optional ByVal CrearTmpArt As Boolean = True, Optional ByVal FechaIni As String = "")
        Dim pUpdateStock As ActualizaStock
        Dim tGStock As tGStock
        If CrearTmpArt Then
            CrearTablaArticulosSeleccionados()
            oCone.ESql("INSERT INTO " & xTblArticulos & " (oid_art,oid_formafac,oid_concefac,oid_almacen) SELECT DISTINCT oid_art,oid_formafac,oid_concefac,oid_almacen FROM " & xDBProyecto & ".varffcf WHERE oid_doc=" & lOid)
        End If

        IndexarTablaArticulosSeleccionados()
        If _articulosaprocesar <> 0 Then
            pUpdateStock = New ActualizaStock
            pUpdateStock.RecalculoStock = True
            pUpdateStock.RecalculoSeries = False
            pUpdateStock.Consulta = False
            pUpdateStock.Procesar = True
            ' The progress form is given this instance as oStock before it is shown.
            pUpdateStock.oStock = Me

            pUpdateStock.lblCalculando.Text = "Calculando Existencias"
            ' AsignarOrden is paired with DesbloquearOrden after the processing steps.
            AsignarOrden()
            pUpdateStock.Show()

            LanzarEventoInicio(1, 1, "Iniciando control de stock")
            ' Trace data is generated from FechaIni up to a far-future date, while the replay in
            ' ProcesarArticulosTemp stops at FechaDoc.
            GenerarDatosStockTemp(FechaIni, "2999-12-31 23:59:59")
            ProcesarArticulosTemp(FechaDoc, True, tGStock)
            BorrarTemporalDatosDocStock()

            LanzarEventoFin(1, 1, "Finaliza control de stock")
            DesbloquearOrden()
        End If

        oCone.ESql("DELETE FROM " & xDBProyecto & ".varffcf WHERE oid_doc=" & lOid)
        BorraTablaArticulosSeleccionados()
        BorraTablasLineasDocumentos()

    End Sub

    ''' <summary>
    ''' Closing index and count are set to zero only once here, not per article, so CalcularStock2
    ''' continues from the closing index left by the previous article. Articles are visited in key
    ''' order and share the single ls structure.
    ''' </summary>
    Public Sub ProcesarArticulosTemp(ByVal FechaFin As String, ByVal bGrabarDatos As Boolean, ByRef ls As tGStock)
        Dim i As Integer = 1
        ls.Cierre.Indice = Nothing
        ls.Cierre.NumCierres = Nothing

        Dim dt As DataTable = Me.oCone.LDT("SELECT * FROM " & xTblArticulos & " ORDER BY oid_art,oid_formafac,oid_concefac,oid_almacen")
        If Not dt Is Nothing Then
            For Each r As DataRow In dt.Rows
                ls.oid_art = r("oid_art")
                ls.oid_ff = r("oid_formafac")
                ls.oid_cf = r("oid_concefac")
                ls.oid_alm = r("oid_almacen")
                ls.Fecha = r("fyh_inicio").ToString
                ' Progress shows the position out of the row count and a label such as "A100-01"
                ' built from article code and warehouse code.
                LanzarEventoProcesando(i, dt.Rows.Count, r("cod_art").ToString & "-" & r("cod_almacen").ToString)
                CalcularStock2(ls, FechaFin, bGrabarDatos)
                i = i + 1
            Next
        End If
        i = Nothing

        If bGrabarDatos Then
            ' CalcularStock2 already calls Graba_HSFFCFSTOCK after each article when writing, so
            ' this call runs once more with the last article's state.
            Graba_HSFFCFSTOCK(ls)
        End If

        dt = Nothing

    End Sub

    ''' <summary>
    ''' Builds the key filter, deletes the article's open entries (oid_cierre = 0) when writing,
    ''' reads its trace rows by date then line id, zeroes the running totals and replays each
    ''' movement.
    ''' </summary>
    Public Sub CalcularStock2(ByRef ls As tGStock, ByVal FechaFin As String, ByVal bGrabarEntradas As Boolean, Optional ByVal OmitirDocumento As Integer = 0, Optional ByVal OidLote As Integer = 0)
        Dim crit() As String = {"", "", ""}
        crit(0) = "oid_art = " & cVt.ToDB(ls.oid_art) & " AND "
        crit(0) = crit(0) & "oid_formafac = " & cVt.ToDB(ls.oid_ff) & " AND "
        crit(0) = crit(0) & "oid_concefac = " & cVt.ToDB(ls.oid_cf) & " AND "
        crit(0) = crit(0) & "oid_almacen = " & cVt.ToDB(ls.oid_alm)

        ' A zero OidLote means every lot of the key is included.
        If OidLote <> 0 Then
            crit(0) = crit(0) & " AND oid_lote = " & cVt.ToDB(OidLote)
        End If

        If bGrabarEntradas Then
            crit(1) = "DELETE FROM " & xDBProyecto & ".hsffcfentrada "
            crit(1) = crit(1) & "WHERE "
            crit(1) = crit(1) & "oid_cierre = 0 AND "
            oCone.ESql(crit(1) & crit(0))
        End If

        crit(1) = "WHERE "
        crit(1) = crit(1) & crit(0)
        crit(1) = crit(1) & " ORDER BY "
        crit(1) = crit(1) & " fecha ASC, "
        crit(1) = crit(1) & " oid_ldoc ASC "

        crit(2) = "SELECT oid_doc,fecha,tipo_doc,tipo_doc_origen,num_doc,stock,rescli,respro,precio,importe,importe_descuento,importe_dto_cab,importe_portes,piezas,reservado_fab,pendiente_tras FROM " & xTblTraza & " "

        Dim dt As DataTable = oCone.LDT(crit(2) & crit(1))

        ls.Stock.premed = 0
        ls.Stock.premedant = 0
        ls.Stock.ResCli = 0
        ls.Stock.ResPro = 0
        ls.Stock.Stock = 0
        ls.Stock.Piezas = 0
        'anyadido para reservas
        ls.Stock.ResFab = 0
        ls.Stock.PdteTras = 0

        ' FechaFin is used as the format string with no placeholders, so a value such as
        ' "2999-12-31 23:59:59" comes back unchanged.
        FechaFin = String.Format(FechaFin, "yyyy-mm-dd HH:MM:SS")

        For Each dr As DataRow In dt.Rows
            ' Zero keeps every row; any other value skips the rows of that one document. Or
            ' evaluates both sides.
            If OmitirDocumento = 0 Or OmitirDocumento <> dr("oid_doc") Then
                ls.Fecha = cVt.ToDBFyH(dr("fecha")).Replace("'", "")
                ' Rows come in date order, so the first one past FechaFin ends the scan. This is a
                ' string comparison of two "yyyy-MM-dd HH:mm:ss" dates.
                If FechaFin < ls.Fecha Then Exit For

                ' Each closing dated before this movement takes a snapshot of the totals before
                ' CalStock applies the movement. The index then moves on, so each closing is
                ' filled only once.
                If bGrabarEntradas And ls.Cierre.Indice < ls.Cierre.NumCierres Then
                    Do While ls.Cierre.Indice < ls.Cierre.NumCierres
                        ' The comparison is strict, so a closing with the same date as the
                        ' movement is not filled by that movement and waits for a later one.
                        If ls.Cierre.registros(ls.Cierre.Indice).Fecha < ls.Fecha Then
                            ls.Cierre.registros(ls.Cierre.Indice).PMC = ls.Stock.premed
                            ls.Cierre.registros(ls.Cierre.Indice).ResCli = ls.Stock.ResCli
                            ls.Cierre.registros(ls.Cierre.Indice).ResPro = ls.Stock.ResPro
                            ls.Cierre.registros(ls.Cierre.Indice).Stock = ls.Stock.Stock
                            ls.Cierre.Indice = ls.Cierre.Indice + 1
                        Else
                            Exit Do
                        End If
                    Loop
                End If

                'Traspasar Datos de traza a tGEntradasStock y a tGStock
                ls.tipo_doc = dr("tipo_doc")
                ls.tipo_doc_origen = dr("tipo_doc_origen")
                ls.NumDoc = dr("num_doc")
                ' The trace column stock becomes the movement quantity, and the reservation, cost
                ' and piece columns fill the matching movement fields.
                ls.Mov.Cantidad = dr("stock")
                ls.Mov.ResCli = dr("ResCli")
                ls.Mov.ResPro = dr("ResPro")
                ls.Mov.Precio = dr("Precio")
                ls.Mov.importe = dr("importe")
                ' Line discount and header discount are added into one movement discount.
                ls.Mov.Descuento = dr("importe_descuento") + dr("importe_dto_cab")
                ls.Mov.Portes = dr("importe_portes")
                ls.Mov.Piezas = dr("piezas")

                ls.Mov.ResFab = dr("reservado_fab")
                ls.Mov.PdteTras = dr("pendiente_tras")

                Me.CalStock(ls, False, bGrabarEntradas)
            End If
        Next
        dt = Nothing
        ' With bGrabarEntradas the article's final totals go to Graba_HSFFCFSTOCK after the
        ' replay.
        If bGrabarEntradas Then Graba_HSFFCFSTOCK(ls)
    End Sub

#End Region
End Class
