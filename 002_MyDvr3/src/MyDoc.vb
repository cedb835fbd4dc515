''' <summary>
''' Hands out and guards document and entry numbers for a MyDVR connection, using a sysnumerodoc
''' table of reservations stamped with the database connection id. The Pedir methods lock the
''' reservation table together with the numbered table, merge used numbers with reserved ones, and
''' pick either the first free number or the one after the highest. They can reserve that number
''' before unlocking, and LiberaNro deletes a reservation. CtrlSysNro runs first on those paths and
''' removes reservations whose connection no longer appears in SHOW PROCESSLIST. Because UNLOCK
''' TABLES frees every lock the session holds, it is called before a lock is taken, never inside
''' one. FindConta, FindTipoConta and FindDatDoc read single counter, counter-type or document
''' values and return "" when nothing is found.
''' </summary>
Public Class MyDoc

    ''' <summary>
    ''' Connection used for every query and statement; set only by the constructor, so any method
    ''' called on an instance built with Nothing fails on first use.
    ''' </summary>
    Private ocone As MyDVR = Nothing

    Public Sub New(ByRef pCone As MyDVR)
        ocone = pCone
    End Sub

    ''' <summary>
    ''' Deletes the reservation row for this number, counter and channel. It is the counterpart of
    ''' ReservaNro and is reached from BloquearNroDoc when bloqueo is False.
    ''' </summary>
    Public Sub LiberaNro(ByVal Numero As Long, ByVal oid_contador As Long, ByVal xCanal As MyEnums.CanalDoc, Optional ByVal xEmpr As String = "")
        ' An empty xEmpr means the current project's schema prefix; a given prefix is used as is,
        ' with no channel substitution.
        Dim lcEmpr As String = ""
        If xEmpr <> "" Then
            lcEmpr = xEmpr
        Else
            lcEmpr = ocone.aDB.Proyecto
        End If
        ' Errors are swallowed: the caller gets no signal whether the row existed or was deleted.
        Try

            ocone.ESql("LOCK TABLES " & lcEmpr & "sysnumerodoc WRITE")
            ocone.ESql("DELETE FROM " & lcEmpr & "sysnumerodoc" & " WHERE num_doc =" & cVt.ToDB(Numero) & _
                       " AND oid_conta = " & cVt.ToDB(oid_contador) & _
                       " AND canal=" & cVt.ToDB(xCanal))
            ocone.ESql("UNLOCK TABLES")

        Catch ex As Exception
            ' Runs again here so a failed DELETE cannot leave the session holding the write lock.
            ocone.ESql("UNLOCK TABLES")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when this call inserted a reservation row. False means the number was
    ''' already reserved, the lookup returned Nothing, or a statement failed.
    ''' </summary>
    Public Function ReservaNro(ByVal Numero As Long, ByVal oid_contador As Long, ByVal xCanal As MyEnums.CanalDoc, Optional ByVal xEmpr As String = "", Optional ByVal bloqueo As Boolean = True) As Boolean
        Dim Reservado As Boolean = False
        Dim oDt As DataTable
        Dim lcEmpr As String = ""
        If xEmpr <> "" Then
            lcEmpr = xEmpr
        Else
            lcEmpr = ocone.aDB.Proyecto
        End If

        Try

            ' Stale reservations are cleared first so they cannot make a free number look taken.
            ' With bloqueo False the caller holds the lock, which CtrlSysNro's own would drop.
            If bloqueo Then CtrlSysNro(xEmpr)

            If bloqueo Then ocone.ESql("LOCK TABLES " & lcEmpr & "sysnumerodoc WRITE")

            Dim sSql As String = "SELECT num_doc AS n from " & lcEmpr & "sysnumerodoc "
            sSql += " WHERE num_doc = " & cVt.ToDB(Numero)
            sSql += " AND oid_conta = " & cVt.ToDB(oid_contador)
            ' Only export reservations are matched by channel; for any other channel, a
            ' reservation of the same number and counter on any channel counts as taken.
            If xCanal = MyEnums.CanalDoc.Exportacion Then
                sSql += " AND canal = " & cVt.ToDB(xCanal) & " "
            End If
            sSql += " LIMIT 0,1 "
            oDt = ocone.LDT(sSql)
            If Not oDt Is Nothing Then
                If oDt.Rows.Count = 0 Then
                    sSql = "INSERT INTO " & lcEmpr & "sysnumerodoc SET "
                    ' Each row is tagged with the current connection id; CtrlSysNro later deletes
                    ' rows whose id is no longer a live connection, which frees reservations left
                    ' by closed sessions.
                    sSql += "id_conexion = " & cVt.ToDB(ocone.aGetIdConextion())
                    sSql += ", canal     = " & cVt.ToDB(xCanal)
                    sSql += ", oid_conta = " & cVt.ToDB(oid_contador)
                    sSql += ", num_doc   = " & cVt.ToDB(Numero)
                    sSql += ", oid_otros = " & "'0'"
                    sSql += ", oid_user  = " & cVt.ToDB(ocone.cnx.aDatosSession.OidUser)
                    sSql += ", host      = " & cVt.ToDB(ocone.cnx.aDatosCnx.cnx_Host)
                    sSql += ", estado    = " & "'Reserva documento por modificación'"
                    sSql += ", fecha     = " & cVt.ToDBFyH(Date.Today)
                    ocone.ESql(sSql)
                    ' Set after ESql, so an INSERT that throws leaves Reservado False through the
                    ' Catch.
                    Reservado = True
                End If
            End If

        Catch ex As Exception
            Reservado = False
        Finally
            If bloqueo Then ocone.ESql("UNLOCK TABLES")
        End Try
        Return Reservado
    End Function

    ''' <summary>
    ''' Refuses a number already stored in the counter's document table (CtrlContaNro True) and only
    ''' then tries to reserve it. False can mean used or already reserved.
    ''' </summary>
    Public Function ComprobarYReservarNro(ByVal Numero As Long, ByVal oid_contador As Long, ByVal xCanal As MyEnums.CanalDoc) As Boolean
        If CtrlContaNro(Numero, oid_contador, xCanal) Then Return False
        Return ReservaNro(Numero, oid_contador, xCanal)
    End Function

    ''' <summary>
    ''' Gives the next entry number for a journal, starting at 2. The Recupera_Num_Conta session
    ''' flag chooses between filling the first gap and going past the highest number.
    ''' </summary>
    Public Function PedirNroApunte(ByVal xCanal As MyEnums.CanalDoc, ByVal xDiario As String, Optional ByVal Reserva As Boolean = False, Optional ByVal xEmpr As String = "") As Integer
        Dim intOkNum As Integer = 2
        Dim datorecepcion As Integer = intOkNum

        'declaracion de variables
        Dim inicio As Integer = 0
        Dim Dt As DataTable = Nothing

        Try

            ' Runs before this method's own LOCK TABLES, because CtrlSysNro ends with UNLOCK
            ' TABLES and would otherwise drop the locks taken below.
            CtrlSysNro(xEmpr)

            If intOkNum < 0 Then Throw New ExcepcionDoc(ExcepcionDoc.Ex.General, "Error al pedir número")
            inicio = intOkNum

            Dim lcEmpr As String = ""
            ' With a given prefix, export swaps its last character for "Chan.": for example
            ' "empresa." becomes "empresaChan.". Reservations still use the unchanged xEmpr.
            If xEmpr.Trim <> "" Then
                If xCanal = MyEnums.CanalDoc.Exportacion Then
                    lcEmpr = xEmpr.Substring(0, xEmpr.Length - 1) + "Chan."
                Else
                    lcEmpr = xEmpr
                End If
            Else
                If xCanal = MyEnums.CanalDoc.Exportacion Then
                    lcEmpr = ocone.aDB.Canal
                Else
                    lcEmpr = ocone.aDB.Proyecto
                End If
                ' With no prefix given, both tables share the chosen prefix, so the export channel
                ' also keeps its reservations there.
                xEmpr = lcEmpr
            End If

            ' Both tables go in one LOCK TABLES statement, since a second LOCK TABLES would
            ' release the first. The lock spans the read and the reservation made in Finally.
            ocone.ESql(" LOCK TABLES " & xEmpr & "sysnumerodoc WRITE," & lcEmpr & "account_entry WRITE")

            Dim sSql As String = " SELECT note_num AS numero "
            sSql += " FROM " & lcEmpr & "account_entry "
            ' The bound is intOkNum - 1, so only numbers from the starting value (2) upward are
            ' read.
            sSql += " WHERE note_num > " & cVt.ToDB(intOkNum - 1)
            sSql += " AND cod_journal = " & cVt.ToDB(xDiario)
            ' UNION removes duplicates, so a number both used and reserved appears once; this
            ' keeps the primary key set below valid.
            sSql += " UNION "
            sSql += " SELECT num_doc AS numero FROM " & xEmpr & "sysnumerodoc "
            sSql += " WHERE canal = " & cVt.ToDB(xCanal) & " AND oid_conta = -999"
            sSql += " ORDER BY numero"

            Dt = ocone.LDT(sSql)
            If ocone.cnx.aDatosSession.Recupera_Num_Conta = True Then
                ' A sentinel row is added before the key is set; the search below starts at
                ' intOkNum and stops at the first value with no row.
                Dt.Rows.Add().Item("numero") = 2000000000
                Dt.PrimaryKey = New DataColumn() {Dt.Columns("numero")}
                Do
                    ' Gap-filling trace: rows {2, 3, 5} give 2 and 3 found, 4 missing, so 4 is
                    ' returned.
                    If Dt.Rows.Find(intOkNum) Is Nothing Then
                        datorecepcion = intOkNum
                        ' Exit Try skips the rest of the block but still runs Finally, so the
                        ' reservation and unlock happen.
                        Exit Try
                    Else
                        intOkNum = intOkNum + 1
                    End If
                Loop
            Else
                If Not Dt Is Nothing AndAlso Dt.Rows.Count > 0 Then
                    ' Without gap filling, the last row is the highest number because of ORDER BY:
                    ' {2, 3, 5} gives 6. With no rows the result stays at 2.
                    datorecepcion = Dt.Rows(Dt.Rows.Count - 1).Item(0) + 1
                End If
            End If


        Catch ex As Exception
            ' Set to -1 so Finally reserves nothing; the exception is then rethrown and the Return
            ' below is not reached.
            datorecepcion = -1
            Throw
        Finally
            ' Entry-number reservations are stored under oid_conta -999, the value the UNION at
            ' 127 reads back. False stops ReservaNro from issuing its own LOCK or UNLOCK. An error
            ' above reserves nothing and goes on to the caller after the unlock.
            If Reserva = True And datorecepcion > -1 Then ReservaNro(datorecepcion, "-999", xCanal, xEmpr, False)
            ocone.ESql("UNLOCK TABLES")
        End Try
        Return datorecepcion
    End Function

    ''' <summary>
    ''' Returns one column of the counter's svconta row as an Object. It returns "" when the enum
    ''' value is unmapped or no row matches, so callers must check before converting.
    ''' </summary>
    Public Function FindConta(ByVal oid_contador As Integer, ByVal buscar As MyEnums.FindContador, ByVal canal As MyEnums.CanalDoc, Optional ByVal xEmpr As String = "")
        Dim columnaafind As String = ""
        Dim dataconta As New DataTable
        Dim empresa As String = ""

        If xEmpr <> "" Then
            empresa = xEmpr
            ' Export reads the counter from the channel schema, derived the same way as in
            ' PedirNroApunte.
            If canal = MyEnums.CanalDoc.Exportacion Then
                empresa = xEmpr.Substring(0, xEmpr.Length - 1) + "Chan."
            End If
        Else
            empresa = ocone.aDB.Proyecto
            If canal = MyEnums.CanalDoc.Exportacion Then
                empresa = ocone.aDB.Canal
            End If
        End If

        Select Case buscar
            Case MyEnums.FindContador.codigo
                columnaafind = "cod_conta"
            Case MyEnums.FindContador.contador
                columnaafind = "contador"
            Case MyEnums.FindContador.oidtipocon
                columnaafind = "oid_tipocon"
            Case MyEnums.FindContador.oidserie
                columnaafind = "oid_serie"
            Case MyEnums.FindContador.numinicio
                columnaafind = "numero"
            Case MyEnums.FindContador.tipo
                columnaafind = "tipo"
            Case MyEnums.FindContador.oidimpuesto
                columnaafind = "oid_imp"
            Case MyEnums.FindContador.factrectificativa
                columnaafind = "fact_rectificativa"
            Case MyEnums.FindContador.clavelibro
                columnaafind = "clave_libro"
        End Select
        If columnaafind <> "" Then
            dataconta = ocone.LDT("SELECT " & columnaafind & " FROM " & empresa & "svconta WHERE oid_conta=" & cVt.ToDB(oid_contador))
            If Not dataconta Is Nothing AndAlso dataconta.Rows.Count > 0 Then
                Return dataconta.Rows(0).Item(0)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup pattern as FindConta, but counter types always come from the common schema and
    ''' do not depend on channel or company.
    ''' </summary>
    Public Function FindTipoConta(ByVal oid_tipocon As Integer, ByVal buscar As MyEnums.FindTipoContador)
        Dim columnaafind As String = ""
        Dim dataconta As New DataTable
        Select Case buscar
            Case MyEnums.FindTipoContador.codigo
                columnaafind = "cod_tipocon"
            Case MyEnums.FindTipoContador.tipo_contador
                columnaafind = "tipo_contador"
            Case MyEnums.FindTipoContador.tabla
                columnaafind = "tabla"
            Case MyEnums.FindTipoContador.columna_numero
                columnaafind = "col_tabla"
            Case MyEnums.FindTipoContador.permite_intracom
                columnaafind = "permite_intracom"
            Case MyEnums.FindTipoContador.permite_contrap
                columnaafind = "permite_contra"
            Case MyEnums.FindTipoContador.permite_secanal
                columnaafind = "permite_analitica"
            Case MyEnums.FindTipoContador.permite_canal
                columnaafind = "permite_canal"
            Case MyEnums.FindTipoContador.permite_serie_doc
                columnaafind = "permite_serie_doc"
            Case MyEnums.FindTipoContador.tipo
                columnaafind = "tipo"
            Case MyEnums.FindTipoContador.letra_doc
                columnaafind = "tipo_doc"
        End Select

        If columnaafind <> "" Then
            dataconta = ocone.LDT("SELECT " & columnaafind & " FROM " & ocone.aDB.DraritecComun & "svtipocon WHERE oid_tipocon =" & cVt.ToDB(oid_tipocon))
            If Not dataconta Is Nothing AndAlso dataconta.Rows.Count > 0 Then
                Return dataconta.Rows(0).Item(0)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns one value about a document from svdoc or related tables, reading the export schema
    ''' when c is Exportacion. It returns "" when nothing matches.
    ''' </summary>
    Public Function FindDatDoc(ByVal oid_doc As Integer, ByVal buscar As MyEnums.FindDoc, Optional ByVal c As MyEnums.CanalDoc = MyEnums.CanalDoc.Normal)
        Dim Columnafind As String = ""
        Dim empresadoc As String = ocone.aDB.Proyecto
        Dim tablasentest As String = ""
        Dim queactivarciuentas As String = ""
        Dim oSponerc As DataTable = Nothing
        Dim LQuery As String = ""
        Dim Where As String = ""
        Dim porremesar As String
        Dim porrem As Double = 0
        If c = MyEnums.CanalDoc.Exportacion Then empresadoc = ocone.aDB.Canal
        Select Case buscar
            Case MyEnums.FindDoc.OIDCuenta
                tablasentest = "svdoc"
                Columnafind = "svdoc.oid_cue"
                Where = "oid_doc = " & cVt.ToDB(oid_doc)
            Case MyEnums.FindDoc.NumeroDoc
                tablasentest = "svdoc"
                Columnafind = "svdoc.num_doc"
                Where = "oid_doc = " & cVt.ToDB(oid_doc)
            Case MyEnums.FindDoc.FechaDoc
                tablasentest = "svdoc"
                Columnafind = "svdoc.fecha_doc"
                Where = "oid_doc = " & cVt.ToDB(oid_doc)
            Case MyEnums.FindDoc.TipoDoc
                tablasentest = "svdoc"
                Columnafind = "svdoc.tipo_doc"
                Where = "oid_doc = " & cVt.ToDB(oid_doc)
            Case MyEnums.FindDoc.DescripTransporte
                tablasentest = "svdoc"
                Columnafind = "svdoc.descrip_trans"
                Where = "oid_doc = " & cVt.ToDB(oid_doc)
            Case MyEnums.FindDoc.TotalDescuentosCab
                tablasentest = "svdoc"
                ' One aggregated value: the four header discount columns added together for the
                ' document.
                Columnafind = "SUM(svdoc.dto_especial + svdoc.dto_pronto_pago + svdoc.rappel + svdoc.otros_descuentos) AS TotalDesCab"
                Where = "oid_doc = " & cVt.ToDB(oid_doc)

            Case MyEnums.FindDoc.CobradoDoc
                ' First of two sums for CobradoDoc: amounts not in a remittance (oid_rem <= 0)
                ' whose effect has cobro_pago N or O, excluding linked rows (oid_enlace <= 0).
                porremesar = "SELECT SUM(Importe) AS compensado "
                porremesar += "FROM " & empresadoc & "svpre," & empresadoc & "svefe "
                porremesar += "WHERE svpre.oid_doc = " & cVt.ToDB(oid_doc) & " "
                porremesar += "AND svpre.oid_efe = svefe.oid_efe "
                porremesar += "AND svpre.oid_rem <= 0 "
                porremesar += "AND svefe.cobro_pago IN ('N','O') "
                porremesar += "AND svpre.oid_enlace <= 0 "
                porremesar += "GROUP BY svpre.oid_doc "
                oSponerc = ocone.LDT(porremesar)
                tablasentest = "svpre"
                Columnafind = "SUM(Importe) AS Remesado"
                ' The main query then sums remitted amounts (oid_rem > 0), with the same exclusion
                ' of linked rows; GROUP BY is appended after the WHERE text.
                Where = "svpre.oid_doc = " & cVt.ToDB(oid_doc) & " AND svpre.oid_rem > 0 AND svpre.oid_enlace <= 0 GROUP BY svpre.oid_doc"

            Case MyEnums.FindDoc.EstadoDocumento
                tablasentest = "svdoc"
                queactivarciuentas = "svestadosdoc"
                Columnafind = "svestadosdoc.estado"
                Where = "oid_doc = " & cVt.ToDB(oid_doc) & " and svdoc.oid_estado = svestadosdoc.oid_estado"


        End Select

        If Columnafind <> "" Then
            Dim dataconta As DataTable
            If buscar = MyEnums.FindDoc.EstadoDocumento Then
                ' Document states live in the common schema, so that table takes the DraritecComun
                ' prefix, not the company one.
                LQuery = "SELECT " & Columnafind & " FROM " & empresadoc & tablasentest & ", " & ocone.aDB.DraritecComun & queactivarciuentas & " WHERE " & Where
            Else
                LQuery = "SELECT " & Columnafind & " FROM " & empresadoc & tablasentest & " WHERE " & Where

            End If
            dataconta = ocone.LDT(LQuery)
            ' CobradoDoc combines both sums: remitted 100 plus not-remitted 30 gives 130. If only
            ' one query has a row, that sum alone is returned; if neither has one, "".
            If buscar = MyEnums.FindDoc.CobradoDoc Then
                If Not dataconta Is Nothing AndAlso dataconta.Rows.Count > 0 Then
                    If Not oSponerc Is Nothing AndAlso oSponerc.Rows.Count > 0 Then
                        porrem = dataconta.Rows(0).Item(0) + oSponerc.Rows(0).Item(0)
                        Return porrem
                    Else
                        Return dataconta.Rows(0).Item(0)
                    End If
                Else
                    If Not oSponerc Is Nothing AndAlso oSponerc.Rows.Count > 0 Then
                        Return oSponerc.Rows(0).Item(0)
                    End If
                End If
            Else
                If Not dataconta Is Nothing AndAlso dataconta.Rows.Count > 0 Then
                    Return dataconta.Rows(0).Item(0)
                End If
            End If

        End If
        Return ""
    End Function

    '************************** PROTEGIDAS *******************************************************
    Protected Sub BloquearNroDoc(ByVal Numero As Long, ByVal oid_contador As Long, ByVal xCanal As MyEnums.CanalDoc, Optional ByVal bloqueo As Boolean = True)
        Try
            ' Numbers below 1 are refused before any reservation is touched.
            If Numero < 1 Then Throw New ExcepcionDoc(ExcepcionDoc.Ex.General, "No existe número de documento")
            If bloqueo Then
                ' bloqueo True reserves the number and fails if ReservaNro did not insert; False
                ' releases it through LiberaNro.
                If Not ReservaNro(Numero, oid_contador, xCanal) Then Throw New ExcepcionDoc(ExcepcionDoc.Ex.General, "Número reservado")
            Else
                LiberaNro(Numero, oid_contador, xCanal)
            End If

        Catch ex As Exception
            ' Any failure, including the checks above (a number ReservaNro did not reserve), reaches
            ' the caller as this generic error.
            Throw New ExcepcionDoc(ExcepcionDoc.Ex.General, "Error al bloquear documento")
        End Try
    End Sub

    '06-07-2012 NUEVO y Eliminación de reservas de conexiones finalizadas.
    Protected Sub CtrlSysNro(Optional ByVal xEmpr As String = "")
        ' The process list is read before the lock; its id column is matched against the
        ' id_conexion values stored in reservations.
        Dim oDatosConexionesPosgres As DataTable = ocone.LDT("SHOW PROCESSLIST")
        Dim Resp() As DataRow, oConx As DataTable
        Dim idconex As Long
        Dim lcEmpr As String = ""
        If xEmpr <> "" Then
            lcEmpr = xEmpr
        Else
            lcEmpr = ocone.aDB.Proyecto
        End If
        Try
            'Entrada de documentos Prepara
            ocone.ESql("LOCK TABLES " & lcEmpr & "sysnumerodoc WRITE")
            oConx = ocone.LDT("SELECT id_conexion FROM " & lcEmpr & "sysnumerodoc GROUP BY id_conexion ")
            For i As Short = 0 To oConx.Rows.Count - 1
                idconex = oConx.Rows(i).Item("id_conexion")
                Resp = oDatosConexionesPosgres.Select("id=" & cVt.ToDB(idconex))
                ' No live connection has this id, so its reservations are deleted, but only rows
                ' with tipo_conexion 0.
                If Resp.Length = 0 Then
                    ocone.ESql("DELETE FROM " & lcEmpr & "sysnumerodoc WHERE id_conexion=" & cVt.ToDB(idconex) & " AND tipo_conexion = " & cVt.ToDB(0))
                End If
            Next
        Catch ex As Exception
        Finally
            ocone.ESql("UNLOCK TABLES")
        End Try
    End Sub

    ''' <summary>
    ''' Generic form of PedirNroApunte: it starts at the counter's configured start number and reads
    ''' Campo from Tabla plus reservations for the same counter and channel.
    ''' </summary>
    Protected Function PedirNroGenerico(ByVal oid_contador As Integer, ByVal xCanal As MyEnums.CanalDoc, ByVal Tabla As String, ByVal Campo As String, Optional ByVal Reserva As Boolean = False, Optional ByVal xEmpr As String = "") As Integer

        Dim numInicio As Object = FindConta(oid_contador, MyEnums.FindContador.numinicio, xCanal, xEmpr)     'Chequeo si es el primer numero (contador = todos los numeros)
        ' An unknown counter gives "" (no start number): -1, which the check below refuses.
        Dim intOkNum As Integer = If(IsNumeric(numInicio), CInt(numInicio), -1)
        Dim datorecepcion As Integer = intOkNum

        'declaracion de variables
        Dim inicio As Integer = 0
        Dim Dt As DataTable

        Try

            ' Like PedirNroApunte, this must run before LOCK TABLES, because its UNLOCK would
            ' release this method's locks.
            CtrlSysNro(xEmpr)

            If intOkNum < 0 Then Throw New ExcepcionDoc(ExcepcionDoc.Ex.General, "Error al pedir número")
            inicio = intOkNum

            Dim lcEmpr As String = ""
            If xEmpr.Trim <> "" Then
                If xCanal = MyEnums.CanalDoc.Exportacion Then
                    lcEmpr = xEmpr.Substring(0, xEmpr.Length - 1) + "Chan."
                Else
                    lcEmpr = xEmpr
                End If
            Else
                If xCanal = MyEnums.CanalDoc.Exportacion Then
                    lcEmpr = ocone.aDB.Canal
                Else
                    lcEmpr = ocone.aDB.Proyecto
                End If
                xEmpr = lcEmpr
            End If

            ocone.ESql(" LOCK TABLES " & xEmpr & "sysnumerodoc WRITE," & lcEmpr & Tabla & " WRITE")

            Dim sSql As String = " SELECT " & Campo & " AS numero "
            sSql += " FROM " & lcEmpr & Tabla
            sSql += " WHERE " & Campo & " > " & cVt.ToDB(intOkNum - 1)
            ' Only numbers of this counter count as used, so counters sharing a table number
            ' independently.
            sSql += " AND oid_conta = " & cVt.ToDB(oid_contador)
            sSql += " UNION "
            sSql += " SELECT num_doc AS numero FROM " & xEmpr & "sysnumerodoc "
            sSql += " WHERE canal = " & cVt.ToDB(xCanal) & " AND oid_conta = " & cVt.ToDB(oid_contador)
            sSql += " ORDER BY numero"

            Dt = ocone.LDT(sSql)
            If ocone.cnx.aDatosSession.Recupera_Num_Conta = True Then
                Dt.Rows.Add().Item("numero") = 2000000000
                Dt.PrimaryKey = New DataColumn() {Dt.Columns("numero")}
                ' Trace with start 100 and rows {100, 101, 103}: gap filling returns 102, the
                ' other branch returns 104, and no rows return 100.
                Do
                    If Dt.Rows.Find(intOkNum) Is Nothing Then
                        datorecepcion = intOkNum
                        Exit Try
                    Else
                        intOkNum = intOkNum + 1
                    End If
                Loop
            Else
                If Not Dt Is Nothing AndAlso Dt.Rows.Count > 0 Then
                    datorecepcion = Dt.Rows(Dt.Rows.Count - 1).Item(0) + 1
                End If
            End If


        Catch ex As Exception
            datorecepcion = -1
            Throw
        Finally
            ' False stops ReservaNro from locking again. After an error, such as the ExcepcionDoc
            ' of a negative start number, nothing is reserved; it goes on to the caller after the
            ' unlock.
            If Reserva = True And datorecepcion > -1 Then ReservaNro(datorecepcion, oid_contador, xCanal, xEmpr, False)
            ocone.ESql("UNLOCK TABLES")
        End Try
        Return datorecepcion
    End Function

    ''' <summary>
    ''' True when Numero already exists for this counter in the table and column named by its
    ''' counter type; the export channel reads the channel schema.
    ''' </summary>
    Protected Function CtrlContaNro(ByVal Numero As Integer, ByVal oid_contador As Long, ByVal xCanal As MyEnums.CanalDoc) As Boolean
        Dim oidtipocon As Integer = FindConta(oid_contador, MyEnums.FindContador.oidtipocon, xCanal)
        Dim tabla As String = FindTipoConta(oidtipocon, MyEnums.FindTipoContador.tabla)
        Dim campo As String = FindTipoConta(oidtipocon, MyEnums.FindTipoContador.columna_numero)

        Dim empresadoc = ocone.aDB.Proyecto
        If xCanal = MyEnums.CanalDoc.Exportacion Then empresadoc = ocone.aDB.Canal

        Dim Dx As DataTable = ocone.LDT("SELECT " & campo & " FROM " & empresadoc & tabla & _
            " WHERE oid_conta = " & oid_contador & " AND " & campo & " = " & Numero)
        If Dx Is Nothing OrElse Dx.Rows.Count <= 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Gives the integer value of a TipoDoc enum value and -1 for anything else, including Nothing.
    ''' </summary>
    Public Shared Function ToOidTDoc(ByVal t As Object) As Integer
        If TypeOf (t) Is MyEnums.TipoDoc Then Return Convert.ToInt32(t)
        Return -1
    End Function

    ' ****************** PUBLICO 2014
    Public Function FindNumConta(ByVal oid_conta As Integer, ByVal canal As MyEnums.CanalDoc) As Integer
        Dim xoid_tcont As Integer = Me.FindConta(oid_conta, MyEnums.FindContador.oidtipocon, canal)
        Dim xTabla As String = Me.FindTipoConta(xoid_tcont, MyEnums.FindTipoContador.tabla)
        Dim xCampo As String = Me.FindTipoConta(xoid_tcont, MyEnums.FindTipoContador.columna_numero)

        Return Me.PedirYReservarNro(oid_conta, canal, xTabla, xCampo)
    End Function

    ''' <summary>
    ''' Always reserves the number it returns, inside the same lock as the search.
    ''' </summary>
    Public Function PedirYReservarNro(ByVal oid_contador As Long, ByVal xCanal As MyEnums.CanalDoc, ByVal xTabla As String, ByVal xCampo As String, Optional ByVal xEmpr As String = "") As Integer
        Return Me.PedirNroGenerico(oid_contador, xCanal, xTabla, xCampo, True, xEmpr)
    End Function

    ''' <summary>
    ''' Next svdoc num_doc for the counter, not reserved, so a concurrent caller can receive the
    ''' same number until one reserves or saves it.
    ''' </summary>
    Public Function PedirNro(ByVal oid_contador As Long, ByVal xCanal As MyEnums.CanalDoc) As Integer
        Return Me.PedirNroGenerico(oid_contador, xCanal, "svdoc", "num_doc")
    End Function


End Class

''' <summary>
''' Exception thrown by MyDoc for numbering and lookup failures; the message passed in becomes the
''' exception message.
''' </summary>
Public Class ExcepcionDoc
    Inherits Exception
    Public Enum Ex
        Query
        General
        DataSet
        DataGridView
    End Enum
    Sub New(ByVal Tipo As Ex, ByVal err As String)
        MyBase.New(err)
    End Sub
End Class
