' Drives the interactive part of the IVA audit form: checkbox handlers enable or lock the account
' and origin/destination combos and preselect values, Validated handlers round-trip the rate boxes
' through xNum, and the help buttons show fixed step texts. The two generate handlers first call
' ValidarGrabacionIVA, then, for each ticked rate (general, reduced, super-reduced), create a tax
' header plus a rate line and a surcharge line whenever the matching xOIDLin* field is below 1,
' and finally link the line OIDs to accounts through Auditarsvlicu. Both handlers share the same
' xOIDIVA*, xOIDLin* and xOIDCta* fields, so validation must run first in each. The retention
' button looks up an existing retention by description before creating one, then links it to an
' account and reloads the retention combo and list. Option Strict Off is relied on throughout to
' assign Doubles to Text and query strings to Integer variables.
Option Strict Off
Option Explicit On
#Region "Imports"
Imports MyDvr3.CVariables
Imports DtiMyDvr3
Imports System.Data.SqlClient
#End Region
Partial Public Class AuditaIVA
    Inherits System.Windows.Forms.Form

#Region "Eventos Combo"
    ''' <summary>
    ''' Ticking the supplier super-reduced box enables its description, rate and surcharge inputs
    ''' and its two account combos, then preselects in each combo the first entry whose text starts
    ''' with "472". Unticking disables the same controls and clears their text and selection, so no
    ''' stale value is left behind a disabled control.
    ''' </summary>
    Private Sub chkIVASReducidoPro_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIVASReducidoPro.CheckedChanged
        Dim i As Int16
        If chkIVASReducidoPro.Checked Then
            txtIVASReducidoSop.Enabled = True
            txtPorIVASReducidoPro.Enabled = True
            txtRecargoSReducidoPro.Enabled = True
            chkCtaSRSoportado.Enabled = True
            ' Clearing the same-account box here raises its own handler only if it was ticked;
            ' that handler re-enables the combos, which the next two lines do anyway.
            chkCtaSRSoportado.Checked = False
            cboCtaIVASRSoportado.Enabled = True
            cboCtaIVASRReSoportado.Enabled = True
            ' The search runs only when the combo holds more than one entry, so a single-entry
            ' list is left without a selection; if no entry starts with "472" the current
            ' selection stays as it was. For example, with items "470...", "472000001 ...",
            ' "472000002 ...", index 1 is chosen and the loop stops.
            If cboCtaIVASRSoportado.Items.Count > 1 Then
                For i = 0 To cboCtaIVASRSoportado.Items.Count - 1
                    If Microsoft.VisualBasic.Strings.Left(cboCtaIVASRSoportado.Items(i).ToString, 3) = "472" Then
                        cboCtaIVASRSoportado.SelectedIndex = i
                        Exit For
                    End If
                Next i
            End If

            If cboCtaIVASRReSoportado.Items.Count > 1 Then
                For i = 0 To cboCtaIVASRReSoportado.Items.Count - 1
                    If Microsoft.VisualBasic.Strings.Left(cboCtaIVASRReSoportado.Items(i).ToString, 3) = "472" Then
                        cboCtaIVASRReSoportado.SelectedIndex = i
                        Exit For
                    End If
                Next i
            End If
        Else
            txtIVASReducidoSop.Enabled = False
            txtPorIVASReducidoPro.Enabled = False
            txtRecargoSReducidoPro.Enabled = False
            chkCtaSRSoportado.Enabled = False
            ' The box is unticked before the combos are disabled because its handler enables them
            ' when it becomes unchecked; doing it after would leave the combos enabled.
            chkCtaSRSoportado.Checked = False
            cboCtaIVASRSoportado.Enabled = False
            cboCtaIVASRReSoportado.Enabled = False
            ' SelectedIndex -1 clears the selection, so a later save sees no account for this
            ' rate.
            cboCtaIVASRSoportado.SelectedIndex = -1
            cboCtaIVASRReSoportado.SelectedIndex = -1
            txtIVASReducidoSop.Text = ""
            txtPorIVASReducidoPro.Text = ""
            txtRecargoSReducidoPro.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' While ticked, the two super-reduced supplier account combos are locked but keep their
    ''' current selection; unticking makes them editable again with that same selection.
    ''' </summary>
    Private Sub chkCtaSRSoportado_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCtaSRSoportado.CheckedChanged
        If chkCtaSRSoportado.Checked Then
            cboCtaIVASRSoportado.Enabled = False
            cboCtaIVASRReSoportado.Enabled = False
        Else
            cboCtaIVASRSoportado.Enabled = True
            cboCtaIVASRReSoportado.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Each of the Aplica handlers below follows one pattern for an origin/destination combo pair:
    ''' ticking enables both and selects the first entry when the list is not empty, unticking
    ''' disables both and clears their selection to -1.
    ''' </summary>
    Private Sub chkAplicaGCli_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicaGCli.CheckedChanged
        If chkAplicaGCli.Checked Then
            cboIVAGCliOrigen.Enabled = True
            cboIVAGCliDestino.Enabled = True
            ' An empty combo is left at its current index, since setting SelectedIndex 0 on an
            ' empty list would throw.
            If cboIVAGCliOrigen.Items.Count > 0 Then cboIVAGCliOrigen.SelectedIndex = 0
            If cboIVAGCliDestino.Items.Count > 0 Then cboIVAGCliDestino.SelectedIndex = 0
        Else
            cboIVAGCliOrigen.Enabled = False
            cboIVAGCliDestino.Enabled = False
            cboIVAGCliOrigen.SelectedIndex = -1
            cboIVAGCliDestino.SelectedIndex = -1
        End If
    End Sub
    ''' <summary>
    ''' Same enable, preselect and clear pattern for the client R pair.
    ''' </summary>
    Private Sub chkAplicaRCli_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicaRCli.CheckedChanged
        If chkAplicaRCli.Checked Then
            cboIVARCliOrigen.Enabled = True
            cboIVARCliDestino.Enabled = True
            If cboIVARCliOrigen.Items.Count > 0 Then cboIVARCliOrigen.SelectedIndex = 0
            If cboIVARCliDestino.Items.Count > 0 Then cboIVARCliDestino.SelectedIndex = 0
        Else
            cboIVARCliOrigen.Enabled = False
            cboIVARCliDestino.Enabled = False
            cboIVARCliOrigen.SelectedIndex = -1
            cboIVARCliDestino.SelectedIndex = -1
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the client SR pair.
    ''' </summary>
    Private Sub chkAplicaSRCli_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicaSRCli.CheckedChanged
        If chkAplicaSRCli.Checked Then
            cboIVASRCliOrigen.Enabled = True
            cboIVASRCliDestino.Enabled = True
            If cboIVASRCliOrigen.Items.Count > 0 Then cboIVASRCliOrigen.SelectedIndex = 0
            If cboIVASRCliDestino.Items.Count > 0 Then cboIVASRCliDestino.SelectedIndex = 0
        Else
            cboIVASRCliOrigen.Enabled = False
            cboIVASRCliDestino.Enabled = False
            cboIVASRCliOrigen.SelectedIndex = -1
            cboIVASRCliDestino.SelectedIndex = -1
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the supplier G pair; the three supplier handlers mirror the three client
    ''' ones.
    ''' </summary>
    Private Sub chkAplicaGPro_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicaGPro.CheckedChanged
        If chkAplicaGPro.Checked Then
            cboIVAGProOrigen.Enabled = True
            cboIVAGProDestino.Enabled = True
            If cboIVAGProOrigen.Items.Count > 0 Then cboIVAGProOrigen.SelectedIndex = 0
            If cboIVAGProDestino.Items.Count > 0 Then cboIVAGProDestino.SelectedIndex = 0
        Else
            cboIVAGProOrigen.Enabled = False
            cboIVAGProDestino.Enabled = False
            cboIVAGProOrigen.SelectedIndex = -1
            cboIVAGProDestino.SelectedIndex = -1
        End If
    End Sub
    Private Sub chkAplicaRPro_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicaRPro.CheckedChanged
        If chkAplicaRPro.Checked Then
            cboIVARProOrigen.Enabled = True
            cboIVARProDestino.Enabled = True
            If cboIVARProOrigen.Items.Count > 0 Then cboIVARProOrigen.SelectedIndex = 0
            If cboIVARProDestino.Items.Count > 0 Then cboIVARProDestino.SelectedIndex = 0
        Else
            cboIVARProOrigen.Enabled = False
            cboIVARProDestino.Enabled = False
            cboIVARProOrigen.SelectedIndex = -1
            cboIVARProDestino.SelectedIndex = -1
        End If
    End Sub
    Private Sub chkAplicaSRPro_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAplicaSRPro.CheckedChanged
        If chkAplicaSRPro.Checked Then
            cboIVASRProOrigen.Enabled = True
            cboIVASRProDestino.Enabled = True
            If cboIVASRProOrigen.Items.Count > 0 Then cboIVASRProOrigen.SelectedIndex = 0
            If cboIVASRProDestino.Items.Count > 0 Then cboIVASRProDestino.SelectedIndex = 0
        Else
            cboIVASRProOrigen.Enabled = False
            cboIVASRProDestino.Enabled = False
            cboIVASRProOrigen.SelectedIndex = -1
            cboIVASRProDestino.SelectedIndex = -1
        End If
    End Sub
#End Region

#Region "Eventos Valida"
    Private Sub txtPorIVAGeneralCli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPorIVAGeneralCli.Validated
        ' The text itself is the format string, so "##0.00" is ignored and no mask is applied. The
        ' effect is parsing to Double and writing back, which drops trailing zeros (21.00 becomes
        ' 21). Empty or non-numeric text becomes 0, which the checks before saving report.
        txtPorIVAGeneralCli.Text = xNum(String.Format(Me.txtPorIVAGeneralCli.Text, "##0.00"))
    End Sub
    Private Sub txtRecargoGralCli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecargoGralCli.Validated
        ' The text is the format string and "{0:N}" is only a leftover argument, so no thousands
        ' grouping is added. The value is parsed to Double in the current culture and written
        ' back, so 5.20 becomes 5.2. Empty or non-numeric text becomes 0.
        txtRecargoGralCli.Text = xNum(String.Format(Me.txtRecargoGralCli.Text, "{0:N}"))
    End Sub
    ''' <summary>
    ''' Validated only fires when focus leaves a box after user editing, so values set in code, such
    ''' as those written by the default-load buttons, are not passed through these handlers.
    ''' </summary>
    Private Sub txtPorIVAReducidoCli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPorIVAReducidoCli.Validated
        txtPorIVAReducidoCli.Text = xNum(String.Format(Me.txtPorIVAReducidoCli.Text, "{0:N}"))
    End Sub
    Private Sub txtRecargoReducidoCli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecargoReducidoCli.Validated
        txtRecargoReducidoCli.Text = xNum(String.Format(Me.txtRecargoReducidoCli.Text, "{0:N}"))
    End Sub
    Private Sub txtPorIVASReducidoCli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPorIVASReducidoCli.Validated
        txtPorIVASReducidoCli.Text = xNum(String.Format(Me.txtPorIVASReducidoCli.Text, "{0:N}"))
    End Sub
    Private Sub txtRecargoSReducidoCli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecargoSReducidoCli.Validated
        txtRecargoSReducidoCli.Text = xNum(String.Format(Me.txtRecargoSReducidoCli.Text, "{0:N}"))
    End Sub
    Private Sub txtPorIVAGeneralPro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPorIVAGeneralPro.Validated
        txtPorIVAGeneralPro.Text = xNum(String.Format(Me.txtPorIVAGeneralPro.Text, "{0:N}"))
    End Sub
    Private Sub txtRecargoGralPro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecargoGralPro.Validated
        txtRecargoGralPro.Text = xNum(String.Format(Me.txtRecargoGralPro.Text, "{0:N}"))
    End Sub
    Private Sub txtPorIVAReducidoPro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPorIVAReducidoPro.Validated
        txtPorIVAReducidoPro.Text = xNum(String.Format(Me.txtPorIVAReducidoPro.Text, "{0:N}"))
    End Sub
    Private Sub txtRecargoReducidoPro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecargoReducidoPro.Validated
        txtRecargoReducidoPro.Text = xNum(String.Format(Me.txtRecargoReducidoPro.Text, "{0:N}"))
    End Sub
    Private Sub txtPorIVASReducidoPro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPorIVASReducidoPro.Validated
        txtPorIVASReducidoPro.Text = xNum(String.Format(Me.txtPorIVASReducidoPro.Text, "{0:N}"))
    End Sub
    Private Sub txtRecargoSReducidoPro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecargoSReducidoPro.Validated
        txtRecargoSReducidoPro.Text = xNum(String.Format(Me.txtRecargoSReducidoPro.Text, "{0:N}"))
    End Sub
#End Region

#Region "Botones"
    ''' <summary>
    ''' Each of the five help buttons in this region only builds a fixed multi-line message and
    ''' shows it; none reads or changes form state.
    ''' </summary>
    Private Sub btnAyudaEmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAyudaEmp.Click
        Dim Mensaje As String
        Mensaje = "Paso 2. Asignacion de IVA's por defecto en la empresa" & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Los IVA's seleccionados son los definidos por defecto en la empresa seleccionada." & Environment.NewLine
        Mensaje = Mensaje & "Seleccione los nuevos IVA's por defecto y pulse el botón de aplicar cambios." & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Recuerde que este proceso deberá aplicarlo a todas las empresas que tenga" & Environment.NewLine
        Mensaje = Mensaje & "activas en su sistema."
        MessageBox.Show(Mensaje, " Autoayuda", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Sub btnInfoRepercutido_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfoRepercutido.Click
        Dim Mensaje As String
        Mensaje = "Paso 1. Generacion de los IVA's repercutidos (clientes)" & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Pulse el botón de carga por defecto para rellenar automáticamente los impuestos repercutidos" & Environment.NewLine
        Mensaje = Mensaje & "(general 21% - recargo 5,2%, reducido 10% - 1,4%, super reducido 4% - 0,5%)," & Environment.NewLine
        Mensaje = Mensaje & "o marque cada IVA a generar e introduzca su descripción, porcentaje y recargo." & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Seleccione las cuentas (477) del IVA y del recargo para la empresa seleccionada, o marque" & Environment.NewLine
        Mensaje = Mensaje & """Aplicar misma cuenta IVA anterior"" para asignar al nuevo impuesto la cuenta utilizada hasta ahora." & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Pulse el botón Generar para dar de alta los impuestos repercutidos seleccionados" & Environment.NewLine
        Mensaje = Mensaje & "y sus relaciones con las cuentas."
        MessageBox.Show(Mensaje, " Autoayuda", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Sub btnInfoSoportado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfoSoportado.Click
        Dim Mensaje As String
        Mensaje = "Paso 1. Generacion de los IVA's soportados (proveedores)" & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Pulse el botón de carga por defecto para rellenar automáticamente los impuestos soportados" & Environment.NewLine
        Mensaje = Mensaje & "(general 21% - recargo 5,2%, reducido 10% - 1,4%, super reducido 4% - 0,5%)," & Environment.NewLine
        Mensaje = Mensaje & "o marque cada IVA a generar e introduzca su descripción, porcentaje y recargo." & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Seleccione las cuentas (472) del IVA y del recargo para la empresa seleccionada, o marque" & Environment.NewLine
        Mensaje = Mensaje & """Aplicar misma cuenta IVA anterior"" para asignar al nuevo impuesto la cuenta utilizada hasta ahora." & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Pulse el botón Generar para dar de alta los impuestos soportados seleccionados" & Environment.NewLine
        Mensaje = Mensaje & "y sus relaciones con las cuentas."
        MessageBox.Show(Mensaje, " Autoayuda", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Sub btnAyudaArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAyudaArt.Click
        Dim Mensaje As String
        Mensaje = "Paso 3. Cambio de los IVA's en los artículos" & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Marque los IVA's a cambiar en los artículos para la venta (clientes) y para la compra (proveedores)." & Environment.NewLine
        Mensaje = Mensaje & "Seleccione en cada uno el impuesto actual del artículo y el nuevo impuesto." & Environment.NewLine
        Mensaje = Mensaje & "Marque ""Mantener el mismo precio de venta actual"" para cambiar la base imponible" & Environment.NewLine
        Mensaje = Mensaje & "de modo que el PVP se mantenga aplicando el nuevo impuesto (solo ventas)." & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Pulse el botón de aplicar cambios: se cambian los artículos de la empresa seleccionada." & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Recuerde que este proceso deberá aplicarlo a todas las empresas que tenga" & Environment.NewLine
        Mensaje = Mensaje & "activas en su sistema."
        MessageBox.Show(Mensaje, " Autoayuda", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Sub btnAyudaRet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAyudaRet.Click
        Dim Mensaje As String
        Mensaje = "Paso 4. Generacion de retenciones nuevas" & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Introduzca el código, el concepto y el porcentaje de la nueva retención." & Environment.NewLine
        Mensaje = Mensaje & "Seleccione la cuenta a asignar a la retención en la empresa seleccionada." & Environment.NewLine & Environment.NewLine
        Mensaje = Mensaje & "Pulse el botón Generar: si ya existe una retención con el mismo concepto, sólo se le asigna la cuenta." & Environment.NewLine
        Mensaje = Mensaje & "La lista muestra las retenciones activas con su cuenta en la empresa seleccionada."
        MessageBox.Show(Mensaje, " Autoayuda", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' Ticks the three client rate boxes and fills description, rate and surcharge with the fixed
    ''' values 21/5.2, 10/1.4 and 4/0.5, then ticks the three same-account boxes.
    ''' </summary>
    Private Sub cmdCargaDefectoRep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargaDefectoRep.Click
        chkIVAGeneralCli.Checked = True
        txtIVAGeneralRep.Text = "21%   IVA Repercutido"
        txtPorIVAGeneralCli.Text = Convert.ToDouble("21")
        If SeparadorDecimal = "," Then txtRecargoGralCli.Text = Convert.ToDouble("5,2") Else txtRecargoGralCli.Text = Convert.ToDouble("5.2")
        chkIVAReducidoCli.Checked = True
        txtIVAReducidoRep.Text = "10%   IVA Repercutido"
        txtPorIVAReducidoCli.Text = Convert.ToDouble("10")
        If SeparadorDecimal = "," Then txtRecargoReducidoCli.Text = Convert.ToDouble("1,4") Else txtRecargoReducidoCli.Text = Convert.ToDouble("1.4")
        chkIVASReducidoCli.Checked = True
        txtIVASReducidoRep.Text = "4%   IVA Repercutido"
        txtPorIVASReducidoCli.Text = Convert.ToDouble("4")
        If SeparadorDecimal = "," Then txtRecargoSReducidoCli.Text = Convert.ToDouble("0,5") Else txtRecargoSReducidoCli.Text = Convert.ToDouble("0.5")
        chkCtaGRepercutido.Checked = True
        chkCtaRRepercutido.Checked = True
        chkCtaSRRepercutido.Checked = True
    End Sub
    ''' <summary>
    ''' Supplier counterpart of the client default load, with the same rates and "IVA Soportado"
    ''' descriptions.
    ''' </summary>
    Private Sub cmdCargaDefectoSop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargaDefectoSop.Click
        chkIVAGeneralPro.Checked = True
        txtIVAGeneralSop.Text = "21%   IVA Soportado"
        txtPorIVAGeneralPro.Text = Convert.ToDouble("21")
        If SeparadorDecimal = "," Then txtRecargoGralPro.Text = Convert.ToDouble("5,2") Else txtRecargoGralPro.Text = Convert.ToDouble("5.2")
        chkIVAReducidoPro.Checked = True
        txtIVAReducidoSop.Text = "10%   IVA Soportado"
        txtPorIVAReducidoPro.Text = Convert.ToDouble("10")
        If SeparadorDecimal = "," Then txtRecargoReducidoPro.Text = Convert.ToDouble("1,4") Else txtRecargoReducidoPro.Text = Convert.ToDouble("1.4")
        ' Ticking this box runs chkIVASReducidoPro_CheckedChanged, which enables the inputs,
        ' unticks the same-account box and preselects "472" accounts; the description and rate set
        ' next then overwrite the fields it cleared.
        chkIVASReducidoPro.Checked = True
        txtIVASReducidoSop.Text = "4%   IVA Soportado"
        txtPorIVASReducidoPro.Text = Convert.ToDouble("4")
        If SeparadorDecimal = "," Then txtRecargoSReducidoPro.Text = Convert.ToDouble("0,5") Else txtRecargoSReducidoPro.Text = Convert.ToDouble("0.5")
        chkCtaGSoportado.Checked = True
        chkCtaRSoportado.Checked = True
        ' This must come after the super-reduced box is ticked, because that box's handler resets
        ' chkCtaSRSoportado to unchecked; ticking it here locks the two account combos.
        chkCtaSRSoportado.Checked = True
    End Sub
    ''' <summary>
    ''' Generates the client (repercutido) taxes: after validation passes, each ticked rate gets a
    ''' header and two lines if none exists yet, and every existing or new line is linked to its
    ''' account.
    ''' </summary>
    Private Sub cmdAplicarRep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAplicarRep.Click
        Dim Mensaje As String = ""
        ' The surcharge text is normalised through Double before validation; non-numeric text
        ' becomes 0, which ValidarGrabacionIVA reports.
        txtRecargoGralCli.Text = xNum(txtRecargoGralCli.Text)
        ' False selects the repercutido checks; an empty result means everything passed, any other
        ' text is the message shown in the Else branch.
        Mensaje = ValidarGrabacionIVA(False)
        If Mensaje = "" Then
            If chkIVAGeneralCli.Checked = True Then
                ' A line OID below 1 means this rate has no line yet, so the header is created
                ' first and both lines are attached to its OID; otherwise only the account links
                ' below are written.
                If xOIDLinIvaG < 1 Then
                    xOIDIVAGeneral = oCone.ObtenerOid(1)
                    ' The tax code is fixed per slot ("21REP", "10REP", "4REP") whatever
                    ' percentage is typed; the description comes from the trimmed text box.
                    InsertarCabeceraImpuesto(xTipoImpuesto.eTipoIVARepercutido, xOIDIVAGeneral, "21REP", txtIVAGeneralRep.Text.Trim)
                    xOIDLinIvaG = oCone.ObtenerOid(1)
                    ' The first argument False marks the rate line, True on the next call marks
                    ' the surcharge line; each line takes a fresh OID from ObtenerOid(1).
                    InsertarLineaImpuesto(False, xOIDIVAGeneral, xOIDLinIvaG, Convert.ToDouble(txtPorIVAGeneralCli.Text))
                    xOIDLinIvaReG = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(True, xOIDIVAGeneral, xOIDLinIvaReG, Convert.ToDouble(txtRecargoGralCli.Text))
                End If
                ' These links run for newly created and for already existing lines alike, so the
                ' chosen IVA and surcharge accounts are written every time the button is pressed.
                If xOIDLinIvaG > 1 Then Auditarsvlicu(xOIDLinIvaG, xOIDCtaIVAG)   '-- Cta_IVA
                If xOIDLinIvaReG > 1 Then Auditarsvlicu(xOIDLinIvaReG, xOIDCtaRecG) '-- Cta_Recargo
            End If
            If chkIVAReducidoCli.Checked = True Then
                If xOIDLinIvaR < 1 Then
                    xOIDIVAReducido = oCone.ObtenerOid(1)
                    InsertarCabeceraImpuesto(xTipoImpuesto.eTipoIVARepercutido, xOIDIVAReducido, "10REP", txtIVAReducidoRep.Text.Trim)
                    xOIDLinIvaR = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(False, xOIDIVAReducido, xOIDLinIvaR, Convert.ToDouble(txtPorIVAReducidoCli.Text))
                    xOIDLinIvaReR = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(True, xOIDIVAReducido, xOIDLinIvaReR, Convert.ToDouble(txtRecargoReducidoCli.Text))
                End If
                If xOIDLinIvaR > 1 Then Auditarsvlicu(xOIDLinIvaR, xOIDCtaIVAR)   '-- Cta_IVA
                If xOIDLinIvaReR > 1 Then Auditarsvlicu(xOIDLinIvaReR, xOIDCtaRecR)   '-- Cta_Recargo
            End If
            If chkIVASReducidoCli.Checked = True Then
                If xOIDLinIvaSR < 1 Then
                    xOIDIVASReducido = oCone.ObtenerOid(1)
                    InsertarCabeceraImpuesto(xTipoImpuesto.eTipoIVARepercutido, xOIDIVASReducido, "4REP", txtIVASReducidoRep.Text.Trim)
                    xOIDLinIvaSR = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(False, xOIDIVASReducido, xOIDLinIvaSR, Convert.ToDouble(txtPorIVASReducidoCli.Text))
                    xOIDLinIvaReSR = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(True, xOIDIVASReducido, xOIDLinIvaReSR, Convert.ToDouble(txtRecargoSReducidoCli.Text))
                End If
                If xOIDLinIvaSR > 1 Then Auditarsvlicu(xOIDLinIvaSR, xOIDCtaIVASR)   '-- Cta_IVA
                If xOIDLinIvaReSR > 1 Then Auditarsvlicu(xOIDLinIvaReSR, xOIDCtaRecSR)   '-- Cta_Recargo
            End If
            MessageBox.Show("Impuestos (IVA REPERCUTIDO) generados ", "ATENCION", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' On a failed validation nothing is inserted or linked; the validator's text is shown
            ' as is.
            MessageBox.Show(Mensaje, "  ATENCION", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    ''' <summary>
    ''' Supplier (soportado) counterpart of cmdAplicarRep with codes "21SOP", "10SOP" and "4SOP" and
    ''' the eTipoIVASoportado header type.
    ''' </summary>
    Private Sub cmdAplicarSoportado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAplicarSoportado.Click
        Dim Mensaje As String = ""
        ' True selects the soportado checks; unlike the client handler, no surcharge text is
        ' normalised before validating.
        Mensaje = ValidarGrabacionIVA(True)
        If Mensaje = "" Then
            If chkIVAGeneralPro.Checked = True Then
                ' These are the same OID fields the repercutido handler uses. ValidarGrabacionIVA
                ' resets them and fills them only from the soportado taxes it finds.
                If xOIDLinIvaG < 1 Then
                    xOIDIVAGeneral = oCone.ObtenerOid(1)
                    InsertarCabeceraImpuesto(xTipoImpuesto.eTipoIVASoportado, xOIDIVAGeneral, "21SOP", txtIVAGeneralSop.Text.Trim)
                    xOIDLinIvaG = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(False, xOIDIVAGeneral, xOIDLinIvaG, Convert.ToDouble(txtPorIVAGeneralPro.Text))
                    xOIDLinIvaReG = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(True, xOIDIVAGeneral, xOIDLinIvaReG, Convert.ToDouble(txtRecargoGralPro.Text))
                End If
                ' The account fields xOIDCtaIVAG and xOIDCtaRecG are the same ones the client
                ' handler uses, so their values come from the validation just run.
                If xOIDLinIvaG > 1 Then Auditarsvlicu(xOIDLinIvaG, xOIDCtaIVAG)
                If xOIDLinIvaReG > 1 Then Auditarsvlicu(xOIDLinIvaReG, xOIDCtaRecG)
            End If
            If chkIVAReducidoPro.Checked = True Then
                If xOIDLinIvaR < 1 Then
                    xOIDIVAReducido = oCone.ObtenerOid(1)
                    InsertarCabeceraImpuesto(xTipoImpuesto.eTipoIVASoportado, xOIDIVAReducido, "10SOP", txtIVAReducidoSop.Text.Trim)
                    xOIDLinIvaR = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(False, xOIDIVAReducido, xOIDLinIvaR, Convert.ToDouble(txtPorIVAReducidoPro.Text))
                    xOIDLinIvaReR = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(True, xOIDIVAReducido, xOIDLinIvaReR, Convert.ToDouble(txtRecargoReducidoPro.Text))
                End If
                If xOIDLinIvaR > 1 Then Auditarsvlicu(xOIDLinIvaR, xOIDCtaIVAR)
                If xOIDLinIvaReR > 1 Then Auditarsvlicu(xOIDLinIvaReR, xOIDCtaRecR)
            End If
            If chkIVASReducidoPro.Checked = True Then
                If xOIDLinIvaSR < 1 Then
                    xOIDIVASReducido = oCone.ObtenerOid(1)
                    InsertarCabeceraImpuesto(xTipoImpuesto.eTipoIVASoportado, xOIDIVASReducido, "4SOP", txtIVASReducidoSop.Text.Trim)
                    xOIDLinIvaSR = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(False, xOIDIVASReducido, xOIDLinIvaSR, Convert.ToDouble(txtPorIVASReducidoPro.Text))
                    xOIDLinIvaReSR = oCone.ObtenerOid(1)
                    InsertarLineaImpuesto(True, xOIDIVASReducido, xOIDLinIvaReSR, Convert.ToDouble(txtRecargoSReducidoPro.Text))
                End If
                If xOIDLinIvaSR > 1 Then Auditarsvlicu(xOIDLinIvaSR, xOIDCtaIVASR)  '--Cta_IVA
                If xOIDLinIvaReSR > 1 Then Auditarsvlicu(xOIDLinIvaReSR, xOIDCtaRecSR)  '-- Cta_Recargo
            End If
            MessageBox.Show("Impuestos (IVA SOPORTADO) generados.", "ATENCION", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show(Mensaje, "  ATENCION", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    ''' <summary>
    ''' Creates a retention if none with the same description exists, then links its single line to
    ''' the selected account and refreshes the retention combo and list.
    ''' </summary>
    Private Sub cmdGeneraRet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGeneraRet.Click
        Dim CuentaRetencion As String
        Dim tabla As DataTable = Nothing
        Dim OIDRet As Integer = 0
        Dim OIDlimp As Integer = 0
        Dim OIDCuenta As Integer = 0
        CuentaRetencion = ""
        ' The checks run in order and stop at the first failure, focusing the control to fix:
        ' code, description, a non-zero percentage, then a selected account.
        If txtCodRetencion.Text = "" Then
            MessageBox.Show("Introduzca un código para la nueva retencíon.", "Retenciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtCodRetencion.Focus()
            Exit Sub
        ElseIf txtDesRetencion.Text = "" Then
            MessageBox.Show("Introduzca una descripción para la nueva retencíon.", "Retenciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtDesRetencion.Focus()
            Exit Sub
        ElseIf xNum(txtPorcentajeRetencion.Text) = 0 Then
            MessageBox.Show("Introduzca un porcentaje de retención.", "Retenciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtPorcentajeRetencion.Focus()
            Exit Sub
        ElseIf Convert.ToString(cboCuentaRetencion.SelectedItem).Trim = "" Then
            MessageBox.Show("Introduzca na cuenta para asignar a la retencion.", "Retenciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            cboCuentaRetencion.Focus()
            Exit Sub
        Else
            ' Looks for an existing retention (type '540') by its description, not by its code,
            ' joined to its line so both OIDs come back together.
            sSql = "SELECT svimp.oid_imp, svlimp.oid_limp "
            sSql = sSql & "FROM dticomun.svimp, dticomun.svlimp "
            sSql = sSql & "WHERE svimp.oid_timp = '540' "
            sSql = sSql & "AND svimp.oid_imp = svlimp.oid_imp "
            sSql = sSql & "AND svimp.impuesto = " & MyDvr3.cVt.ToDB(txtDesRetencion.Text.Trim) & " "
            tabla = oCone.LDT(sSql)
            If tabla Is Nothing = False Then
                If tabla.Rows.Count > 0 Then
                    ' Only the first matching row is used; the string values are converted to
                    ' Integer implicitly under Option Strict Off.
                    OIDRet = tabla.Rows(0)("oid_imp").ToString()
                    OIDlimp = tabla.Rows(0)("oid_limp").ToString()
                End If
                tabla = Nothing
            End If
        End If
        ' This block is reached only after the lookup, since every failed check above exits the
        ' Sub; OIDRet still 0 means no retention with that description was found.
        If OIDRet = 0 Then
            OIDRet = oCone.ObtenerOid(1)
            ' A new retention gets the user's code and description; it has one rate line and no
            ' surcharge line, unlike the IVA taxes.
            InsertarCabeceraImpuesto(xTipoImpuesto.eTipoRetencion, OIDRet, txtCodRetencion.Text.Trim, txtDesRetencion.Text.Trim)
            OIDlimp = oCone.ObtenerOid(1)
            InsertarLineaImpuesto(False, OIDRet, OIDlimp, Convert.ToDouble(txtPorcentajeRetencion.Text))
        End If
        ' The account code is the first xLenCuenta characters of the selected entry's text, which
        ' are then resolved to an OID.
        CuentaRetencion = Microsoft.VisualBasic.Left(Convert.ToString(cboCuentaRetencion.SelectedItem).Trim, xLenCuenta)
        OIDCuenta = BuscarOIDCuentaRet(CuentaRetencion)
        ' The link is written whether the retention was just created or already existed, which
        ' matches the help text: an existing retention only gets the account assigned.
        Auditarsvlicu(OIDlimp, OIDCuenta)
        ' The combo and list are reloaded after the link so the new retention and its account
        ' appear; the list is configured before it is filled.
        CargarComboRetenciones()
        ConfigurarListaRetenciones()
        CargarListaRetenciones()
    End Sub
#End Region

End Class
