Imports MySql.Data.MySqlClient

Partial Public Class AuditaIVA
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The tax types (svimp.oid_timp) the form writes: output VAT, input VAT and retentions.
    ''' </summary>
    Private Enum xTipoImpuesto
        eTipoIVASoportado = 538
        eTipoIVARepercutido = 539
        eTipoRetencion = 540
    End Enum

    ''' <summary>
    ''' Opens the connection with the settings of the program's settings file (appSettings of
    ''' AuditoriaIVA.exe.config); a setting left out points at this machine. Without a connection
    ''' the program tells the user and ends.
    ''' </summary>
    Private Sub IniciarConexion()
        Dim aCnf As System.Collections.Specialized.NameValueCollection = System.Configuration.ConfigurationManager.AppSettings
        With oCone.cnx.aDatosCnx
            .cnx_Host = If(aCnf("cnx_Host"), "127.0.0.1")
            .cnx_Port = If(aCnf("cnx_Port"), "3306")
            .cnx_UserDATO = If(aCnf("cnx_UserDATO"), "app")
            .cnx_PassUserDATO = If(aCnf("cnx_PassUserDATO"), "secret")
        End With
        oCone.aOpenCnx()
        If oCone.ObjConeMySql Is Nothing OrElse Not oCone.aIsConected() Then
            MessageBox.Show("No se ha podido conectar con el servidor " & oCone.cnx.aDatosCnx.cnx_Host & ":" & oCone.cnx.aDatosCnx.cnx_Port & ".", "  ATENCIÓN", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If
    End Sub

    ''' <summary>
    ''' The length of the account codes of the current company (usuarios.svcoem.cuenta); 7 when the
    ''' company has none.
    ''' </summary>
    Private Function BuscarLongitudCuenta() As Short
        Using aCmd As New MySqlCommand("SELECT cuenta FROM usuarios.svcoem WHERE oid_empr = @oid_empr", oCone.ObjConeMySql)
            aCmd.Parameters.AddWithValue("@oid_empr", xOIDEmpActual)
            Dim aCuenta As Object = aCmd.ExecuteScalar()
            If aCuenta Is Nothing OrElse IsDBNull(aCuenta) OrElse Val(aCuenta) <= 0 Then Return 7
            Return CShort(Val(aCuenta))
        End Using
    End Function

    ''' <summary>
    ''' Fills the articles tab's combos: the customer (Cli) ones with the output taxes (539) and the
    ''' supplier (Pro) ones with the input taxes (538), ordered by impuesto.
    ''' </summary>
    Private Sub CargarCombosImpuestosArticulos()
        Dim aCombos As ComboBox()() = {
            New ComboBox() {cboIVAGCliOrigen, cboIVAGCliDestino, cboIVARCliOrigen, cboIVARCliDestino, cboIVASRCliOrigen, cboIVASRCliDestino},
            New ComboBox() {cboIVAGProOrigen, cboIVAGProDestino, cboIVARProOrigen, cboIVARProDestino, cboIVASRProOrigen, cboIVASRProDestino}}
        Dim aTipos As String() = {"539", "538"}
        For i As Integer = 0 To 1
            xDTAudit = oCone.LDT("SELECT impuesto FROM dticomun.svimp WHERE oid_timp = '" & aTipos(i) & "' ORDER BY impuesto ")
            For Each aCbo As ComboBox In aCombos(i)
                aCbo.Items.Clear()
                If Not xDTAudit Is Nothing Then
                    For Each row As DataRow In xDTAudit.Rows
                        aCbo.Items.Add(row("impuesto"))
                    Next
                End If
                If aCbo.Items.Count > 0 Then aCbo.SelectedIndex = 0
            Next
        Next
        xDTAudit = Nothing
    End Sub

    ''' <summary>
    ''' The number typed in a box, read in the current culture; 0 when the box is empty or holds no
    ''' number, so the checks that follow give their own message instead of failing.
    ''' </summary>
    Private Function xNum(ByVal xTexto As String) As Double
        Dim aValor As Double = 0
        Double.TryParse(xTexto, aValor)
        Return aValor
    End Function

    ''' <summary>
    ''' Articles tab, "Aplicar cambios": on the current company's articles (EMPn.svart), each ticked
    ''' current tax is replaced by its new tax, sales side (Cli) in oid_imp_cli, purchase side (Pro) in
    ''' oid_imp_pro. The articles are chosen before any change, so an article moved by one row is not
    ''' moved again by another. With chkPVP ticked, a sales change also recomputes the net price so the
    ''' price with VAT stays the same: new price = old price x (1 + old %) / (1 + new %), the % being the
    ''' rate line (recargo 0) of each tax. Progreso follows the articles; the end message tells what
    ''' changed.
    ''' </summary>
    Private Sub cmdAplicaArticulos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAplicaArticulos.Click
        Dim aFilas As Object()() = {
            New Object() {chkAplicaGCli, cboIVAGCliOrigen, cboIVAGCliDestino, "539", "oid_imp_cli", "IVA general (clientes)"},
            New Object() {chkAplicaRCli, cboIVARCliOrigen, cboIVARCliDestino, "539", "oid_imp_cli", "IVA reducido (clientes)"},
            New Object() {chkAplicaSRCli, cboIVASRCliOrigen, cboIVASRCliDestino, "539", "oid_imp_cli", "IVA super reducido (clientes)"},
            New Object() {chkAplicaGPro, cboIVAGProOrigen, cboIVAGProDestino, "538", "oid_imp_pro", "IVA general (proveedores)"},
            New Object() {chkAplicaRPro, cboIVARProOrigen, cboIVARProDestino, "538", "oid_imp_pro", "IVA reducido (proveedores)"},
            New Object() {chkAplicaSRPro, cboIVASRProOrigen, cboIVASRProDestino, "538", "oid_imp_pro", "IVA super reducido (proveedores)"}}
        Dim aTabla As String = "EMP" & Convert.ToString(xOIDEmpActual) & ".svart"
        Dim aCambios As New List(Of Object())   ' {fila, oid_imp nuevo, factor antiguo, factor nuevo, articulos}
        Dim aTotal As Integer = 0
        Me.Cursor = Cursors.WaitCursor
        For Each aFila As Object() In aFilas
            Dim aOrigen As String = Convert.ToString(CType(aFila(1), ComboBox).SelectedItem)
            Dim aDestino As String = Convert.ToString(CType(aFila(2), ComboBox).SelectedItem)
            If Not CType(aFila(0), CheckBox).Checked OrElse aOrigen = "" OrElse aDestino = "" Then Continue For
            Dim aOidOrigen As Integer = BuscarOIDImpuesto(aOrigen, aFila(3))
            Dim aOidDestino As Integer = BuscarOIDImpuesto(aDestino, aFila(3))
            Dim aArticulos As New DataTable
            Using aCmd As New MySqlCommand("SELECT oid_art, precio FROM " & aTabla & " WHERE " & aFila(4) & " = @oid_imp", oCone.ObjConeMySql)
                aCmd.Parameters.AddWithValue("@oid_imp", aOidOrigen)
                Using aLector As MySqlDataReader = aCmd.ExecuteReader()
                    aArticulos.Load(aLector)
                End Using
            End Using
            aCambios.Add(New Object() {aFila, aOidDestino, BuscarFactorImpuesto(aOidOrigen), BuscarFactorImpuesto(aOidDestino), aArticulos})
            aTotal += aArticulos.Rows.Count
        Next
        Progreso.Minimum = 0
        Progreso.Maximum = Math.Max(aTotal, 1)
        Progreso.Value = 0
        Progreso.Visible = True
        Dim Mensaje As String = "Cambios aplicados en los artículos de " & xNomEmpActual & ":" & Environment.NewLine & Environment.NewLine
        For Each aCambio As Object() In aCambios
            Dim aFila As Object() = aCambio(0)
            Dim aPrecios As Boolean = chkPVP.Checked AndAlso aFila(4) = "oid_imp_cli"
            For Each aArt As DataRow In CType(aCambio(4), DataTable).Rows
                Dim aSql As String = "UPDATE " & aTabla & " SET " & aFila(4) & " = @oid_imp"
                If aPrecios Then aSql &= ", precio = @precio"
                Using aCmd As New MySqlCommand(aSql & " WHERE oid_art = @oid_art", oCone.ObjConeMySql)
                    aCmd.Parameters.AddWithValue("@oid_imp", aCambio(1))
                    aCmd.Parameters.AddWithValue("@precio", CDbl(aArt("precio")) * (1 + aCambio(2) / 100) / (1 + aCambio(3) / 100))
                    aCmd.Parameters.AddWithValue("@oid_art", aArt("oid_art"))
                    aCmd.ExecuteNonQuery()
                End Using
                Progreso.Value += 1
                Progreso.Refresh()
            Next
            Mensaje &= aFila(5) & ": " & CType(aFila(1), ComboBox).SelectedItem.ToString & "  ->  " & CType(aFila(2), ComboBox).SelectedItem.ToString & _
                       ": " & CType(aCambio(4), DataTable).Rows.Count & " artículos" & If(aPrecios, ", con el precio recalculado", "") & "." & Environment.NewLine
        Next
        If aCambios.Count = 0 Then Mensaje &= "No se ha marcado ningún impuesto a cambiar." & Environment.NewLine
        Progreso.Visible = False
        Me.Cursor = Cursors.Default
        MessageBox.Show(Mensaje & Environment.NewLine & "Total: " & aTotal & " artículos cambiados.", "   ATENCION", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' The oid_imp of the tax with this description and type (svimp.oid_timp); 0 when there is none.
    ''' </summary>
    Private Function BuscarOIDImpuesto(ByVal xDescrip As String, ByVal xTipo As String) As Integer
        Using aCmd As New MySqlCommand("SELECT oid_imp FROM dticomun.svimp WHERE impuesto = @impuesto AND oid_timp = @oid_timp ORDER BY oid_imp", oCone.ObjConeMySql)
            aCmd.Parameters.AddWithValue("@impuesto", xDescrip)
            aCmd.Parameters.AddWithValue("@oid_timp", xTipo)
            Return CInt(Val(Convert.ToString(aCmd.ExecuteScalar())))
        End Using
    End Function

    ''' <summary>
    ''' The % of the tax's rate line (svlimp with recargo 0); 0 when it has none.
    ''' </summary>
    Private Function BuscarFactorImpuesto(ByVal xOIDImp As Integer) As Double
        Using aCmd As New MySqlCommand("SELECT factor FROM dticomun.svlimp WHERE oid_imp = @oid_imp AND recargo = 0 ORDER BY orden", oCone.ObjConeMySql)
            aCmd.Parameters.AddWithValue("@oid_imp", xOIDImp)
            Dim aFactor As Object = aCmd.ExecuteScalar()
            If aFactor Is Nothing OrElse IsDBNull(aFactor) Then Return 0
            Return CDbl(aFactor)
        End Using
    End Function

End Class
