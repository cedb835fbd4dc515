Option Strict Off
Option Explicit On

Partial Public Class MyCtrlStock

#Region "TemporalesLineasDocumentos"
    ''' <summary>
    ''' Copies every type 'M' document line into the trace table xTblTraza twice. The first copy is
    ''' an outgoing movement on the line's own warehouse with a negated quantity. The second is an
    ''' incoming movement on the document's destination warehouse with a positive quantity. A
    ''' transfer therefore nets to zero when both warehouses are included. Only lines whose article,
    ''' format, concept and warehouse combination appears in xTblArticulos are taken. Dates are
    ''' compared as quoted strings, so AFechaIni and AFechaFin must use the same sortable format as
    ''' fecha_doc.
    ''' </summary>
    Private Sub TemporalLineasTraslado(ByVal EsCanal As Boolean, ByVal Almacenes As String, _
                                       ByVal AFechaIni As String, ByVal AFechaFin As String, _
                                       Optional ByVal Filtro As String = "", _
                                       Optional ByVal FiltroDestino As String = "")
        ' DB names the schema that holds svdoc and svldoc: the project database by default, or the
        ' channel database when EsCanal is true.
        Dim DB As String
        DB = xDBProyecto
        If EsCanal Then
            DB = xDBCanal
        End If

        '   Lineas de documento de traslados
        xSTSQL = "INSERT INTO " & xTblTraza & " "
        ' The INSERT column list and the SELECT list below are matched by position. Adding a
        ' column to one list without the other shifts every later value into the wrong column.
        xSTSQL &= "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc, "
        xSTSQL &= "oid_lin_origen, tipo_doc,tipo_doc_origen,estado_doc,"
        xSTSQL &= "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento, descripcion_desc, valor_desc) "
        xSTSQL &= " SELECT svldoc.oid_lote,svldoc.oid_art,svldoc.oid_ffac,svldoc.oid_concefac,svldoc.oid_almacen,"
        xSTSQL &= " svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lin_origen,svdoc.tipo_doc,'*',svdoc.estado_doc,svdoc.fecha_doc,"
        ' The quantity is units times presentation, negated for the source warehouse. For example,
        ' cantidad 3 with cant_presenta 12 inserts -36 here, and the second insert adds +36 for
        ' the destination.
        xSTSQL &= " -svldoc.cantidad*svldoc.cant_presenta,svldoc.piezas,svdoc.num_doc,'618',svldoc.precio,svldoc.importe,svldoc.importe_descuento, "
        xSTSQL &= " svldoc.descripcion_desc, svldoc.valor_desc "
        xSTSQL &= " FROM " & DB & ".svdoc, " & DB & ".svldoc, " & xTblArticulos & " "
        xSTSQL &= " WHERE svldoc.oid_doc=svdoc.oid_doc "
        xSTSQL &= " AND svldoc.oid_art     =" & xTblArticulos & ".oid_art"
        xSTSQL &= " AND svldoc.oid_ffac    =" & xTblArticulos & ".oid_formafac"
        xSTSQL &= " AND svldoc.oid_concefac=" & xTblArticulos & ".oid_concefac"
        ' The outgoing side matches xTblArticulos on the line's own oid_almacen, while the
        ' incoming side matches on svdoc.oid_alm_destino. If an article is listed for only one of
        ' the two warehouses, only that half of the transfer is written.
        xSTSQL &= " AND svldoc.oid_almacen=" & xTblArticulos & ".oid_almacen"
        xSTSQL &= " AND svdoc.fecha_doc >= '" & AFechaIni & "'"
        xSTSQL &= " AND svdoc.fecha_doc <= '" & AFechaFin & "'"
        xSTSQL &= " AND svdoc.tipo_doc = 'M' "
        ' Almacenes is inserted as-is inside IN (...), so it must already be a comma-separated
        ' list of warehouse ids. An empty string means no warehouse restriction.
        If Almacenes <> "" Then xSTSQL &= " AND (svldoc.oid_almacen IN (" & Almacenes & ")) "
        ' Filtro is applied only to this outgoing half; the incoming half uses FiltroDestino
        ' instead.
        If Filtro <> "" Then xSTSQL &= " AND (" & Filtro & ")"
        oCone.ESql(xSTSQL)

        '   Lineas de documento de traslados
        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL &= "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc, "
        xSTSQL &= "oid_lin_origen, tipo_doc,tipo_doc_origen,estado_doc,"
        xSTSQL &= "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento, "
        xSTSQL &= "descripcion_desc, valor_desc) "
        ' The same document lines again, now booked to the document's destination warehouse with a
        ' positive quantity.
        xSTSQL &= " SELECT svldoc.oid_lote,svldoc.oid_art,svldoc.oid_ffac,svldoc.oid_concefac,svdoc.oid_alm_destino,"
        xSTSQL &= " svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lin_origen, svdoc.tipo_doc,'*',svdoc.estado_doc,svdoc.fecha_doc,"
        xSTSQL &= " svldoc.cantidad*svldoc.cant_presenta,svldoc.piezas,svdoc.num_doc,'618',svldoc.precio,svldoc.importe,svldoc.importe_descuento, "
        xSTSQL &= " svldoc.descripcion_desc, svldoc.valor_desc "
        xSTSQL &= " FROM " & DB & ".svdoc, " & DB & ".svldoc, " & xTblArticulos & " "
        xSTSQL &= " WHERE svldoc.oid_doc=svdoc.oid_doc "
        xSTSQL &= " AND svldoc.oid_art       =" & xTblArticulos & ".oid_art"
        xSTSQL &= " AND svldoc.oid_ffac      =" & xTblArticulos & ".oid_formafac"
        xSTSQL &= " AND svldoc.oid_concefac  =" & xTblArticulos & ".oid_concefac"
        xSTSQL &= " AND svdoc.oid_alm_destino=" & xTblArticulos & ".oid_almacen"
        xSTSQL &= " AND svdoc.fecha_doc >= '" & AFechaIni & "'"
        xSTSQL &= " AND svdoc.fecha_doc <= '" & AFechaFin & "'"
        xSTSQL &= " AND svdoc.tipo_doc = 'M' "
        ' Here the warehouse list restricts the destination. A transfer between two listed
        ' warehouses yields both rows, while a transfer from a listed warehouse to an unlisted one
        ' yields only the negative row.
        If Almacenes <> "" Then xSTSQL &= " AND (svdoc.oid_alm_destino IN (" & Almacenes & "))"
        If FiltroDestino <> "" Then xSTSQL &= " AND (" & FiltroDestino & ")"
        oCone.ESql(xSTSQL)

        ' These updates run over the whole trace table, not just the rows inserted above, so every
        ' type 'M' row present gets its signed quantity copied into stock.
        xSTSQL = "UPDATE " & xTblTraza & " SET "
        xSTSQL &= "stock = cantidad "
        xSTSQL &= "WHERE tipo_doc = 'M'"
        oCone.ESql(xSTSQL)

        ' pendiente_tras is filled only on the positive, incoming half of transfers whose document
        ' state is 'P'. A pending transfer is therefore counted once, at the destination.
        xSTSQL = "UPDATE " & xTblTraza & " SET "
        xSTSQL &= "pendiente_tras = cantidad "
        xSTSQL &= "WHERE (tipo_doc = 'M') AND (estado_doc='P') AND (cantidad>0)"
        oCone.ESql(xSTSQL)
    End Sub

    ''' <summary>
    ''' Copies type 'Z' document lines into the trace table, then sets stock equal to the copied
    ''' quantity. Here svldoc.cantidad is taken as stored: it is not multiplied by cant_presenta and
    ''' not negated, so its sign comes from the document line itself. Unlike the transfer insert,
    ''' estado_doc is not copied.
    ''' </summary>
    Private Sub TemporalLineasRegularizacion(ByVal EsCanal As Boolean, ByVal Almacenes As String, _
                                             ByVal AFechaIni As String, ByVal AFechaFin As String, _
                                             Optional ByVal Filtro As String = "")
        Dim DB As String

        ' As in the transfer method, EsCanal only switches which database the svdoc and svldoc
        ' tables are read from.
        DB = xDBProyecto
        If EsCanal Then
            DB = xDBCanal
        End If

        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL &= "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc, "
        xSTSQL &= "oid_lin_origen, tipo_doc,tipo_doc_origen,"
        xSTSQL &= "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento, descripcion_desc, valor_desc) "
        xSTSQL &= " SELECT"
        xSTSQL &= " svldoc.oid_lote,svldoc.oid_art,svldoc.oid_ffac,svldoc.oid_concefac,svldoc.oid_almacen,"
        xSTSQL &= " svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lin_origen,svdoc.tipo_doc,'*',svdoc.fecha_doc,"
        xSTSQL &= " svldoc.cantidad,svldoc.piezas,svdoc.num_doc,'618',"
        xSTSQL &= " svldoc.precio,svldoc.importe,svldoc.importe_descuento, svldoc.descripcion_desc, svldoc.valor_desc "
        xSTSQL &= " FROM " & DB & ".svldoc, " & DB & ".svdoc, " & xTblArticulos & " "
        xSTSQL &= " WHERE svldoc.oid_doc=svdoc.oid_doc "
        xSTSQL &= " AND svldoc.oid_art     =" & xTblArticulos & ".oid_art"
        xSTSQL &= " AND svldoc.oid_ffac    =" & xTblArticulos & ".oid_formafac"
        xSTSQL &= " AND svldoc.oid_concefac=" & xTblArticulos & ".oid_concefac"
        xSTSQL &= " AND svldoc.oid_almacen =" & xTblArticulos & ".oid_almacen"
        xSTSQL &= " AND svdoc.fecha_doc >= '" & AFechaIni & "' "
        xSTSQL &= " AND svdoc.fecha_doc <= '" & AFechaFin & "' "
        xSTSQL &= " AND svdoc.tipo_doc = 'Z' "
        If Filtro <> "" Then xSTSQL &= " AND (" & Filtro & ")"
        oCone.ESql(xSTSQL)

        ' Like the transfer update, this rewrites stock for every type 'Z' row in the trace table.
        xSTSQL = "UPDATE " & xTblTraza & " SET "
        xSTSQL &= "stock = cantidad "
        xSTSQL &= "WHERE tipo_doc = 'Z'"
        oCone.ESql(xSTSQL)
    End Sub

    ''' <summary>
    ''' Copies sales ticket lines from tpvdoc and tpvldoc into the trace table as tipo_doc 'K'.
    ''' oid_lin_origen and piezas are fixed at 0, and oid_doc and oid_ldoc take the ticket and
    ''' ticket-line ids. The quantity is units times presentation with the sign stored on the ticket
    ''' line.
    ''' </summary>
    Private Sub TemporalLineasTicket(ByVal EsCanal As Boolean, ByVal Almacenes As String, _
                                     ByVal AFechaIni As String, ByVal AFechaFin As String, _
                                     Optional ByVal Filtro As String = "", _
                                     Optional ByVal FiltroDestino As String = "")
        Dim DB As String
        ' Canal is written into the canal column as the literal 'S' when reading the channel
        ' database and 'N' otherwise. This lets rows from both sources coexist in the trace table.
        Dim Canal As Char

        DB = xDBProyecto
        Canal = "N"c
        If EsCanal Then
            DB = xDBCanal
            Canal = "S"c
        End If

        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL &= "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc, "
        xSTSQL &= "oid_lin_origen, tipo_doc,tipo_doc_origen,"
        xSTSQL &= "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento,canal, "
        xSTSQL &= "descripcion_desc, valor_desc) "
        xSTSQL &= " SELECT tpvldoc.oid_lote,tpvldoc.oid_art,tpvldoc.oid_ff,tpvldoc.oid_cf,tpvldoc.oid_almacen,"
        xSTSQL &= " tpvldoc.oid_ticket,tpvldoc.oid_lticket,0,'K','*',tpvdoc.fecha,"
        xSTSQL &= " tpvldoc.cantidad*tpvldoc.cant_presenta,0,tpvdoc.num_ticket,tpvdoc.oid_cue,tpvldoc.precio,"
        ' importe is rebuilt as a gross amount: the net amount plus the four discount amounts,
        ' with importe_descuento holding the discount total. For example, net 90 with a family
        ' discount of 6 and a tariff discount of 4 gives importe 100 and importe_descuento 10.
        xSTSQL &= " tpvldoc.importe_neto+tpvldoc.imp_dto_fam+tpvldoc.imp_dto_subfam+tpvldoc.imp_dto_tarifa+tpvldoc.imp_dto_art,"
        xSTSQL &= " tpvldoc.imp_dto_fam+tpvldoc.imp_dto_subfam+tpvldoc.imp_dto_tarifa+tpvldoc.imp_dto_art, "
        xSTSQL &= "'" & Canal & "', tpvldoc.descripcion_desc, tpvldoc.valor_desc "
        xSTSQL &= " FROM " & DB & ".tpvdoc, " & DB & ".tpvldoc, " & xTblArticulos & " "
        xSTSQL &= " WHERE tpvldoc.oid_ticket=tpvdoc.oid_ticket "
        xSTSQL &= " AND tpvldoc.oid_art    =" & xTblArticulos & ".oid_art"
        xSTSQL &= " AND tpvldoc.oid_ff     =" & xTblArticulos & ".oid_formafac"
        xSTSQL &= " AND tpvldoc.oid_cf     =" & xTblArticulos & ".oid_concefac"
        xSTSQL &= " AND tpvldoc.oid_almacen=" & xTblArticulos & ".oid_almacen"
        xSTSQL &= " AND tpvdoc.fecha >= '" & AFechaIni & "'"
        xSTSQL &= " AND tpvdoc.fecha <= '" & AFechaFin & "'"
        ' Only the warehouse list is applied here; the query adds no other conditions beyond the
        ' article match and the date range.
        If Almacenes <> "" Then xSTSQL &= " AND (tpvldoc.oid_almacen IN (" & Almacenes & ")) "
        oCone.ESql(xSTSQL)
    End Sub

    ''' <summary>
    ''' Copies the article lines of svpartes into the trace table as tipo_doc 'S'. The rows are
    ''' dated by the parte's f_alta and take their quantity as cantidad times presentacion. importe
    ''' is copied directly and importe_descuento is fixed at 0.
    ''' </summary>
    Private Sub TemporalLineasParte(ByVal EsCanal As Boolean, ByVal Almacenes As String, _
                                    ByVal AFechaIni As String, ByVal AFechaFin As String, _
                                    Optional ByVal Filtro As String = "", _
                                    Optional ByVal FiltroDestino As String = "")
        Dim Canal As Char
        Dim DB As String

        Canal = "N"c
        DB = xDBProyecto
        If EsCanal Then
            Canal = "S"c
            DB = xDBCanal
        End If

        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL &= "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc, "
        xSTSQL &= "oid_lin_origen, tipo_doc,tipo_doc_origen,"
        xSTSQL &= "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento,canal, "
        xSTSQL &= "descripcion_desc, valor_desc) "
        ' Every row from this insert gets oid_lote -1 and oid_lin_origen 0, whatever the parte
        ' line holds.
        xSTSQL &= " SELECT -1,svparteart.oid_art,svparteart.oid_ff,svparteart.oid_cf,svparteart.oid_almacen,"
        xSTSQL &= " svparteart.oid_parte,svparteart.oid_linea,0,'S','*',svpartes.f_alta,"
        xSTSQL &= " svparteart.cantidad*svparteart.presentacion,0,svpartes.numpar,svpartes.oid_cue,svparteart.precio,"
        xSTSQL &= " svparteart.importe,"
        xSTSQL &= " 0, "
        xSTSQL &= "'" & Canal & "', svparteart.descripcion_desc, svparteart.valor_desc "
        xSTSQL &= " FROM " & DB & ".svpartes, " & DB & ".svparteart, " & xTblArticulos & " "
        xSTSQL &= " WHERE svpartes.oid_parte=svparteart.oid_parte "
        xSTSQL &= " AND svparteart.oid_art    =" & xTblArticulos & ".oid_art"
        xSTSQL &= " AND svparteart.oid_ff     =" & xTblArticulos & ".oid_formafac"
        xSTSQL &= " AND svparteart.oid_cf     =" & xTblArticulos & ".oid_concefac"
        xSTSQL &= " AND svparteart.oid_almacen=" & xTblArticulos & ".oid_almacen"
        xSTSQL &= " AND svpartes.f_alta >= '" & AFechaIni & "'"
        xSTSQL &= " AND svpartes.f_alta <= '" & AFechaFin & "'"
        If Almacenes <> "" Then xSTSQL &= " AND (svparteart.oid_almacen IN (" & Almacenes & ")) "
        oCone.ESql(xSTSQL)
    End Sub

    ''' <summary>
    ''' Books manufacturing orders, always from the project database because no EsCanal switch
    ''' exists here. Each order yields negative rows for its component lines and one positive row
    ''' for the produced article, all with tipo_doc 'B'. tipo_doc_origen carries the order's estado,
    ''' and the follow-up updates use it to decide between booking stock and recording a
    ''' reservation.
    ''' </summary>
    Private Sub TemporalLineasFabricacion(ByVal Almacenes As String, _
                                          ByVal AFechaIni As String, ByVal AFechaFin As String, _
                                          Optional ByVal Filtro As String = "", _
                                          Optional ByVal FiltroDestino As String = "")
        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL &= "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc, "
        xSTSQL &= "oid_lin_origen, tipo_doc,tipo_doc_origen,"
        xSTSQL &= "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento, descripcion_desc, valor_desc) "
        xSTSQL &= " SELECT fablinord.oid_lote,fablinord.oid_art,fablinord.oid_formafac,fablinord.oid_concefac,fablinord.oid_almacen,"
        xSTSQL &= " fablinord.oid_ord,fablinord.oid_linord,0,'B',faborden.estado,faborden.fecha_prev,"
        ' Component consumption is negative in both quantity and amount. For example, 2 units with
        ' presentation 5 at price 1.5 give cantidad -10 and importe -15.
        xSTSQL &= " -fablinord.cantidad*fablinord.cant_presenta,0,fabablord.num_orden,faborden.oid_cue,"
        xSTSQL &= " fablinord.precio,-fablinord.cantidad*fablinord.cant_presenta*fablinord.precio,0, "
        xSTSQL &= " 0, 0 "
        ' fabablord is joined only to supply num_orden, so a component line whose order has no
        ' matching fabablord row is not inserted.
        xSTSQL &= " FROM " & xDBProyecto & ".fabablord, " & xDBProyecto & ".faborden, " & xDBProyecto & ".fablinord, " & xTblArticulos & " "
        xSTSQL &= " WHERE fabablord.oid_ablord=faborden.oid_ablord "
        xSTSQL &= " AND fablinord.oid_ord     =faborden.oid_ord "
        xSTSQL &= " AND fablinord.oid_art     =" & xTblArticulos & ".oid_art"
        xSTSQL &= " AND fablinord.oid_formafac=" & xTblArticulos & ".oid_formafac"
        xSTSQL &= " AND fablinord.oid_concefac=" & xTblArticulos & ".oid_concefac"
        xSTSQL &= " AND fablinord.oid_almacen =" & xTblArticulos & ".oid_almacen"
        xSTSQL &= " AND faborden.fecha_prev >= '" & AFechaIni & "'"
        xSTSQL &= " AND faborden.fecha_prev <= '" & AFechaFin & "'"
        If Almacenes <> "" Then xSTSQL &= " AND (fablinord.oid_almacen IN (" & Almacenes & ")) "
        If Filtro <> "" Then xSTSQL &= " AND (" & Filtro & ")"
        oCone.ESql(xSTSQL)

        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL &= "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc, "
        xSTSQL &= "oid_lin_origen, tipo_doc,tipo_doc_origen,"
        xSTSQL &= "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento, descripcion_desc, valor_desc) "
        xSTSQL &= " SELECT faborden.oid_lote,faborden.oid_art,faborden.oid_formafac,faborden.oid_concefac,faborden.oid_almacen,"
        ' The order header itself is the produced line, so oid_ord fills both oid_doc and
        ' oid_ldoc.
        xSTSQL &= " faborden.oid_ord,faborden.oid_ord,0,'B',faborden.estado,faborden.fecha_prev,"
        xSTSQL &= " faborden.cantidad*faborden.cant_presenta,0,fabablord.num_orden,faborden.oid_cue "
        ' The produced article's amount is price times quantity times presentation, positive,
        ' mirroring the negative component amount above.
        xSTSQL &= " ,faborden.precio,faborden.precio*faborden.cantidad*faborden.cant_presenta,0, "
        xSTSQL &= " 0, 0 "
        xSTSQL &= " FROM " & xDBProyecto & ".faborden, " & xDBProyecto & ".fabablord, " & xTblArticulos & " "
        xSTSQL &= " WHERE fabablord.oid_ablord=faborden.oid_ablord "
        xSTSQL &= " AND faborden.oid_art     =" & xTblArticulos & ".oid_art"
        xSTSQL &= " AND faborden.oid_formafac=" & xTblArticulos & ".oid_formafac"
        xSTSQL &= " AND faborden.oid_concefac=" & xTblArticulos & ".oid_concefac"
        xSTSQL &= " AND faborden.oid_almacen =" & xTblArticulos & ".oid_almacen"
        xSTSQL &= " AND faborden.fecha_prev >= '" & AFechaIni & "'"
        xSTSQL &= " AND faborden.fecha_prev <= '" & AFechaFin & "'"
        If Almacenes <> "" Then xSTSQL &= " AND (faborden.oid_almacen IN (" & Almacenes & ")) "
        If Filtro <> "" Then xSTSQL &= " AND (" & Filtro & ")"
        oCone.ESql(xSTSQL)

        ' Rows already in the table with tipo_doc 'I' and state 'C' become tipo_doc 'N', with
        ' stock set to the negated quantity.
        xSTSQL = "UPDATE " & xTblTraza & " SET stock=-cantidad,tipo_doc='N' WHERE tipo_doc='I' and tipo_doc_origen='C'"
        oCone.ESql(xSTSQL)

        ' The remaining 'I' rows, whose state is not 'C', keep their type and record their
        ' quantity as reserved for manufacturing.
        xSTSQL = "UPDATE " & xTblTraza & " SET reservado_fab=cantidad WHERE tipo_doc='I' and tipo_doc_origen!='C'"
        oCone.ESql(xSTSQL)

        ' Orders in state 'C' book real stock: their 'B' rows become type 'C', with stock equal to
        ' the signed quantity. Components subtract from stock and the produced article adds to it.
        xSTSQL = "UPDATE " & xTblTraza & " SET stock=cantidad,tipo_doc='C' WHERE tipo_doc='B' and tipo_doc_origen='C'"
        oCone.ESql(xSTSQL)

        ' In every other state, reservado_fab is the negated quantity, so stock is untouched. A
        ' component with cantidad -10 reserves 10, and the produced article of +4 shows -4.
        ' Because the previous update already changed 'C'-state rows to type 'C', this update sees
        ' only the rows that are not in state 'C'.
        xSTSQL = "UPDATE " & xTblTraza & " SET reservado_fab=-cantidad WHERE tipo_doc='B' and tipo_doc_origen!='C'"
        oCone.ESql(xSTSQL)
    End Sub

    ''' <summary>
    ''' Collects the document lines of types F, A, E, O, R, D and T that fall in the date range and
    ''' appear in TmpDocLinArt. It then follows oid_lin_origen links in the other database, level by
    ''' level, to gather every descendant line, and adds them all to tmpldoc. TmpDocLinArt is used
    ''' under the alias svldoc, so it must expose the svldoc columns used below. The default dates
    ''' span a range wide enough to act as no date limit.
    ''' </summary>
    Private Sub TemporalLineasDoc(ByVal EsCanal As Boolean, _
                                  Optional ByVal Filtros As String = "", _
                                  Optional ByVal AFechaIni As String = "1980-01-01", _
                                  Optional ByVal AFechaFin As String = "2999-12-31", _
                                  Optional ByVal TmpDocLinArt As String = "")
        '*****
        '***** REALIZO UN PROCESO ITERATIVO PARA ENCONTRAR TODAS LAS LINEAS DE PADRE AL ULTIMO NIVEL DE HIJO
        '*****
        Dim DBPro As String
        Dim DBCan As String
        Dim TDesv As DataTable
        Dim iNivel As Integer

        DBPro = xDBProyecto
        DBCan = xDBCanal
        iNivel = 0
        ' With EsCanal the roles swap: starting lines come from the channel database and
        ' descendants are searched in the project database. Descendants are therefore always
        ' looked up in the database opposite to the starting one.
        If EsCanal Then
            DBPro = xDBCanal
            DBCan = xDBProyecto
        End If

        ' The tmpldoc, tmpldocdesv and tmpldocdesvniv tables under oCone.aDB.Mantener must already
        ' exist; this method only fills them and adds indexes to them.
        xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpldoc"
        xSTSQL &= " (oid_doc,oid_doc_refusion,oid_ldoc,oid_ldoc_origen,tipo_doc,fecha_doc,cantidad,piezas)"
        xSTSQL &= " SELECT svdoc.oid_doc,oid_docrefusion,oid_ldoc,oid_lin_origen,tipo_doc,fecha_doc,"
        xSTSQL &= "cantidad*cant_presenta,piezas "
        xSTSQL &= " FROM "
        xSTSQL &= " " & TmpDocLinArt & " as svldoc,"
        xSTSQL &= " " & DBPro & ".svdoc"
        xSTSQL &= " WHERE svdoc.oid_doc=svldoc.oid_doc "
        xSTSQL &= " AND svdoc.tipo_doc IN ('F','A','E','O','R','D','T') "
        ' When the rentals module is active, lines with alq other than 0 are excluded, both here
        ' and on every descendant level.
        If oCone.aMyDAF.oModulos.Alquileres Then
            xSTSQL &= " AND svldoc.alq=0 "
        End If
        xSTSQL &= " AND svdoc.fecha_doc >= '" & AFechaIni & "'"
        xSTSQL &= " AND svdoc.fecha_doc <= '" & AFechaFin & "'"
        If Filtros <> "" Then
            xSTSQL &= " AND (" & Filtros & ")"
        End If
        xSTSQL &= " ORDER BY oid_ldoc "
        oCone.ESql(xSTSQL)

        xSTSQL = "ALTER TABLE " & oCone.aDB.Mantener & "tmpldoc ADD INDEX (oid_ldoc),"
        xSTSQL &= " ADD INDEX oid_doc_refusion (oid_doc_refusion),"
        xSTSQL &= " ADD INDEX fecha_doc (fecha_doc)"
        oCone.ESql(xSTSQL)

        ' Level 0 seeds tmpldocdesv with a copy of the starting lines, so the first pass can find
        ' their direct children.
        xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpldocdesv"
        xSTSQL &= " (oid_doc,oid_doc_refusion,oid_ldoc,oid_ldoc_origen,tipo_doc,fecha_doc,cantidad,piezas,nivel)"
        xSTSQL &= " SELECT oid_doc,oid_doc_refusion,oid_ldoc,oid_ldoc_origen,tipo_doc,fecha_doc,cantidad,piezas,0"
        xSTSQL &= " FROM " & oCone.aDB.Mantener & "tmpldoc"
        oCone.ESql(xSTSQL)
        ' The composite index on oid_ldoc and nivel serves the loop's join on ldoc_origen.oid_ldoc
        ' together with its filter on the previous level.
        oCone.ESql("ALTER TABLE " & oCone.aDB.Mantener & "tmpldocdesv ADD INDEX oid_ldoc (oid_ldoc,nivel) ")

        iNivel = 0
        Do
            iNivel += 1
            xSTSQL = "TRUNCATE TABLE " & oCone.aDB.Mantener & "tmpldocdesvniv"
            oCone.ESql(xSTSQL)

            xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpldocdesvniv"
            xSTSQL &= " (oid_doc,oid_doc_refusion,oid_ldoc,oid_ldoc_origen,tipo_doc,fecha_doc,cantidad,piezas)"
            xSTSQL &= " SELECT svdoc.oid_doc,svdoc.oid_docrefusion,svldoc.oid_ldoc,svldoc.oid_lin_origen,svdoc.tipo_doc,svdoc.fecha_doc,"
            xSTSQL &= "svldoc.cantidad*svldoc.cant_presenta,svldoc.piezas "
            xSTSQL &= " FROM " & DBCan & ".svldoc, " & DBCan & ".svdoc, " & oCone.aDB.Mantener & "tmpldocdesv ldoc_origen "
            xSTSQL &= " WHERE "
            xSTSQL &= " ldoc_origen.oid_ldoc=svldoc.oid_lin_origen "
            xSTSQL &= " AND svdoc.oid_doc=svldoc.oid_doc "
            xSTSQL &= " AND svdoc.tipo_doc IN ('F','A','E','O','R','D','T')"
            If oCone.aMyDAF.oModulos.Alquileres Then
                xSTSQL &= " AND svldoc.alq=0 "
            End If
            xSTSQL &= " AND svdoc.Fecha_doc >= '" & AFechaIni & "'"
            xSTSQL &= " AND svdoc.Fecha_doc <= '" & AFechaFin & "'"
            If Filtros <> "" Then
                xSTSQL &= " AND (" & Filtros & ")"
            End If
            ' Matching only the previous level stops a pass from finding children of older levels
            ' again, which would insert them twice.
            xSTSQL &= " AND ldoc_origen.nivel= " & CStr(iNivel - 1)
            oCone.ESql(xSTSQL)

            xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpldocdesv"
            xSTSQL &= " (oid_doc,oid_doc_refusion,oid_ldoc,oid_ldoc_origen,tipo_doc,fecha_doc,cantidad,piezas,nivel)"
            xSTSQL &= " SELECT oid_doc,oid_doc_refusion,oid_ldoc,oid_ldoc_origen,tipo_doc,fecha_doc,cantidad,piezas," & CStr(iNivel)
            xSTSQL &= " FROM " & oCone.aDB.Mantener & "tmpldocdesvniv"
            oCone.ESql(xSTSQL)

            ' The row count comes back as a single value and is compared as text with "0" to
            ' detect the empty level that ends the loop.
            TDesv = oCone.LDT(" SELECT count(*) FROM " & oCone.aDB.Mantener & "tmpldocdesvniv")
            If TDesv.Rows(0).Item(0).ToString = "0" Then
                TDesv = Nothing
                Exit Do
            End If
            TDesv = Nothing
        Loop
        ' Level 0 rows are copies of lines already in tmpldoc from the first insert. They are
        ' removed so the next insert does not add the starting lines a second time.
        oCone.ESql("DELETE FROM " & oCone.aDB.Mantener & "tmpldocdesv WHERE nivel=0")

        ' Appends every descendant found, at levels 1 and up, to the starting lines in tmpldoc.
        xSTSQL = "INSERT into " & oCone.aDB.Mantener & "tmpldoc"
        xSTSQL &= " (oid_doc,oid_doc_refusion,oid_ldoc,oid_ldoc_origen,tipo_doc,fecha_doc,cantidad,piezas)"
        xSTSQL &= " SELECT oid_doc,oid_doc_refusion,oid_ldoc,oid_ldoc_origen,tipo_doc,fecha_doc,cantidad,piezas "
        xSTSQL &= " FROM " & oCone.aDB.Mantener & "tmpldocdesv"
        oCone.ESql(xSTSQL)

        '*****
        '***** Dejo a cero el campo cantidad de las lineas que ya han sido refundidas.
        '*****
        xSTSQL = "UPDATE " & oCone.aDB.Mantener & "tmpldoc SET "
        ' This applies to starting and descendant rows alike. Such rows stay in tmpldoc, so their
        ' other columns remain available while their quantity adds nothing.
        xSTSQL &= " cantidad = 0 "
        xSTSQL &= " WHERE oid_doc_refusion > 0"
        oCone.ESql(xSTSQL)

    End Sub
#End Region

End Class
