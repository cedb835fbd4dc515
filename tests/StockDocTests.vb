Imports MyDvr3

' Stock control (MyCtrlStock, ActualizaStock) and document numbers (MyDoc) on the sample company 1:
' article 801 in warehouse 901 with a receipt of 10 at 5 (doc 1001) and a delivery note of 3 (doc 1002),
' stock 7 at average cost 5; counters 11 (receipts) and 12 (delivery notes) in emp1 and emp1chan.
Friend Module StockDocDb

    ' A MyDVR opened like the program does, with company 1 and user 1 as its session and the company's
    ' settings and module flags loaded (no licence keys: every module off).
    Function Abrir() As MyDVR
        Dim c As MyDVR = Db.Abrir()
        ' Company and user 1 are set on the session before aLoadAssemblysOnDemand runs.
        c.cnx.aDatosSession.OidEmpr = 1
        c.cnx.aDatosSession.OidUser = 1
        c.aMyDAF.aLoadAssemblysOnDemand(c, False, False, False, False, False, empresa:=True)
        ' A fresh cL_Modulos built on this MyDVR replaces the module flags left by the load.
        c.aMyDAF.oModulos = New MyDAF.cL_Modulos(c)
        Return c
    End Function

    ' A document of one line (oid_ldoc = oid_doc + 100) in emp1 or emp1chan.
    Sub Doc(c As MyDVR, db As String, oid As Integer, tipo As String, fecha As String, art As Integer, alm As Integer,
            cant As Double, precio As Double, Optional destino As Integer = 0)
        ' Values are joined straight into the SQL: dates as quoted text, and the destination is 0
        ' unless a movement passes one.
        c.ESql("INSERT INTO " & db & ".svdoc (oid_doc, tipo_doc, fecha_doc, fecha_mov, oid_alm_origen, oid_alm_destino) VALUES (" &
               oid & ", '" & tipo & "', '" & fecha & "', '" & fecha & "', " & alm & ", " & destino & ")")
        ' The line uses form 1 and concept 1, and its amount is cant * precio; for example, 2 at
        ' 10 gives 20.
        c.ESql("INSERT INTO " & db & ".svldoc (oid_ldoc, oid_doc, oid_art, oid_ffac, oid_concefac, oid_almacen, cantidad, precio, importe) VALUES (" &
               (oid + 100) & ", " & oid & ", " & art & ", 1, 1, " & alm & ", " & cant & ", " & precio & ", " & (cant * precio) & ")")
    End Sub

    Function Stock(c As MyDVR, art As Integer, alm As Integer) As String
        ' Stock is read from emp1.hsffcfstock, also for documents kept in emp1chan.
        Dim dt As DataTable = c.LDT("SELECT stock, precio_m_coste FROM emp1.hsffcfstock WHERE oid_art=" & art & " AND oid_almacen=" & alm)
        ' No row gives "-", which tells an absent row apart from a stock of 0.
        If dt.Rows.Count = 0 Then Return "-"
        ' Both values use the invariant culture, so 7 and 5 read "7@5", and 2.5 reads "2.5" even
        ' under es-ES.
        Return CDbl(dt.Rows(0)(0)).ToString(Globalization.CultureInfo.InvariantCulture) & "@" & CDbl(dt.Rows(0)(1)).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ' Puts back the sample rows the tests change.
    Sub Restaurar(c As MyDVR)
        For Each db As String In {"emp1", "emp1chan"}
            ' Only documents above 1002 go, which leaves the sample documents 1001 and 1002.
            ' Reservations of counters 11, 12 and -999 are cleared in both databases.
            c.ESql("DELETE FROM " & db & ".svdoc WHERE oid_doc > 1002")
            c.ESql("DELETE FROM " & db & ".svldoc WHERE oid_doc > 1002")
            c.ESql("DELETE FROM " & db & ".sysnumerodoc WHERE oid_conta IN (11, 12, -999)")
        Next
        ' Every stock row of 801 and 802 except 801 in 901 is deleted, and that one is reset to 7
        ' at 5.
        c.ESql("DELETE FROM emp1.hsffcfstock WHERE oid_art IN (801, 802) AND NOT (oid_art = 801 AND oid_almacen = 901)")
        c.ESql("UPDATE emp1.hsffcfstock SET stock = 7, precio_m_coste = 5 WHERE oid_art = 801 AND oid_almacen = 901")
        ' These tables are emptied in full, because the tests fill them from nothing.
        For Each t As String In {"hsffcfentrada", "hsffcfcierre", "hsffcflincierre", "varffcf", "sysactualizastock", "svpre", "svefe"}
            c.ESql("DELETE FROM emp1." & t)
        Next
        c.ESql("DELETE FROM emp1.account_entry WHERE cod_journal = 'TST'")
        c.ESql("UPDATE dticomun.svtipocon SET permite_canal = 0 WHERE oid_tipocon = 21")
        ' The connection is closed last, so each test opens its own through StockDocDb.Abrir.
        c.CerrarConexion()
    End Sub

End Module

Public Class StockDocCtrlTests

    <Fact>
    Public Sub ADeliveryNoteIsCheckedAndPostedThroughItsDocument()
        Dim c = StockDocDb.Abrir()
        Try
            ' Delivery note 1003 takes 2 units of 801 at 10 from 901, on top of the sample 7@5.
            StockDocDb.Doc(c, "emp1", 1003, "A", "2024-02-01", 801, 901, 2, 10)
            Dim s As New MyCtrlStock(c, 1)
            ' Iniciar with the document's oid loads its lines. Validar then returns an empty
            ' message when nothing blocks posting.
            s.CtrlStockIniciar(1003)
            Assert.Equal("", s.CtrlStockValidar("1003"))
            s.CtrlStockGuardarStock("1003")
            ' 7 - 2 = 5, and the delivery leaves the average cost at 5.
            Assert.Equal("5@5", StockDocDb.Stock(c, 801, 901))
            s.CtrlStockTerminar()
            ' Substring(9) strips the nine characters of "mantener." so SHOW TABLES can match the
            ' bare name. After CtrlStockTerminar, no such table remains.
            Assert.Equal(0, c.LDT("SHOW TABLES FROM mantener LIKE '" & s._nombreTablaArticuloDoc.Substring(9) & "'").Rows.Count)
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub ControlPostsOnlyWhenNoLineIsShort()
        ' The culture is saved because the test switches to es-ES and restores it in Finally.
        Dim c = StockDocDb.Abrir(), antes = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Dim s As New MyCtrlStock(c, 1)
            Dim msn As String = Nothing
            s.CtrlStockIniciar(0)
            ' Doc 5001 asks for 9 of 801, which has 7 (2 short), and 1 of 802, which has none (1
            ' short).
            s.CtrlStockAgregaArtDoc(5001, "A", "2024-02-01", 801, 1, 1, 901, 9)
            s.CtrlStockAgregaArtDoc(5001, "A", "2024-02-01", 802, 1, 1, 901, 1)
            Dim desglose As Object = Nothing
            s.CtrlStockValidar("5001", desglose)
            ' desglose comes back as a String array with one entry per short line; one of them
            ' holds " -2".
            Assert.Equal(2, CType(desglose, String()).Length)
            Assert.Contains(" -2", desglose(0) & desglose(1))
            ' Control refuses when any line is short and reports each article with its shortfall.
            ' Nothing is posted, so stock stays 7@5.
            Assert.False(s.Control(New MyDoc(c), msn))
            Assert.Contains("ART001", msn)
            Assert.Contains("FALTAN: 2", msn)
            Assert.Contains("FALTAN: 1", msn)
            Assert.Equal("7@5", StockDocDb.Stock(c, 801, 901))

            s.CtrlStockIniciar(0)
            ' Delivery 5002 takes exactly the 7 in stock, and receipt 5003 brings 4 of 802 with no
            ' price.
            s.CtrlStockAgregaArtDoc(5002, "A", "2024-02-01", 801, 1, 1, 901, 7)
            s.CtrlStockAgregaArtDoc(5003, "R", "2024-02-01", 802, 1, 1, 901, 4)
            Assert.True(s.Control(New MyDoc(c), msn))
            Assert.Equal("", msn)
            ' 801 drops to 0 and keeps cost 5. 802 gets a new row, 4@0, since it had no stock row.
            Assert.Equal("0@5", StockDocDb.Stock(c, 801, 901))
            Assert.Equal("4@0", StockDocDb.Stock(c, 802, 901))

            ' A fractional quantity under a culture with a decimal comma.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
            s.CtrlStockIniciar(0)
            ' Under the comma culture, 2.5 must still be stored as 2.5: 0 + 2.5 at the unchanged
            ' cost 5.
            s.CtrlStockAgregaArtDoc(5004, "R", "2024-02-01", 801, 1, 1, 901, 2.5)
            Assert.True(s.Control(New MyDoc(c), msn))
            Assert.Equal("2.5@5", StockDocDb.Stock(c, 801, 901))
            s.CtrlStockTerminar()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = antes
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub MovementsBeforeTheLastClosingOrRegularisationAreRefused()
        Dim c = StockDocDb.Abrir()
        Try
            ' A closing dated 31 January makes movements dated before it invalid.
            c.ESql("INSERT INTO emp1.hsffcfcierre (oid_hsffcfcierre, fecha) VALUES (77, '2024-01-31')")
            Dim s As New MyCtrlStock(c, 1)
            s.CtrlStockIniciar(0)
            s.CtrlStockAgregaArtDoc(5001, "A", "2024-01-20", 801, 1, 1, 901, 1)
            ' The 20 January delivery falls before the closing, so Validar returns the closing
            ' message.
            Assert.Contains("anterior al último cierre", s.CtrlStockValidar("5001"))
            s.CtrlStockTerminar()
            c.ESql("DELETE FROM emp1.hsffcfcierre")

            ' Regularisation Z of 801 on 20 January: movements before it are refused, and later
            ' ones pass.
            StockDocDb.Doc(c, "emp1", 1003, "Z", "2024-01-20", 801, 901, 6, 5)
            s = New MyCtrlStock(c, 1)
            s.CtrlStockIniciar(0)
            ' 5001 on 18 January falls before the regularisation and 5002 on 25 January after it;
            ' each document is validated alone.
            s.CtrlStockAgregaArtDoc(5001, "A", "2024-01-18", 801, 1, 1, 901, 1)
            s.CtrlStockAgregaArtDoc(5002, "A", "2024-01-25", 801, 1, 1, 901, 1)
            Dim msg As String = s.CtrlStockValidar("5001")
            Assert.Contains("ANTERIORES A LA ULTIMA REGULARIZACIÓN", msg)
            Assert.Contains("Artículo: ART001 ", msg)
            Assert.Equal("", s.CtrlStockValidar("5002"))
            s.CtrlStockTerminar()
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub AMovementTakesStockFromItsOriginToItsDestination()
        Dim c = StockDocDb.Abrir()
        Try
            StockDocDb.Doc(c, "emp1", 1004, "M", "2024-02-01", 801, 901, 2, 5, destino:=902)
            Dim s As New MyCtrlStock(c, 1)
            s.CtrlStockIniciar(1004)
            Assert.Equal("", s.CtrlStockValidar("1004"))
            s.CtrlStockGuardarStock("1004")
            ' The origin loses 2 (7 - 2 = 5 at cost 5), and the destination gets a new row of 2 at
            ' cost 0.
            Assert.Equal("5@5", StockDocDb.Stock(c, 801, 901))
            Assert.Equal("2@0", StockDocDb.Stock(c, 801, 902))
            s.CtrlStockTerminar()
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub AChannelDocumentIsReadFromTheChannelDatabase()
        Dim c = StockDocDb.Abrir()
        Try
            ' The document exists only in emp1chan, yet posting 1005 still takes 801 in emp1 from
            ' 7 to 5.
            StockDocDb.Doc(c, "emp1chan", 1005, "A", "2024-02-01", 801, 901, 2, 10)
            Dim s As New MyCtrlStock(c, 1)
            s.CtrlStockIniciar(1005)
            s.CtrlStockGuardarStock("1005")
            Assert.Equal("5@5", StockDocDb.Stock(c, 801, 901))
            s.CtrlStockTerminar()
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

End Class

Public Class StockDocRecalculoTests

    <Fact>
    Public Sub RecomputationRebuildsStockAndAverageCostThroughItsWindowAndEvents()
        Dim c = StockDocDb.Abrir()
        Try
            ' Stock is set wrong (99 at 1) so that only a real recomputation from 1001 and 1002
            ' gives 7@5.
            c.ESql("UPDATE emp1.hsffcfstock SET stock = 99, precio_m_coste = 1")
            ' Another connection holds the stock update for half a second.
            c.ESql("INSERT INTO emp1.sysactualizastock (estado, id_conexion) VALUES ('OCUPADO', 2147480003)")
            ' The task frees the claim after 500 ms from its own connection, so the recomputation
            ' must wait rather than fail.
            Dim libera = Threading.Tasks.Task.Run(Sub()
                                                      Threading.Thread.Sleep(500)
                                                      Dim otra = Db.Abrir()
                                                      otra.ESql("UPDATE emp1.sysactualizastock SET estado = '' WHERE id_conexion = 2147480003")
                                                      otra.CerrarConexion()
                                                  End Sub)
            Dim s As New MyCtrlStock(c, 1)
            Dim eventos As New List(Of String)
            ' The handlers record the event order: start, progress as current/total, and the
            ' number of open ActualizaStock windows at the end.
            AddHandler s.IniciaControlStock, Sub(e) eventos.Add("inicio")
            AddHandler s.ProcesandoControlStock, Sub(e) eventos.Add(e.ProActual & "/" & e.ProTotal)
            AddHandler s.FinControlStock, Sub(e) eventos.Add("fin " & Application.OpenForms.OfType(Of ActualizaStock).Count())
            s.CtrlStockIniciar(0)
            ' Receipt 1001 brings 10 at 5 on 10 January, and delivery 1002 takes 3 on 15 January.
            s.CtrlStockAgregaArtDoc(1001, "R", "2024-01-10", 801, 1, 1, 901, 10, 5)
            s.CtrlStockAgregaArtDoc(1002, "A", "2024-01-15", 801, 1, 1, 901, 3)
            ' Com_lock_tables counts the LOCK TABLES statements run in this session, so the
            ' difference shows how often the claim was tried.
            Dim bloqueos = Function() CInt(c.LDT("SHOW SESSION STATUS LIKE 'Com_lock_tables'").Rows(0)(1))
            Dim antes = bloqueos()
            ' The second argument is left out, and the documents are given as the list
            ' "1001,1002".
            s.CtrlStockRecalcularPMC(0, , "1001,1002")
            Assert.InRange(bloqueos() - antes, 1, 10)   ' the claim is tried again after a pause, not at once
            ' 10 at 5 less 3 gives 7 at 5, replacing the 99@1 set above.
            Assert.Equal("7@5", StockDocDb.Stock(c, 801, 901))
            Assert.Equal("5", Valor(c, "SELECT precio_m_ent FROM emp1.hsffcfentrada WHERE oid_art = 801").ToString)
            ' Exactly one ActualizaStock window is open when FinControlStock fires, and none
            ' remain afterwards.
            Assert.Equal("inicio", eventos.First())
            Assert.Contains("9/9", eventos)
            Assert.Contains("1/1", eventos)
            Assert.Equal("fin 1", eventos.Last())
            Assert.Empty(Application.OpenForms.OfType(Of ActualizaStock))
            ' The run could only end after the other connection freed the claim.
            Assert.True(libera.IsCompleted)
            Assert.Equal(1, c.LDT("SELECT * FROM emp1.sysactualizastock").Rows.Count)
            s.CtrlStockTerminar()
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub CalcularExistenciasTakesTheDocumentsArticlesFromVarffcf()
        Dim c = StockDocDb.Abrir()
        Try
            c.ESql("UPDATE emp1.hsffcfstock SET stock = 99, precio_m_coste = 1")
            ' varffcf names 801 in 901 for document 1002, and CalcularExistencias takes its
            ' articles from there, emptying it afterwards.
            c.ESql("INSERT INTO emp1.varffcf (oid_doc, oid_art, oid_formafac, oid_concefac, oid_almacen) VALUES (1002, 801, 1, 1, 901)")
            Dim s As New MyCtrlStock(c, 1)
            s.CalcularExistencias(1002, "2999-12-31 23:59:59", "", "A")
            Assert.Equal("7@5", StockDocDb.Stock(c, 801, 901))
            Assert.Equal(0, c.LDT("SELECT * FROM emp1.varffcf").Rows.Count)

            ' The connection is lost before the update is claimed: the error reaches the caller.
            s.CtrlStockIniciar(0)
            s.InsertarArticuloStock(801, 1, 1, 901)
            c.CerrarConexion()
            ' With the connection closed, the call throws, and the error is not swallowed.
            Assert.ThrowsAny(Of Exception)(Sub() s.CalcularExistencias(0, "2999-12-31 23:59:59", "VARIOS", "", False))
            ' Any window left open by the failed call is closed, so later counts of open windows
            ' start from none.
            Application.OpenForms.OfType(Of ActualizaStock).ToList().ForEach(Sub(f) f.Close())
            ' The connection is reopened so CtrlStockTerminar can drop the work tables.
            c.aOpenCnx()
            s.CtrlStockTerminar()
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub RecalcularStockModRunsTheRecalculationInItsModalWindow()
        Dim c = StockDocDb.Abrir()
        Try
            c.ESql("UPDATE emp1.hsffcfstock SET stock = 99, precio_m_coste = 1")
            Dim s As New MyCtrlStock(c, 1)
            s.CtrlStockIniciar(0)
            s.InsertarArticuloStock(801, 1, 1, 901)
            ' The window gets the recomputation flags and the MyCtrlStock whose work tables hold
            ' 801.
            Dim f As New ActualizaStock With {.RecalculoStock = True, .Procesar = True, .oStock = s}
            ' RecalcularStockMod is reached through Ui.Llamar with the end date; afterwards the
            ' window is hidden and the stock is rebuilt.
            Ui.Llamar(f, "RecalcularStockMod", "2999-12-31 23:59:59")
            Assert.False(f.Visible)
            Assert.Equal("7@5", StockDocDb.Stock(c, 801, 901))
            ' BorraTablasProcesosStock drops the work tables here in place of CtrlStockTerminar.
            s.BorraTablasProcesosStock()
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub TheLastClosingIsTheStartingPoint()
        Dim c = StockDocDb.Abrir()
        Try
            c.ESql("INSERT INTO emp1.hsffcfcierre (oid_hsffcfcierre, fecha) VALUES (77, '2024-01-12')")
            ' Closing 77 on 12 January records 801 in 901 at 20 units and cost 4.
            c.ESql("INSERT INTO emp1.hsffcflincierre (oid_hsffcfcierre, oid_art, oid_formafac, oid_concefac, oid_almacen, stock, precio_m_coste) VALUES (77, 801, 1, 1, 901, 20, 4)")
            Dim s As New MyCtrlStock(c, 1)
            s.CtrlStockIniciar(0)
            ' Only the 15 January delivery of 3 follows the closing. Receipt 1001 of 10 January
            ' lies before it and is not counted again.
            s.CtrlStockAgregaArtDoc(1002, "A", "2024-01-15", 801, 1, 1, 901, 3)
            s.CtrlStockRecalcularPMC(1002)
            ' 20 - 3 = 17, at the closing's cost 4.
            Assert.Equal("17@4", StockDocDb.Stock(c, 801, 901))
            s.CtrlStockTerminar()
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub MovementsRegularisationsAndReceiptsDriveTheWeightedAverage()
        Dim c = StockDocDb.Abrir()
        Try
            ' Movement 1004 moves 2 to 902 on 1 February, regularisation 1003 counts 4 at 6 on 1
            ' March, and receipt 1006 brings 4 at 9 on 1 April.
            StockDocDb.Doc(c, "emp1", 1004, "M", "2024-02-01", 801, 901, 2, 5, destino:=902)
            StockDocDb.Doc(c, "emp1", 1003, "Z", "2024-03-01", 801, 901, 4, 6)
            StockDocDb.Doc(c, "emp1", 1006, "R", "2024-04-01", 801, 901, 4, 9)
            ' The destination row is created beforehand with default values, so the recomputation
            ' has a row to write into.
            c.ESql("INSERT INTO emp1.hsffcfstock (oid_art, oid_formafac, oid_concefac, oid_almacen) VALUES (801, 1, 1, 902)")
            Dim s As New MyCtrlStock(c, 1)
            s.CtrlStockIniciar(0)
            ' The movement enters the work data twice: as M- out of 901 and as M+ into 902.
            s.CtrlStockAgregaArtDoc(1004, "M-", "2024-02-01", 801, 1, 1, 901, 2)
            s.CtrlStockAgregaArtDoc(1004, "M+", "2024-02-01", 801, 1, 1, 902, 2)
            s.CtrlStockRecalcularPMC(1004)
            ' 10 at 5, -3, -2 moved, counted 4 at 6, +4 at 9: (4*6 + 4*9) / 8
            Assert.Equal("8@7.5", StockDocDb.Stock(c, 801, 901))
            ' Moved units reach 902 at the origin's cost 5, whereas the direct posting of a
            ' movement leaves 2@0.
            Assert.Equal("2@5", StockDocDb.Stock(c, 801, 902))
            s.CtrlStockTerminar()
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    ' Receipts of 10 at 5 (1 March) and 10 at 8 less discounts of 2.4 (line) and 1.3 (header) (5 March), a
    ' delivery of 4 (10 March), in warehouse 902.
    <Fact>
    Public Sub TheRecomputationStopsAtItsEndDateWhateverTheCulture()
        Dim c = StockDocDb.Abrir(), antes = Threading.Thread.CurrentThread.CurrentCulture
        Try
            c.ESql("INSERT INTO emp1.hsffcfstock (oid_art, oid_formafac, oid_concefac, oid_almacen) VALUES (801, 1, 1, 902)")
            StockDocDb.Doc(c, "emp1", 1003, "R", "2024-03-01", 801, 902, 10, 5)
            StockDocDb.Doc(c, "emp1", 1004, "R", "2024-03-05", 801, 902, 10, 8)
            StockDocDb.Doc(c, "emp1", 1005, "A", "2024-03-10", 801, 902, 4, 0)
            ' A line discount of 2.4 and a header discount of 1.3, applied because aplica_dto_cab
            ' is 1, take receipt 1004 from 80 to 76.3.
            c.ESql("UPDATE emp1.svldoc SET importe_descuento = 2.4, dto_esp_linea = 1.3 WHERE oid_doc = 1004")
            c.ESql("UPDATE emp1.svdoc SET aplica_dto_cab = 1 WHERE oid_doc = 1004")
            For Each cultura As String In {"en-US", "es-ES"}
                ' Each culture repeats the steps with a new MyCtrlStock, so the results must not
                ' depend on the decimal separator.
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(cultura)
                Dim s As New MyCtrlStock(c, 1)
                s.CtrlStockIniciar(0)
                s.InsertarArticuloStock(801, 1, 1, 902)
                ' The work data is filled up to the far date, and CalcularStock2 then cuts off at
                ' an earlier date as well.
                s.GenerarDatosStockTemp("", "2999-12-31 23:59:59")
                For Each fin As String In {"2024-03-07 00:00:00", "2999-12-31 23:59:59"}
                    Dim ls As New MyCtrlStock.tGStock With {.oid_art = 801, .oid_ff = 1, .oid_cf = 1, .oid_alm = 902}
                    s.CalcularStock2(ls, fin, False)
                    ' At 7 March both receipts count, giving 20 units. By the far date, the 10
                    ' March delivery takes 4, leaving 16.
                    Assert.Equal(If(fin.StartsWith("2024"), 20.0, 16.0), ls.Stock.Stock)
                    ' Worked case: (10 * 5 + 76.3) / 20 = 126.3 / 20 = 6.315, unchanged by the
                    ' delivery and compared to six decimals.
                    Assert.Equal(6.315, ls.Stock.premed, 6)
                Next
                ' Saved with the entries of each change of the average cost.
                c.ESql("UPDATE emp1.hsffcfstock SET stock = 0, precio_m_coste = 0 WHERE oid_almacen = 902")
                Dim g As New MyCtrlStock.tGStock With {.oid_art = 801, .oid_ff = 1, .oid_cf = 1, .oid_alm = 902}
                ' A closing on 7 March takes the totals of that date.
                g.Cierre.NumCierres = 1 : g.Cierre.registros = {New MyCtrlStock.tRegistroCierreArt With {.Fecha = "2024-03-07 00:00:00"}}
                ' With True, the run also fills the closing records, and their totals at 7 March
                ' are 20 at 6.315.
                s.CalcularStock2(g, "2999-12-31 23:59:59", True)
                Assert.Equal(20.0, g.Cierre.registros(0).Stock)
                Assert.Equal(6.315, g.Cierre.registros(0).PMC, 6)
                s.Graba_HSFFCFSTOCK(g)
                ' The saved values are those at the far date, not at the closing.
                Assert.Equal("16@6.315", StockDocDb.Stock(c, 801, 902))
                Assert.Equal(2, c.LDT("SELECT * FROM emp1.hsffcfentrada WHERE oid_almacen = 902").Rows.Count)
                s.CtrlStockTerminar()
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = antes
            StockDocDb.Restaurar(c)
        End Try
    End Sub

End Class

Public Class StockDocTrazaTests

    <Fact>
    Public Sub TheTraceHoldsTheRunningTotalsOfEachMovement()
        Dim c = StockDocDb.Abrir(), antes = Environment.CurrentDirectory
        ' The trace writes marker files at c:\ (a Windows path): here "c:/" under the current folder.
        Environment.CurrentDirectory = System.IO.Path.GetTempPath()
        System.IO.Directory.CreateDirectory("c:")
        Try
            ' The trace reads its articles from a table of selected rows, here one row for 801 in
            ' 901.
            c.ESql("CREATE TABLE mantener.stockdocsel (oid_art INT, oid_formafac INT, oid_concefac INT, oid_almacen INT)")
            c.ESql("INSERT INTO mantener.stockdocsel VALUES (801, 1, 1, 901)")
            ' Twice in a row: the marker files of the first trace are closed.
            For i = 1 To 2
                Dim s As New MyCtrlStock(c, 1)
                ' ObtenerTrazabilidad returns the name of a new table holding the trace, which is
                ' dropped after each pass.
                Dim t As String = s.ObtenerTrazabilidad("mantener.stockdocsel", "2024-01-01 00:00:00", "2024-12-31 00:00:00", 1)
                Dim dt As DataTable = c.LDT("SELECT tipo_doc, stock_afecha, precio_m_coste FROM " & t & " ORDER BY fecha")
                ' Rows give type, stock at that date and cost: an opening "#" at 0@0, receipt R up
                ' to 10 at 5, then delivery A down to 7 at 5.
                Assert.Equal({"#0@0", "R10@5", "A7@5"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0) & r(1) & "@" & r(2)))
                c.ESql("DROP TABLE " & t)
            Next
            ' Opening c:/uno with FileShare.None succeeds only if no handle to it is still open.
            System.IO.File.Open("c:/uno", System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None).Close()
        Finally
            Environment.CurrentDirectory = antes
            c.ESql("DROP TABLE IF EXISTS mantener.stockdocsel")
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub LookupsReadTheStockTableAndCleanupDropsTheWorkTables()
        Dim c = StockDocDb.Abrir()
        Try
            Dim s As New MyCtrlStock(c, 1)
            ' 801 in 901 reads 7 at cost 5; 802 has no row there and gives 0.
            Assert.Equal(7.0, s.ObtenerStock(801, 1, 1, 901))
            Assert.Equal(5.0, s.ObtenerPMCAlmacen(801, 1, 1, 901))
            Assert.Equal(0.0, s.ObtenerStock(802, 1, 1, 901))
            s.CtrlStockIniciar(0)
            s.InsertarArticuloStock(801, 1, 1, 901)
            s.GenerarDatosStockTemp("", "2999-12-31 23:59:59")
            Assert.True(c.LDT("SHOW TABLES FROM mantener LIKE 'tmpldoc%'").Rows.Count > 0)
            ' BorrarTemporalDatosDocStock drops the tmpldoc tables and the trace table but keeps
            ' the articles table. BorraTablasProcesosStock then drops that one and the
            ' article-document table.
            s.BorrarTemporalDatosDocStock()
            Assert.Equal(0, c.LDT("SHOW TABLES FROM mantener LIKE 'tmpldoc%'").Rows.Count)
            Assert.Equal(0, c.LDT("SHOW TABLES FROM mantener LIKE '" & s._nombreTablaTraza.Substring(9) & "'").Rows.Count)
            Assert.Equal(1, c.LDT("SHOW TABLES FROM mantener LIKE '" & s._nombreTablaArticulos.Substring(9) & "'").Rows.Count)
            s.BorraTablasProcesosStock()
            Assert.Equal(0, c.LDT("SHOW TABLES FROM mantener LIKE '" & s._nombreTablaArticulos.Substring(9) & "'").Rows.Count)
            Assert.Equal(0, c.LDT("SHOW TABLES FROM mantener LIKE '" & s._nombreTablaArticuloDoc.Substring(9) & "'").Rows.Count)
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

End Class

Public Class StockDocNumerosTests

    ' A document class locks its number through MyDoc's protected BloquearNroDoc.
    Private Class DocConBloqueo
        Inherits MyDoc
        Sub New(c As MyDVR)
            MyBase.New(c)
        End Sub
        Sub Bloquear(n As Long)
            ' The counter is fixed at 11 on the normal channel, so only the number varies.
            BloquearNroDoc(n, 11, MyEnums.CanalDoc.Normal)
        End Sub
    End Class

    Private Const N As MyEnums.CanalDoc = MyEnums.CanalDoc.Normal
    Private Const X As MyEnums.CanalDoc = MyEnums.CanalDoc.Exportacion

    <Fact>
    Public Sub AReservedNumberIsNotHandedOutTwice()
        Dim c = StockDocDb.Abrir()
        Try
            Dim d As New MyDoc(c)
            ' A reservation left by a connection that has closed, whose id is past 32767.
            c.ESql("INSERT INTO emp1.sysnumerodoc (id_conexion, oid_conta, num_doc) VALUES (40000, 11, 2)")
            ' The leftover reservation of 2 by connection 40000 does not hold the number back: 2
            ' is offered, then reserved.
            Assert.Equal(2, d.PedirNro(11, N))
            Assert.Equal(2, d.PedirYReservarNro(11, N, "svdoc", "num_doc"))
            ' Once 2 is reserved, PedirNro and FindNumConta both report 3 without reserving it.
            Assert.Equal(3, d.PedirNro(11, N))
            Assert.Equal(3, d.FindNumConta(11, N))
            ' ReservaNro takes 5 once. A second try fails, and BloquearNroDoc on 5 throws
            ' ExcepcionDoc.
            Assert.True(d.ReservaNro(5, 11, N))
            Assert.False(d.ReservaNro(5, 11, N))
            Assert.Throws(Of ExcepcionDoc)(Sub() Call New DocConBloqueo(c).Bloquear(5))   ' reserved already
            ' ComprobarYReservarNro refuses 1 and accepts 7; with 7 reserved, the next number
            ' offered is 8.
            Assert.False(d.ComprobarYReservarNro(1, 11, N))
            Assert.True(d.ComprobarYReservarNro(7, 11, N))
            Assert.Equal(8, d.PedirNro(11, N))
            ' Freeing 7 and 5 brings the next number back down to 4.
            d.LiberaNro(7, 11, N)
            d.LiberaNro(5, 11, N)
            Assert.Equal(4, d.PedirNro(11, N))
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    ' Two connections asking at once never get the same number.
    <Fact>
    Public Sub NumbersReservedFromTwoConnectionsAreAllDifferent()
        Dim c = StockDocDb.Abrir()
        Try
            Dim numeros As New Concurrent.ConcurrentBag(Of Integer)
            ' Two more connections are used, one per thread, and each reserves 25 numbers of
            ' counter 11.
            Dim otras = {StockDocDb.Abrir(), StockDocDb.Abrir()}
            Dim hilos = otras.Select(Function(o) New Threading.Thread(
                Sub()
                    Dim d As New MyDoc(o)
                    For j = 1 To 25
                        numeros.Add(d.PedirYReservarNro(11, N, "svdoc", "num_doc"))
                    Next
                End Sub)).ToList()
            hilos.ForEach(Sub(h) h.Start())
            hilos.ForEach(Sub(h) h.Join())
            ' 50 calls give 50 distinct numbers, each leaving a reservation row.
            Assert.Equal(50, numeros.Distinct().Count())
            Assert.Equal(50, CInt(Valor(c, "SELECT COUNT(*) FROM emp1.sysnumerodoc WHERE oid_conta = 11")))
            ' The extra connections are closed here, because Restaurar closes only c.
            For Each o In otras : o.CerrarConexion() : Next
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub CountersArePerChannel()
        Dim c = StockDocDb.Abrir()
        Try
            Dim d As New MyDoc(c)
            ' The export channel's counter starts at 1 on its own, while the normal one still
            ' offers 2.
            Assert.Equal(1, d.PedirYReservarNro(11, X, "svdoc", "num_doc"))
            Assert.Equal(2, d.PedirYReservarNro(11, X, "svdoc", "num_doc"))
            Assert.Equal(2, d.PedirNro(11, N))
            ' Export reservations are stored in emp1chan with canal = 1.
            Assert.Equal(2, CInt(Valor(c, "SELECT COUNT(*) FROM emp1chan.sysnumerodoc WHERE canal = 1")))
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub WithNumberRecoveryTheFirstGapIsHandedOut()
        Dim c = StockDocDb.Abrir()
        Try
            Dim d As New MyDoc(c)
            c.ESql("INSERT INTO emp1.account_entry (cod_journal, note_num) VALUES ('TST', 2), ('TST', 3), ('TST', 5)")
            ' Without recovery, TST continues after its highest number, 5 + 1 = 6. OTRO has no
            ' entries and gives 2 with True, then 3.
            Assert.Equal(6, d.PedirNroApunte(N, "TST"))
            Assert.Equal(2, d.PedirNroApunte(N, "OTRO", True))
            Assert.Equal(3, d.PedirNroApunte(N, "OTRO"))
            c.cnx.aDatosSession.Recupera_Num_Conta = True
            ' With Recupera_Num_Conta on, the first gap in 2, 3, 5 is handed out: 4.
            Assert.Equal(4, d.PedirNroApunte(N, "TST"))
            Assert.ThrowsAny(Of Exception)(Function() d.PedirNroApunte(N, "TST", True, "nada."))   ' a failed query hands out no number
            ' Counter 11 gives 2, then 3, and once 2 is freed it is offered again.
            Assert.Equal(2, d.PedirYReservarNro(11, N, "svdoc", "num_doc"))
            Assert.Equal(3, d.PedirYReservarNro(11, N, "svdoc", "num_doc"))
            d.LiberaNro(2, 11, N)
            Assert.Equal(2, d.PedirNro(11, N))
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub AnUnknownCounterGivesTheCountersErrorAndLeavesNoLock()
        Dim c = StockDocDb.Abrir()
        Try
            Dim d As New MyDoc(c)
            ' Counter 99 does not exist, so the call throws ExcepcionDoc with the counters'
            ' message.
            Dim ex = Assert.Throws(Of ExcepcionDoc)(Sub() d.PedirYReservarNro(99, N, "svdoc", "num_doc"))
            Assert.Equal("Error al pedir número", ex.Message)
            ' A query straight afterwards still runs, and no reservation row exists for 99.
            Assert.NotNull(c.LDT("SELECT * FROM emp1.svart"))
            Assert.Equal(0, CInt(Valor(c, "SELECT COUNT(*) FROM emp1.sysnumerodoc WHERE oid_conta = 99")))
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

    <Fact>
    Public Sub CounterAndDocumentLookups()
        Dim c = StockDocDb.Abrir()
        Try
            Dim d As New MyDoc(c)
            ' FindConta reads counter fields: code REC on the normal channel and type 21 on the
            ' export channel. An unknown counter gives an empty string.
            Assert.Equal("REC", d.FindConta(11, MyEnums.FindContador.codigo, N))
            Assert.Equal(21, CInt(d.FindConta(11, MyEnums.FindContador.oidtipocon, X)))
            Assert.Equal("", d.FindConta(99, MyEnums.FindContador.codigo, N))
            Assert.Equal("svdoc", d.FindTipoConta(21, MyEnums.FindTipoContador.tabla))
            ' permite_canal is set to 1 for type 21 here, and Restaurar puts it back to 0.
            c.ESql("UPDATE dticomun.svtipocon SET permite_canal = 1 WHERE oid_tipocon = 21")
            Assert.True(cVt.ToBool(d.FindTipoConta(21, MyEnums.FindTipoContador.permite_canal)))
            Assert.False(cVt.ToBool(d.FindTipoConta(22, MyEnums.FindTipoContador.permite_canal)))
            ' 1001 is of type R with account 608, and 1002 is Pendiente.
            Assert.Equal("R", d.FindDatDoc(1001, MyEnums.FindDoc.TipoDoc))
            Assert.Equal(608, CInt(d.FindDatDoc(1001, MyEnums.FindDoc.OIDCuenta)))
            Assert.Equal("Pendiente", d.FindDatDoc(1002, MyEnums.FindDoc.EstadoDocumento))
            c.ESql("INSERT INTO emp1.svefe (oid_efe, efecto, cobro_pago) VALUES (1, 'Recibo', 'N')")
            c.ESql("INSERT INTO emp1.svpre (oid_pre, oid_doc, oid_efe, oid_rem, importe) VALUES (1, 1002, 1, 7, 100)")
            ' CobradoDoc sums svpre importe for the document: 100, then 100 + 40 = 140 after the
            ' second row, whose oid_rem is 0.
            Assert.Equal(100.0, CDbl(d.FindDatDoc(1002, MyEnums.FindDoc.CobradoDoc)))
            c.ESql("INSERT INTO emp1.svpre (oid_pre, oid_doc, oid_efe, oid_rem, importe) VALUES (2, 1002, 1, 0, 40)")
            Assert.Equal(140.0, CDbl(d.FindDatDoc(1002, MyEnums.FindDoc.CobradoDoc)))
            ' ToOidTDoc turns the enum into its integer value, and the string "R" gives -1.
            Assert.Equal(CInt(MyEnums.TipoDoc.R), MyDoc.ToOidTDoc(MyEnums.TipoDoc.R))
            Assert.Equal(-1, MyDoc.ToOidTDoc("R"))
        Finally
            StockDocDb.Restaurar(c)
        End Try
    End Sub

End Class
