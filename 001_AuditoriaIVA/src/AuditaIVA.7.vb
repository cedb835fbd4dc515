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

End Class
