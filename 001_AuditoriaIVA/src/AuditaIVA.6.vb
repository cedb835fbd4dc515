' Loads the current company's tax setup into this form and writes new tax records, with every
' query scoped by xOIDEmpActual. The loaders fill combos and the retention list from the
' per-company schema EMP<oid>. PintarConfigEmpresaActual then selects entries in the IVA combos by
' matching their text, so those combos must already hold items before it runs. The insert helpers
' write a tax header into svimp, a rate line into svlimp and an account link into svlicu. All
' methods share the sSql field and the oCone connection, and each one overwrites sSql before it
' runs its own query.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports MyDvr3
Partial Public Class AuditaIVA
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selects, in six combos, the entries whose display text equals the tax names configured for
    ''' the current company. It reads the four default IVA taxes, then the two shipping (portes)
    ''' taxes. It only moves SelectedIndex and never adds items, so a name not already in a combo
    ''' leaves that combo's selection as it was.
    ''' </summary>
    Private Sub PintarConfigEmpresaActual()
        Dim i As Int16
        Dim rs As DataTable = Nothing
        Dim rsaux As DataTable = Nothing

        ' Buscar los IVAs configurados para la empresa
        i = 0
        ' Joins svimp four times under different aliases so that one row carries all four tax
        ' names. The joins are inner joins, so if any of the four svcoem oids has no matching
        ' svimp row, no row comes back and none of the four combos changes.
        sSql = "SELECT impcli.impuesto AS impuestocli, imppro.impuesto AS impuestopro, "
        sSql = sSql & "impcliexp.impuesto AS impuestocliexp, impproexp.impuesto AS impuestoproexp "
        sSql = sSql & "FROM usuarios.svcoem, dticomun.svimp AS impcli, dticomun.svimp AS imppro, "
        sSql = sSql & "dticomun.svimp AS impcliexp, dticomun.svimp AS impproexp "
        sSql = sSql & "WHERE oid_empr                = " & cVt.ToDB(xOIDEmpActual) & " "
        sSql = sSql & "AND svcoem.oid_imp_cli        = impcli.oid_imp "
        sSql = sSql & "AND svcoem.oid_imp_pro        = imppro.oid_imp "
        sSql = sSql & "AND svcoem.oid_imp_cli_exp    = impcliexp.oid_imp "
        sSql = sSql & "AND svcoem.oid_imp_pro_exp    = impproexp.oid_imp "

        rs = oCone.LDT(sSql)

        If (Not IsNothing(rs)) Then
            ' Only the first row is used; with a company filter there is expected to be just one.
            If rs.Rows.Count > 0 Then

                ' IVA REPERCUTIDO NACIONAL (imp-clientes)
                If cboIVARepercutidoEmp.Items.Count > 0 Then
                    For i = 0 To cboIVARepercutidoEmp.Items.Count - 1
                        ' Items are matched on their trimmed ToString, and Exit For keeps the
                        ' first match. For example, items "IVA 21%" and "IVA 10%" with impuestocli
                        ' "IVA 10% " select index 1.
                        If cboIVARepercutidoEmp.Items.Item(i).ToString.Trim = rs.Rows(0).Item("impuestocli").ToString.Trim Then
                            cboIVARepercutidoEmp.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If

                ' IVA SOPORTADO NACIONAL (imp-proveedor)
                If cboIVASoportadoEmp.Items.Count > 0 Then
                    For i = 0 To cboIVASoportadoEmp.Items.Count - 1
                        If cboIVASoportadoEmp.Items.Item(i).ToString.Trim = rs.Rows(0).Item("impuestopro").ToString.Trim Then
                            cboIVASoportadoEmp.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If

                ' IVA REPERCUTIDO EXTRANJERO (imp-clientes-exp)
                If cboIVARepercutidoE.Items.Count > 0 Then
                    For i = 0 To cboIVARepercutidoE.Items.Count - 1
                        If cboIVARepercutidoE.Items.Item(i).ToString.Trim = rs.Rows(0).Item("impuestocliexp").ToString.Trim Then
                            cboIVARepercutidoE.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If

                ' IVA SOPORTADO EXTRANJERO (imp-proveedor-exp)
                If cboIVASoportadoE.Items.Count > 0 Then
                    For i = 0 To cboIVASoportadoE.Items.Count - 1
                        If cboIVASoportadoE.Items.Item(i).ToString.Trim = rs.Rows(0).Item("impuestoproexp").ToString.Trim Then
                            cboIVASoportadoE.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If

            End If
        End If

        ' Releasing rs here lets the portes lookups below reuse the same variable.
        rs = Nothing


        ' Buscar si tienen configurado el iva portes

        ' IVA Cliente puede ser distinto del que tienen los artículos seleccionados
        sSql = "SELECT valor "
        ' The portes setting is stored as a key/option row. Its valor is used as an oid_imp in the
        ' follow-up svimp lookup, which turns it into a tax name for text matching.
        sSql = sSql & "FROM usuarios.syscnfempresa "
        sSql = sSql & "WHERE clave    = 'CnfEmprPortes' "
        sSql = sSql & "AND OPCION     = 'tipoivacli' "
        sSql = sSql & "AND oid_empr   = " & cVt.ToDB(xOIDEmpActual) & " "

        rs = oCone.LDT(sSql)

        If (Not IsNothing(rs)) Then
            If rs.Rows.Count > 0 Then
                ' sSql is rebuilt while rs still holds the setting row, so the setting value is
                ' read from the result that is already loaded.
                sSql = "SELECT svimp.impuesto "
                sSql = sSql & "FROM dticomun.svimp "
                sSql = sSql & "WHERE oid_imp                = " & cVt.ToDB(rs.Rows(0).Item("valor").ToString) & " "

                rsaux = oCone.LDT(sSql)
                If (Not IsNothing(rsaux)) Then
                    If rsaux.Rows.Count > 0 Then
                        If cboIVAPortesRep.Items.Count > 0 Then
                            For i = 0 To cboIVAPortesRep.Items.Count - 1
                                ' Same first-match-by-trimmed-text rule as the default IVA combos.
                                ' With no matching item, cboIVAPortesRep keeps its current
                                ' selection.
                                If cboIVAPortesRep.Items.Item(i).ToString.Trim = rsaux.Rows(0).Item("impuesto").ToString.Trim Then
                                    cboIVAPortesRep.SelectedIndex = i
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                rsaux = Nothing
            End If
        End If

        rs = Nothing


        ' IVA Proveedor puede ser distinto del que tienen los artículos seleccionados
        sSql = "SELECT valor "
        sSql = sSql & "FROM usuarios.syscnfempresa "
        sSql = sSql & "WHERE clave    = 'CnfEmprPortes' "
        ' Same two-step lookup as the client portes tax above, using option 'tipoivapro' and
        ' filling cboIVAPortesSop.
        sSql = sSql & "AND OPCION     = 'tipoivapro' "
        sSql = sSql & "AND oid_empr   = " & cVt.ToDB(xOIDEmpActual) & " "

        rs = oCone.LDT(sSql)

        If (Not IsNothing(rs)) Then
            If rs.Rows.Count > 0 Then
                sSql = "SELECT svimp.impuesto "
                sSql = sSql & "FROM dticomun.svimp "
                sSql = sSql & "WHERE oid_imp                = " & cVt.ToDB(rs.Rows(0).Item("valor").ToString) & " "

                rsaux = oCone.LDT(sSql)
                If (Not IsNothing(rsaux)) Then
                    If rsaux.Rows.Count > 0 Then
                        If cboIVAPortesSop.Items.Count > 0 Then
                            For i = 0 To cboIVAPortesSop.Items.Count - 1
                                If cboIVAPortesSop.Items.Item(i).ToString.Trim = rsaux.Rows(0).Item("impuesto").ToString.Trim Then
                                    cboIVAPortesSop.SelectedIndex = i
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                rsaux = Nothing
            End If
        End If

        rs = Nothing


    End Sub

    ''' <summary>
    ''' Refills the twelve IVA account combos from the current company's account table. Accounts of
    ''' type '564' go to the six repercutido combos and accounts of type '563' go to the six
    ''' soportado combos, each shown as "cod_cue-cuenta".
    ''' </summary>
    Private Sub CargarCombosCuentas()
        ' Schema prefix for the current company, e.g. company 7 gives "EMP7.", so the query reads
        ' "EMP7.svcue".
        Dim ConE As String = "EMP" & Convert.ToString(xOIDEmpActual) & "."
        Dim rs As DataTable = Nothing

        ' TOTALES REPERCUTIDOS --'564'
        cboCtaIVAGRepercutido.Items.Clear()
        ' Every combo is cleared first, so a second call replaces the lists instead of appending
        ' duplicates.
        cboCtaIVAGRERepercutido.Items.Clear()
        cboCtaIVARRepercutido.Items.Clear()
        cboCtaIVARReRepercutido.Items.Clear()
        cboCtaIVASRRepercutido.Items.Clear()
        cboCtaIVASRReRepercutido.Items.Clear()


        ' TOTALES SOPORTADOS --'563'
        cboCtaIVAGSoportado.Items.Clear()
        cboCtaIVAGRESoportado.Items.Clear()
        cboCtaIVARSoportado.Items.Clear()
        cboCtaIVARReSoportado.Items.Clear()
        cboCtaIVASRSoportado.Items.Clear()
        cboCtaIVASRReSoportado.Items.Clear()


        ' Only one query runs, for account types '564' and '563'. The repercutido combos get the
        ' '564' accounts and the soportado combos the '563' accounts, in cod_cue order.
        sSql = "SELECT svcue.cod_cue, svcue.cuenta, svcue.oid_tcue "
        sSql = sSql & "FROM " & ConE & "svcue "
        sSql = sSql & "WHERE svcue.oid_tcue IN ('564', '563') "
        sSql = sSql & "ORDER BY svcue.cod_cue "

        rs = oCone.LDT(sSql)

        If (Not IsNothing(rs)) Then
            If rs.Rows.Count > 0 Then
                For Each row As DataRow In rs.Rows

                    ' Repercutidos--
                    If row("oid_tcue").ToString.Trim = "564" Then
                        ' Item text is cod_cue, a hyphen, then cuenta. For example, code 477000
                        ' and name "IVA" give "477000-IVA".
                        cboCtaIVAGRepercutido.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVAGRERepercutido.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVARRepercutido.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVARReRepercutido.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVASRRepercutido.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVASRReRepercutido.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                    End If

                    ' Soportados--
                    If row("oid_tcue").ToString.Trim = "563" Then
                        cboCtaIVAGSoportado.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVAGRESoportado.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVARSoportado.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVARReSoportado.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVASRSoportado.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                        cboCtaIVASRReSoportado.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                    End If

                Next
            End If
        End If

        rs = Nothing

    End Sub

    ''' <summary>
    ''' Attaches fixed hover texts to the form's buttons, checkboxes, combos and the retention list;
    ''' it reads no data.
    ''' </summary>
    Private Sub AsignaToolTips()

        ToolTip1.SetToolTip(cmdCargaDefectoRep, "Pulsar este botón para generar automaticamente los impuestos repercutidos")
        ToolTip1.SetToolTip(cmdCargaDefectoSop, "Pulsar este botón para generar automaticamente los impuestos soportados")
        ToolTip1.SetToolTip(cboEmpImp, "Seleccione la empresa donde aplicar los cambios")
        ToolTip1.SetToolTip(cmdAplicarRep, "Aplica-genera impuestos seleccionados.")
        ToolTip1.SetToolTip(cmdAplicarSop, "Aplica-genera impuestos seleccionados.")
        ToolTip1.SetToolTip(btnCambioEmp, "Aplica impuestos por defecto a la empresa seleccionada." & Environment.NewLine & _
                                          "Tenga en cuenta que si la empresa seleccionada no tiene activados los portes," & Environment.NewLine & _
                                          "no se asignarán los impuestos.")

        'Empresa
        ToolTip1.SetToolTip(chkCtaGRepercutido, "Asignará al nuevo impuesto la cuenta utilizada hasta ahora")
        ToolTip1.SetToolTip(chkCtaRRepercutido, "Asignará al nuevo impuesto la cuenta utilizada hasta ahora")
        ToolTip1.SetToolTip(chkCtaSRRepercutido, "Asignará al nuevo impuesto la cuenta utilizada hasta ahora")
        ToolTip1.SetToolTip(chkCtaGSoportado, "Asignará al nuevo impuesto la cuenta utilizada hasta ahora")
        ToolTip1.SetToolTip(chkCtaRSoportado, "Asignará al nuevo impuesto la cuenta utilizada hasta ahora")
        ToolTip1.SetToolTip(chkCtaSRSoportado, "Asignará al nuevo impuesto la cuenta utilizada hasta ahora")


        'Aritculos
        ToolTip1.SetToolTip(chkIVAGeneralCli, "Genera el IVA general de clientes y las relaciones con las cuenta" & Environment.NewLine & _
                                              "según configuración para la empresa seleccionada.")
        ToolTip1.SetToolTip(chkIVAReducidoCli, "Genera el IVA reducido de clientes y las relaciones con las cuenta" & Environment.NewLine & _
                                              "según configuración para la empresa seleccionada.")
        ToolTip1.SetToolTip(chkIVASReducidoCli, "Genera el IVA super reducido de clientes y las relaciones con las cuenta" & Environment.NewLine & _
                                              "según configuración para la empresa seleccionada.")

        ' Aritculos proveedores
        ToolTip1.SetToolTip(chkIVAGeneralPro, "Genera el IVA general de proveedor y las relaciones con las cuenta" & Environment.NewLine & _
                                                      "según configuración para la empresa seleccionada.")
        ToolTip1.SetToolTip(chkIVAReducidoPro, "Genera el IVA reducido de proveedor y las relaciones con las cuenta" & Environment.NewLine & _
                                              "según configuración para la empresa seleccionada.")
        ToolTip1.SetToolTip(chkIVASReducidoPro, "Genera el IVA super reducido de proveedor y las relaciones con las cuenta" & Environment.NewLine & _
                                              "según configuración para la empresa seleccionada.")


        ' Cuentas
        ToolTip1.SetToolTip(cboCtaIVAGRepercutido, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVAGRERepercutido, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVARRepercutido, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVARReRepercutido, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVASRRepercutido, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVASRReRepercutido, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")

        ToolTip1.SetToolTip(cboCtaIVAGSoportado, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVAGRESoportado, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVARSoportado, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVARReSoportado, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVASRSoportado, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(cboCtaIVASRReSoportado, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")

        ToolTip1.SetToolTip(cboCuentaRetencion, "Seleccione una cuenta para generar la relación en la empresa seleccionada.")
        ToolTip1.SetToolTip(chkPVP, "Cambia la base imponible para que el PVP se mantenga aplicando el nuevo impuesto.")


        ToolTip1.SetToolTip(btnInfoRepercutido, "(PANTALLA) para generar los IVAS REPERCUTIDOS.")
        ToolTip1.SetToolTip(btnInfoSoportado, "(PANTALLA) para generar los IVAS SOPORTADOS.")
        ToolTip1.SetToolTip(btnAyudaEmp, "(PANTALLA) para cambiar los IVAS por defecto en la empresa.")
        ToolTip1.SetToolTip(btnAyudaArt, "(PANTALLA) para cambiar los IVAS en los artículos.")
        ToolTip1.SetToolTip(btnAyudaRet, "(PANTALLA) para generar RETENCIONES NUEVAS.")

        ToolTip1.SetToolTip(lstRetenciones, "Retenciones activas empresa seleccionada.")

        ToolTip1.SetToolTip(chkAplicaGCli, "Aplicar cambios en IVA General del artículo para la venta (CLIENTES).")
        ToolTip1.SetToolTip(chkAplicaRCli, "Aplicar cambios en IVA reducido del artículo para la venta (CLIENTES).")
        ToolTip1.SetToolTip(chkAplicaSRCli, "Aplicar cambios en IVA super reducido del artículo para la venta (CLIENTES).")

        ToolTip1.SetToolTip(chkAplicaGPro, "Aplicar cambios en IVA General del artículo para la compra (PROVEEDORES).")
        ToolTip1.SetToolTip(chkAplicaRPro, "Aplicar cambios en IVA reducido del artículo para la compra (PROVEEDORES).")
        ToolTip1.SetToolTip(chkAplicaSRPro, "Aplicar cambios en IVA super reducido del artículo para la compra (PROVEEDORES).")

        ToolTip1.SetToolTip(cboIVAGCliOrigen, "Seleccione el impuesto actual del artículo.")
        ToolTip1.SetToolTip(cboIVARCliOrigen, "Seleccione el impuesto actual del artículo.")
        ToolTip1.SetToolTip(cboIVASRCliOrigen, "Seleccione el impuesto actual del artículo.")

        ToolTip1.SetToolTip(cboIVAGCliDestino, "Seleccione el nuevo impuesto para el artículo.")
        ToolTip1.SetToolTip(cboIVARCliDestino, "Seleccione el nuevo impuesto para el artículo.")
        ToolTip1.SetToolTip(cboIVASRCliDestino, "Seleccione el nuevo impuesto para el artículo.")

        ToolTip1.SetToolTip(cboIVAGProOrigen, "Seleccione el impuesto actual del artículo.")
        ToolTip1.SetToolTip(cboIVARProOrigen, "Seleccione el impuesto actual del artículo.")
        ToolTip1.SetToolTip(cboIVASRProOrigen, "Seleccione el impuesto actual del artículo.")

        ToolTip1.SetToolTip(cboIVAGProDestino, "Seleccione el nuevo impuesto para el artículo.")
        ToolTip1.SetToolTip(cboIVARProDestino, "Seleccione el nuevo impuesto para el artículo.")
        ToolTip1.SetToolTip(cboIVASRProDestino, "Seleccione el nuevo impuesto para el artículo.")

    End Sub

    ''' <summary>
    ''' Sets the retention ListView to details view with a hidden id column and four visible
    ''' columns. The visible widths are shared out as percentages of the control width.
    ''' </summary>
    Private Sub ConfigurarListaRetenciones()
        Dim ancho As Int16

        ' 30 pixels of the width are held back, and the rest is split 18/33/16/33 percent, which
        ' sums to 100.
        ancho = lstRetenciones.Width - 30

        lstRetenciones.View = View.Details
        lstRetenciones.Columns.Clear()
        ' The first column has width 0. It sits over each item's own Text, which
        ' CargarListaRetenciones leaves unset because it keeps the id in Tag instead.
        lstRetenciones.Columns.Add("oid_ret", "", 0)
        ' Example: a list 430 wide gives ancho 400, so the columns are 72, 132, 64 and 132.
        ' Convert.ToInt16 rounds each Double result to the nearest whole number.
        lstRetenciones.Columns.Add("cod", "Codigo", Convert.ToInt16((ancho * 18) / 100), HorizontalAlignment.Left, "")
        lstRetenciones.Columns.Add("nom", "Retencion", Convert.ToInt16((ancho * 33) / 100), HorizontalAlignment.Left, "")
        lstRetenciones.Columns.Add("por", "Porcentaje", Convert.ToInt16((ancho * 16) / 100), HorizontalAlignment.Right, "")
        lstRetenciones.Columns.Add("cta", "Cuenta", Convert.ToInt16((ancho * 33) / 100), HorizontalAlignment.Left, "")
        lstRetenciones.CheckBoxes = False

    End Sub
    ''' <summary>
    ''' Rebuilds the retention list from all retention taxes (type '540') and their rate lines. It
    ''' adds one row per svlimp line, showing code, name, factor and the linked account for the
    ''' current company.
    ''' </summary>
    Private Sub CargarListaRetenciones()
        Dim rsConsul As DataTable = Nothing
        Dim tmpitem As ListViewItem = Nothing
        lstRetenciones.Items.Clear()

        ' The join yields one row per rate line, so a retention with two svlimp lines appears
        ' twice. Rows are ordered by tax name.
        sSql = "SELECT svimp.oid_imp, svimp.cod_imp, svimp.impuesto, svlimp.factor, svlimp.oid_limp "
        sSql = sSql & "FROM dticomun.svimp, dticomun.svlimp "
        sSql = sSql & "WHERE svimp.oid_timp = '540' "
        sSql = sSql & "AND svimp.oid_imp = svlimp.oid_imp "
        sSql = sSql & "ORDER BY impuesto "

        rsConsul = oCone.LDT(sSql)

        If (Not IsNothing(rsConsul)) Then
            If rsConsul.Rows.Count > 0 Then

                For Each row As DataRow In rsConsul.Rows


                    tmpitem = New Windows.Forms.ListViewItem

                    ' Tag keeps oid_imp as a string for later lookups; the item's own Text stays
                    ' empty under the hidden column.
                    tmpitem.Tag = row("oid_imp").ToString
                    ' Subitems are added in the same order as the columns after the first, so cod,
                    ' nom, por and cta line up with their headers. ADDSubItem also names them with
                    ' the column keys.
                    tmpitem.SubItems.Add(ADDSubItem("cod", row("cod_imp").ToString))
                    tmpitem.SubItems.Add(ADDSubItem("nom", row("impuesto").ToString))
                    tmpitem.SubItems.Add(ADDSubItem("por", row("factor").ToString))
                    ' Runs one extra query per row. The oid_limp string is converted implicitly to
                    ' BuscarCuentaRet's Integer parameter under Option Strict Off. That call
                    ' overwrites sSql, but rsConsul is already loaded, so the rows being iterated
                    ' do not change.
                    tmpitem.SubItems.Add(ADDSubItem("cta", BuscarCuentaRet(row.Item("oid_limp").ToString)))

                    lstRetenciones.Items.Add(tmpitem)
                Next
            End If
        End If

        rsConsul = Nothing

    End Sub

    ''' <summary>
    ''' Returns the account linked to one tax line in the current company as "cod_cue-cuenta" with
    ''' both parts trimmed. It returns "" when the line has no svlicu link or the linked account is
    ''' missing.
    ''' </summary>
    Private Function BuscarCuentaRet(ByVal OIDLimp As Integer) As String
        Dim res As String
        Dim rsConsul As DataTable = Nothing

        res = ""

        sSql = "SELECT svcue.cod_cue, svcue.cuenta "
        sSql = sSql & "FROM EMP" & Convert.ToString(xOIDEmpActual) & ".svlicu, "
        sSql = sSql & "EMP" & Convert.ToString(xOIDEmpActual) & ".svcue "
        sSql = sSql & "WHERE oid_limp = " & cVt.ToDB(OIDLimp) & " "
        sSql = sSql & "AND svlicu.oid_cue = svcue.oid_cue "

        rsConsul = oCone.LDT(sSql)
        If (Not IsNothing(rsConsul)) Then
            If rsConsul.Rows.Count > 0 Then
                ' Only the first linked account is shown. Auditarsvlicu deletes a line's links
                ' before inserting one, which keeps a single link per line.
                res = rsConsul.Rows(0).Item("cod_cue").ToString.Trim & "-" & _
                      rsConsul.Rows(0).Item("cuenta").ToString.Trim
            End If
        End If

        rsConsul = Nothing

        Return res

    End Function

    ''' <summary>
    ''' Builds a ListView subitem whose Name matches a column key, so callers can find it by key as
    ''' well as by position.
    ''' </summary>
    Private Function ADDSubItem(ByVal Nombre As String, ByVal Text As String) As ListViewItem.ListViewSubItem
        Dim oSubitem As ListViewItem.ListViewSubItem = Nothing

        oSubitem = New ListViewItem.ListViewSubItem
        oSubitem.Name = Nombre
        oSubitem.Text = Text

        Return oSubitem

    End Function

    ''' <summary>
    ''' Inserts one svimp header row with the id, code and description passed in. The tax type
    ''' chosen by xTipo decides which oid_timp code the header gets.
    ''' </summary>
    Private Sub InsertarCabeceraImpuesto(ByVal xTipo As xTipoImpuesto, _
                                         ByVal xOIDImp As Integer, _
                                         ByVal xCodigo As String, _
                                         ByVal xDescrip As String)

        ' --------------- SVIMP ------------------------
        Dim cad As String = ""

        ' Repercutido maps to '539', soportado to '538' and retention to '540'. Headers written as
        ' '540' are the ones CargarListaRetenciones lists. Any other xTipo value leaves cad
        ' unchanged.
        If xTipo = xTipoImpuesto.eTipoIVARepercutido Then cad = "539"
        If xTipo = xTipoImpuesto.eTipoIVASoportado Then cad = "538"
        If xTipo = xTipoImpuesto.eTipoRetencion Then cad = "540"

        ' Uses the INSERT ... SET form of column = value pairs. The oid_imp comes from the caller,
        ' and nothing here checks that it is unused.
        sSql = "INSERT INTO dticomun.svimp SET "
        sSql = sSql & "oid_imp      = " & cVt.ToDB(xOIDImp) & ", "
        sSql = sSql & "oid_timp     = " & cVt.ToDB(cad) & ", "
        sSql = sSql & "cod_imp      = " & cVt.ToDB(xCodigo) & ", "
        sSql = sSql & "impuesto     = " & cVt.ToDB(xDescrip) & " "

        oCone.ESql(sSql)
    End Sub

    ''' <summary>
    ''' Inserts one svlimp rate line under the tax header xOIDImp. Its own id and factor are passed
    ''' in, and cargo_abono and tipo_impuesto are always 1.
    ''' </summary>
    Private Sub InsertarLineaImpuesto(ByVal lRecargo As Boolean, _
                                      ByVal xOIDImp As Integer, _
                                      ByVal xOIDlImp As Integer, _
                                      ByVal xFactor As Double)

        Dim Orden As Integer

        Orden = 0
        ' A surcharge line is stored with orden 1 and a normal line with orden 0. So lRecargo True
        ' gives orden 1 and recargo -1, while False gives orden 0 and recargo 0.
        If lRecargo = True Then Orden = 1


        sSql = "INSERT INTO dticomun.svlimp SET oid_limp      = " & cVt.ToDB(xOIDlImp) & ", "
        sSql = sSql & "oid_imp       = " & cVt.ToDB(xOIDImp) & ", "
        sSql = sSql & "factor        = " & cVt.ToDB(xFactor) & ", "
        sSql = sSql & "cargo_abono   = " & cVt.ToDB(1) & ", "
        sSql = sSql & "orden         = " & cVt.ToDB(Orden) & ", "
        sSql = sSql & "tipo_impuesto = " & cVt.ToDB(1) & ", "
        ' -1 and 0 follow the VB numeric value of True and False.
        sSql = sSql & "recargo       = " & cVt.ToDB(IIf(lRecargo, -1, 0)) & " "

        oCone.ESql(sSql)
    End Sub

    ''' <summary>
    ''' Replaces the account link of one tax line in the current company's svlicu table. It leaves
    ''' the line pointing at the single account xOIDCtaImpuesto.
    ''' </summary>
    Private Sub Auditarsvlicu(ByVal xOIDLImp As String, _
                              ByVal xOIDCtaImpuesto As Integer)

        ' All existing links of the line are deleted first, so re-running with another account
        ' does not leave two links. If it did, BuscarCuentaRet could then show either one.
        sSql = "DELETE FROM EMP" & Convert.ToString(xOIDEmpActual) & ".svlicu "
        sSql = sSql & "WHERE oid_limp          = " & cVt.ToDB(xOIDLImp) & " "
        oCone.ESql(sSql)

        ' The new link takes a fresh id from oCone.ObtenerOid(1). The same account is written to
        ' both oid_cue and oid_cue_cplus.
        sSql = "INSERT INTO EMP" & _
                            Convert.ToString(xOIDEmpActual) & ".svlicu " & _
                            "SET oid_licu          = " & cVt.ToDB(oCone.ObtenerOid(1)) & ", " & _
                            "oid_cue           = " & cVt.ToDB(xOIDCtaImpuesto) & ", " & _
                            "oid_cue_cplus     = " & cVt.ToDB(xOIDCtaImpuesto) & ", " & _
                            "oid_limp          = " & cVt.ToDB(xOIDLImp) & " "

        oCone.ESql(sSql)
    End Sub

    ''' <summary>
    ''' Finds an account's oid in the current company's svcue by its exact code, returning 0 when
    ''' the code is not found. It expects the bare code, not the "cod_cue-cuenta" text that the
    ''' combos display.
    ''' </summary>
    Private Function BuscarOIDCuentaRet(ByVal xCodCue As String) As Integer
        Dim Rs As DataTable = Nothing
        Dim res As Integer = 0

        sSql = "SELECT svcue.oid_cue "
        sSql = sSql & "FROM EMP" & Convert.ToString(xOIDEmpActual) & ".svcue "
        sSql = sSql & "WHERE svcue.cod_cue = " & cVt.ToDB(xCodCue) & " "

        Rs = oCone.LDT(sSql)
        If (Not IsNothing(Rs)) Then
            If Rs.Rows.Count > 0 Then
                ' The oid is read as a string and converted implicitly to Integer. Only the first
                ' matching row counts.
                res = Rs.Rows(0).Item("oid_cue").ToString
            End If
        End If

        Rs = Nothing

        Return res

    End Function

    ''' <summary>
    ''' Fills the retention account combo for the current company.
    ''' </summary>
    Private Sub CargarComboRetenciones()
        Dim RsAuxi As DataTable = Nothing
        ' Cleared first so that reloading does not duplicate entries.
        cboCuentaRetencion.Items.Clear()

        sSql = "SELECT svcue.cod_cue, svcue.cuenta "
        ' Uses the same per-company prefix as CargarCombosCuentas, for example "EMP7.svcue", and
        ' the same account type '564'. So the retention combo lists the same accounts as the
        ' repercutido IVA account combos.
        sSql = sSql & "FROM EMP" & xOIDEmpActual & ".svcue "
        sSql = sSql & "WHERE svcue.oid_tcue = '564' "
        sSql = sSql & "ORDER BY svcue.cod_cue "

        RsAuxi = oCone.LDT(sSql)

        If (Not IsNothing(RsAuxi)) Then
            If RsAuxi.Rows.Count > 0 Then
                For Each row As DataRow In RsAuxi.Rows
                    ' Same "cod_cue-cuenta" text format as the IVA account combos, in cod_cue
                    ' order.
                    cboCuentaRetencion.Items.Add(row("cod_cue") & "-" & row("cuenta"))
                Next
            End If
        End If

        RsAuxi = Nothing
    End Sub
End Class
