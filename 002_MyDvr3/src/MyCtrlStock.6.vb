' Recalculates stock for articles kept per article, formafac, concefac and warehouse. Each
' movement from a trace table is applied to running totals. Those totals are written back either
' to the hsffcfstock row or to each trace row. CalStock is the single step that turns one movement
' into new totals. CalcularStockTablaArticulos replays every trace row in date order through it.
' ObtenerTrazabilidad drives a second MyCtrlStock through table creation, data generation and that
' replay, then copies the result to a new table.
Imports System.Windows.Forms
Imports System.Data
Imports System.Math
Imports System.IO

Partial Public Class MyCtrlStock

#Region "Graba Stock"

    ''' <summary>
    ''' Overwrites the six running totals of an existing hsffcfstock row matched on the four key
    ''' columns; it is an UPDATE only, so no row is added when the key is absent, and Piezas and
    ''' premedant are not stored.
    ''' </summary>
    Public Sub Graba_HSFFCFSTOCK(ByVal ls As tGStock)

        xSTSQL = "UPDATE " + xDBProyecto + ".hsffcfstock SET "
        ' Invariant culture keeps a dot as decimal separator whatever the machine locale, so 12,5
        ' in a Spanish locale is sent as 12.5.
        xSTSQL += "stock               = " & System.Convert.ToDouble(ls.Stock.Stock).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL += "stock_reservado_cli = " & System.Convert.ToDouble(ls.Stock.ResCli).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL += "stock_reservado_pro = " & System.Convert.ToDouble(ls.Stock.ResPro).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL += "stock_reservado_fab = " & System.Convert.ToDouble(ls.Stock.ResFab).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL += "stock_pdte_tras     = " & System.Convert.ToDouble(ls.Stock.PdteTras).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        xSTSQL += "precio_m_coste      = " & System.Convert.ToDouble(ls.Stock.premed).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        xSTSQL += "WHERE oid_art    = " & cVt.ToDB(ls.oid_art) & "  "
        xSTSQL += "AND oid_formafac = " & cVt.ToDB(ls.oid_ff) & " "
        xSTSQL += "AND oid_concefac = " & cVt.ToDB(ls.oid_cf) & " "
        xSTSQL += "AND oid_almacen  = " & cVt.ToDB(ls.oid_alm) & " "

        oCone.ESql(xSTSQL)
    End Sub

    ''' <summary>
    ''' Applies movement ls.Mov to totals ls.Stock in place (ByRef), so callers that loop in date
    ''' order accumulate totals across calls; bGarbarEntrada adds an entry row for price-bearing
    ''' movements and bGrabarStock persists the result.
    ''' </summary>
    Private Sub CalStock(ByRef ls As tGStock, ByVal bGrabarStock As Boolean, ByVal bGarbarEntrada As Boolean)
        ' A "#" row starts a trace: totals are replaced, not added, and the movement's importe
        ' becomes the average price.
        If ls.tipo_doc = "#" Then ' Caso de registro pasado inicial de traza
            ls.Stock.Stock = ls.Mov.Cantidad
            ls.Stock.ResCli = ls.Mov.ResCli
            ls.Stock.ResPro = ls.Mov.ResPro

            ls.Stock.premed = ls.Mov.importe
            ls.Stock.Piezas = ls.Mov.Piezas
            ls.Stock.ResFab = ls.Mov.ResFab
            ls.Stock.PdteTras = ls.Mov.PdteTras
        ElseIf ls.tipo_doc = "Z" Then
            Dim stockact As Double = ls.Stock.Stock
            Dim cantinv As Double = ls.Mov.Cantidad
            ls.Mov.Cantidad = cantinv - stockact
            ls.Stock.premedant = ls.Stock.premed
            ls.Stock.premed = ls.Mov.Precio
            ' The entry is inserted after Cantidad has become the difference and premed has
            ' changed, so it records the adjustment, not the count.
            If bGarbarEntrada Then insert_HSFFCFENTRADA(ls)
            ls.Stock.Stock = cantinv
        Else
            ' Calculo de Precio Medio para Recepcion, Albaran Proveedor y positivos en Manualmente
            If (ls.tipo_doc = "R" And ls.Mov.Cantidad <> 0) _
                Or (ls.tipo_doc = "M" And ls.Mov.Cantidad > 0) _
                Or (ls.tipo_doc = "C" And ls.Mov.Cantidad > 0) Then
                ' Runs before the quantity is added below, so ls.Stock.Stock still holds the stock
                ' prior to this movement; "R" qualifies with any nonzero quantity, "M" and "C"
                ' only when positive.
                CalPrecMed(ls)
                If bGarbarEntrada Then insert_HSFFCFENTRADA(ls)
            End If

            ' Ordinary movements are signed deltas: stock 10 with a movement of -4 gives 6, and
            ' the reserved and pending counters follow the same rule.
            ls.Stock.Stock += ls.Mov.Cantidad
            ls.Stock.ResCli += ls.Mov.ResCli
            ls.Stock.ResPro += ls.Mov.ResPro
            ls.Stock.ResFab += ls.Mov.ResFab
            ls.Stock.PdteTras += ls.Mov.PdteTras


            ' Pieces change only when the Piezas module flag is on; other document types leave
            ' them untouched.
            If CBool(oCone.aMyDAF.oModulos.Piezas) Then
                Select Case ls.tipo_doc
                    Case "F" ' Facturas de Venta
                        ' An invoice coming from an albarán is skipped because the albarán row "A"
                        ' already subtracted those pieces.
                        If ls.tipo_doc_origen <> "A" Then ' Si es un Albaran No se suma
                            ls.Stock.Piezas = ls.Stock.Piezas - ls.Mov.Piezas
                        End If
                    Case "A" ' Albaranes

                        ls.Stock.Piezas = ls.Stock.Piezas - ls.Mov.Piezas

                    Case "R" ' Recepcionn
                        ls.Stock.Piezas = ls.Stock.Piezas + ls.Mov.Piezas

                End Select
            End If


        End If

        ' Totals are always computed; persistence is optional and the recalculation passes False.
        If Not bGrabarStock Then Exit Sub

        Graba_HSFFCFSTOCK(ls)

    End Sub

#End Region

#Region "Calcular"


    ''' <summary>
    ''' For each article key, starts totals at zero, replays its trace rows through CalStock without
    ''' persisting, and stores the running totals on each trace row; rows after FechaFin are left as
    ''' they were, and OmitirDocumento, when nonzero, excludes that document.
    ''' </summary>
    Private Sub CalcularStockTablaArticulos(ByVal FechaFin As String, Optional ByVal OmitirDocumento As Int32 = 0)
        ' ***************************************************************************
        ' * Rutina que recalcula los datos en la Tabla de Articulos por Almacen
        ' ***************************************************************************

        Dim dt As DataTable
        Dim d1 As DataTable = Nothing

        dt = oCone.LDT("SELECT * FROM " & xTblArticulos)

        ' Creando indices para acelerar proceso
        oCone.LDT("ALTER TABLE " + xTblTraza + " ADD INDEX `art` (`oid_art`, `oid_formafac`, `oid_concefac`, `oid_almacen`)," & _
                  "  ADD INDEX `doc` (`oid_doc`, `oid_ldoc`)")

        Dim iArt As Integer
        For iArt = 0 To dt.Rows.Count - 1

            Dim ls As tGStock
            ls = New tGStock

            ' Zero start means the first non-"#" row accumulates from empty stock.
            ls.Stock.premed = 0
            ls.Stock.premedant = 0
            ls.Stock.ResCli = 0
            ls.Stock.ResPro = 0
            ls.Stock.Stock = 0
            ls.Stock.Piezas = 0
            ls.Stock.ResFab = 0
            ls.Stock.PdteTras = 0


            ls.oid_art = dt.Rows(iArt).Item("oid_art")
            ls.oid_ff = dt.Rows(iArt).Item("oid_formafac")
            ls.oid_cf = dt.Rows(iArt).Item("oid_concefac")
            ls.oid_alm = dt.Rows(iArt).Item("oid_almacen")

            ' Declaro Un vector de texto para almacenar los updates y
            ' realizarlos una vez que tenga la trz calculada.

            ls.Fecha = FechaFin

            xSTSQL = "SELECT oid_ldoc,oid_doc,fecha,tipo_doc,tipo_doc_origen,num_doc,stock,rescli,respro,precio,importe,importe_descuento,importe_dto_cab,importe_portes,piezas,reservado_fab,pendiente_tras FROM  "
            xSTSQL += xTblTraza + " WHERE "
            xSTSQL += xTblTraza + ".oid_art      = " & cVt.ToDB(ls.oid_art) & " AND "
            xSTSQL += xTblTraza + ".oid_formafac = " & cVt.ToDB(ls.oid_ff) & " AND "
            xSTSQL += xTblTraza + ".oid_concefac = " & cVt.ToDB(ls.oid_cf) & " AND "
            ' Ordering by date then oid_ldoc is required because CalStock is cumulative; a
            ' different order gives different running totals and average prices.
            xSTSQL += xTblTraza + ".oid_almacen  = " & cVt.ToDB(ls.oid_alm) & "ORDER BY fecha ASC, oid_ldoc ASC "
            d1 = oCone.LDT(xSTSQL)

            If d1 IsNot Nothing AndAlso d1.Rows.Count > 0 Then
                ' One slot per trace row; updates are collected and executed only after the whole
                ' scan.
                Dim UpdateCommand(d1.Rows.Count - 1) As String
                Dim i As Int32
                For i = 0 To d1.Rows.Count - 1

                    ' Skipped rows contribute nothing to the totals and leave their slot empty.
                    If OmitirDocumento = 0 Or OmitirDocumento <> d1.Rows(i).Item("oid_doc") Then

                        ' Quotes are stripped so the value can be parsed as a date below.
                        ls.Fecha = cVt.ToDBFyH(d1.Rows(i).Item("fecha")).Replace("'", "")

                        ' Rows are date-ordered, so the first row past FechaFin ends the scan for
                        ' this article.
                        If DateTime.Parse(FechaFin) < DateTime.Parse(ls.Fecha) Then
                            Exit For
                        End If

                        ls.tipo_doc = d1.Rows(i).Item("tipo_doc")
                        ls.tipo_doc_origen = d1.Rows(i).Item("tipo_doc_origen")
                        ls.NumDoc = d1.Rows(i).Item("num_doc")
                        ls.Mov.Cantidad = d1.Rows(i).Item("stock")
                        ls.Mov.ResCli = d1.Rows(i).Item("rescli")
                        ls.Mov.ResPro = d1.Rows(i).Item("respro")
                        ls.Mov.Precio = d1.Rows(i).Item("precio")
                        ls.Mov.importe = d1.Rows(i).Item("importe")
                        ' Line and header discounts are summed into one movement discount.
                        ls.Mov.Descuento = d1.Rows(i).Item("importe_descuento") + _
                                           d1.Rows(i).Item("importe_dto_cab")

                        ls.Mov.Portes = d1.Rows(i).Item("importe_portes")
                        ls.Mov.Piezas = d1.Rows(i).Item("piezas")
                        ls.Mov.ResFab = d1.Rows(i).Item("reservado_fab")
                        ls.Mov.PdteTras = d1.Rows(i).Item("pendiente_tras")

                        ' False, False: no stock row is written and no entry is inserted; only the
                        ' trace rows receive the totals.
                        CalStock(ls, False, False)

                        ' Stores the totals as they stand after this movement on the trace row
                        ' itself, matched by the article key plus oid_ldoc and oid_doc.
                        xSTSQL = "UPDATE " + xTblTraza + " SET "
                        xSTSQL += "stock_afecha        = " & cVt.ToDB(ls.Stock.Stock) & ", "
                        xSTSQL += "stock_reservado_cli = " & cVt.ToDB(ls.Stock.ResCli) & ", "
                        xSTSQL += "stock_reservado_pro = " & cVt.ToDB(ls.Stock.ResPro) & ", "
                        xSTSQL += "stock_reservado_fab = " & cVt.ToDB(ls.Stock.ResFab) & ", "
                        xSTSQL += "stock_pdte_tras     = " & cVt.ToDB(ls.Stock.PdteTras) & ", "
                        xSTSQL += "precio_m_coste      = " & cVt.ToDB(ls.Stock.premed) & " "
                        xSTSQL += "WHERE oid_art       = " & cVt.ToDB(ls.oid_art) & "  "
                        xSTSQL += "AND oid_formafac    = " & cVt.ToDB(ls.oid_ff) & " "
                        xSTSQL += "AND oid_concefac    = " & cVt.ToDB(ls.oid_cf) & " "
                        xSTSQL += "AND oid_almacen     = " & cVt.ToDB(ls.oid_alm) & " "
                        xSTSQL += "AND oid_ldoc        = " & oCone.cVT.ToDB(d1.Rows(i).Item("oid_ldoc")) & " "
                        xSTSQL += "AND oid_doc         = " & oCone.cVT.ToDB(d1.Rows(i).Item("oid_doc")) & "; "

                        UpdateCommand(i) = xSTSQL
                    End If

                Next

                For i = 0 To UpdateCommand.Length - 1
                    oCone.ESql(UpdateCommand(i))
                Next
            End If
            d1 = Nothing
        Next

        dt = Nothing

    End Sub

#End Region

#Region "Recalculo Automático"

    ' Partir de un listado de artículos desde una fecha a otra
    ' Partir del stock vigente de cada uno de los artículos en la tabla de stock
    Function ObtenerTrazabilidad(ByVal tblart As String, ByVal dateini As String, ByVal datefin As String, ByVal oidempresa As Integer) As String

        File.Delete("c:\uno")
        File.Create("c:\uno").Close()


        Dim dt As DataTable
        Dim C_Trz As MyCtrlStock
        Dim oidl As String
        C_Trz = New MyCtrlStock(oCone, oidempresa)
        ' The UUID suffix gives each call its own result table.
        oidl = "mantener._traza" + oCone.AsignarUUID()
        dt = oCone.LDT("select * from " + tblart)

        File.Delete("c:\oidempresa")
        File.Create("c:\oidempresa").Close()

        C_Trz._oidempresa = oidempresa
        ' 1º Crear tablas Temporales
        ' _Articulos_Stock_Temp

        C_Trz.CrearTablaArticulosSeleccionados()
        ' meter los artículos seleccionados
        Dim iArt As Integer
        ' Each row of tblart must provide the four key columns.
        For iArt = 0 To dt.Rows.Count - 1

            C_Trz.InsertarArticuloStock(dt.Rows(iArt).Item("oid_art"), _
                                dt.Rows(iArt).Item("oid_formafac"), _
            dt.Rows(iArt).Item("oid_concefac"), _
            dt.Rows(iArt).Item("oid_almacen"))

        Next

        ' _Traza_Stock_Temp
        C_Trz.GenerarDatosStockTemp(dateini, datefin)
        ' Must follow data generation; 0 means no document is omitted.
        C_Trz.CalcularStockTablaArticulos(datefin, 0)

        oCone.ESql("DROP TABLE IF EXISTS " & oidl)
        ' CREATE ... SELECT copies the helper's trace rows into the new table before the temporary
        ' tables are removed.
        oCone.ESql("CREATE TABLE " & oidl & " SELECT * FROM " & C_Trz._nombreTablaTraza)

        ' Temporary tables go only after the copy; the returned table remains for the caller.
        C_Trz.BorraTablaArticulosSeleccionados()
        C_Trz.BorraTablaTrazabilidad()

        Return oidl
    End Function

#End Region

#Region "Variables Comunes"

#End Region
End Class
