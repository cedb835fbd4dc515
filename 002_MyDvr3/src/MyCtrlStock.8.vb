' Part of MyCtrlStock that works on stock per article, billing form, billing concept and
' warehouse, as kept in hsffcfstock. Control gathers the documents listed in xTblArtDoc, validates
' them and then posts them. Helper routines drop work tables and refresh xTblArticulos from
' current stock. They also load the latest closing, fill the trace table's stock and reservation
' columns by document type, compute the weighted average cost and log its changes, and raise
' progress events. The shared field xSTSQL is reused as scratch SQL by several routines. A
' single-row sysactualizastock table is claimed by AsignarOrden and released by DesbloquearOrden
' so that stock updates run one connection at a time.
Imports MyDvr3.MyDvr
Imports MySql.Data.MySqlClient

Partial Public Class MyCtrlStock

    ''' <summary>
    ''' Payload of the three progress events: current step, total steps and a text; Int16 caps both
    ''' counts at 32767.
    ''' </summary>
    Public Structure evCtrlStock
        Public ProActual As Int16
        Public ProTotal As Int16
        Public Descrip As String
    End Structure
    ''' <summary>
    ''' Signatures shared by the start, progress and end events raised through LanzarEventoInicio,
    ''' LanzarEventoProcesando and LanzarEventoFin.
    ''' </summary>
    Public Delegate Sub IniciaControlStockEventHandler(ByVal e As evCtrlStock)
    Public Delegate Sub ProcesandoControlStockEventHandler(ByVal e As evCtrlStock)
    Public Delegate Sub FinControlStockEventHandler(ByVal e As evCtrlStock)
    ''' <summary>
    ''' One closing snapshot of an article: closing oid, date kept as text, stock, the two reserved
    ''' quantities and PMC; Dim members of a Structure are public.
    ''' </summary>
    Public Structure tRegistroCierreArt
        Dim OidCierre As Integer
        Dim Fecha As String
        Dim Stock As Double
        Dim ResCli As Double
        Dim ResPro As Double
        Dim PMC As Double
    End Structure
    ''' <summary>
    ''' Holds an array of closing snapshots with a count and a cursor, Indice, into that array.
    ''' </summary>
    Public Structure tCierresArt
        Dim registros() As tRegistroCierreArt
        Dim NumCierres As Integer
        Dim Indice As Integer
    End Structure
    ''' <summary>
    ''' Carries one document line through costing: the first four keys are the same key as
    ''' hsffcfstock, Mov holds the line's amounts and Stock the running position that CalPrecMed
    ''' updates and insert_HSFFCFENTRADA records.
    ''' </summary>
    Public Structure tGStock
        Dim oid_art As Integer
        Dim oid_ff As Integer
        Dim oid_cf As Integer
        Dim oid_alm As Integer
        Dim tipo_doc As String
        Dim tipo_doc_origen As String
        Dim Fecha As String
        Dim NumDoc As Long
        Dim Cierre As tCierresArt
        Dim Mov As tMovDoc
        Dim Stock As tLinStock
    End Structure
    ''' <summary>
    ''' Running stock position of one key; premedant keeps the average cost from before the last
    ''' CalPrecMed call, so insert_HSFFCFENTRADA can tell whether it changed.
    ''' </summary>
    Public Structure tLinStock
        Dim ResCli As Double
        Dim ResPro As Double
        Dim Stock As Double
        Dim premed As Double
        Dim premedant As Double
        Dim Piezas As Double
        Dim ResFab As Double
        Dim PdteTras As Double
    End Structure
    ''' <summary>
    ''' Quantities and amounts of a single document line, including the header discount and freight
    ''' share used when pricing an entry.
    ''' </summary>
    Public Structure tMovDoc
        Dim ResCli As Double
        Dim ResPro As Double
        Dim Cantidad As Double
        Dim Precio As Double
        Dim importe As Double
        Dim Descuento As Double
        Dim Portes As Double
        Dim Piezas As Double
        Dim CosteFIFO As Double
        Dim ResFab As Double
        Dim PdteTras As Double
    End Structure

    ''' <summary>
    ''' Returns 0 unless the query yields exactly one row. Note the parameter order (ff before cf),
    ''' which differs from ObtenerPMCAlmacen.
    ''' </summary>
    Public Function ObtenerStock(ByVal oid_art As Integer, ByVal oid_ff As Integer, ByVal oid_cf As Integer, ByVal oid_almacen As Integer) As Double

        Dim s As Double
        Dim DT_Stock As DataTable

        DT_Stock = oCone.LDT("SELECT stock FROM " & oCone.aDB.Proyecto & "hsffcfstock" & _
                                " WHERE oid_art=" & cVt.ToDB(oid_art) & _
                                " AND oid_formafac=" & cVt.ToDB(oid_ff) & _
                                " AND oid_concefac=" & cVt.ToDB(oid_cf) & _
                                " AND oid_almacen=" & cVt.ToDB(oid_almacen))
        s = 0
        If Not DT_Stock Is Nothing AndAlso DT_Stock.Rows.Count = 1 Then s = CDbl(DT_Stock.Rows(0)("stock"))

        Return s

    End Function

    ''' <summary>
    ''' Parameter order here is cf before ff, unlike ObtenerStock, so callers must pass the
    ''' arguments in this order. Returns precio_m_coste, or 0 when there is not exactly one row.
    ''' </summary>
    Public Function ObtenerPMCAlmacen(ByVal oid_art As Integer, ByVal oid_cf As Integer, ByVal oid_ff As Integer, ByVal oid_almacen As Integer) As Double

        Dim s As Double
        Dim DT_Stock As DataTable

        DT_Stock = oCone.LDT("SELECT * FROM " & oCone.aDB.Proyecto & "hsffcfstock" & _
                                " WHERE oid_art=" & cVt.ToDB(oid_art) & _
                                " AND oid_formafac=" & cVt.ToDB(oid_ff) & _
                                " AND oid_concefac=" & cVt.ToDB(oid_cf) & _
                                " AND oid_almacen=" & cVt.ToDB(oid_almacen))
        s = 0
        If Not DT_Stock Is Nothing AndAlso DT_Stock.Rows.Count = 1 Then s = CDbl(DT_Stock.Rows(0)("precio_m_coste"))

        Return s

    End Function

    ''' <summary>
    ''' Stock control of the documents this instance holds (CtrlStockIniciar, CtrlStockAgregaArtDoc):
    ''' msn gets CtrlStockValidar's message and, when it is empty, the movements are posted with
    ''' CtrlStockGuardarStock. True when posted (or when there is nothing to control).
    ''' </summary>
    Public Function Control(ByRef d As MyDoc, ByRef msn As String) As Boolean

        Dim cnf As Boolean
        Dim documentos As New List(Of String)
        ' The distinct document oids in the work table become one comma-separated list, which is
        ' passed to both validation and posting.
        Dim dt As DataTable = oCone.LDT("SELECT DISTINCT oid_doc FROM " & xTblArtDoc)
        If dt IsNot Nothing Then
            For Each r As DataRow In dt.Rows
                documentos.Add(r("oid_doc").ToString)
            Next
        End If
        ' msn is cleared before the early return, so the caller never receives a stale message
        ' when there are no documents.
        msn = ""
        If documentos.Count = 0 Then Return True
        msn = CtrlStockValidar(String.Join(",", documentos))
        cnf = (msn = "")
        If cnf Then CtrlStockGuardarStock(String.Join(",", documentos))
        Return cnf

    End Function


    ''' <summary>
    ''' IF EXISTS makes each drop helper harmless when the table was never created.
    ''' </summary>
    Private Sub BorraTablaArticulosSeleccionados()

        oCone.ESql("DROP TABLE IF EXISTS " & xTblArticulos)

    End Sub

    Private Sub BorraTablaTrazabilidad()

        oCone.ESql("DROP TABLE IF EXISTS " & xTblTraza)

    End Sub

    Private Sub BorraTablaArticuloDoc()

        oCone.ESql("DROP TABLE IF EXISTS " & xTblArtDoc)

    End Sub

    ''' <summary>
    ''' Drops all five line-document work tables under the aDB.Mantener prefix.
    ''' </summary>
    Private Sub BorraTablasLineasDocumentos()

        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpldoc")                '// Documentos que afectan al stock
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpldocref")             '// Referencias de las líneas
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpldocrefniv")          '// Niveles de las lineas de referencias
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpldocdesv")            ' // Desviaciones de las líneas
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpldocdesvniv")         '// Niveles de las lineas de desviaciones


    End Sub



    ''' <summary>
    ''' Multi-table UPDATE joining xTblArticulos to hsffcfstock on all four keys: it copies stock,
    ''' the three reservations and the average cost. Rows with no matching stock row keep their
    ''' previous values.
    ''' </summary>
    Private Sub ProcesaStockActual()

        xSTSQL = "UPDATE " & oCone.aDB.Mantener & xTblArticulos & ", " & xDBProyecto & ".hsffcfstock "
        xSTSQL = xSTSQL & "SET " & xTblArticulos & ".stock =hsffcfstock.stock, "
        xSTSQL = xSTSQL & xTblArticulos & ".stock_rescli   =hsffcfstock.stock_reservado_cli, "
        xSTSQL = xSTSQL & xTblArticulos & ".stock_respro   =hsffcfstock.stock_reservado_pro, "
        xSTSQL = xSTSQL & xTblArticulos & ".stock_resfab   =hsffcfstock.stock_reservado_fab, "
        xSTSQL = xSTSQL & xTblArticulos & ".precio_medio   =hsffcfstock.precio_m_coste "
        xSTSQL = xSTSQL & "WHERE " & xTblArticulos & ".oid_art    =hsffcfstock.oid_art "
        xSTSQL = xSTSQL & "AND " & xTblArticulos & ".oid_formafac =hsffcfstock.oid_formafac "
        xSTSQL = xSTSQL & "AND " & xTblArticulos & ".oid_concefac =hsffcfstock.oid_concefac "
        xSTSQL = xSTSQL & "AND " & xTblArticulos & ".oid_almacen  =hsffcfstock.oid_almacen "
        oCone.ESql(xSTSQL)

    End Sub


    ''' <summary>
    ''' Loads the whole hsffcfstock table and sets a composite key, so rows can be looked up with
    ''' Rows.Find using art, ff, cf and warehouse in that order. Any error is discarded, so
    ''' DTArticulos can end up without the key or as Nothing.
    ''' </summary>
    Private Sub CargaDTArticulos()

        Try
            DTArticulos = oCone.LDT("SELECT * FROM " & xDBProyecto & ".hsffcfstock")

            DTArticulos.PrimaryKey = New DataColumn() {DTArticulos.Columns("oid_art"), _
                                                       DTArticulos.Columns("oid_formafac"), _
                                                       DTArticulos.Columns("oid_concefac"), _
                                                       DTArticulos.Columns("oid_almacen")}
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes the newest hsffcfcierre row by date. With no rows or on error, it falls back to
    ''' 1980-01-01 and oid 0. DTUltCierre is built by selecting the two values as literals, giving a
    ''' one-row table with columns fecha and oid_cierre.
    ''' </summary>
    Private Sub CargarDatosUltimoCierre()

        Dim fechaUltimoCierre As String = "1980-01-01 00:00:00"
        Dim oidUltimoCierre As Integer = 0
        Dim dt_lp As DataTable = Nothing

        Try

            dt_lp = oCone.LDT("SELECT fecha,oid_hsffcfcierre,descripcion FROM " & xDBProyecto & ".hsffcfcierre ORDER BY fecha DESC LIMIT 0,1")

            If Not dt_lp Is Nothing AndAlso dt_lp.Rows.Count = 1 Then
                fechaUltimoCierre = dt_lp.Rows(0)("fecha").ToString
                oidUltimoCierre = CType(dt_lp.Rows(0)("oid_hsffcfcierre"), Integer)
            End If
        Catch ex As Exception

        Finally
            dt_lp = Nothing
        End Try

        DTUltCierre = oCone.LDT("SELECT " & cVt.ToDBFyH(fechaUltimoCierre) & " as fecha, " & cVt.ToDB(oidUltimoCierre) & " as oid_cierre")

    End Sub

    Private Sub ActualizarCamposStock()

        Dim oid_origen As Integer = -1

        ' R adds stock; K, A not from K, and F not from A or K subtract it, so an F made from an A
        ' that was already counted is not subtracted twice. Example: an A from an E with cantidad
        ' 5 gets stock -5 and rescli -5.
        xSTSQL = "UPDATE " & xTblTraza & " SET stock = cantidad WHERE tipo_doc = 'R'"
        oCone.ESql(xSTSQL)
        xSTSQL = "UPDATE " & xTblTraza & " SET stock = -cantidad WHERE (tipo_doc = 'K')"
        oCone.ESql(xSTSQL)
        xSTSQL = "UPDATE " & xTblTraza & " SET stock = -cantidad WHERE (tipo_doc = 'A') AND (NOT (tipo_doc_origen = 'K'))"
        oCone.ESql(xSTSQL)
        xSTSQL = "UPDATE " & xTblTraza & " SET stock = -cantidad WHERE (tipo_doc = 'F') AND (NOT (tipo_doc_origen IN ('A','K')))"
        oCone.ESql(xSTSQL)

        ' E reserves for the client; S also reserves, but only when both the ResPartes and Partes
        ' modules are on.
        xSTSQL = "UPDATE " & xTblTraza & " SET rescli = cantidad WHERE (tipo_doc = 'E') "
        If oCone.aMyDAF.oModulos.ResPartes And oCone.aMyDAF.oModulos.Partes Then
            xSTSQL &= " OR (tipo_doc = 'S') "
        End If
        oCone.ESql(xSTSQL)

        ' Lines served from a client reservation (E) release it, and receipts from a supplier
        ' order (D) release that supplier reservation.
        xSTSQL = "UPDATE " & xTblTraza & " SET rescli = -cantidad WHERE (tipo_doc = 'A' OR tipo_doc = 'F') AND (tipo_doc_origen = 'E') "
        oCone.ESql(xSTSQL)
        xSTSQL = "UPDATE " & xTblTraza & " SET respro = cantidad WHERE tipo_doc = 'D'"
        oCone.ESql(xSTSQL)
        xSTSQL = "UPDATE " & xTblTraza & " SET respro = -cantidad WHERE tipo_doc = 'R' AND tipo_doc_origen = 'D'"
        oCone.ESql(xSTSQL)

        '// Buscamos los disparos
        xSTSQL = "SELECT * FROM " & xTblTraza & " "
        xSTSQL = xSTSQL & "WHERE tipo_doc = tipo_doc_origen"    '// Buscamos los disparos
        xSTSQL = xSTSQL & " AND (( tipo_doc = 'R' AND tipo_doc_origen = 'R' )"
        xSTSQL = xSTSQL & " OR ( tipo_doc = 'A' AND tipo_doc_origen = 'A' ))"
        ' Lines whose origin has the same type (R from R, A from A) do not reveal the first
        ' document directly. The loop walks up oid_lin_origen until the type changes. Example: an
        ' R from an R from a D gets respro = -cantidad. Lines with canal S are looked up in the
        ' database named with the suffix chan.
        Dim DT_Disparos As DataTable = oCone.LDT(xSTSQL)
        If Not DT_Disparos Is Nothing Then
            For iVL As Integer = 0 To DT_Disparos.Rows.Count - 1
                oid_origen = CInt(DT_Disparos.Rows(iVL)("oid_lin_origen"))
                Dim xDB As String = xDBProyecto
                If DT_Disparos.Rows(iVL)("canal").ToString = "S" Then xDB = xDBProyecto & "chan"
                While True
                    xSTSQL = "SELECT svldoc.oid_lin_origen, svdoc.tipo_doc "
                    xSTSQL = xSTSQL & "FROM " & xDB & ".svldoc, " & xDB & ".svdoc "
                    xSTSQL = xSTSQL & "WHERE svldoc.oid_ldoc = " & CStr(oid_origen)
                    xSTSQL = xSTSQL & " AND svdoc.oid_doc = svldoc.oid_doc"
                    Dim DT_L As DataTable = oCone.LDT(xSTSQL)
                    ' The walk stops when the origin line is not found as exactly one row, leaving
                    ' the reservation columns as they were.
                    If Not DT_L Is Nothing AndAlso DT_L.Rows.Count = 1 Then
                        If DT_L.Rows(0)("tipo_doc") <> DT_Disparos.Rows(iVL)("tipo_doc") Then
                            If DT_L.Rows(0)("tipo_doc") = "E" Then
                                oCone.ESql("UPDATE " & xTblTraza & " SET " & "rescli = -" & _
                                            oCone.cVT.ToDB(DT_Disparos.Rows(iVL)("cantidad")) & _
                                           " WHERE oid_ldoc = " & oCone.cVT.ToDB(DT_Disparos.Rows(iVL)("oid_ldoc")))
                            End If
                            If DT_L.Rows(0)("tipo_doc") = "D" Then
                                oCone.ESql("UPDATE " & xTblTraza & " SET " & "respro = -" & _
                                            oCone.cVT.ToDB(DT_Disparos.Rows(iVL)("cantidad")) & _
                                           " WHERE oid_ldoc = " & oCone.cVT.ToDB(DT_Disparos.Rows(iVL)("oid_ldoc")))
                            End If
                            DT_L = Nothing
                            Exit While
                        Else
                            ' Same type again, so step one level further up the chain.
                            oid_origen = DT_L.Rows(0)("oid_lin_origen")
                            DT_L = Nothing
                        End If
                    Else
                        DT_L = Nothing
                        Exit While
                    End If
                End While

            Next
        End If
        DT_Disparos = Nothing

        ' Header discount and freight are zeroed on lines that do not take them, so later readers
        ' of the trace table get 0 there.
        xSTSQL = "UPDATE " & xTblTraza & " SET importe_dto_cab = 0 WHERE aplica_dto_cab=0 "
        oCone.ESql(xSTSQL)
        xSTSQL = "UPDATE " & xTblTraza & " SET importe_portes = 0 WHERE aplica_portes=0 "
        oCone.ESql(xSTSQL)

    End Sub

    ''' <summary>
    ''' Logs an entry only when the average cost changed, so CalPrecMed must run first to set
    ''' premedant. stock_ant is the stock before the movement, because CalPrecMed leaves Stock.Stock
    ''' unchanged. Numbers use InvariantCulture so the SQL always gets a dot as decimal separator.
    ''' </summary>
    Private Sub insert_HSFFCFENTRADA(ByVal ls As tGStock)

        If ls.Stock.premedant = ls.Stock.premed Then Exit Sub

        xSTSQL = "INSERT INTO "
        xSTSQL = xSTSQL & xDBProyecto & ".hsffcfentrada ( "
        xSTSQL = xSTSQL & "oid_art, oid_formafac, oid_concefac, oid_almacen, "
        xSTSQL = xSTSQL & "fecha_doc, fecha_mov, stock_ant, cant_ent, precio_entrada, "
        xSTSQL = xSTSQL & "precio_m_ant, precio_m_ent"
        xSTSQL = xSTSQL & " ) VALUES ( "
        xSTSQL = xSTSQL & cVt.ToDB(ls.oid_art) & ", "
        xSTSQL = xSTSQL & cVt.ToDB(ls.oid_ff) & ", "
        xSTSQL = xSTSQL & cVt.ToDB(ls.oid_cf) & ", "
        xSTSQL = xSTSQL & cVt.ToDB(ls.oid_alm) & ", "
        xSTSQL = xSTSQL & cVt.ToDBFyH(ls.Fecha) & ", "
        xSTSQL = xSTSQL & cVt.ToDBFyH(ls.Fecha) & ", "
        xSTSQL = xSTSQL & Convert.ToDouble(ls.Stock.Stock).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL = xSTSQL & Convert.ToDouble(ls.Mov.Cantidad).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL = xSTSQL & Convert.ToDouble(ls.Mov.Precio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL = xSTSQL & Convert.ToDouble(ls.Stock.premedant).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL = xSTSQL & Convert.ToDouble(ls.Stock.premed).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"

        oCone.ESql(xSTSQL)

    End Sub

    ''' <summary>
    ''' Weighted average cost. For R, the price is (importe + portes - descuento) / cantidad:
    ''' importe 30, portes 2, descuento 2, cantidad 5 gives 6. Then stock 10 at 4 becomes (10*4 +
    ''' 5*6) / 15 ≈ 4.667, unrounded. Other types scale the price by 1 - descuento/importe: price
    ''' 10, importe 100, descuento 10 gives 9.
    ''' </summary>
    Private Sub CalPrecMed(ByRef ls As tGStock)

        ls.Stock.premedant = ls.Stock.premed

        If ls.tipo_doc = "R" Then
            If ls.Mov.Cantidad <> 0 Then ls.Mov.Precio = Math.Round((ls.Mov.importe + ls.Mov.Portes - ls.Mov.Descuento) / ls.Mov.Cantidad, oCone.aMyDAF.oEmpresa.decimalesPrecio)
        Else
            If Math.Round(ls.Mov.importe, oCone.aMyDAF.oEmpresa.decimales_empresa) <> 0 Then ls.Mov.Precio = Math.Round(ls.Mov.Precio * (1 - (ls.Mov.Descuento / ls.Mov.importe)), oCone.aMyDAF.oEmpresa.decimalesPrecio)
        End If

        ' When stock before or after the movement is zero or negative (after rounding to quantity
        ' decimals), the average restarts at the entry price instead of blending it with a
        ' meaningless position.
        If Math.Round(ls.Stock.Stock, oCone.aMyDAF.oEmpresa.decimalesCantidad) <= 0 Then
            ls.Stock.premed = ls.Mov.Precio
        Else
            If Math.Round(ls.Stock.Stock + ls.Mov.Cantidad, oCone.aMyDAF.oEmpresa.decimalesCantidad) <= 0 Then
                ls.Stock.premed = ls.Mov.Precio
            Else
                ls.Stock.premed = (ls.Stock.Stock * ls.Stock.premed + ls.Mov.Cantidad * ls.Mov.Precio) / (ls.Stock.Stock + ls.Mov.Cantidad)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each raiser fills a fresh evCtrlStock and raises its event. With no handlers attached,
    ''' RaiseEvent does nothing.
    ''' </summary>
    Private Sub LanzarEventoInicio(ByVal Act As Int16, ByVal Total As Int16, Optional ByVal txtInfo As String = "")

        Dim e As evCtrlStock = Nothing
        e.ProActual = Act
        e.ProTotal = Total
        e.Descrip = txtInfo
        RaiseEvent IniciaControlStock(e)

    End Sub

    Private Sub LanzarEventoProcesando(ByVal Act As Int16, ByVal Total As Int16, Optional ByVal txtInfo As String = "")

        Dim e As evCtrlStock = Nothing
        e.ProActual = Act
        e.ProTotal = Total
        e.Descrip = txtInfo
        RaiseEvent ProcesandoControlStock(e)

    End Sub

    Private Sub LanzarEventoFin(ByVal Act As Int16, ByVal Total As Int16, Optional ByVal txtInfo As String = "")

        Dim e As evCtrlStock = Nothing
        e.ProActual = Act
        e.ProTotal = Total
        e.Descrip = txtInfo
        RaiseEvent FinControlStock(e)

    End Sub

    ''' <summary>
    ''' Claims the stock update for this connection. The LOCK TABLES ... WRITE makes the read and
    ''' the write one step across connections. While the row reads OCUPADO, the table is unlocked
    ''' and the claim retried half a second later. An error reaches the caller.
    ''' </summary>
    Private Sub AsignarOrden()

        Dim xSQL_Upd As String = ""
        Dim xSQL_Ins As String = ""
        Dim t As DataTable
        Dim ocupado As Boolean

        Try
            ' The UPDATE has no WHERE, so it marks every row of the semaphore table. Only the
            ' first row's estado is checked.
            xSQL_Upd = "UPDATE " & xDBProyecto & ".sysactualizastock SET "
            xSQL_Upd = xSQL_Upd & "estado = " & "'OCUPADO', "
            xSQL_Upd = xSQL_Upd & "id_conexion = " & oCone.aGetIdConextion

            xSQL_Ins = "INSERT INTO " & xDBProyecto & ".sysactualizastock ( "
            xSQL_Ins = xSQL_Ins & "estado, id_conexion ) VALUES ( 'OCUPADO', " & oCone.aGetIdConextion & " )"

            Do
                oCone.ESql("LOCK TABLES " & xDBProyecto & ".sysactualizastock WRITE")
                t = oCone.LDT("SELECT * FROM " & xDBProyecto & ".sysactualizastock")
                ocupado = False
                ' An empty table means no claim has ever been made, so this connection inserts the
                ' OCUPADO row itself.
                If Not t Is Nothing AndAlso t.Rows.Count > 0 Then
                    If t.Rows(0)("estado").ToString.ToUpper = "OCUPADO" Then
                        ' The lock is released before sleeping so the holder can clear its claim.
                        ' There is no retry limit: the loop waits as long as the row reads
                        ' OCUPADO.
                        oCone.ESql("UNLOCK TABLES")
                        t = Nothing
                        ocupado = True
                        System.Threading.Thread.Sleep(500)
                    Else
                        oCone.ESql(xSQL_Upd)
                    End If
                Else
                    oCone.ESql(xSQL_Ins)
                End If
            Loop While ocupado

        Catch ex As Exception
            Throw
        Finally
            ' Runs on every exit, including after an error, so the write lock is never left held
            ' by this connection.
            oCone.ESql("UNLOCK TABLES")
            t = Nothing
        End Try

    End Sub

    Private Sub DesbloquearOrden()

        Try
            oCone.ESql("LOCK TABLES " & xDBProyecto & ".sysactualizastock WRITE")
            ' Only the row whose id_conexion matches this connection is cleared, so one connection
            ' cannot release a claim made by another.
            oCone.ESql("UPDATE " & xDBProyecto & ".sysactualizastock SET estado = '' WHERE id_conexion = " & oCone.aGetIdConextion)
        Catch ex As Exception
            ' Unlocks before rethrowing; the Finally unlocks again, which is harmless with no lock
            ' held.
            oCone.ESql("UNLOCK TABLES")
            Throw
        Finally
            oCone.ESql("UNLOCK TABLES")
        End Try

    End Sub

End Class
