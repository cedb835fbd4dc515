Partial Public Class MyCtrlStock

    ''' <summary>
    ''' Seeds the trace table with one opening-balance row per article, billing form, concept and
    ''' warehouse combination in xTblArticulos. It uses the last closing when one exists for that
    ''' combination, and otherwise the initial stock. Almacenes is a comma list placed inside IN
    ''' (...); Filtro is a raw SQL condition ANDed to both selects. Either one may be empty, which
    ''' drops that restriction. DTUltCierre must hold at least one row, because its first row
    ''' supplies the closing date and id.
    ''' </summary>
    Private Sub TemporalLineasUltimoCierre2(ByVal Almacenes As String, Optional ByVal Filtro As String = "")
        Dim xsSQL As String = ""

        ' Both work tables are dropped first so that leftovers from an earlier call on the same
        ' session cannot make the CREATE fail or add stale rows.
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpstockini")
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpstockinitipo")

        ' aux marks where a row came from: 1 for initial stock and 2 for a closing line. The
        ' MAX(aux) step below depends on this ordering to prefer closing rows.
        xsSQL = "CREATE TEMPORARY TABLE " & oCone.aDB.Mantener & "tmpstockini ( "
        xsSQL = xsSQL & "oid_art             INT(11)      NOT NULL DEFAULT '0', "
        xsSQL = xsSQL & "oid_formafac        INT(11)      NOT NULL DEFAULT '0', "
        xsSQL = xsSQL & "oid_concefac        INT(11)      NOT NULL DEFAULT '0', "
        xsSQL = xsSQL & "oid_almacen         INT(11)      NOT NULL DEFAULT '0', "
        xsSQL = xsSQL & "fecha               datetime     NOT NULL DEFAULT '1980-01-01 00:00:00', "
        xsSQL = xsSQL & "stock               double(16,8) NOT NULL DEFAULT '0', "
        xsSQL = xsSQL & "reservado_cli       double(16,8) NOT NULL DEFAULT '0.0', "
        xsSQL = xsSQL & "reservado_pro       double(16,8) NOT NULL DEFAULT '0.0', "
        xsSQL = xsSQL & "reservado_fab       double(16,8) NOT NULL DEFAULT '0.0', "
        xsSQL = xsSQL & "pendiente_tras      double(16,8) NOT NULL DEFAULT '0.0', "
        xsSQL = xsSQL & "precio_m_coste      double(16,8) NOT NULL DEFAULT '0.0', "
        xsSQL = xsSQL & "piezas              double(16,8) NOT NULL DEFAULT '0.0', "
        xsSQL = xsSQL & "aux                 INT(11)      NOT NULL DEFAULT '0') "

        oCone.ESql(xsSQL)

        ' First source is the initial stock. reservado_fab and pendiente_tras are not listed, so
        ' they take their 0 defaults, and piezas is forced to 0. The fixed 1900-01-01 date places
        ' these rows before any real movement.
        xsSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpstockini (oid_art, oid_formafac, oid_concefac, oid_almacen, fecha, stock, reservado_cli, reservado_pro, precio_m_coste, piezas, aux) "
        xsSQL = xsSQL & "SELECT " & xTblArticulos & ".oid_art, " & xTblArticulos & ".oid_formafac, "
        xsSQL = xsSQL & xTblArticulos & ".oid_concefac, " & xTblArticulos & ".oid_almacen, '1900-01-01 00:00:00', "
        xsSQL = xsSQL & "stock_ini, reservado_cli_ini, reservado_pro_ini, precio_m_coste_ini, 0, 1 "
        xsSQL = xsSQL & "FROM " & xDBProyecto & ".hsffcfstock, " & xTblArticulos & " "
        xsSQL = xsSQL & "WHERE hsffcfstock.oid_art    = " & xTblArticulos & ".oid_art "
        xsSQL = xsSQL & "AND hsffcfstock.oid_concefac = " & xTblArticulos & ".oid_concefac "
        xsSQL = xsSQL & "AND hsffcfstock.oid_formafac = " & xTblArticulos & ".oid_formafac "
        xsSQL = xsSQL & "AND hsffcfstock.oid_almacen  = " & xTblArticulos & ".oid_almacen "
        ' The same Filtro text is applied to both selects, so it may only use columns that exist
        ' in both joins, such as the xTblArticulos columns.
        If Filtro <> "" Then
            xsSQL = xsSQL & " AND (" & Filtro & ")"
        End If
        If Almacenes <> "" Then
            xsSQL = xsSQL & " AND (hsffcfstock.oid_almacen IN (" & Almacenes & ")) "
        End If

        oCone.ESql(xsSQL)

        ' Second source is the lines of the last closing, stamped with that closing's date and aux
        ' = 2. Unlike the initial-stock insert, this one carries reservado_fab, pendiente_tras and
        ' piezas.
        xsSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpstockini (oid_art, oid_formafac, oid_concefac, oid_almacen,"
        xsSQL = xsSQL & "fecha, stock, reservado_cli, reservado_pro, reservado_fab, pendiente_tras, precio_m_coste, piezas, aux) "
        xsSQL = xsSQL & "SELECT " & xTblArticulos & ".oid_art, " & xTblArticulos & ".oid_formafac, "
        xsSQL = xsSQL & xTblArticulos & ".oid_concefac, " & xTblArticulos & ".oid_almacen, "
        ' The date is sent as the DataRow value's ToString text inside quotes. The database must
        ' accept that text format as a datetime.
        xsSQL = xsSQL & "'" & DTUltCierre.Rows(0).Item("fecha").ToString & "', "
        xsSQL = xsSQL & "stock, stock_reservado_cli, stock_reservado_pro, stock_reservado_fab, stock_pdte_tras, precio_m_coste, piezas, 2 "
        xsSQL = xsSQL & "FROM " & xDBProyecto & ".hsffcflincierre ," & xTblArticulos & " "
        ' Only lines belonging to the closing id in the first row of DTUltCierre are taken. Lines
        ' from older closings are ignored.
        xsSQL = xsSQL & "WHERE hsffcflincierre.oid_hsffcfcierre = " & DTUltCierre.Rows(0).Item("oid_cierre").ToString & " "
        xsSQL = xsSQL & "AND hsffcflincierre.oid_art      = " & xTblArticulos & ".oid_art "
        xsSQL = xsSQL & "AND hsffcflincierre.oid_concefac = " & xTblArticulos & ".oid_concefac "
        xsSQL = xsSQL & "AND hsffcflincierre.oid_formafac = " & xTblArticulos & ".oid_formafac "
        xsSQL = xsSQL & "AND hsffcflincierre.oid_almacen  = " & xTblArticulos & ".oid_almacen "
        If Filtro <> "" Then
            xsSQL = xsSQL & " AND (" & Filtro & ")"
        End If
        If Almacenes <> "" Then
            xsSQL = xsSQL & " AND (hsffcflincierre.oid_almacen IN (" & Almacenes & ")) "
        End If

        oCone.ESql(xsSQL)

        ' For each key, keeps the highest aux seen. Example: an article with an initial-stock row
        ' (aux 1) and a closing line (aux 2) gets aux 2 here. An article that appears only in
        ' hsffcfstock keeps aux 1.
        oCone.ESql("CREATE temporary TABLE " & oCone.aDB.Mantener & "tmpstockinitipo SELECT oid_art,oid_formafac,oid_concefac,oid_almacen, MAX(aux) as aux FROM " & oCone.aDB.Mantener & "tmpstockini GROUP BY oid_art,oid_formafac,oid_concefac,oid_almacen")
        ' Indexes on the four key columns of both tables support the five-column join in the trace
        ' insert below.
        oCone.ESql("ALTER TABLE " & oCone.aDB.Mantener & "tmpstockinitipo ADD KEY oid_art (oid_art),ADD KEY oid_formafac (oid_formafac),ADD KEY oid_concefac (oid_concefac),ADD KEY oid_almacen (oid_almacen)")

        oCone.ESql("ALTER TABLE " & oCone.aDB.Mantener & "tmpstockini ADD KEY oid_art (oid_art),ADD KEY oid_formafac (oid_formafac),ADD KEY oid_concefac (oid_concefac),ADD KEY oid_almacen (oid_almacen)")

        ' The join on all four keys plus aux lets through only the rows from the winning source
        ' for each key. If one closing holds two lines with the same key, both have aux 2 and both
        ' reach the trace. Every row is written with tipo_doc '#' and the literal oid_cue '618';
        ' precio_m_coste goes into importe.
        xsSQL = "INSERT INTO " & xTblTraza & " (oid_art,oid_formafac,oid_concefac,oid_almacen, "
        xsSQL = xsSQL & "tipo_doc,fecha,stock, rescli, respro, reservado_fab, "
        xsSQL = xsSQL & "pendiente_tras, importe,oid_cue,piezas) "
        xsSQL = xsSQL & " SELECT tmpstockini.oid_art,tmpstockini.oid_formafac,tmpstockini.oid_concefac,tmpstockini.oid_almacen,'#',tmpstockini.fecha,"
        xsSQL = xsSQL & " stock,reservado_cli,reservado_pro,reservado_fab, pendiente_tras,precio_m_coste,'618',piezas "
        xsSQL = xsSQL & " FROM " & oCone.aDB.Mantener & "tmpstockini," & oCone.aDB.Mantener & "tmpstockinitipo "
        xsSQL = xsSQL & " WHERE tmpstockini.oid_art   =tmpstockinitipo.oid_art "
        xsSQL = xsSQL & " AND tmpstockini.oid_formafac=tmpstockinitipo.oid_formafac "
        xsSQL = xsSQL & " AND tmpstockini.oid_concefac=tmpstockinitipo.oid_concefac "
        xsSQL = xsSQL & " AND tmpstockini.oid_almacen =tmpstockinitipo.oid_almacen "
        xsSQL = xsSQL & " AND tmpstockini.aux         =tmpstockinitipo.aux "

        oCone.ESql(xsSQL)

        ' The work tables are dropped once the trace rows are written. Nothing after this point
        ' reads them.
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpstockini")
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpstockinitipo")

    End Sub

    ''' <summary>
    ''' Copies document lines for the articles in xTblArticulos into the trace table, split into
    ''' groups by how each line relates to an origin line or ticket line. EsCanal swaps the roles of
    ''' the project and channel databases. AFechaFin bounds document dates in every insert.
    ''' AFechaIni and Filtros are passed only to TemporalCantidadesDoc. The dates are spliced in as
    ''' quoted text, so they must be in a form the database compares as dates.
    ''' </summary>
    Private Sub TemporalLineasDocStock(ByVal EsCanal As Boolean, Optional ByVal Filtros As String = "", Optional ByVal AFechaIni As String = "1980-01-01", Optional ByVal AFechaFin As String = "2999-12-31")
        Dim xCanal As Char
        Dim xDBOrigen As String = ""
        Dim xDBCanal As String = ""

        ' A UUID-based name keeps concurrent runs from sharing the same work table. It is a
        ' regular MEMORY table rather than a TEMPORARY one, so it has to be dropped explicitly at
        ' the end.
        Dim xTblTmpArticulos As String = oCone.aDB.Mantener & oCone.AsignarUUID()
        oCone.ESql("DROP TABLE IF EXISTS " & xTblTmpArticulos)

        xSTSQL = "CREATE TABLE " & xTblTmpArticulos & " ( "
        xSTSQL = xSTSQL & " oid_doc                INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc               INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_lin_origen         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_lote               INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_art                INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ffac               INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_concefac           INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_almacen            INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_lticket            INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " piezas                 DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " cantidad               DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " cant_presenta          DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " precio                 DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " importe                DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " importe_descuento      DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " dto_esp_linea          DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " dto_otros_linea        DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " dto_pp_linea           DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " dto_rappel_linea       DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " portes_linea           DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " descripcion_desc       DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " valor_desc             DOUBLE(16,8) NOT NULL DEFAULT '0.00000000',"
        xSTSQL = xSTSQL & " alq                    TINYINT(1)   NOT NULL DEFAULT '0'"
        ' A MEMORY table keeps the copied lines in RAM for the repeated joins below.
        xSTSQL = xSTSQL & " ) ENGINE = MEMORY "
        oCone.ESql(xSTSQL)
        ' By default lines are read from the project database and the other side is the channel
        ' database, with canal flag 'N'. With EsCanal the two databases swap and the flag becomes
        ' 'S'. The flag is written into every trace row.
        xDBOrigen = xDBProyecto
        xDBCanal = Me.xDBCanal
        xCanal = "N"
        If EsCanal Then
            xDBOrigen = Me.xDBCanal
            xDBCanal = xDBProyecto
            xCanal = "S"
        End If
        xSTSQL = "INSERT INTO " & xTblTmpArticulos
        ' oid_lote is forced to -1 for every copied line, so every trace row inserted from this
        ' table carries lot -1.
        xSTSQL = xSTSQL & " SELECT svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lin_origen,-1 as oid_lote,svldoc.oid_art,svldoc.oid_ffac,"
        xSTSQL = xSTSQL & " svldoc.oid_concefac,svldoc.oid_almacen,svldoc.oid_lticket,svldoc.piezas,svldoc.cantidad,svldoc.cant_presenta,svldoc.precio,"
        xSTSQL = xSTSQL & " svldoc.importe,svldoc.importe_descuento,svldoc.dto_esp_linea,svldoc.dto_otros_linea,svldoc.dto_pp_linea,"
        xSTSQL = xSTSQL & " svldoc.dto_rappel_linea,svldoc.portes_linea,svldoc.descripcion_desc,svldoc.valor_desc,svldoc.alq "
        ' Only lines whose article, billing form, concept and warehouse match a row of
        ' xTblArticulos are copied. All later inserts that read this table are limited to that
        ' set.
        xSTSQL = xSTSQL & " FROM " & xDBOrigen & ".svldoc, " & xTblArticulos & " "
        xSTSQL = xSTSQL & " WHERE svldoc.oid_art   =" & xTblArticulos & ".oid_art "
        xSTSQL = xSTSQL & " AND svldoc.oid_ffac    =" & xTblArticulos & ".oid_formafac "
        xSTSQL = xSTSQL & " AND svldoc.oid_concefac=" & xTblArticulos & ".oid_concefac "
        xSTSQL = xSTSQL & " AND svldoc.oid_almacen =" & xTblArticulos & ".oid_almacen "
        xSTSQL = xSTSQL & " ORDER BY svldoc.oid_ldoc "  'ESENCIAL PARA LA COHERENCIA DE LA TRAZA.

        oCone.ESql(xSTSQL)

        ' Every later insert joins on oid_ldoc, either to tmpcantidad or, in the self-join, to the
        ' origin line.
        oCone.ESql("ALTER TABLE " & xTblTmpArticulos & " ADD INDEX oid_ldoc (oid_ldoc)")

        ' The inserts below join oCone.aDB.Mantener & "tmpcantidad" on oid_ldoc and oid_doc and
        ' take cantidad and piezas from it rather than from the line. That table therefore has to
        ' exist after this call, and lines without a row in it are skipped. This method drops it
        ' at the end.
        TemporalCantidadesDoc(EsCanal, Filtros, AFechaIni, AFechaFin, xTblTmpArticulos)

        '+''''''''''''
        'LINEAS DE PARTIDAS
        'oid_lin_origen = '<=0', 
        'oid_lticket   = '<=0'
        'Actualizar. Movimiento Llega
        '+''''''''''''
        xSTSQL = "INSERT INTO " & xTblTraza & " "
        ' Lines with no origin line and no ticket line are stored with tipo_doc_origen '*'.
        ' importe_dto_cab receives the sum of the four line discounts. For example, esp 1 + otros
        ' 0 + pp 2 + rappel 0.5 gives 3.5.
        xSTSQL = xSTSQL & "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc,"
        xSTSQL += "oid_lin_origen, tipo_doc,tipo_doc_origen,"
        xSTSQL = xSTSQL & "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento,importe_dto_cab,importe_portes,aplica_dto_cab,"
        xSTSQL = xSTSQL & "aplica_portes,canal, descripcion_desc, valor_desc) "
        xSTSQL = xSTSQL & " SELECT"
        xSTSQL = xSTSQL & " svldoc.oid_lote,svldoc.oid_art,svldoc.oid_ffac,svldoc.oid_concefac,svldoc.oid_almacen,"
        xSTSQL = xSTSQL & " svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lin_origen,svdoc.tipo_doc,'*',svdoc.fecha_doc,"
        xSTSQL = xSTSQL & " tmpcantidad.cantidad,tmpcantidad.piezas,svdoc.num_doc,svdoc.oid_cue,"
        xSTSQL = xSTSQL & " svldoc.precio,svldoc.importe,svldoc.importe_descuento,"
        xSTSQL = xSTSQL & " svldoc.dto_esp_linea + svldoc.dto_otros_linea + svldoc.dto_pp_linea + svldoc.dto_rappel_linea,"
        xSTSQL = xSTSQL & " svldoc.portes_linea,svdoc.aplica_dto_cab,svdoc.aplica_portes,'" & xCanal & "',"
        xSTSQL = xSTSQL & " svldoc.descripcion_desc, svldoc.valor_desc "
        xSTSQL = xSTSQL & " FROM " & xTblTmpArticulos & " as svldoc, " & xDBOrigen & ".svdoc, " & oCone.aDB.Mantener & "tmpcantidad "
        xSTSQL = xSTSQL & " WHERE svldoc.oid_ldoc=tmpcantidad.oid_ldoc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc   =tmpcantidad.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc   =svdoc.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_lin_origen<=0 "
        xSTSQL = xSTSQL & " AND svldoc.oid_lticket<=0 "
        ' Only the upper date bound is applied here, so documents earlier than AFechaIni are still
        ' inserted whenever tmpcantidad holds a row for them.
        xSTSQL = xSTSQL & " AND svdoc.fecha_doc <= '" & AFechaFin & "' "

        oCone.ESql(xSTSQL)

        ' Lines with no origin line but a positive ticket line are stored with tipo_doc_origen
        ' 'K'. The ticket line id goes into the oid_lin_origen column. This insert and the
        ' previous one together cover every line with oid_lin_origen <= 0, split by the sign of
        ' oid_lticket.
        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL = xSTSQL & "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc,"
        xSTSQL += "oid_lin_origen, tipo_doc,tipo_doc_origen,"
        xSTSQL = xSTSQL & "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento,importe_dto_cab,importe_portes,"
        xSTSQL = xSTSQL & "aplica_dto_cab,aplica_portes,canal, descripcion_desc, valor_desc) "
        xSTSQL = xSTSQL & " SELECT"
        xSTSQL = xSTSQL & " svldoc.oid_lote,svldoc.oid_art,svldoc.oid_ffac,svldoc.oid_concefac,svldoc.oid_almacen,"
        xSTSQL = xSTSQL & " svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lticket,svdoc.tipo_doc,'K',svdoc.fecha_doc,"
        xSTSQL = xSTSQL & " tmpcantidad.cantidad,tmpcantidad.piezas,svdoc.num_doc,svdoc.oid_cue,"
        xSTSQL = xSTSQL & " svldoc.precio,svldoc.importe,svldoc.importe_descuento,"
        xSTSQL = xSTSQL & " svldoc.dto_esp_linea + svldoc.dto_otros_linea + svldoc.dto_pp_linea + svldoc.dto_rappel_linea,"
        xSTSQL = xSTSQL & " svldoc.portes_linea,svdoc.aplica_dto_cab,svdoc.aplica_portes,'" & xCanal & "',"
        xSTSQL = xSTSQL & " svldoc.descripcion_desc, svldoc.valor_desc "
        xSTSQL = xSTSQL & " FROM " & xTblTmpArticulos & " as svldoc, " & xDBOrigen & ".svdoc, " & oCone.aDB.Mantener & "tmpcantidad "
        xSTSQL = xSTSQL & " WHERE svldoc.oid_ldoc=tmpcantidad.oid_ldoc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc   =tmpcantidad.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc   =svdoc.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_lin_origen<=0 "
        xSTSQL = xSTSQL & " AND svldoc.oid_lticket>0 "
        xSTSQL = xSTSQL & " AND svdoc.fecha_doc <= '" & AFechaFin & "' "

        oCone.ESql(xSTSQL)

        '+''''''''''''
        'LINEAS QUE CIERRAN PARTIDAS
        'DIFERENTES DE PMP.
        'WHERE LINEA CIERRE DEL PRESUPUESTO DE VENTAS Y ALBARAN
        '+++++++++++
        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL = xSTSQL & "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc,"
        xSTSQL = xSTSQL & "oid_lin_origen,tipo_doc,tipo_doc_origen,"
        xSTSQL = xSTSQL & "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento,importe_dto_cab,importe_portes,aplica_dto_cab,aplica_portes,canal) "
        xSTSQL = xSTSQL & " SELECT"
        xSTSQL = xSTSQL & " svldoc.oid_lote,svldoc.oid_art,svldoc.oid_ffac,svldoc.oid_concefac,svldoc.oid_almacen,"
        xSTSQL = xSTSQL & " svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lin_origen,svdoc.tipo_doc,"
        xSTSQL = xSTSQL & " svdoc_origen.tipo_doc,svdoc.fecha_doc,"
        xSTSQL = xSTSQL & " tmpcantidad.cantidad,tmpcantidad.piezas,svdoc.num_doc,svdoc.oid_cue,svldoc.precio,"
        xSTSQL = xSTSQL & "svldoc.importe,svldoc.importe_descuento,svldoc.dto_esp_linea+svldoc.dto_otros_linea+svldoc.dto_pp_linea+svldoc.dto_rappel_linea,svldoc.portes_linea,svdoc.aplica_dto_cab,svdoc.aplica_portes,'" & xCanal & "'"
        xSTSQL = xSTSQL & " FROM "
        xSTSQL = xSTSQL & xTblTmpArticulos & " as svldoc, " & xDBOrigen & ".svdoc, "
        xSTSQL = xSTSQL & xTblTmpArticulos & " as svldoc_origen, " & xDBOrigen & ".svdoc svdoc_origen, "
        xSTSQL = xSTSQL & oCone.aDB.Mantener & "tmpcantidad "

        xSTSQL = xSTSQL & " WHERE svldoc.oid_ldoc=tmpcantidad.oid_ldoc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc=tmpcantidad.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc=svdoc.oid_doc "
        ' An origin line that is not in the work table, for example an article outside
        ' xTblArticulos, gives no match, and the line is not inserted here.
        xSTSQL = xSTSQL & " AND svldoc.oid_lin_origen=svldoc_origen.oid_ldoc "
        xSTSQL = xSTSQL & " AND svdoc_origen.oid_doc=svldoc_origen.oid_doc "
        xSTSQL = xSTSQL & " AND svdoc.fecha_doc <= '" & AFechaFin & "' "
        xSTSQL = xSTSQL & " AND svldoc.oid_lin_origen > 0 "

        oCone.ESql(xSTSQL)

        '---------------------
        'LINEAS DE COMENTARIO
        'oid_lin_origen = '<=0', 
        'oid_lticket   = '<=0'
        'Actualizar. Movimiento Llega
        '---------------------
        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL = xSTSQL & "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc,"
        xSTSQL = xSTSQL & "oid_lin_origen, tipo_doc,tipo_doc_origen,"
        xSTSQL = xSTSQL & "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento,importe_dto_cab,importe_portes,aplica_dto_cab,"
        xSTSQL = xSTSQL & "aplica_portes,canal, descripcion_desc, valor_desc) "
        xSTSQL = xSTSQL & " SELECT"
        xSTSQL = xSTSQL & " svldoc.oid_lote,svldoc.oid_art,svldoc.oid_ffac,svldoc.oid_concefac,svldoc.oid_almacen,"
        xSTSQL = xSTSQL & " svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lin_origen,svdoc.tipo_doc,'*',svdoc.fecha_doc,"
        xSTSQL = xSTSQL & " tmpcantidad.cantidad,tmpcantidad.piezas,svdoc.num_doc,svdoc.oid_cue,"
        xSTSQL = xSTSQL & " svldoc.precio,svldoc.importe,svldoc.importe_descuento,"
        xSTSQL = xSTSQL & " svldoc.dto_esp_linea + svldoc.dto_otros_linea + svldoc.dto_pp_linea + svldoc.dto_rappel_linea,"
        xSTSQL = xSTSQL & " svldoc.portes_linea,svdoc.aplica_dto_cab,svdoc.aplica_portes,'" & xCanal & "',"
        xSTSQL = xSTSQL & " svldoc.descripcion_desc, svldoc.valor_desc "
        ' Because the line source here is the full svldoc table, the xTblArticulos article filter
        ' applied to the work table does not limit this insert. The tmpcantidad join limits it
        ' instead.
        xSTSQL = xSTSQL & " FROM " & xDBOrigen & ".svldoc, " & xDBCanal & ".svdoc, " & oCone.aDB.Mantener & "tmpcantidad "
        xSTSQL = xSTSQL & " WHERE svldoc.oid_ldoc=tmpcantidad.oid_ldoc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc   =tmpcantidad.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc   =svdoc.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_lin_origen<=0 "
        xSTSQL = xSTSQL & " AND svldoc.oid_lticket<=0 "
        xSTSQL = xSTSQL & " AND svdoc.fecha_doc <= '" & AFechaFin & "' "

        oCone.ESql(xSTSQL)

        ' Lines whose origin line lives in the other database's svldoc, with tipo_doc_origen taken
        ' from that side's document. A line with oid_lin_origen > 0 whose id matches an origin
        ' line both in the work table and on the other side is inserted by this insert and by the
        ' self-join insert.
        xSTSQL = "INSERT INTO " & xTblTraza & " "
        xSTSQL = xSTSQL & "(oid_lote,oid_art,oid_formafac,oid_concefac,oid_almacen,oid_doc,oid_ldoc,"
        xSTSQL = xSTSQL & "oid_lin_origen,tipo_doc,tipo_doc_origen,"
        xSTSQL = xSTSQL & "fecha,cantidad,piezas,num_doc,oid_cue,precio,importe,importe_descuento,importe_dto_cab,importe_portes,aplica_dto_cab,aplica_portes,canal) "
        xSTSQL = xSTSQL & " SELECT"
        xSTSQL = xSTSQL & " svldoc.oid_lote,svldoc.oid_art,svldoc.oid_ffac,svldoc.oid_concefac,svldoc.oid_almacen,"
        xSTSQL = xSTSQL & " svldoc.oid_doc,svldoc.oid_ldoc,svldoc.oid_lin_origen,svdoc.tipo_doc,"
        xSTSQL = xSTSQL & " svdoc_origen.tipo_doc,svdoc.fecha_doc,"
        xSTSQL = xSTSQL & " tmpcantidad.cantidad,tmpcantidad.piezas,svdoc.num_doc,svdoc.oid_cue,svldoc.precio,"
        xSTSQL = xSTSQL & "svldoc.importe,svldoc.importe_descuento,svldoc.dto_esp_linea+svldoc.dto_otros_linea+svldoc.dto_pp_linea+svldoc.dto_rappel_linea,svldoc.portes_linea,svdoc.aplica_dto_cab,svdoc.aplica_portes,'" & xCanal & "'"
        xSTSQL = xSTSQL & " FROM "
        xSTSQL = xSTSQL & xTblTmpArticulos & " as svldoc, " & xDBOrigen & ".svdoc, " & xDBCanal & ".svldoc as svldoc_origen, "
        xSTSQL = xSTSQL & xDBCanal & ".svdoc svdoc_origen, "
        xSTSQL = xSTSQL & oCone.aDB.Mantener & "tmpcantidad "
        xSTSQL = xSTSQL & " WHERE svldoc.oid_ldoc=tmpcantidad.oid_ldoc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc=tmpcantidad.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_doc=svdoc.oid_doc "
        xSTSQL = xSTSQL & " AND svldoc.oid_lin_origen=svldoc_origen.oid_ldoc "
        xSTSQL = xSTSQL & " AND svdoc_origen.oid_doc=svldoc_origen.oid_doc "
        xSTSQL = xSTSQL & " AND svdoc.fecha_doc <= '" & AFechaFin & "' "
        xSTSQL = xSTSQL & " AND svldoc.oid_lin_origen > 0 "

        oCone.ESql(xSTSQL)

        ' Plain DROP TABLE without IF EXISTS. Both tables are expected to exist at this point: the
        ' work table was created at the start of this method, and tmpcantidad is joined by the
        ' inserts above.
        oCone.ESql("DROP TABLE " & xTblTmpArticulos)
        oCone.ESql("DROP TABLE " & oCone.aDB.Mantener & "tmpcantidad")

    End Sub
End Class
