' Drives a Windows form that sets up a company's tax configuration. On load it opens the
' connection and reads the culture's decimal separator; on first show it fills the company,
' account, tax and withholding combos and warns the user to back up data first. The selected
' company is kept in shared fields (xNomEmpActual, xOIDEmpActual, xLenCuenta) that
' RefrescarDatosGblEmpActual sets and the save handler reads, so a company must be resolved before
' anything is written. Changing company or tab reloads the dependent lists, and btnCambioEmp_Click
' turns the chosen tax names into oid_imp values and writes them. The checkbox handlers enable,
' preselect or clear groups of rate, surcharge and account inputs.
#Region "IMPORTS"
Imports DtiComun
Imports MyDvr3
Imports MyDvr3.GLOBAL3
#End Region
Partial Public Class AuditaIVA
    Inherits System.Windows.Forms.Form

#Region "DECLARACIONES"

    ''' <summary>
    ''' Load runs before Shown, so the connection opened here is ready when Shown starts querying.
    ''' The separator comes from the current culture, for example "," under a Spanish locale and "."
    ''' under en-US.
    ''' </summary>
    Private Sub AuditaIVA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call IniciarConexion()
        SeparadorDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Call AsignaToolTips()
    End Sub
    ''' <summary>
    ''' The combos are filled here, after IniciarConexion has run in Load. Companies are loaded
    ''' first, which resolves xOIDEmpActual and xLenCuenta before the account, tax and withholding
    ''' loaders run.
    ''' </summary>
    Private Sub AuditaIVA_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Call CargarComboEmpresas()
        Call CargarCombosCuentas()
        Call CargarCombosImpuestosEmpresa()
        Call CargarComboRetenciones()
        ' xLenCuenta was already set inside RefrescarDatosGblEmpActual. It is read again here
        ' after all the combos are filled.
        xLenCuenta = BuscarLongitudCuenta()
        ' The warning appears each time Shown fires, after the lists are loaded. It only informs
        ' the user and does not stop any later action.
        MessageBox.Show("Antes de ejecutar este proceso es conveniente efectuar una copia" & Environment.NewLine & _
                         "de seguridad de los datos y de que nadie esté trabajando.", "  ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

#End Region

#Region "__FUNCIONES"

#Region "IMPUESTOS EMPRESA"
    ''' <summary>
    ''' Fills six tax combos from two queries that differ only in their oid_timp filter. The first
    ''' result feeds the three supported and supported-freight combos, and the second feeds the
    ''' three charged and charged-freight combos. Every combo is cleared first, so the repeated
    ''' calls from tab and company changes do not duplicate entries. Each combo is set to its first
    ''' item when it has one; with no rows it stays empty with no selection.
    ''' </summary>
    Private Sub CargarCombosImpuestosEmpresa()
        Dim sSql1 As String = "", sSql2 As String = ""
        Dim xDT As DataTable = Nothing
        sSql1 = "SELECT impuesto "
        sSql1 += "FROM dticomun.svimp "
        sSql1 += "WHERE oid_timp = '538' "
        sSql1 += "ORDER BY impuesto "
        '
        sSql2 = "SELECT impuesto "
        sSql2 += "FROM dticomun.svimp "
        sSql2 += "WHERE oid_timp = '539' "
        sSql2 += "ORDER BY impuesto "
        '
        cboIVASoportadoEmp.Items.Clear()
        cboIVASoportadoE.Items.Clear()
        cboIVAPortesSop.Items.Clear()
        cboIVARepercutidoEmp.Items.Clear()
        cboIVARepercutidoE.Items.Clear()
        cboIVAPortesRep.Items.Clear()
        ' xDTAudit is a form-level field shared with the other loaders. It is set back to Nothing
        ' after each use, so the next query starts from a fresh result.
        xDTAudit = oCone.LDT(sSql1)
        If Not xDTAudit Is Nothing Then
            If xDTAudit.Rows.Count > 0 Then
                Dim row As DataRow
                ' The same impuesto value goes into all three combos, so they hold identical lists
                ' in the query's alphabetical order.
                For Each row In xDTAudit.Rows
                    cboIVASoportadoEmp.Items.Add(row("impuesto"))
                    cboIVASoportadoE.Items.Add(row("impuesto"))
                    cboIVAPortesSop.Items.Add(row("impuesto"))
                Next
            End If
            xDTAudit = Nothing
        End If
        xDTAudit = Nothing
        If cboIVASoportadoEmp.Items.Count > 0 Then
            cboIVASoportadoEmp.SelectedIndex = 0
        End If
        If cboIVASoportadoE.Items.Count > 0 Then
            cboIVASoportadoE.SelectedIndex = 0
        End If
        If cboIVAPortesSop.Items.Count > 0 Then
            cboIVAPortesSop.SelectedIndex = 0
        End If
        '
        xDTAudit = oCone.LDT(sSql2)
        If Not xDTAudit Is Nothing Then
            If xDTAudit.Rows.Count > 0 Then
                Dim row As DataRow
                For Each row In xDTAudit.Rows
                    cboIVARepercutidoEmp.Items.Add(row("impuesto"))
                    cboIVARepercutidoE.Items.Add(row("impuesto"))
                    cboIVAPortesRep.Items.Add(row("impuesto"))
                Next
            End If
            xDTAudit = Nothing
        End If
        xDTAudit = Nothing
        If cboIVARepercutidoEmp.Items.Count > 0 Then
            cboIVARepercutidoEmp.SelectedIndex = 0
        End If
        If cboIVARepercutidoE.Items.Count > 0 Then
            cboIVARepercutidoE.SelectedIndex = 0
        End If
        If cboIVAPortesRep.Items.Count > 0 Then
            cboIVAPortesRep.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Lists companies in cod_empr order, but only razon_social is kept in the combo.
    ''' RefrescarDatosGblEmpActual later finds the oid by that name. After Clear the selection is
    ''' -1, so setting it to 0 raises SelectedIndexChanged, and that handler's full reload chain
    ''' runs before this method ends.
    ''' </summary>
    Private Sub CargarComboEmpresas()
        cboEmpImp.Items.Clear()
        sSql = "SELECT cod_empr, oid_empr, razon_social FROM usuarios.svempr "
        sSql += "ORDER BY usuarios.svempr.cod_empr "
        xDTAudit = oCone.LDT(sSql)
        If Not xDTAudit Is Nothing Then
            If xDTAudit.Rows.Count > 0 Then
                Dim row As DataRow
                For Each row In xDTAudit.Rows
                    cboEmpImp.Items.Add(row("razon_social"))
                Next
            End If
            xDTAudit = Nothing
        End If
        xDTAudit = Nothing
        If cboEmpImp.Items.Count > 0 Then
            cboEmpImp.SelectedIndex = 0
        End If
        ' Refreshes the shared company fields for the selected name. On first load the
        ' SelectedIndexChanged handler has already done the same lookup, so it runs twice.
        Call RefrescarDatosGblEmpActual()
    End Sub
    ''' <summary>
    ''' Looks up the selected company name to get its oid_empr, then stores the name and oid in the
    ''' shared fields that btnCambioEmp_Click uses as its WHERE target. When no row matches, both
    ''' fields keep their previous values. When several companies share the name, the first returned
    ''' row wins. xLenCuenta is recomputed on every company change.
    ''' </summary>
    Private Sub RefrescarDatosGblEmpActual()
        sSql = "SELECT oid_empr "
        sSql += "FROM usuarios.svempr "
        sSql += "WHERE razon_social = " & cVt.ToDB(cboEmpImp.SelectedItem.ToString.Trim) & " "
        xDTAudit = oCone.LDT(sSql)
        If Not xDTAudit Is Nothing Then
            If xDTAudit.Rows.Count > 0 Then
                xNomEmpActual = cboEmpImp.SelectedItem.ToString.Trim
                xOIDEmpActual = xDTAudit.Rows(0)("oid_empr").ToString
            End If
            xDTAudit = Nothing
        End If
        xDTAudit = Nothing
        xLenCuenta = BuscarLongitudCuenta()
    End Sub
#End Region

#End Region

#Region "PROCEDIMIENTOS"

    ''' <summary>
    ''' Tab 0 reloads nothing. Tabs 1 to 3 reload their lists each time they are selected. On tab 1
    ''' the tax combos are refilled before PintarConfigEmpresaActual runs. On tab 3 the list is
    ''' configured before its rows are loaded.
    ''' </summary>
    Private Sub tabIVA_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabIVA.Selected
        If tabIVA.SelectedIndex = 0 Then
        ElseIf tabIVA.SelectedIndex = 1 Then
            Call CargarCombosImpuestosEmpresa()
            Call PintarConfigEmpresaActual()
        ElseIf tabIVA.SelectedIndex = 2 Then
            Call CargarCombosImpuestosArticulos()
        ElseIf tabIVA.SelectedIndex = 3 Then
            Call CargarComboRetenciones()
            Call ConfigurarListaRetenciones()
            Call CargarListaRetenciones()
        End If
    End Sub
    ''' <summary>
    ''' Saves the current company's tax choices. Each of six combos is turned into an oid_imp by
    ''' looking up its name in dticomun.svimp; a name with no match leaves its variable at 0, and 0
    ''' is written. Four ids go into usuarios.svcoem. The two freight ids are written only when the
    ''' company's freight option is "1".
    ''' </summary>
    Private Sub btnCambioEmp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCambioEmp.Click
        Me.Cursor = Cursors.WaitCursor
        Dim xOID_Emp_ImpPor As Integer = 0
        Dim xOID_Emp_ImpIVASop As Integer = 0
        Dim xOID_Emp_ImpPorT As Integer = 0
        Dim xOID_Emp_ImpIVASopT As Integer = 0
        Dim xoid_Emp_Vend_CC As Integer = 0
        Dim xoid_emp_Vend_FC As Integer = 0
        Dim xDT As DataTable = Nothing
        ' The first returned row's oid_imp is taken, so ORDER BY only matters if several taxes
        ' share the same name.
        sSql = "SELECT oid_imp "
        sSql += "FROM dticomun.svimp "
        sSql += "WHERE impuesto = " & cVt.ToDB(cboIVARepercutidoEmp.SelectedItem.ToString) & " "
        sSql = sSql & "ORDER BY impuesto "
        '
        xDT = oCone.LDT(sSql)
        If Not xDT Is Nothing Then
            If xDT.Rows.Count > 0 Then
                xOID_Emp_ImpPor = xDT.Rows(0)("oid_imp").ToString
            End If
        End If
        xDT = Nothing
        '
        sSql = "SELECT oid_imp "
        sSql += "FROM dticomun.svimp "
        sSql += "WHERE impuesto = " & cVt.ToDB(cboIVASoportadoEmp.SelectedItem.ToString) & " "
        sSql += "ORDER BY impuesto "
        xDT = oCone.LDT(sSql)
        If Not xDT Is Nothing Then
            If xDT.Rows.Count > 0 Then
                xOID_Emp_ImpIVASop = xDT.Rows(0)("oid_imp").ToString
            End If
        End If
        xDT = Nothing
        '

        sSql = "SELECT oid_imp "
        sSql += "FROM dticomun.svimp "
        sSql += "WHERE impuesto = " & cVt.ToDB(cboIVAPortesRep.SelectedItem.ToString) & " "
        sSql += "ORDER BY impuesto "
        xDT = oCone.LDT(sSql)
        If Not xDT Is Nothing Then
            If xDT.Rows.Count > 0 Then
                xOID_Emp_ImpPorT = xDT.Rows(0)("oid_imp").ToString
            End If
        End If
        xDT = Nothing
        '
        sSql = "SELECT oid_imp "
        sSql += "FROM dticomun.svimp "
        sSql += "WHERE impuesto = " & cVt.ToDB(cboIVARepercutidoE.SelectedItem.ToString) & " "
        sSql += "ORDER BY impuesto "
        xDT = oCone.LDT(sSql)
        If Not xDT Is Nothing Then
            If xDT.Rows.Count > 0 Then
                xOID_Emp_ImpIVASopT = xDT.Rows(0)("oid_imp").ToString
            End If
        End If
        xDT = Nothing
        '
        sSql = "SELECT oid_imp "
        sSql += "FROM dticomun.svimp "
        sSql += "WHERE impuesto = " & cVt.ToDB(cboIVASoportadoE.SelectedItem.ToString) & " "
        sSql += "ORDER BY impuesto "
        xDT = oCone.LDT(sSql)
        If Not xDT Is Nothing Then
            If xDT.Rows.Count > 0 Then
                xoid_Emp_Vend_CC = xDT.Rows(0)("oid_imp").ToString
            End If
        End If
        xDT = Nothing
        '
        '
        sSql = "SELECT oid_imp "
        sSql += "FROM dticomun.svimp "
        sSql += "WHERE impuesto = " & cVt.ToDB(cboIVAPortesSop.SelectedItem.ToString) & " "
        sSql += "ORDER BY impuesto "
        xDT = oCone.LDT(sSql)
        If Not xDT Is Nothing Then
            If xDT.Rows.Count > 0 Then
                xoid_emp_Vend_FC = xDT.Rows(0)("oid_imp").ToString
            End If
        End If
        xDT = Nothing
        '
        sSql = "UPDATE usuarios.svcoem SET "
        sSql = sSql & "oid_imp_cli        = " & cVt.ToDB(xOID_Emp_ImpPor) & ", "
        sSql = sSql & "oid_imp_pro        = " & cVt.ToDB(xOID_Emp_ImpIVASop) & ", "
        sSql = sSql & "oid_imp_cli_exp    = " & cVt.ToDB(xOID_Emp_ImpIVASopT) & ", "
        sSql = sSql & "oid_imp_pro_exp    = " & cVt.ToDB(xoid_Emp_Vend_CC) & " "
        sSql = sSql & "WHERE oid_empr     = " & cVt.ToDB(xOIDEmpActual) & " "
        oCone.ESql(sSql)

        'TRATAMIENTO PORTES PARA VERIFAKTU
        sSql = "SELECT valor "
        sSql += "FROM usuarios.syscnfempresa "
        sSql += "WHERE clave    = 'CnfEmprPortes' "
        sSql += "AND OPCION     = 'aplicaiva' "
        sSql = sSql + "AND oid_empr   = " + cVt.ToDB(xOIDEmpActual) + " "
        xDT = oCone.LDT(sSql)
        If Not xDT Is Nothing Then
            If xDT.Rows.Count > 0 Then
                If xDT.Rows(0)("valor").ToString = "1" Then
                    'actualizamos los impuestos que se añaden en el asiento manual de portes
                    sSql = "DELETE FROM  usuarios.syscnfempresa "
                    sSql = sSql & "WHERE clave    = 'CnfEmprPortes' "
                    sSql = sSql & "AND OPCION     IN ('tipoivacli','tipoivapro') "
                    sSql = sSql & "AND oid_empr   = " & cVt.ToDB(xOIDEmpActual) & " "
                    oCone.ESql(sSql)

                    xDT = Nothing
                    sSql = "INSERT INTO usuarios.syscnfempresa SET "
                    sSql += "oid_empr     = " + cVt.ToDB(xOIDEmpActual) + ", "
                    sSql += "clave        = 'CnfEmprPortes', "
                    sSql += "opcion       = 'tipoivacli', "
                    sSql = sSql + "valor        = " + cVt.ToDB(xOID_Emp_ImpPorT) + " "
                    oCone.ESql(sSql)
                    xDT = Nothing
                    '
                    sSql = "INSERT INTO usuarios.syscnfempresa SET "
                    sSql += "oid_empr     = " + cVt.ToDB(xOIDEmpActual) + ", "
                    sSql += "clave        = 'CnfEmprPortes', "
                    sSql += "opcion       = 'tipoivapro', "
                    sSql = sSql + "valor        = " + cVt.ToDB(xoid_emp_Vend_FC) + " "
                    oCone.ESql(sSql)
                    xDT = Nothing
                End If
            End If
        End If
        xDT = Nothing
        Me.Cursor = Cursors.Default
        ' The confirmation appears once all the statements above have been sent to oCone.ESql.
        MessageBox.Show("Cambios en la empresa seleccionada aplicados satisfactoriamente.", "   ATENCION", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub


    ''' <summary>
    ''' Reloads everything that depends on the company, starting with the shared company fields, so
    ''' the later loaders and PintarConfigEmpresaActual see the new company. It also runs when
    ''' CargarComboEmpresas selects the first entry.
    ''' </summary>
    Private Sub cboEmpImp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboEmpImp.SelectedIndexChanged
        Call RefrescarDatosGblEmpActual()
        Call CargarCombosCuentas()
        Call CargarCombosImpuestosEmpresa()
        Call PintarConfigEmpresaActual()
        Call CargarComboRetenciones()
        Call ConfigurarListaRetenciones()
        Call CargarListaRetenciones()
    End Sub

    ''' <summary>
    ''' Dispose closes the form and releases its resources instead of only hiding it.
    ''' </summary>
    Private Sub cmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSalir.Click
        Me.Dispose()
    End Sub

#Region "PORCENTAJES IMPUESTOS CLIENTE"
    ''' <summary>
    ''' Checking enables the general-rate customer inputs and, in both account combos, selects the
    ''' first entry whose text starts with "477". Unchecking disables the group, sets both
    ''' selections to -1 and empties the three text boxes, so no stale values remain.
    ''' </summary>
    Private Sub chkIVAGeneralCli_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIVAGeneralCli.CheckedChanged
        Dim i As Int16 = 0
        If chkIVAGeneralCli.Checked = True Then
            txtIVAGeneralRep.Enabled = True
            txtPorIVAGeneralCli.Enabled = True
            txtRecargoGralCli.Enabled = True
            chkCtaGRepercutido.Enabled = True
            chkCtaGRepercutido.Checked = False
            cboCtaIVAGRepercutido.Enabled = True
            cboCtaIVAGRERepercutido.Enabled = True
            ' The search runs only when a combo holds more than one item; with a single item its
            ' current selection is left alone.
            If cboCtaIVAGRepercutido.Items.Count > 1 Then
                ' Example: with items "472000", "477000", "477100", index 1 is selected and Exit
                ' For stops the loop. If no item matches, the selection is unchanged.
                For i = 0 To CShort(cboCtaIVAGRepercutido.Items.Count - 1)
                    If Strings.Left(cboCtaIVAGRepercutido.Items(i).ToString, 3) = "477" Then
                        cboCtaIVAGRepercutido.SelectedIndex = i : Exit For
                    End If
                Next
            End If
            If cboCtaIVAGRERepercutido.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVAGRERepercutido.Items.Count - 1)
                    If Strings.Left(cboCtaIVAGRERepercutido.Items(i).ToString, 3) = "477" Then
                        cboCtaIVAGRERepercutido.SelectedIndex = i : Exit For
                    End If
                Next
            End If
        Else
            txtIVAGeneralRep.Enabled = False
            txtPorIVAGeneralCli.Enabled = False
            txtRecargoGralCli.Enabled = False
            chkCtaGRepercutido.Enabled = False
            chkCtaGRepercutido.Checked = False
            ' Setting chkCtaGRepercutido.Checked to False may raise its handler, which enables
            ' these combos. Disabling them afterwards means they end up disabled.
            cboCtaIVAGRepercutido.Enabled = False
            cboCtaIVAGRERepercutido.Enabled = False
            cboCtaIVAGRepercutido.SelectedIndex = -1
            cboCtaIVAGRERepercutido.SelectedIndex = -1
            txtIVAGeneralRep.Text = ""
            txtPorIVAGeneralCli.Text = ""
            txtRecargoGralCli.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' While checked, the two general charged-tax account combos are locked; unchecking unlocks
    ''' them again.
    ''' </summary>
    Private Sub chkCtaGRepercutido_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCtaGRepercutido.CheckedChanged
        If chkCtaGRepercutido.Checked = True Then
            cboCtaIVAGRepercutido.Enabled = False
            cboCtaIVAGRERepercutido.Enabled = False
        Else
            cboCtaIVAGRepercutido.Enabled = True
            cboCtaIVAGRERepercutido.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same steps as the general-rate handler, for the reduced-rate customer inputs. It uses the
    ''' same "477" prefix for both account combos.
    ''' </summary>
    Private Sub chkIVAReducidoCli_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIVAReducidoCli.CheckedChanged
        Dim i As Int16 = 0
        If chkIVAReducidoCli.Checked = True Then
            txtIVAReducidoRep.Enabled = True
            txtPorIVAReducidoCli.Enabled = True
            txtRecargoReducidoCli.Enabled = True
            chkCtaRRepercutido.Enabled = True
            chkCtaRRepercutido.Checked = False
            cboCtaIVARRepercutido.Enabled = True
            cboCtaIVARReRepercutido.Enabled = True
            If cboCtaIVARRepercutido.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVARRepercutido.Items.Count - 1)
                    If Strings.Left(cboCtaIVARRepercutido.Items(i).ToString, 3) = "477" Then
                        cboCtaIVARRepercutido.SelectedIndex = i : Exit For
                    End If
                Next
            End If
            ' The surcharge account combo is searched on its own, so the two combos can end on
            ' different indexes when their item lists differ.
            If cboCtaIVARReRepercutido.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVARReRepercutido.Items.Count - 1)
                    If Strings.Left(cboCtaIVARReRepercutido.Items(i).ToString, 3) = "477" Then
                        cboCtaIVARReRepercutido.SelectedIndex = i : Exit For
                    End If
                Next
            End If
        Else
            txtIVAReducidoRep.Enabled = False
            txtPorIVAReducidoCli.Enabled = False
            txtRecargoReducidoCli.Enabled = False
            chkCtaRRepercutido.Enabled = False
            chkCtaRRepercutido.Checked = False
            ' Disabled after the checkbox reset, as in the general-rate handler, so the reset's
            ' own handler cannot leave these combos enabled.
            cboCtaIVARRepercutido.Enabled = False
            cboCtaIVARReRepercutido.Enabled = False
            cboCtaIVARRepercutido.SelectedIndex = -1
            cboCtaIVARReRepercutido.SelectedIndex = -1
            txtIVAReducidoRep.Text = ""
            txtPorIVAReducidoCli.Text = ""
            txtRecargoReducidoCli.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Locks or unlocks the two reduced-rate charged-tax account combos according to this checkbox.
    ''' </summary>
    Private Sub chkCtaRRepercutido_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCtaRRepercutido.CheckedChanged
        If chkCtaRRepercutido.Checked = True Then
            cboCtaIVARRepercutido.Enabled = False
            cboCtaIVARReRepercutido.Enabled = False
        Else
            cboCtaIVARRepercutido.Enabled = True
            cboCtaIVARReRepercutido.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the super-reduced customer rate: enable and preselect the first "477" entry
    ''' on check, disable and clear on uncheck.
    ''' </summary>
    Private Sub chkIVASReducidoCli_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIVASReducidoCli.CheckedChanged
        Dim i As Int16 = 0
        If chkIVASReducidoCli.Checked = True Then
            txtIVASReducidoRep.Enabled = True
            txtPorIVASReducidoCli.Enabled = True
            txtRecargoSReducidoCli.Enabled = True
            chkCtaSRRepercutido.Enabled = True
            chkCtaSRRepercutido.Checked = False
            cboCtaIVASRRepercutido.Enabled = True
            cboCtaIVASRReRepercutido.Enabled = True
            If cboCtaIVASRRepercutido.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVASRRepercutido.Items.Count - 1)
                    If Strings.Left(cboCtaIVASRRepercutido.Items(i).ToString, 3) = "477" Then
                        cboCtaIVASRRepercutido.SelectedIndex = i : Exit For
                    End If
                Next
            End If
            If cboCtaIVASRReRepercutido.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVASRReRepercutido.Items.Count - 1)
                    If Strings.Left(cboCtaIVASRReRepercutido.Items(i).ToString, 3) = "477" Then
                        cboCtaIVASRReRepercutido.SelectedIndex = i : Exit For
                    End If
                Next
            End If
        Else
            txtIVASReducidoRep.Enabled = False
            txtPorIVASReducidoCli.Enabled = False
            txtRecargoSReducidoCli.Enabled = False
            chkCtaSRRepercutido.Enabled = False
            chkCtaSRRepercutido.Checked = False
            ' Same ordering as above: the combos are disabled only after chkCtaSRRepercutido has
            ' been reset.
            cboCtaIVASRRepercutido.Enabled = False
            cboCtaIVASRReRepercutido.Enabled = False
            cboCtaIVASRRepercutido.SelectedIndex = -1
            cboCtaIVASRReRepercutido.SelectedIndex = -1
            txtIVASReducidoRep.Text = ""
            txtPorIVASReducidoCli.Text = ""
            txtRecargoSReducidoCli.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Locks or unlocks the two super-reduced charged-tax account combos.
    ''' </summary>
    Private Sub chkCtaSRRepercutido_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCtaSRRepercutido.CheckedChanged
        If chkCtaSRRepercutido.Checked = True Then
            cboCtaIVASRRepercutido.Enabled = False
            cboCtaIVASRReRepercutido.Enabled = False
        Else
            cboCtaIVASRRepercutido.Enabled = True
            cboCtaIVASRReRepercutido.Enabled = True
        End If
    End Sub

#End Region

#Region "PORCENTAJES IMPUESTOS PROVEEDOR"


    ''' <summary>
    ''' Supplier-side version of the customer handlers. Checking preselects the first account entry
    ''' starting with "472" instead of "477"; unchecking disables the group and empties the rate,
    ''' percentage and surcharge boxes.
    ''' </summary>
    Private Sub chkIVAGeneralPro_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIVAGeneralPro.CheckedChanged
        Dim i As Int16 = 0
        If chkIVAGeneralPro.Checked = True Then
            txtIVAGeneralSop.Enabled = True
            txtPorIVAGeneralPro.Enabled = True
            txtRecargoGralPro.Enabled = True
            chkCtaGSoportado.Enabled = True
            chkCtaGSoportado.Checked = False
            cboCtaIVAGSoportado.Enabled = True
            cboCtaIVAGRESoportado.Enabled = True
            If cboCtaIVAGSoportado.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVAGSoportado.Items.Count - 1)
                    ' Example: with items "400000", "472000", "472100", index 1 is chosen.
                    If Strings.Left(cboCtaIVAGSoportado.Items(i).ToString, 3) = "472" Then
                        cboCtaIVAGSoportado.SelectedIndex = i : Exit For
                    End If
                Next
            End If
            If cboCtaIVAGRESoportado.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVAGRESoportado.Items.Count - 1)
                    If Strings.Left(cboCtaIVAGRESoportado.Items(i).ToString, 3) = "472" Then
                        cboCtaIVAGRESoportado.SelectedIndex = i : Exit For
                    End If
                Next
            End If
        Else
            txtIVAGeneralSop.Enabled = False
            txtPorIVAGeneralPro.Enabled = False
            txtRecargoGralPro.Enabled = False
            chkCtaGSoportado.Enabled = False
            chkCtaGSoportado.Checked = False
            ' As on the customer side, the combos are disabled after chkCtaGSoportado is reset, so
            ' any re-enabling by its handler is undone.
            cboCtaIVAGSoportado.Enabled = False
            cboCtaIVAGRESoportado.Enabled = False
            cboCtaIVAGSoportado.SelectedIndex = -1
            cboCtaIVAGRESoportado.SelectedIndex = -1
            txtIVAGeneralSop.Text = ""
            txtPorIVAGeneralPro.Text = ""
            txtRecargoGralPro.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Locks or unlocks the two general supported-tax account combos.
    ''' </summary>
    Private Sub chkCtaGSoportado_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCtaGSoportado.CheckedChanged
        If chkCtaGSoportado.Checked = True Then
            cboCtaIVAGSoportado.Enabled = False
            cboCtaIVAGRESoportado.Enabled = False
        Else
            cboCtaIVAGSoportado.Enabled = True
            cboCtaIVAGRESoportado.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reduced-rate supplier inputs. The same enable, "472"-prefix preselect and clear rules apply
    ''' as for the general supplier rate.
    ''' </summary>
    Private Sub chkIVAReducidoPro_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIVAReducidoPro.CheckedChanged
        Dim i As Int16 = 0
        If chkIVAReducidoPro.Checked = True Then
            txtIVAReducidoSop.Enabled = True
            txtPorIVAReducidoPro.Enabled = True
            txtRecargoReducidoPro.Enabled = True
            chkCtaRSoportado.Enabled = True
            chkCtaRSoportado.Checked = False
            cboCtaIVARSoportado.Enabled = True
            cboCtaIVARReSoportado.Enabled = True
            If cboCtaIVARSoportado.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVARSoportado.Items.Count - 1)
                    If Strings.Left(cboCtaIVARSoportado.Items(i).ToString, 3) = "472" Then
                        cboCtaIVARSoportado.SelectedIndex = i : Exit For
                    End If
                Next
            End If
            If cboCtaIVARReSoportado.Items.Count > 1 Then
                For i = 0 To CShort(cboCtaIVARReSoportado.Items.Count - 1)
                    If Strings.Left(cboCtaIVARReSoportado.Items(i).ToString, 3) = "472" Then
                        cboCtaIVARReSoportado.SelectedIndex = i : Exit For
                    End If
                Next
            End If
        Else
            txtIVAReducidoSop.Enabled = False
            txtPorIVAReducidoPro.Enabled = False
            txtRecargoReducidoPro.Enabled = False
            chkCtaRSoportado.Enabled = False
            chkCtaRSoportado.Checked = False
            ' Disabled after the checkbox reset, so the combos stay disabled whatever
            ' chkCtaRSoportado's handler did.
            cboCtaIVARSoportado.Enabled = False
            cboCtaIVARReSoportado.Enabled = False
            cboCtaIVARSoportado.SelectedIndex = -1
            cboCtaIVARReSoportado.SelectedIndex = -1
            txtIVAReducidoSop.Text = ""
            txtPorIVAReducidoPro.Text = ""
            txtRecargoReducidoPro.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Locks or unlocks the two reduced-rate supported-tax account combos.
    ''' </summary>
    Private Sub chkCtaRSoportado_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCtaRSoportado.CheckedChanged
        If chkCtaRSoportado.Checked = True Then
            cboCtaIVARSoportado.Enabled = False
            cboCtaIVARReSoportado.Enabled = False
        Else

            cboCtaIVARSoportado.Enabled = True
            cboCtaIVARReSoportado.Enabled = True
        End If
    End Sub

#End Region

#End Region

End Class
