' Builds stock-control working data in MySQL by running SQL strings through oCone.
' TemporalCantidadesDoc rebuilds a set of MEMORY tables in the oCone.aDB.Mantener schema. It links
' every document line to all lines descended from it through oid_ldoc_origen, totals quantities
' and pieces per line over that chain, then subtracts the totals passed on to later lines of the
' same document type up to the end date, leaving the result in tmpcantidad. CtrlStockIniciar and
' CtrlStockTerminar bracket a session: starting first tears down the previous tables, recreates
' them and, for a non-zero document id, loads that document's warehouse movements through
' CtrlStockAgregaArtDoc.
Imports MySql.Data.MySqlClient

Partial Public Class MyCtrlStock

#Region "Variables"
#End Region

    ''' <summary>
    ''' Leaves tmpldoc, tmpldocref, tmpldocdesv, tmpldocdesvniv and tmpcantidad in place and drops
    ''' its scratch tables tmpldocrefniv, tmpldoc2 and tmpcantidad_tmp before returning. Filtros,
    ''' both dates and TmpDocLinArt are passed on to TemporalLineasDoc, and AFechaFin is used again
    ''' here to cut lines dated after it.
    ''' </summary>
    Private Sub TemporalCantidadesDoc(ByVal EsCanal As Boolean, Optional ByVal Filtros As String = "", Optional ByVal AFechaIni As String = "1980-01-01", _
                                      Optional ByVal AFechaFin As String = "2999-12-31", Optional ByVal TmpDocLinArt As String = "")

        Dim xNivel As Integer = 0
        Dim Tabla As DataTable = Nothing
        ' Escaped once because it is spliced into quoted date literals in the DELETE and in the
        ' same-type join below; Nothing becomes an empty string.
        Dim xFechaFin As String = MySqlHelper.EscapeString(If(AFechaFin, ""))

        'vamos a borrar las tablas antes de empezar
        oCone.ESql("DROP table if exists " & oCone.aDB.Mantener & "tmpldoc")
        oCone.ESql("DROP table if exists " & oCone.aDB.Mantener & "tmpldocref")
        oCone.ESql("DROP table if exists " & oCone.aDB.Mantener & "tmpldocrefniv")
        oCone.ESql("DROP table if exists " & oCone.aDB.Mantener & "tmpldocdesv")
        oCone.ESql("DROP table if exists " & oCone.aDB.Mantener & "tmpldocdesvniv")

        ' The TEMPORARY keyword sits inside a SQL comment, so these are ordinary tables that
        ' outlive the call, which is why each one is dropped before it is recreated. There is one
        ' row per document line, and oid_ldoc_origen holds the oid_ldoc of the line it came from.
        xSTSQL = "CREATE /*temporary*/ table " & oCone.aDB.Mantener & "tmpldoc"
        xSTSQL = xSTSQL & " (oid_doc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_origen  INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " tipo_doc         CHAR(1) NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & " fecha_doc        DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00',"
        xSTSQL = xSTSQL & " piezas           double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " cantidad         double(16,8) NOT NULL DEFAULT '0') ENGINE=MEMORY"
        oCone.ESql(xSTSQL)

        xSTSQL = "CREATE /*temporary*/ table " & oCone.aDB.Mantener & "tmpldocdesv"
        xSTSQL = xSTSQL & " (oid_doc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_origen  INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " tipo_doc         CHAR(1) NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & " fecha_doc        DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00',"
        xSTSQL = xSTSQL & " piezas           double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " cantidad         double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " nivel            INT(11) NOT NULL  DEFAULT '0') ENGINE=MEMORY"
        oCone.ESql(xSTSQL)

        xSTSQL = "CREATE /*temporary*/ table " & oCone.aDB.Mantener & "tmpldocdesvniv"
        xSTSQL = xSTSQL & " (oid_doc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_origen  INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " tipo_doc         CHAR(1) NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & " fecha_doc        DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00',"
        xSTSQL = xSTSQL & " piezas           double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " cantidad         double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " nivel            INT(11) NOT NULL  DEFAULT '0') ENGINE=MEMORY"
        oCone.ESql(xSTSQL)

        'y la tabla de referencias
        xSTSQL = "CREATE /*temporary*/ table " & oCone.aDB.Mantener & "tmpldocref"
        ' Each row says that line oid_ldoc of document oid_doc reaches line oid_ldoc_ref by
        ' following origin links nivel times; level 0 rows point at the line itself.
        xSTSQL = xSTSQL & " (oid_doc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_ref      INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_ref     INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " nivel            INT(11) NOT NULL  DEFAULT '0') ENGINE=MEMORY"
        oCone.ESql(xSTSQL)


        'ahora vamos a crear una tabla de referencias al mismo nivel para ir actualizando las referencias
        xSTSQL = "CREATE /*temporary*/ table " & oCone.aDB.Mantener & "tmpldocrefniv"
        ' Holds only the rows found in the current pass of the loop below; it is truncated at the
        ' start of each pass, and its row count decides when to stop.
        xSTSQL = xSTSQL & " (oid_doc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_ref      INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_ref     INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0') ENGINE=MEMORY"
        oCone.ESql(xSTSQL)

        ' Every step after this reads tmpldoc, so this call must leave the selected lines in it.
        TemporalLineasDoc(EsCanal, Filtros, AFechaIni, AFechaFin, TmpDocLinArt)

        '-----------------------------------------------------------
        '-------------------- REFERENCIAS ORIGEN -------------------
        xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpldocref"
        xSTSQL = xSTSQL & " (oid_doc,oid_ldoc,oid_doc_ref,oid_ldoc_ref,oid_doc_refusion,nivel)"
        ' Seeds level 0 with every line referring to itself, so each line's own quantity is
        ' counted in the totals below.
        xSTSQL = xSTSQL & " SELECT oid_doc,oid_ldoc,oid_doc,oid_ldoc,oid_doc_refusion,0"
        xSTSQL = xSTSQL & " FROM " & oCone.aDB.Mantener & "tmpldoc"
        oCone.ESql(xSTSQL)
        ' Indexes the columns that the level loop and the totals join filter on.
        oCone.ESql("ALTER TABLE " & oCone.aDB.Mantener & "tmpldocref ADD INDEX oid_ldoc (oid_ldoc_ref), ADD INDEX oid_ldoc_ref (oid_ldoc_ref,nivel)")

        xNivel = 0
        While True 'Si en algun momento, no hay resultados, rompe
            xNivel = xNivel + 1

            xSTSQL = "TRUNCATE TABLE " & oCone.aDB.Mantener & "tmpldocrefniv"
            oCone.ESql(xSTSQL)

            xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpldocrefniv"
            xSTSQL = xSTSQL & " (oid_doc,oid_ldoc,oid_doc_ref,oid_ldoc_ref,oid_doc_refusion)"
            xSTSQL = xSTSQL & " SELECT"
            xSTSQL = xSTSQL & " tmpldocref.oid_Doc , tmpldocref.oid_ldoc, tmpldoc.oid_Doc, tmpldoc.oid_ldoc, tmpldoc.oid_doc_refusion"
            xSTSQL = xSTSQL & " From " & oCone.aDB.Mantener & "tmpldoc, " & oCone.aDB.Mantener & "tmpldocref"
            xSTSQL = xSTSQL & " Where tmpldocref.oid_ldoc_ref = tmpldoc.oid_ldoc_origen"
            xSTSQL = xSTSQL & " AND tmpldocref.nivel= " & (xNivel - 1)
            oCone.ESql(xSTSQL)

            xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpldocref"
            xSTSQL = xSTSQL & " (oid_doc,oid_ldoc,oid_doc_ref,oid_ldoc_ref,oid_doc_refusion,nivel)"
            xSTSQL = xSTSQL & " SELECT oid_doc,oid_ldoc,oid_doc_ref,oid_ldoc_ref,oid_doc_refusion," & xNivel
            xSTSQL = xSTSQL & " FROM " & oCone.aDB.Mantener & "tmpldocrefniv"
            oCone.ESql(xSTSQL)

            ' The stop test reads the scratch table, so the empty final pass has added nothing to
            ' tmpldocref when the loop breaks.
            Tabla = oCone.LDT(" SELECT count(*) FROM " & oCone.aDB.Mantener & "tmpldocrefniv")
            If Tabla.Rows(0).Item(0).ToString() = "0" Then
                Tabla = Nothing
                Exit While
            End If
            Tabla = Nothing
        End While
        oCone.ESql("DROP TABLE " & oCone.aDB.Mantener & "tmpldocrefniv")
        '-----------------------------------------------------------
        '------------------- cantidades tmp ------------------------
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpcantidad")
        xSTSQL = "CREATE /*temporary*/ TABLE " & oCone.aDB.Mantener & "tmpcantidad ("
        xSTSQL = xSTSQL & "oid_doc          INT(11)      NOT NULL DEFAULT '0', "
        xSTSQL = xSTSQL & "oid_ldoc         INT(11)      NOT NULL DEFAULT '0', "
        xSTSQL = xSTSQL & "piezas           double(16,8) NOT NULL DEFAULT '0', "
        xSTSQL = xSTSQL & "cantidad         double(16,8) NOT NULL DEFAULT '0') ENGINE=MEMORY"
        oCone.ESql(xSTSQL)
        xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpcantidad "
        xSTSQL = xSTSQL & "(oid_doc,oid_ldoc,cantidad,piezas) "
        xSTSQL = xSTSQL & "SELECT tmpldocref.oid_doc,tmpldocref.oid_ldoc,SUM(tmpldoc.cantidad),SUM(tmpldoc.piezas) "
        xSTSQL = xSTSQL & "FROM " & oCone.aDB.Mantener & "tmpldocref, " & oCone.aDB.Mantener & "tmpldoc "
        xSTSQL = xSTSQL & " WHERE tmpldocref.oid_ldoc_ref=tmpldoc.oid_ldoc "
        xSTSQL = xSTSQL & " GROUP BY tmpldocref.oid_doc,tmpldocref.oid_ldoc "
        oCone.ESql(xSTSQL)
        ' The totals are complete at this point, so they still include lines dated after
        ' AFechaFin. The cut that follows removes those lines only from tmpldoc, and so from the
        ' subtraction step.
        oCone.ESql("ALTER TABLE " & oCone.aDB.Mantener & "tmpcantidad ADD INDEX oid_ldoc (oid_ldoc)")

        'se deja el ultimo canal que se haya encontrado
        oCone.ESql("DELETE FROM " & oCone.aDB.Mantener & "tmpldoc WHERE tmpldoc.fecha_doc > '" & xFechaFin & "' ")

        'Y primero vamos a duplicar la tabla para poder hacer los desviados para hacer la cantidad....
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpldoc2")
        xSTSQL = "CREATE /*temporary*/ table " & oCone.aDB.Mantener & "tmpldoc2 ("
        xSTSQL = xSTSQL & " oid_doc             INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion    INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc            INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_origen     INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " tipo_doc            CHAR(1) NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & " fecha_doc           DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00',"
        xSTSQL = xSTSQL & " piezas              double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " cantidad            double(16,8) NOT NULL DEFAULT '0') ENGINE=MEMORY"
        oCone.ESql(xSTSQL)
        ' Copies the already date-cut tmpldoc so it can be joined against it as the destination
        ' side of each origin link.
        oCone.ESql("INSERT INTO " & oCone.aDB.Mantener & "tmpldoc2 SELECT * FROM " & oCone.aDB.Mantener & "tmpldoc ORDER BY oid_ldoc_origen")
        ' Only the copy is changed. Lines whose origin is -1 get a random origin between -1000 and
        ' 0 after rounding to INT, so they no longer share a single value.
        oCone.ESql("UPDATE mantener.tmpldoc2 SET oid_ldoc_origen=-(rand()*1000) WHERE oid_ldoc_origen='-1'")
        oCone.ESql("ALTER TABLE " & oCone.aDB.Mantener & "tmpldoc2 ADD INDEX oid_ldoc_origen (oid_ldoc_origen)")

        'Vamos a calcular las cantidades de los documentos desviados
        'los campos se deja como básicos ya que las duraciones en disco se solapa con las del dfp, y luego ya no los utilizamos
        oCone.ESql("DROP TABLE IF EXISTS " & oCone.aDB.Mantener & "tmpcantidad_tmp")
        xSTSQL = "CREATE /*temporary*/ TABLE " & oCone.aDB.Mantener & "tmpcantidad_tmp "
        xSTSQL = xSTSQL & " (oid_doc INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " piezas   double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " cantidad double(16,8) NOT NULL DEFAULT '0')  ENGINE=MEMORY"
        oCone.ESql(xSTSQL)

        xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpcantidad_tmp "
        xSTSQL = xSTSQL & "(oid_doc,oid_ldoc,cantidad,piezas) "
        ' Starts from the gross totals; the negative rows added next are netted against them by
        ' the GROUP BY further down.
        xSTSQL = xSTSQL & "SELECT tmpcantidad.oid_doc,tmpcantidad.oid_ldoc,tmpcantidad.cantidad,tmpcantidad.piezas "
        xSTSQL = xSTSQL & " FROM " & oCone.aDB.Mantener & "tmpcantidad "
        oCone.ESql(xSTSQL)

        '-------------------------------------------------------------------------------------------
        xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpcantidad_tmp "
        xSTSQL = xSTSQL & "(oid_doc,oid_ldoc,cantidad,piezas)"
        xSTSQL = xSTSQL & " SELECT "
        xSTSQL = xSTSQL & " tmpldoc_origen.oid_doc,tmpldoc_origen.oid_ldoc,-tmpcantidad.cantidad,-tmpcantidad.piezas "
        xSTSQL = xSTSQL & " FROM "
        xSTSQL = xSTSQL & oCone.aDB.Mantener & "tmpcantidad, "
        xSTSQL = xSTSQL & oCone.aDB.Mantener & "tmpldoc tmpldoc_origen, "
        xSTSQL = xSTSQL & oCone.aDB.Mantener & "tmpldoc2 tmpldoc_dest "
        xSTSQL = xSTSQL & " WHERE "
        xSTSQL = xSTSQL & " tmpldoc_origen.oid_ldoc=tmpldoc_dest.oid_ldoc_origen "
        xSTSQL = xSTSQL & "AND tmpldoc_dest.oid_ldoc=tmpcantidad.oid_ldoc "
        xSTSQL = xSTSQL & "AND tmpldoc_dest.tipo_doc=tmpldoc_origen.tipo_doc "
        xSTSQL = xSTSQL & "AND tmpldoc_dest.fecha_doc<= '" & xFechaFin & "' "
        oCone.ESql(xSTSQL)

        ' Truncating keeps the index added earlier; the table is refilled with one netted row per
        ' document and line.
        oCone.ESql("TRUNCATE TABLE " & oCone.aDB.Mantener & "tmpcantidad ")
        xSTSQL = "INSERT INTO " & oCone.aDB.Mantener & "tmpcantidad "
        xSTSQL = xSTSQL & "(oid_doc,oid_ldoc,cantidad,piezas) "
        xSTSQL = xSTSQL & "SELECT oid_doc,oid_ldoc,SUM(cantidad),SUM(piezas) "
        xSTSQL = xSTSQL & " FROM " & oCone.aDB.Mantener & "tmpcantidad_tmp "
        xSTSQL = xSTSQL & " GROUP BY oid_doc,oid_ldoc"
        xSTSQL = xSTSQL & " ORDER BY oid_doc,oid_ldoc"
        oCone.ESql(xSTSQL)
        ' The GROUP BY above leaves one row per (oid_doc, oid_ldoc), which lets this unique index
        ' be created.
        oCone.ESql("ALTER TABLE " & oCone.aDB.Mantener & "tmpcantidad ADD UNIQUE INDEX OID_DOC (oid_ldoc,oid_doc)")
        oCone.ESql("DROP TABLE " & oCone.aDB.Mantener & "tmpcantidad_tmp")

        oCone.ESql("DROP TABLE " & oCone.aDB.Mantener & "tmpldoc2")

    End Sub

    ''' <summary>
    ''' Calls CtrlStockTerminar first, so a repeated call discards the previous session's tables
    ''' before creating new ones. An OIDDoc of 0 skips loading any document.
    ''' </summary>
    Public Sub CtrlStockIniciar(ByVal OIDDoc As Integer)

        CtrlStockTerminar()

        CrearTablaDocumentoStock()
        CrearTablaArticulosSeleccionados()

        If OIDDoc <> 0 Then
            CargaDatosStockDocumento(OIDDoc)
        End If

    End Sub

    ''' <summary>
    ''' Reads one row per line, in line order, from the project database first and then from the
    ''' channel database. A movement line ('M') adds two entries, each with cant_presenta times
    ''' cantidad as its quantity: one out of the origin warehouse as 'M-' carrying the price, and
    ''' one into the destination as 'M+' with price 0. An addition line ('A') adds one entry for
    ''' oid_almacen, and lines of any other type are ignored.
    ''' </summary>
    Private Sub CargaDatosStockDocumento(ByVal xOidDoc As Integer)

        Dim xDBCanal As String
        Dim xTablaLDoc As DataTable
        Dim xRegLDoc As DataRow
        Dim xItem As Integer

        xTablaLDoc = New DataTable

        For xItem = 0 To 1
            ' The local xDBCanal shadows the class field, so Me. is needed to read the field on
            ' the second pass.
            If xItem = 0 Then xDBCanal = xDBProyecto Else xDBCanal = Me.xDBCanal

            'Primero buscammos los datos del documento
            xSTSQL = "SELECT svdoc.*, svldoc.*, svart.*, svconcefac.*, svformafac.* "
            ' Articles are read from the project database, and svformafac and svconcefac from the
            ' common schema, whichever database holds the document.
            xSTSQL = xSTSQL & "FROM " & xDBCanal & ".svdoc, " & xDBCanal & ".svldoc, " & xDBProyecto & ".svart, " & oCone.aDB.DraritecComun & "svformafac, " & oCone.aDB.DraritecComun & "svconcefac "
            xSTSQL = xSTSQL & "WHERE svldoc.oid_doc    = " & cVt.ToDB(xOidDoc) & " "
            xSTSQL = xSTSQL & "AND svldoc.oid_ffac     = svformafac.oid_formafac "
            xSTSQL = xSTSQL & "AND svldoc.oid_concefac = svconcefac.oid_concefac "
            xSTSQL = xSTSQL & "AND svldoc.oid_art      = svart.oid_art "
            xSTSQL = xSTSQL & "AND svldoc.oid_doc      = svdoc.oid_doc "
            ' Grouping by oid_ldoc keeps a single row per line even if the joins match more than
            ' one.
            xSTSQL = xSTSQL & "GROUP BY svldoc.oid_ldoc "
            xSTSQL = xSTSQL & "ORDER BY svldoc.orden_linea"

            xTablaLDoc = oCone.LDT(xSTSQL)

            If Not xTablaLDoc Is Nothing AndAlso xTablaLDoc.Rows.Count > 0 Then
                For Each xRegLDoc In xTablaLDoc.Rows
                    Select Case xRegLDoc.Item("tipo_doc")
                        Case "M"
                            'Almacen origen
                            CtrlStockAgregaArtDoc(xRegLDoc.Item("oid_doc"), "M-", xRegLDoc.Item("fecha_mov").ToString, xRegLDoc.Item("oid_art"),
                                                                xRegLDoc.Item("oid_formafac"), xRegLDoc.Item("oid_concefac"), xRegLDoc.Item("oid_alm_origen"),
                                                                (xRegLDoc.Item("cant_presenta") * xRegLDoc.Item("cantidad")), xRegLDoc.Item("precio"), 0, 0)

                            'Almacen destino
                            CtrlStockAgregaArtDoc(xRegLDoc.Item("oid_doc"), "M+", xRegLDoc.Item("fecha_mov").ToString, xRegLDoc.Item("oid_art"),
                                                                xRegLDoc.Item("oid_formafac"), xRegLDoc.Item("oid_concefac"), xRegLDoc.Item("oid_alm_destino"),
                                                                (xRegLDoc.Item("cant_presenta") * xRegLDoc.Item("cantidad")), 0, 0, 0)

                        Case "A"
                            'Almacen de altas
                            CtrlStockAgregaArtDoc(xRegLDoc.Item("oid_doc"), "A", xRegLDoc.Item("fecha_mov").ToString, xRegLDoc.Item("oid_art"),
                                                                xRegLDoc.Item("oid_formafac"), xRegLDoc.Item("oid_concefac"), xRegLDoc.Item("oid_almacen"),
                                                                (xRegLDoc.Item("cant_presenta") * xRegLDoc.Item("cantidad")), 0, 0, 0)

                    End Select
                Next
                ' A document found in the project database ends the search; otherwise the channel
                ' database is read.
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs at the start of CtrlStockIniciar as well as at the end of a session, so it is also
    ''' called before any session tables have been created.
    ''' </summary>
    Public Sub CtrlStockTerminar()

        BorraTablaArticuloDoc()
        BorraTablaArticulosSeleccionados()

    End Sub

End Class
