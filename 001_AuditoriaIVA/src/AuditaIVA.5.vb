' Validates the form's settings for new VAT taxes at three rates (general, reduced, super reduced)
' on one side, either repercutido or soportado, before they are created. It returns the first
' Spanish error message it meets, or an empty string when every ticked rate passes. Each ticked
' rate runs the same sequence: two positive-percentage checks, resolution of the IVA and surcharge
' account OIDs, a search for an existing tax with the same rate and surcharge, a required
' description, and a same-description lookup. Results are written to form-level fields rather than
' returned: account OIDs (xOIDCta*), tax line OIDs (xOIDLinIva*) and tax OIDs (xOIDIVAGeneral,
' xOIDIVAReducido, xOIDIVASReducido). All queries are SQL text run through oCone.LDT against the
' shared dticomun tables and a per-company schema named EMP followed by xOIDEmpActual.
Imports MyDvr3

Partial Public Class AuditaIVA
    Inherits Form

    ''' <summary>
    ''' EsSoportado selects the side. False reads the Cli/Rep controls and filters svimp by oid_timp
    ''' 539; True reads the Pro/Sop controls and filters by 538. The other side's controls are never
    ''' read. Any non-empty return value is a user-facing message, and all later checks are skipped.
    ''' A rate whose box is unticked keeps its line OIDs at 0, because they are reset at the start
    ''' of every call.
    ''' </summary>
    Private Function ValidarGrabacionIVA(ByVal EsSoportado As Boolean) As String
        ' These three tables are reused by every rate block. Each is set to Nothing after use, so
        ' a later block never reads rows left over from an earlier query.
        Dim dtsNIva As DataTable = Nothing
        Dim dtsImpuesto As DataTable = Nothing
        Dim dtsImpLin As DataTable = Nothing
        ' xCadena is both the result and a flag. It stays empty unless a check fails, and the
        ' same-description steps test its length to decide whether to return.
        Dim xCadena As String = ""
        ' A value above 0 means a tax with the block's fixed factor was found, and its linked
        ' accounts should be used. A value of 0 makes the block use the side's default account.
        Dim xOIDSubTipoImp As Integer = 0
        ' Receives the account code cut from a combo item, before that code is looked up in the
        ' company's svcue table.
        Dim xTodo As String = ""
        ' Line OIDs start at 0 on every call. Later, both OIDs of a rate being at least 1 means an
        ' existing tax matched the entered rate and surcharge, and the code tests this to choose
        ' between the "already registered" path and the description path.
        xOIDLinIvaG = 0 : xOIDLinIvaReG = 0
        xOIDLinIvaR = 0 : xOIDLinIvaReR = 0
        xOIDLinIvaSR = 0 : xOIDLinIvaReSR = 0
        ' Default account OIDs come before any lookup: 601 for every soportado account and 603 for
        ' every repercutido one. Any account lookup that finds no row leaves this default in place
        ' without an error.
        If EsSoportado = True Then
            xOIDCtaIVAG = 601 : xOIDCtaRecG = 601
            xOIDCtaIVAR = 601 : xOIDCtaRecR = 601
            xOIDCtaIVASR = 601 : xOIDCtaRecSR = 601
        Else
            xOIDCtaIVAG = 603 : xOIDCtaRecG = 603
            xOIDCtaIVAR = 603 : xOIDCtaRecR = 603
            xOIDCtaIVASR = 603 : xOIDCtaRecSR = 603
        End If
        'Compruebo si hay empresa por defecto.
        If cboEmpImp.Text = "" Then
            xCadena = "Seleccione una empresa para generar los nuevos impuestos."
            Return xCadena
        End If

        'Validaciones ----------------------------------------------------------------------
        If EsSoportado = False Then
            If chkIVAGeneralCli.Checked = True Then
                'Compruebo si el porcentaje de IVA general es mayor que cero.
                If xNum(txtPorIVAGeneralCli.Text) <= 0 Then
                    xCadena = "El porcentaje de IVA general repercutido no puede ser menor o igual a cero."
                    txtIVAGeneralRep.Focus()
                    Return xCadena
                End If
                'Compruebo si el porcentaje del Recargo general es mayor que cero.
                If xNum(txtRecargoGralCli.Text) <= 0 Then
                    xCadena = "El porcentaje recargo de equivalencia del IVA general repercutido" + Environment.NewLine + "no puede ser menor o igual a cero."
                    txtRecargoGralCli.Focus()
                    Return xCadena
                End If

                'Compruebo las cuentas y subcuentas.
                If chkCtaGRepercutido.Checked = True Then
                    sSql = "SELECT svlimp.oid_imp "
                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                    sSql += "WHERE svlimp.factor = '18' "
                    sSql += "AND svlimp.oid_imp = svimp.oid_imp "
                    sSql += "AND svlimp.recargo = '0' "
                    sSql += "AND svimp.oid_timp = '539' "
                    ' Only the first matching row's oid_imp is used. If several taxes share the
                    ' factor '18' base line, the rest are ignored.
                    dtsImpuesto = oCone.LDT(sSql)
                    If dtsImpuesto IsNot Nothing Then
                        If dtsImpuesto.Rows.Count > 0 Then
                            xOIDSubTipoImp = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                        End If
                    End If
                    dtsImpuesto = Nothing
                    ' The found tax's lines are joined to the company's svlicu links, and each row
                    ' is sorted by its recargo text. A row whose recargo is exactly "0" sets the
                    ' IVA account; any other value sets the surcharge account. If two rows fall on
                    ' the same side, the later one overwrites the earlier.
                    If xOIDSubTipoImp > 0 Then
                        sSql = "SELECT svlimp.recargo, svlicu.oid_cue "
                        ' The company schema name is built by concatenation. For example,
                        ' xOIDEmpActual = 12 gives EMP12.svlicu, while svlimp always comes from
                        ' dticomun.
                        sSql += "FROM dticomun.svlimp, EMP" + Convert.ToString(xOIDEmpActual) + ".svlicu "
                        sSql += "WHERE svlimp.oid_imp = " + cVt.ToDB(xOIDSubTipoImp) + " "
                        sSql += "AND svlicu.oid_limp = svlimp.oid_limp "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing AndAlso dtsImpuesto.Rows.Count > 0 Then
                            For Each drwImp As DataRow In dtsImpuesto.Rows
                                If drwImp("recargo").ToString = "0" Then
                                    xOIDCtaIVAG = CInt(drwImp("oid_cue").ToString)
                                Else
                                    xOIDCtaRecG = CInt(drwImp("oid_cue").ToString)
                                End If
                            Next
                        Else
                            xOIDCtaIVAG = 603 : xOIDCtaRecG = 603
                        End If
                        dtsImpuesto = Nothing
                    Else
                        ' No tax with factor '18' was found, so the same 603 fallback applies as
                        ' when links are missing.
                        xOIDCtaIVAG = 603 : xOIDCtaRecG = 603
                    End If
                Else
                    ' Convert.ToString turns an unselected combo (Nothing) into an empty string.
                    ' An empty combo therefore reaches the error branch instead of throwing on
                    ' ToString.
                    If Convert.ToString(cboCtaIVAGRepercutido.SelectedItem).Trim <> "" Then
                        ' Only the first xLenCuenta characters of the trimmed item text are used
                        ' as the account code. For example, with xLenCuenta 4 the item "1234
                        ' Cuenta" gives "1234". Left returns the whole text when it is shorter.
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVAGRepercutido.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        ' If the code has no svcue row, xOIDCtaIVAG keeps the 603 set at the
                        ' start, and the block continues without a message.
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaIVAG = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al IVA General."
                        cboCtaIVAGRepercutido.Focus()
                        Return xCadena
                    End If

                    ' The surcharge account follows the same rules. It is read only after the IVA
                    ' combo passed, because an empty IVA combo returns first.
                    If Convert.ToString(cboCtaIVAGRERepercutido.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVAGRERepercutido.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaRecG = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al Rec. equivalencia General."
                        cboCtaIVAGRERepercutido.Focus()
                        Return xCadena
                    End If
                End If

                'Compruebo si ya existe un IVA general.
                sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                sSql += "FROM dticomun.svlimp, dticomun.svimp "
                sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVAGeneralCli.Text) + " "
                sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                sSql += "AND svlimp.recargo = '0' "
                sSql += "AND svimp.oid_timp = '539' "
                dtsImpuesto = oCone.LDT(sSql)
                If dtsImpuesto IsNot Nothing Then
                    If dtsImpuesto.Rows.Count > 0 Then
                        ' Only the first tax found by rate is tried. It counts as existing only if
                        ' it also has a surcharge line (recargo not '0') whose factor equals the
                        ' entered surcharge. If that first tax has no such line, no other tax with
                        ' the same rate is considered.
                        sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                        sSql += "FROM dticomun.svlimp, dticomun.svimp "
                        sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoGralCli.Text)) + " "
                        sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsImpuesto.Rows(0)("oid_imp").ToString) + " "
                        sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                        sSql += "AND svlimp.recargo <> '0' "
                        sSql += "AND svimp.oid_timp = '539' "
                        dtsImpLin = oCone.LDT(sSql)
                        If dtsImpLin IsNot Nothing Then
                            If dtsImpLin.Rows.Count > 0 Then
                                ' Both lines matched, so the tax OID and the two line OIDs are
                                ' stored. This later sends the block to the "already dado de alta"
                                ' message instead of the description lookup.
                                xOIDIVAGeneral = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                xOIDLinIvaG = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                xOIDLinIvaReG = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                            End If
                        End If
                        dtsImpLin = Nothing
                    End If
                End If
                dtsImpuesto = Nothing

                'Compruebo las descripciones de los impuesto.
                If txtIVAGeneralRep.Text.Trim.Length = 0 Then
                    xCadena = "Introduzca una descripcion para el nuevo IVA general repercutido."
                    txtIVAGeneralRep.Focus()
                    Return xCadena
                End If

                ' This runs only when the rate search left a line OID below 1. A tax with the same
                ' trimmed description in type 539 is then looked up, and if its own lines match
                ' the entered rate and surcharge, its OIDs are stored and this rate passes.
                If xOIDLinIvaG < 1 Or xOIDLinIvaReG < 1 Then
                    sSql = "SELECT svimp.oid_imp, svimp.impuesto "
                    sSql += "FROM dticomun.svimp "
                    sSql += "WHERE svimp.impuesto = " & cVt.ToDB(txtIVAGeneralRep.Text.Trim) & " "
                    sSql += "AND svimp.oid_timp = '539' "
                    dtsNIva = oCone.LDT(sSql)
                    If dtsNIva IsNot Nothing Then
                        If dtsNIva.Rows.Count > 0 Then
                            ' The base line is looked for only inside the described tax, by its
                            ' oid_imp, with the entered general rate and recargo '0'.
                            sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                            sSql += "FROM dticomun.svlimp, dticomun.svimp "
                            sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVAGeneralCli.Text) + " "
                            sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                            sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                            sSql += "AND svlimp.recargo = '0' "
                            sSql += "AND svimp.oid_timp = '539' "
                            dtsImpuesto = oCone.LDT(sSql)
                            If dtsImpuesto IsNot Nothing Then
                                If dtsImpuesto.Rows.Count > 0 Then
                                    ' The surcharge line must belong to the same described tax and
                                    ' carry the entered surcharge as a Double. Only then are all
                                    ' three OIDs replaced.
                                    sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                                    sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoGralCli.Text)) + " "
                                    sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                                    sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                                    sSql += "AND svlimp.recargo <> '0' "
                                    sSql += "AND svimp.oid_timp = '539' "
                                    dtsImpLin = oCone.LDT(sSql)
                                    If dtsImpLin IsNot Nothing Then
                                        If dtsImpLin.Rows.Count > 0 Then
                                            ' The tax OID comes from the base-line query, while
                                            ' the surcharge line OID comes from dtsImpLin. This
                                            ' keeps the pair tied to one oid_imp.
                                            xOIDIVAGeneral = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                            xOIDLinIvaG = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                            xOIDLinIvaReG = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                                        End If
                                    End If
                                    dtsImpLin = Nothing

                                    ' In this block, the clash message is set only inside the
                                    ' branch where the described tax has a base line at the
                                    ' entered rate. For example, if the described tax has a base
                                    ' line at 10 and the user enters 21, no row comes back,
                                    ' xCadena stays empty, and the rate passes with its line OIDs
                                    ' still 0.
                                    If (xOIDLinIvaG < 1 Or xOIDLinIvaReG < 1) Then
                                        xCadena = "Ya existe un IVA repercutido con la misma descripción."
                                    End If
                                End If
                            End If
                            dtsImpuesto = Nothing
                        End If
                    End If
                    dtsNIva = Nothing
                    ' This returns only if the description step produced a message. Otherwise the
                    ' method goes on to the reduced block with the general OIDs as set above.
                    If xCadena.Length > 0 Then
                        txtIVAGeneralRep.Focus()
                        Return xCadena
                    End If
                Else
                    xCadena = "El IVA general repercutido ya esta dado de alta."
                    txtIVAGeneralRep.Focus()
                    Return xCadena
                End If
            End If

            ' Reduced rate, repercutido. The order matches the general block, but it uses
            ' txtPorIVAReducidoCli, txtRecargoReducidoCli and the R fields (xOIDCtaIVAR,
            ' xOIDCtaRecR, xOIDLinIvaR, xOIDLinIvaReR).
            If chkIVAReducidoCli.Checked = True Then
                'Compruebo si el porcentaje de IVA reducido es mayor que cero.
                If xNum(txtPorIVAReducidoCli.Text) <= 0 Then
                    xCadena = "El porcentaje de IVA reducido repercutido no puede ser menor o igual a cero."
                    txtIVAReducidoRep.Focus()
                    Return xCadena
                End If
                'Compruebo si el porcentaje del Recargo reducido es mayor que cero.
                If xNum(txtRecargoReducidoCli.Text) <= 0 Then
                    xCadena = "El porcentaje recargo de equivalencia del IVA reducido repercutido" + Environment.NewLine + "no puede ser menor o igual a cero."
                    txtRecargoReducidoCli.Focus()
                    Return xCadena
                End If

                'Compruebo las cuentas y subcuentas.
                If chkCtaRRepercutido.Checked = True Then
                    sSql = "SELECT svlimp.oid_imp "
                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                    sSql += "WHERE svlimp.factor = '8' "
                    sSql += "AND svlimp.oid_imp = svimp.oid_imp "
                    sSql += "AND svlimp.recargo = '0' "
                    sSql += "AND svimp.oid_timp = '539' "
                    dtsImpuesto = oCone.LDT(sSql)
                    If dtsImpuesto IsNot Nothing Then
                        If dtsImpuesto.Rows.Count > 0 Then
                            ' xOIDSubTipoImp is written only when a row comes back here. The > 0
                            ' test below decides between linked accounts and the 603 default.
                            xOIDSubTipoImp = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                        End If
                    End If
                    dtsImpuesto = Nothing
                    If xOIDSubTipoImp > 0 Then
                        sSql = "SELECT svlimp.recargo, svlicu.oid_cue "
                        sSql += "FROM dticomun.svlimp, EMP" + Convert.ToString(xOIDEmpActual) + ".svlicu "
                        sSql += "WHERE svlimp.oid_imp = " + cVt.ToDB(xOIDSubTipoImp) + " "
                        sSql += "AND svlicu.oid_limp = svlimp.oid_limp "
                        dtsImpuesto = oCone.LDT(sSql)
                        ' Rows with recargo "0" set xOIDCtaIVAR and all others set xOIDCtaRecR. An
                        ' empty join sends both back to 603.
                        If dtsImpuesto IsNot Nothing AndAlso dtsImpuesto.Rows.Count > 0 Then
                            For Each drwImp As DataRow In dtsImpuesto.Rows
                                If drwImp("recargo").ToString = "0" Then
                                    xOIDCtaIVAR = CInt(drwImp("oid_cue").ToString)
                                Else
                                    xOIDCtaRecR = CInt(drwImp("oid_cue").ToString)
                                End If
                            Next
                        Else
                            xOIDCtaIVAR = 603 : xOIDCtaRecR = 603
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xOIDCtaIVAR = 603 : xOIDCtaRecR = 603
                    End If
                Else
                    ' With the box unticked, the reduced IVA account comes from its combo. An
                    ' unknown code silently keeps 603, and an empty combo returns a message.
                    If Convert.ToString(cboCtaIVARRepercutido.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVARRepercutido.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaIVAR = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al IVA Reducido."
                        cboCtaIVARRepercutido.Focus()
                        Return xCadena
                    End If

                    ' Same rule for the reduced surcharge account. This combo is read only after
                    ' the reduced IVA combo had a selection.
                    If Convert.ToString(cboCtaIVARReRepercutido.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVARReRepercutido.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaRecR = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al Rec. equivalencia reducido."
                        cboCtaIVARReRepercutido.Focus()
                        Return xCadena
                    End If
                End If

                'Compruebo si ya existe un IVA reducido.
                sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                sSql += "FROM dticomun.svlimp, dticomun.svimp "
                sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVAReducidoCli.Text) + " "
                sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                sSql += "AND svlimp.recargo = '0' "
                sSql += "AND svimp.oid_timp = '539' "
                dtsImpuesto = oCone.LDT(sSql)
                If dtsImpuesto IsNot Nothing Then
                    If dtsImpuesto.Rows.Count > 0 Then
                        sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                        sSql += "FROM dticomun.svlimp, dticomun.svimp "
                        sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoReducidoCli.Text)) + " "
                        sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsImpuesto.Rows(0)("oid_imp").ToString) + " "
                        sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                        sSql += "AND svlimp.recargo <> '0' "
                        sSql += "AND svimp.oid_timp = '539' "
                        dtsImpLin = oCone.LDT(sSql)
                        If dtsImpLin IsNot Nothing Then
                            If dtsImpLin.Rows.Count > 0 Then
                                ' A full match stores the reduced tax and line OIDs, so the block
                                ' later ends in the "ya esta dado de alta" message.
                                xOIDIVAReducido = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                xOIDLinIvaR = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                xOIDLinIvaReR = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                            End If
                        End If
                        dtsImpLin = Nothing
                    End If
                End If
                dtsImpuesto = Nothing

                'Compruebo las descripciones de los impuesto.
                If txtIVAReducidoRep.Text.Trim.Length = 0 Then
                    xCadena = "Introduzca una descripcion para el nuevo IVA reducido repercutido (clientes)."
                    txtIVAReducidoRep.Focus()
                    Return xCadena
                End If

                ' Only when the rate pair did not fully match is a same-description tax of type
                ' 539 searched; a full match of its lines lets the rate pass with those OIDs.
                If xOIDLinIvaR < 1 Or xOIDLinIvaReR < 1 Then
                    sSql = "SELECT svimp.oid_imp, svimp.impuesto "
                    sSql += "FROM dticomun.svimp "
                    sSql += "WHERE svimp.impuesto = " & cVt.ToDB(txtIVAReducidoRep.Text.Trim) & " "
                    sSql += "AND svimp.oid_timp = '539' "
                    dtsNIva = oCone.LDT(sSql)
                    If dtsNIva IsNot Nothing Then
                        If dtsNIva.Rows.Count > 0 Then
                            ' The base line is sought within the described tax at the entered
                            ' reduced rate with recargo '0'.
                            sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                            sSql += "FROM dticomun.svlimp, dticomun.svimp "
                            sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVAReducidoCli.Text) + " "
                            sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                            sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                            sSql += "AND svlimp.recargo = '0' "
                            sSql += "AND svimp.oid_timp = '539' "
                            dtsImpuesto = oCone.LDT(sSql)
                            If dtsImpuesto IsNot Nothing Then
                                If dtsImpuesto.Rows.Count > 0 Then
                                    ' The surcharge line must be in the same described tax at the
                                    ' entered surcharge. Only then are the reduced OIDs replaced.
                                    sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                                    sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoReducidoCli.Text)) + " "
                                    sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                                    sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                                    sSql += "AND svlimp.recargo <> '0' "
                                    sSql += "AND svimp.oid_timp = '539' "
                                    dtsImpLin = oCone.LDT(sSql)
                                    If dtsImpLin IsNot Nothing Then
                                        If dtsImpLin.Rows.Count > 0 Then
                                            xOIDIVAReducido = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                            xOIDLinIvaR = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                            xOIDLinIvaReR = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                                        End If
                                    End If
                                    dtsImpLin = Nothing
                                End If
                            End If
                            dtsImpuesto = Nothing

                            ' Unlike the general block, this test sits outside the base-line
                            ' query. Any existing tax with the same description whose lines do not
                            ' both match produces the message, including one with no base line at
                            ' the entered rate.
                            If (xOIDLinIvaR < 1 Or xOIDLinIvaReR < 1) Then
                                xCadena = "Ya existe un IVA repercutido con la misma descripción."
                            End If
                        End If
                    End If
                    dtsNIva = Nothing
                    ' The reduced block returns only when the description step set a message;
                    ' otherwise control moves on to the super reduced block.
                    If xCadena.Length > 0 Then
                        txtIVAReducidoRep.Focus()
                        Return xCadena
                    End If
                Else
                    ' Both reduced line OIDs came from the rate search, so this exact reduced tax
                    ' is already registered.
                    xCadena = "El IVA reducido repercutido ya esta dado de alta."
                    txtIVAReducidoRep.Focus()
                    Return xCadena
                End If
            End If

            ' Super reduced rate, repercutido. It follows the reduced block's pattern with the SR
            ' controls and fields, and its description test, like the reduced one, sits outside
            ' the base-line query.
            If chkIVASReducidoCli.Checked = True Then
                'Compruebo si el porcentaje de IVA super reducido es mayor que cero.
                If xNum(txtPorIVASReducidoCli.Text) <= 0 Then
                    xCadena = "El porcentaje de IVA super reducido repercutido no puede ser menor o igual a cero."
                    txtIVASReducidoRep.Focus()
                    Return xCadena
                End If
                'Compruebo si el porcentaje del Recargo super reducido es mayor que cero.
                If xNum(txtRecargoSReducidoCli.Text) <= 0 Then
                    xCadena = "El porcentaje recargo de equivalencia del IVA super reducido repercutido" + Environment.NewLine + "no puede ser menor o igual a cero."
                    txtRecargoSReducidoCli.Focus()
                    Return xCadena
                End If

                'Compruebo las cuentas y subcuentas.
                If chkCtaSRRepercutido.Checked = True Then
                    sSql = "SELECT svlimp.oid_imp "
                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                    sSql += "WHERE svlimp.factor = '4' "
                    sSql += "AND svlimp.oid_imp = svimp.oid_imp "
                    sSql += "AND svlimp.recargo = '0' "
                    sSql += "AND svimp.oid_timp = '539' "
                    dtsImpuesto = oCone.LDT(sSql)
                    If dtsImpuesto IsNot Nothing Then
                        If dtsImpuesto.Rows.Count > 0 Then
                            xOIDSubTipoImp = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                        End If
                    End If
                    dtsImpuesto = Nothing
                    If xOIDSubTipoImp > 0 Then
                        sSql = "SELECT svlimp.recargo, svlicu.oid_cue "
                        sSql += "FROM dticomun.svlimp, EMP" + Convert.ToString(xOIDEmpActual) + ".svlicu "
                        sSql += "WHERE svlimp.oid_imp = " + cVt.ToDB(xOIDSubTipoImp) + " "
                        sSql += "AND svlicu.oid_limp = svlimp.oid_limp "
                        dtsImpuesto = oCone.LDT(sSql)
                        ' As in the other blocks, recargo "0" rows fill xOIDCtaIVASR and the rest
                        ' fill xOIDCtaRecSR, with the last row of each kind winning.
                        If dtsImpuesto IsNot Nothing AndAlso dtsImpuesto.Rows.Count > 0 Then
                            For Each drwImp As DataRow In dtsImpuesto.Rows
                                If drwImp("recargo").ToString = "0" Then
                                    xOIDCtaIVASR = CInt(drwImp("oid_cue").ToString)
                                Else
                                    xOIDCtaRecSR = CInt(drwImp("oid_cue").ToString)
                                End If
                            Next
                        Else
                            xOIDCtaIVASR = 603 : xOIDCtaRecSR = 603
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xOIDCtaIVASR = 603 : xOIDCtaRecSR = 603
                    End If
                Else
                    ' Manual super reduced IVA account. The combo must have a selection, and a
                    ' code absent from svcue keeps 603.
                    If Convert.ToString(cboCtaIVASRRepercutido.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVASRRepercutido.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaIVASR = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al IVA Super Reducido."
                        cboCtaIVASRRepercutido.Focus()
                        Return xCadena
                    End If

                    ' Manual super reduced surcharge account, checked only after the IVA combo
                    ' passed.
                    If Convert.ToString(cboCtaIVASRReRepercutido.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVASRReRepercutido.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaRecSR = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al Rec. equivalencia super reducido."
                        cboCtaIVASRReRepercutido.Focus()
                        Return xCadena
                    End If
                End If

                'Compruebo si ya existe un IVA super reducido.
                sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                sSql += "FROM dticomun.svlimp, dticomun.svimp "
                sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVASReducidoCli.Text) + " "
                sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                sSql += "AND svlimp.recargo = '0' "
                sSql += "AND svimp.oid_timp = '539' "
                dtsImpuesto = oCone.LDT(sSql)
                If dtsImpuesto IsNot Nothing Then
                    If dtsImpuesto.Rows.Count > 0 Then
                        sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                        sSql += "FROM dticomun.svlimp, dticomun.svimp "
                        sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoSReducidoCli.Text)) + " "
                        sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsImpuesto.Rows(0)("oid_imp").ToString) + " "
                        sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                        sSql += "AND svlimp.recargo <> '0' "
                        sSql += "AND svimp.oid_timp = '539' "
                        dtsImpLin = oCone.LDT(sSql)
                        If dtsImpLin IsNot Nothing Then
                            If dtsImpLin.Rows.Count > 0 Then
                                xOIDIVASReducido = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                xOIDLinIvaSR = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                xOIDLinIvaReSR = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                            End If
                        End If
                        dtsImpLin = Nothing
                    End If
                End If
                dtsImpuesto = Nothing

                'Compruebo las descripciones de los impuesto.
                If txtIVASReducidoRep.Text.Trim.Length = 0 Then
                    xCadena = "Introduzca una descripcion para el nuevo IVA super reducido repercutido (clientes)."
                    txtIVASReducidoRep.Focus()
                    Return xCadena
                End If

                ' A same-description lookup is made in type 539 when the rate search did not store
                ' both super reduced line OIDs.
                If xOIDLinIvaSR < 1 Or xOIDLinIvaReSR < 1 Then
                    sSql = "SELECT svimp.oid_imp, svimp.impuesto "
                    sSql += "FROM dticomun.svimp "
                    sSql += "WHERE svimp.impuesto = " & cVt.ToDB(txtIVASReducidoRep.Text.Trim) & " "
                    sSql += "AND svimp.oid_timp = '539' "
                    dtsNIva = oCone.LDT(sSql)
                    If dtsNIva IsNot Nothing Then
                        If dtsNIva.Rows.Count > 0 Then
                            sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                            sSql += "FROM dticomun.svlimp, dticomun.svimp "
                            sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVASReducidoCli.Text) + " "
                            sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                            sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                            sSql += "AND svlimp.recargo = '0' "
                            sSql += "AND svimp.oid_timp = '539' "
                            dtsImpuesto = oCone.LDT(sSql)
                            If dtsImpuesto IsNot Nothing Then
                                If dtsImpuesto.Rows.Count > 0 Then
                                    ' The described tax's surcharge line must match the entered
                                    ' super reduced surcharge before its OIDs are stored.
                                    sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                                    sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoSReducidoCli.Text)) + " "
                                    sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                                    sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                                    sSql += "AND svlimp.recargo <> '0' "
                                    sSql += "AND svimp.oid_timp = '539' "
                                    dtsImpLin = oCone.LDT(sSql)
                                    If dtsImpLin IsNot Nothing Then
                                        If dtsImpLin.Rows.Count > 0 Then
                                            xOIDIVASReducido = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                            xOIDLinIvaSR = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                            xOIDLinIvaReSR = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                                        End If
                                    End If
                                    dtsImpLin = Nothing
                                End If
                            End If
                            dtsImpuesto = Nothing

                            ' As in the reduced block, any same-description tax whose lines do not
                            ' both match yields the message, whether or not it has a base line at
                            ' the entered rate.
                            If (xOIDLinIvaSR < 1 Or xOIDLinIvaReSR < 1) Then
                                xCadena = "Ya existe un IVA repercutido con la misma descripción."
                            End If
                        End If
                    End If
                    dtsNIva = Nothing
                    If xCadena.Length > 0 Then
                        txtIVASReducidoRep.Focus()
                        Return xCadena
                    End If
                Else
                    ' Both super reduced line OIDs came from the rate search, so this rate already
                    ' exists and is rejected.
                    xCadena = "El IVA super reducido repercutido ya esta dado de alta."
                    txtIVASReducidoRep.Focus()
                    Return xCadena
                End If
            End If
        Else 'SI ES SOPORTADO.
            If chkIVAGeneralPro.Checked = True Then
                'Compruebo si el porcentaje de IVA general es mayor que cero.
                If xNum(txtPorIVAGeneralPro.Text) <= 0 Then
                    xCadena = "El porcentaje de IVA general soportado no puede ser menor o igual a cero."
                    txtIVAGeneralSop.Focus()
                    Return xCadena
                End If
                'Compruebo si el porcentaje del Recargo general es mayor que cero.
                If xNum(txtRecargoGralPro.Text) <= 0 Then
                    xCadena = "El porcentaje recargo de equivalencia del IVA general soportado" + Environment.NewLine + "no puede ser menor o igual a cero."
                    txtRecargoGralPro.Focus()
                    Return xCadena
                End If

                'Compruebo las cuentas y subcuentas.
                If chkCtaGSoportado.Checked = True Then
                    sSql = "SELECT svlimp.oid_imp "
                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                    sSql += "WHERE svlimp.factor = '18' "
                    sSql += "AND svlimp.oid_imp = svimp.oid_imp "
                    sSql += "AND svlimp.recargo = '0' "
                    sSql += "AND svimp.oid_timp = '538' "
                    dtsImpuesto = oCone.LDT(sSql)
                    If dtsImpuesto IsNot Nothing Then
                        If dtsImpuesto.Rows.Count > 0 Then
                            xOIDSubTipoImp = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                        End If
                    End If
                    dtsImpuesto = Nothing
                    If xOIDSubTipoImp > 0 Then
                        sSql = "SELECT svlimp.recargo, svlicu.oid_cue "
                        sSql += "FROM dticomun.svlimp, EMP" + Convert.ToString(xOIDEmpActual) + ".svlicu "
                        sSql += "WHERE svlimp.oid_imp = " + cVt.ToDB(xOIDSubTipoImp) + " "
                        sSql += "AND svlicu.oid_limp = svlimp.oid_limp "
                        dtsImpuesto = oCone.LDT(sSql)
                        ' Rows with recargo "0" set xOIDCtaIVAG and the rest set xOIDCtaRecG. If
                        ' the join is empty, both general accounts become 601, the soportado
                        ' default.
                        If dtsImpuesto IsNot Nothing AndAlso dtsImpuesto.Rows.Count > 0 Then
                            For Each drwImp As DataRow In dtsImpuesto.Rows
                                If drwImp("recargo").ToString = "0" Then
                                    xOIDCtaIVAG = CInt(drwImp("oid_cue").ToString)
                                Else
                                    xOIDCtaRecG = CInt(drwImp("oid_cue").ToString)
                                End If
                            Next
                        Else
                            xOIDCtaIVAG = 601 : xOIDCtaRecG = 601
                        End If
                        dtsImpuesto = Nothing
                    Else
                        ' No type 538 tax with factor '18' was found, so both general soportado
                        ' accounts use 601.
                        xOIDCtaIVAG = 601 : xOIDCtaRecG = 601
                    End If
                Else
                    ' With the box unticked, the general soportado IVA account comes from its
                    ' combo, cut to xLenCuenta characters. An unknown code keeps 601.
                    If Convert.ToString(cboCtaIVAGSoportado.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVAGSoportado.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaIVAG = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al IVA General soportado."
                        cboCtaIVAGSoportado.Focus()
                        Return xCadena
                    End If

                    ' The general soportado surcharge account is read only when the IVA combo
                    ' passed. An empty combo returns its own message.
                    If Convert.ToString(cboCtaIVAGRESoportado.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVAGRESoportado.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaRecG = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al Rec. equivalencia general."
                        cboCtaIVAGRESoportado.Focus()
                        Return xCadena
                    End If
                End If

                'Compruebo si ya existe un IVA general.
                sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                sSql += "FROM dticomun.svlimp, dticomun.svimp "
                sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVAGeneralPro.Text) + " "
                sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                sSql += "AND svlimp.recargo = '0' "
                sSql += "AND svimp.oid_timp = '538' "
                dtsImpuesto = oCone.LDT(sSql)
                If dtsImpuesto IsNot Nothing Then
                    If dtsImpuesto.Rows.Count > 0 Then
                        sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                        sSql += "FROM dticomun.svlimp, dticomun.svimp "
                        sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoGralPro.Text)) + " "
                        sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsImpuesto.Rows(0)("oid_imp").ToString) + " "
                        sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                        sSql += "AND svlimp.recargo <> '0' "
                        sSql += "AND svimp.oid_timp = '538' "
                        dtsImpLin = oCone.LDT(sSql)
                        If dtsImpLin IsNot Nothing Then
                            If dtsImpLin.Rows.Count > 0 Then
                                ' A full match stores the general tax and line OIDs, which leads
                                ' to the "ya esta dado de alta" message further down.
                                xOIDIVAGeneral = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                xOIDLinIvaG = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                xOIDLinIvaReG = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                            End If
                        End If
                        dtsImpLin = Nothing
                    End If
                End If
                dtsImpuesto = Nothing

                'Compruebo las descripciones de los impuesto.
                If txtIVAGeneralSop.Text.Trim.Length = 0 Then
                    xCadena = "Introduzca una descripcion para el nuevo IVA general soportado."
                    txtIVAGeneralSop.Focus()
                    Return xCadena
                End If

                ' When the rate pair did not fully match, a type 538 tax with the same trimmed
                ' description is looked up, and its lines are tested against the entered rate and
                ' surcharge.
                If xOIDLinIvaG < 1 Or xOIDLinIvaReG < 1 Then
                    sSql = "SELECT svimp.oid_imp, svimp.impuesto "
                    sSql += "FROM dticomun.svimp "
                    sSql += "WHERE svimp.impuesto = " & cVt.ToDB(txtIVAGeneralSop.Text.Trim) & " "
                    sSql += "AND svimp.oid_timp = '538' "
                    dtsNIva = oCone.LDT(sSql)
                    If dtsNIva IsNot Nothing Then
                        If dtsNIva.Rows.Count > 0 Then
                            sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                            sSql += "FROM dticomun.svlimp, dticomun.svimp "
                            sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVAGeneralPro.Text) + " "
                            sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                            sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                            sSql += "AND svlimp.recargo = '0' "
                            sSql += "AND svimp.oid_timp = '538' "
                            dtsImpuesto = oCone.LDT(sSql)
                            If dtsImpuesto IsNot Nothing Then
                                If dtsImpuesto.Rows.Count > 0 Then
                                    ' The surcharge line is searched only inside the described
                                    ' tax, at the entered general surcharge.
                                    sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                                    sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoGralPro.Text)) + " "
                                    sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                                    sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                                    sSql += "AND svlimp.recargo <> '0' "
                                    sSql += "AND svimp.oid_timp = '538' "
                                    dtsImpLin = oCone.LDT(sSql)
                                    If dtsImpLin IsNot Nothing Then
                                        If dtsImpLin.Rows.Count > 0 Then
                                            xOIDIVAGeneral = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                            xOIDLinIvaG = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                            xOIDLinIvaReG = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                                        End If
                                    End If
                                    dtsImpLin = Nothing
                                End If
                            End If
                            dtsImpuesto = Nothing

                            ' This test sits after the base-line query rather than inside it. Any
                            ' same-description tax whose lines do not both match is reported, even
                            ' if it has no base line at the entered rate.
                            If (xOIDLinIvaG < 1 Or xOIDLinIvaReG < 1) Then
                                xCadena = "Ya existe un IVA general soportado con la misma descripción."
                            End If
                        End If
                    End If
                    dtsNIva = Nothing
                    If xCadena.Length > 0 Then
                        txtIVAGeneralSop.Focus()
                        Return xCadena
                    End If
                Else
                    ' Both general soportado line OIDs were found by rate, so this tax is already
                    ' registered.
                    xCadena = "El IVA general soportado ya esta dado de alta."
                    txtIVAGeneralSop.Focus()
                    Return xCadena
                End If
            End If

            ' Reduced rate, soportado. It uses the Pro/Sop reduced controls and the R fields, with
            ' factor '8' and fallback 601 for the tax-linked accounts.
            If chkIVAReducidoPro.Checked = True Then
                'Compruebo si el porcentaje de IVA reducido es mayor que cero.
                If xNum(txtPorIVAReducidoPro.Text) <= 0 Then
                    xCadena = "El porcentaje de IVA reducido soportado no puede ser menor o igual a cero."
                    txtIVAReducidoSop.Focus()
                    Return xCadena
                End If
                'Compruebo si el porcentaje del Recargo reducido es mayor que cero.
                If xNum(txtRecargoReducidoPro.Text) <= 0 Then
                    xCadena = "El porcentaje recargo de equivalencia del IVA reducido soportado." + Environment.NewLine + "no puede ser menor o igual a cero."
                    txtRecargoReducidoPro.Focus()
                    Return xCadena
                End If

                'Compruebo las cuentas y subcuentas.
                If chkCtaRSoportado.Checked = True Then
                    sSql = "SELECT svlimp.oid_imp "
                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                    sSql += "WHERE svlimp.factor = '8' "
                    sSql += "AND svlimp.oid_imp = svimp.oid_imp "
                    sSql += "AND svlimp.recargo = '0' "
                    sSql += "AND svimp.oid_timp = '538' "
                    dtsImpuesto = oCone.LDT(sSql)
                    If dtsImpuesto IsNot Nothing Then
                        If dtsImpuesto.Rows.Count > 0 Then
                            xOIDSubTipoImp = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                        End If
                    End If
                    dtsImpuesto = Nothing
                    If xOIDSubTipoImp > 0 Then
                        sSql = "SELECT svlimp.recargo, svlicu.oid_cue "
                        sSql += "FROM dticomun.svlimp, EMP" + Convert.ToString(xOIDEmpActual) + ".svlicu "
                        sSql += "WHERE svlimp.oid_imp = " + cVt.ToDB(xOIDSubTipoImp) + " "
                        sSql += "AND svlicu.oid_limp = svlimp.oid_limp "
                        dtsImpuesto = oCone.LDT(sSql)
                        ' Rows with recargo "0" set xOIDCtaIVAR and others set xOIDCtaRecR. With
                        ' no links, both are 601.
                        If dtsImpuesto IsNot Nothing AndAlso dtsImpuesto.Rows.Count > 0 Then
                            For Each drwImp As DataRow In dtsImpuesto.Rows
                                If drwImp("recargo").ToString = "0" Then
                                    xOIDCtaIVAR = CInt(drwImp("oid_cue").ToString)
                                Else
                                    xOIDCtaRecR = CInt(drwImp("oid_cue").ToString)
                                End If
                            Next
                        Else
                            xOIDCtaIVAR = 601 : xOIDCtaRecR = 601
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xOIDCtaIVAR = 601 : xOIDCtaRecR = 601
                    End If
                Else
                    ' The reduced soportado IVA account comes from its combo when the box is
                    ' unticked. The message for an empty combo does not name the side.
                    If Convert.ToString(cboCtaIVARSoportado.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVARSoportado.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaIVAR = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al IVA Reducido."
                        cboCtaIVARSoportado.Focus()
                        Return xCadena
                    End If

                    ' The reduced soportado surcharge account follows, checked only after the IVA
                    ' combo passed.
                    If Convert.ToString(cboCtaIVARReSoportado.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVARReSoportado.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaRecR = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al Rec. equivalencia reducido."
                        cboCtaIVARReSoportado.Focus()
                        Return xCadena
                    End If
                End If

                'Compruebo si ya existe un IVA reducido.
                sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                sSql += "FROM dticomun.svlimp, dticomun.svimp "
                sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVAReducidoPro.Text) + " "
                sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                sSql += "AND svlimp.recargo = '0' "
                sSql += "AND svimp.oid_timp = '538' "
                dtsImpuesto = oCone.LDT(sSql)
                If dtsImpuesto IsNot Nothing Then
                    If dtsImpuesto.Rows.Count > 0 Then
                        sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                        sSql += "FROM dticomun.svlimp, dticomun.svimp "
                        sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoReducidoPro.Text)) + " "
                        sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsImpuesto.Rows(0)("oid_imp").ToString) + " "
                        sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                        sSql += "AND svlimp.recargo <> '0' "
                        sSql += "AND svimp.oid_timp = '538' "
                        dtsImpLin = oCone.LDT(sSql)
                        If dtsImpLin IsNot Nothing Then
                            If dtsImpLin.Rows.Count > 0 Then
                                xOIDIVAReducido = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                xOIDLinIvaR = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                xOIDLinIvaReR = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                            End If
                        End If
                        dtsImpLin = Nothing
                    End If
                End If
                dtsImpuesto = Nothing

                'Compruebo las descripciones de los impuesto.
                If txtIVAReducidoSop.Text.Trim.Length = 0 Then
                    xCadena = "Introduzca una descripcion para el nuevo IVA reducido soportado (proveedores)."
                    txtIVAReducidoSop.Focus()
                    Return xCadena
                End If

                ' A same-description lookup in type 538 runs only when the reduced line OIDs were
                ' not both found by rate.
                If xOIDLinIvaR < 1 Or xOIDLinIvaReR < 1 Then
                    sSql = "SELECT svimp.oid_imp, svimp.impuesto "
                    sSql += "FROM dticomun.svimp "
                    sSql += "WHERE svimp.impuesto = " & cVt.ToDB(txtIVAReducidoSop.Text.Trim) & " "
                    sSql += "AND svimp.oid_timp = '538' "
                    dtsNIva = oCone.LDT(sSql)
                    If dtsNIva IsNot Nothing Then
                        If dtsNIva.Rows.Count > 0 Then
                            sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                            sSql += "FROM dticomun.svlimp, dticomun.svimp "
                            sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVAReducidoPro.Text) + " "
                            sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                            sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                            sSql += "AND svlimp.recargo = '0' "
                            sSql += "AND svimp.oid_timp = '538' "
                            dtsImpuesto = oCone.LDT(sSql)
                            If dtsImpuesto IsNot Nothing Then
                                If dtsImpuesto.Rows.Count > 0 Then
                                    ' The described tax must hold a surcharge line at the entered
                                    ' reduced surcharge for its OIDs to be reused.
                                    sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                                    sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoReducidoPro.Text)) + " "
                                    sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                                    sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                                    sSql += "AND svlimp.recargo <> '0' "
                                    sSql += "AND svimp.oid_timp = '538' "
                                    dtsImpLin = oCone.LDT(sSql)
                                    If dtsImpLin IsNot Nothing Then
                                        If dtsImpLin.Rows.Count > 0 Then
                                            xOIDIVAReducido = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                            xOIDLinIvaR = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                            xOIDLinIvaReR = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                                        End If
                                    End If
                                    dtsImpLin = Nothing

                                    ' As in the general repercutido block, this test sits inside
                                    ' the base-line branch. A described tax with no base line at
                                    ' the entered rate leaves xCadena empty, and the rate passes
                                    ' with its line OIDs at 0.
                                    If (xOIDLinIvaR < 1 Or xOIDLinIvaReR < 1) Then
                                        xCadena = "Ya existe un IVA reducido soportado con la misma descripción."
                                    End If
                                End If
                            End If
                            dtsImpuesto = Nothing
                        End If
                    End If
                    dtsNIva = Nothing
                    ' The method returns only when the description step set a message, and
                    ' otherwise moves on to the super reduced soportado block.
                    If xCadena.Length > 0 Then
                        txtIVAReducidoSop.Focus()
                        Return xCadena
                    End If
                Else
                    ' Both reduced soportado line OIDs came from the rate search, so this exact
                    ' tax already exists.
                    xCadena = "El IVA reducido soportado ya esta dado de alta."
                    txtIVAReducidoSop.Focus()
                    Return xCadena
                End If
            End If

            ' Super reduced rate, soportado. It uses the SR Pro/Sop controls, factor '4' and
            ' fallback 601.
            If chkIVASReducidoPro.Checked = True Then
                'Compruebo si el porcentaje de IVA super reducido es mayor que cero.
                If xNum(txtPorIVASReducidoPro.Text) <= 0 Then
                    xCadena = "El porcentaje de IVA super reducido soportado no puede ser menor o igual a cero."
                    txtIVASReducidoSop.Focus()
                    Return xCadena
                End If
                'Compruebo si el porcentaje del Recargo super reducido es mayor que cero.
                If xNum(txtRecargoSReducidoPro.Text) <= 0 Then
                    xCadena = "El porcentaje recargo de equivalencia del IVA super reducido soportado" + Environment.NewLine + "no puede ser menor o igual a cero."
                    txtRecargoSReducidoPro.Focus()
                    Return xCadena
                End If

                'Compruebo las cuentas y subcuentas.
                If chkCtaSRSoportado.Checked = True Then
                    sSql = "SELECT svlimp.oid_imp "
                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                    sSql += "WHERE svlimp.factor = '4' "
                    sSql += "AND svlimp.oid_imp = svimp.oid_imp "
                    sSql += "AND svlimp.recargo = '0' "
                    sSql += "AND svimp.oid_timp = '538' "
                    dtsImpuesto = oCone.LDT(sSql)
                    If dtsImpuesto IsNot Nothing Then
                        If dtsImpuesto.Rows.Count > 0 Then
                            xOIDSubTipoImp = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                        End If
                    End If
                    dtsImpuesto = Nothing
                    If xOIDSubTipoImp > 0 Then
                        sSql = "SELECT svlimp.recargo, svlicu.oid_cue "
                        sSql += "FROM dticomun.svlimp, EMP" + Convert.ToString(xOIDEmpActual) + ".svlicu "
                        sSql += "WHERE svlimp.oid_imp = " + cVt.ToDB(xOIDSubTipoImp) + " "
                        sSql += "AND svlicu.oid_limp = svlimp.oid_limp "
                        dtsImpuesto = oCone.LDT(sSql)
                        ' Rows with recargo "0" set xOIDCtaIVASR and all others set xOIDCtaRecSR.
                        ' An empty join gives 601 to both.
                        If dtsImpuesto IsNot Nothing AndAlso dtsImpuesto.Rows.Count > 0 Then
                            For Each drwImp As DataRow In dtsImpuesto.Rows
                                If drwImp("recargo").ToString = "0" Then
                                    xOIDCtaIVASR = CInt(drwImp("oid_cue").ToString)
                                Else
                                    xOIDCtaRecSR = CInt(drwImp("oid_cue").ToString)
                                End If
                            Next
                        Else
                            xOIDCtaIVASR = 601 : xOIDCtaRecSR = 601
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xOIDCtaIVASR = 601 : xOIDCtaRecSR = 601
                    End If
                Else
                    ' With the box unticked, the super reduced soportado IVA account comes from
                    ' its combo. A code that is not found keeps 601.
                    If Convert.ToString(cboCtaIVASRSoportado.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVASRSoportado.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaIVASR = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al IVA Super Reducido."
                        cboCtaIVASRSoportado.Focus()
                        Return xCadena
                    End If

                    ' The super reduced soportado surcharge account is read after the IVA combo
                    ' passed, under the same rules.
                    If Convert.ToString(cboCtaIVASRReSoportado.SelectedItem).Trim <> "" Then
                        xTodo = Microsoft.VisualBasic.Left(cboCtaIVASRReSoportado.SelectedItem.ToString.Trim, xLenCuenta)
                        sSql = "SELECT svcue.oid_cue "
                        sSql += "FROM EMP" + Convert.ToString(xOIDEmpActual) + ".svcue "
                        sSql += "WHERE svcue.cod_cue = " + cVt.ToDB(xTodo) + " "
                        dtsImpuesto = oCone.LDT(sSql)
                        If dtsImpuesto IsNot Nothing Then
                            If dtsImpuesto.Rows.Count > 0 Then
                                xOIDCtaRecSR = CInt(dtsImpuesto.Rows(0)("oid_cue").ToString)
                            End If
                        End If
                        dtsImpuesto = Nothing
                    Else
                        xCadena = "Seleccione una cuenta a asignar al Rec. equivalencia super reducido."
                        cboCtaIVASRReSoportado.Focus()
                        Return xCadena
                    End If
                End If

                'Compruebo si ya existe un IVA super reducido.
                sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                sSql += "FROM dticomun.svlimp, dticomun.svimp "
                sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVASReducidoPro.Text) + " "
                sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                sSql += "AND svlimp.recargo = '0' "
                sSql += "AND svimp.oid_timp = '538' "
                dtsImpuesto = oCone.LDT(sSql)
                If dtsImpuesto IsNot Nothing Then
                    If dtsImpuesto.Rows.Count > 0 Then
                        sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                        sSql += "FROM dticomun.svlimp, dticomun.svimp "
                        sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoSReducidoPro.Text)) + " "
                        sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsImpuesto.Rows(0)("oid_imp").ToString) + " "
                        sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                        sSql += "AND svlimp.recargo <> '0' "
                        sSql += "AND svimp.oid_timp = '538' "
                        dtsImpLin = oCone.LDT(sSql)
                        If dtsImpLin IsNot Nothing Then
                            If dtsImpLin.Rows.Count > 0 Then
                                xOIDIVASReducido = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                xOIDLinIvaSR = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                xOIDLinIvaReSR = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                            End If
                        End If
                        dtsImpLin = Nothing
                    End If
                End If
                dtsImpuesto = Nothing

                'Compruebo las descripciones de los impuesto.
                If txtIVASReducidoSop.Text.Trim.Length = 0 Then
                    xCadena = "Introduzca una descripcion para el nuevo IVA super reducido soportado (proveedores)."
                    txtIVASReducidoSop.Focus()
                    Return xCadena
                End If

                ' A same-description lookup in type 538 runs only when the rate search did not
                ' store both super reduced line OIDs.
                If xOIDLinIvaSR < 1 Or xOIDLinIvaReSR < 1 Then
                    sSql = "SELECT svimp.oid_imp, svimp.impuesto "
                    sSql += "FROM dticomun.svimp "
                    sSql += "WHERE svimp.impuesto = " & cVt.ToDB(txtIVASReducidoSop.Text.Trim) & " "
                    sSql += "AND svimp.oid_timp = '538' "
                    dtsNIva = oCone.LDT(sSql)
                    If dtsNIva IsNot Nothing Then
                        If dtsNIva.Rows.Count > 0 Then
                            sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                            sSql += "FROM dticomun.svlimp, dticomun.svimp "
                            sSql += "WHERE svlimp.factor = " + cVt.ToDB(txtPorIVASReducidoPro.Text) + " "
                            sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                            sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                            sSql += "AND svlimp.recargo = '0' "
                            sSql += "AND svimp.oid_timp = '538' "
                            dtsImpuesto = oCone.LDT(sSql)
                            If dtsImpuesto IsNot Nothing Then
                                If dtsImpuesto.Rows.Count > 0 Then
                                    ' The described tax's surcharge line must match the entered
                                    ' super reduced surcharge before the three OIDs are replaced.
                                    sSql = "SELECT svlimp.oid_imp, svlimp.oid_limp "
                                    sSql += "FROM dticomun.svlimp, dticomun.svimp "
                                    sSql += "WHERE svlimp.factor = " + cVt.ToDB(Convert.ToDouble(txtRecargoSReducidoPro.Text)) + " "
                                    sSql += "AND svimp.oid_imp = " + cVt.ToDB(dtsNIva.Rows(0)("oid_imp").ToString) + " "
                                    sSql += "AND svimp.oid_imp = svlimp.oid_imp "
                                    sSql += "AND svlimp.recargo <> '0' "
                                    sSql += "AND svimp.oid_timp = '538' "
                                    dtsImpLin = oCone.LDT(sSql)
                                    If dtsImpLin IsNot Nothing Then
                                        If dtsImpLin.Rows.Count > 0 Then
                                            xOIDIVASReducido = CInt(dtsImpuesto.Rows(0)("oid_imp").ToString)
                                            xOIDLinIvaSR = CInt(dtsImpuesto.Rows(0)("oid_limp").ToString)
                                            xOIDLinIvaReSR = CInt(dtsImpLin.Rows(0)("oid_limp").ToString)
                                        End If
                                    End If
                                    dtsImpLin = Nothing
                                End If
                            End If
                            dtsImpuesto = Nothing

                            ' In this block the reset and the early return are nested inside the
                            ' branch that found the description. When no tax has this description,
                            ' the method goes straight to the final return with xCadena still
                            ' empty.
                            If (xOIDLinIvaSR < 1 Or xOIDLinIvaReSR < 1) Then
                                xCadena = "Ya existe un IVA super reducido soportado con la misma descripción."
                            End If
                            dtsNIva = Nothing
                            If xCadena.Length > 0 Then
                                txtIVASReducidoSop.Focus()
                                Return xCadena
                            End If
                        End If
                    End If
                Else
                    ' Both super reduced soportado line OIDs were found by rate, so this tax is
                    ' already registered.
                    xCadena = "El IVA super reducido soportado ya esta dado de alta."
                    txtIVASReducidoSop.Focus()
                    Return xCadena
                End If
            End If
        End If

        ' Every message set above is returned where it is set, so reaching this line means all
        ' ticked rates passed and xCadena is empty. The resolved OIDs stay in the form fields.
        Return xCadena
    End Function

End Class
