Partial Class AuditaIVA
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AuditaIVA))
        Me.tblPrincipal = New System.Windows.Forms.TableLayoutPanel
        Me.tblBotones = New System.Windows.Forms.TableLayoutPanel
        Me.cmdSalir = New System.Windows.Forms.Button
        Me.cboEmpImp = New System.Windows.Forms.ComboBox
        Me.tabIVA = New System.Windows.Forms.TabControl
        Me.TabGeneraIVA = New System.Windows.Forms.TabPage
        Me.TabIVAs = New System.Windows.Forms.TabControl
        Me.TabRepercutido = New System.Windows.Forms.TabPage
        Me.tblIVARep = New System.Windows.Forms.TableLayoutPanel
        Me.btnInfoRepercutido = New System.Windows.Forms.Button
        Me.cmdAplicarRep = New System.Windows.Forms.Button
        Me.lblTituloPaso1 = New System.Windows.Forms.Label
        Me.pnlIVAGeneralCli = New System.Windows.Forms.Panel
        Me.tblIVAGralRep = New System.Windows.Forms.TableLayoutPanel
        Me.chkIVAGeneralCli = New System.Windows.Forms.CheckBox
        Me.txtRecargoGralCli = New System.Windows.Forms.MaskedTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtPorIVAGeneralCli = New System.Windows.Forms.MaskedTextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label42 = New System.Windows.Forms.Label
        Me.txtIVAGeneralRep = New System.Windows.Forms.TextBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.Label45 = New System.Windows.Forms.Label
        Me.chkCtaGRepercutido = New System.Windows.Forms.CheckBox
        Me.cboCtaIVAGRepercutido = New System.Windows.Forms.ComboBox
        Me.cboCtaIVAGRERepercutido = New System.Windows.Forms.ComboBox
        Me.pnlIVAReducidoCli = New System.Windows.Forms.Panel
        Me.tblIVAReducidoRep = New System.Windows.Forms.TableLayoutPanel
        Me.chkIVAReducidoCli = New System.Windows.Forms.CheckBox
        Me.txtRecargoReducidoCli = New System.Windows.Forms.MaskedTextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtPorIVAReducidoCli = New System.Windows.Forms.MaskedTextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label43 = New System.Windows.Forms.Label
        Me.txtIVAReducidoRep = New System.Windows.Forms.TextBox
        Me.Label46 = New System.Windows.Forms.Label
        Me.Label55 = New System.Windows.Forms.Label
        Me.chkCtaRRepercutido = New System.Windows.Forms.CheckBox
        Me.cboCtaIVARRepercutido = New System.Windows.Forms.ComboBox
        Me.cboCtaIVARReRepercutido = New System.Windows.Forms.ComboBox
        Me.pnlIVASReducidoCli = New System.Windows.Forms.Panel
        Me.tblIVASReducidoRep = New System.Windows.Forms.TableLayoutPanel
        Me.chkIVASReducidoCli = New System.Windows.Forms.CheckBox
        Me.txtRecargoSReducidoCli = New System.Windows.Forms.MaskedTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPorIVASReducidoCli = New System.Windows.Forms.MaskedTextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label44 = New System.Windows.Forms.Label
        Me.txtIVASReducidoRep = New System.Windows.Forms.TextBox
        Me.Label56 = New System.Windows.Forms.Label
        Me.Label57 = New System.Windows.Forms.Label
        Me.chkCtaSRRepercutido = New System.Windows.Forms.CheckBox
        Me.cboCtaIVASRRepercutido = New System.Windows.Forms.ComboBox
        Me.cboCtaIVASRReRepercutido = New System.Windows.Forms.ComboBox
        Me.cmdCargaDefectoRep = New System.Windows.Forms.Button
        Me.Label68 = New System.Windows.Forms.Label
        Me.TabSoportado = New System.Windows.Forms.TabPage
        Me.tblIVASoportado = New System.Windows.Forms.TableLayoutPanel
        Me.Label69 = New System.Windows.Forms.Label
        Me.cmdCargaDefectoSop = New System.Windows.Forms.Button
        Me.btnInfoSoportado = New System.Windows.Forms.Button
        Me.cmdAplicarSoportado = New System.Windows.Forms.Button
        Me.Label17 = New System.Windows.Forms.Label
        Me.pnlIVARepGeneral = New System.Windows.Forms.Panel
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.chkIVAGeneralPro = New System.Windows.Forms.CheckBox
        Me.txtRecargoGralPro = New System.Windows.Forms.MaskedTextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtPorIVAGeneralPro = New System.Windows.Forms.MaskedTextBox
        Me.Label47 = New System.Windows.Forms.Label
        Me.Label48 = New System.Windows.Forms.Label
        Me.txtIVAGeneralSop = New System.Windows.Forms.TextBox
        Me.chkCtaGSoportado = New System.Windows.Forms.CheckBox
        Me.Label58 = New System.Windows.Forms.Label
        Me.Label59 = New System.Windows.Forms.Label
        Me.cboCtaIVAGSoportado = New System.Windows.Forms.ComboBox
        Me.cboCtaIVAGRESoportado = New System.Windows.Forms.ComboBox
        Me.pnlIVASopReducido = New System.Windows.Forms.Panel
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.chkIVAReducidoPro = New System.Windows.Forms.CheckBox
        Me.txtRecargoReducidoPro = New System.Windows.Forms.MaskedTextBox
        Me.Label49 = New System.Windows.Forms.Label
        Me.txtPorIVAReducidoPro = New System.Windows.Forms.MaskedTextBox
        Me.Label50 = New System.Windows.Forms.Label
        Me.Label51 = New System.Windows.Forms.Label
        Me.txtIVAReducidoSop = New System.Windows.Forms.TextBox
        Me.chkCtaRSoportado = New System.Windows.Forms.CheckBox
        Me.Label60 = New System.Windows.Forms.Label
        Me.Label61 = New System.Windows.Forms.Label
        Me.cboCtaIVARSoportado = New System.Windows.Forms.ComboBox
        Me.cboCtaIVARReSoportado = New System.Windows.Forms.ComboBox
        Me.pnlIVASopSReducido = New System.Windows.Forms.Panel
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
        Me.chkIVASReducidoPro = New System.Windows.Forms.CheckBox
        Me.txtRecargoSReducidoPro = New System.Windows.Forms.MaskedTextBox
        Me.Label52 = New System.Windows.Forms.Label
        Me.txtPorIVASReducidoPro = New System.Windows.Forms.MaskedTextBox
        Me.Label53 = New System.Windows.Forms.Label
        Me.Label54 = New System.Windows.Forms.Label
        Me.txtIVASReducidoSop = New System.Windows.Forms.TextBox
        Me.chkCtaSRSoportado = New System.Windows.Forms.CheckBox
        Me.Label62 = New System.Windows.Forms.Label
        Me.Label63 = New System.Windows.Forms.Label
        Me.cboCtaIVASRSoportado = New System.Windows.Forms.ComboBox
        Me.cboCtaIVASRReSoportado = New System.Windows.Forms.ComboBox
        Me.TabEmp = New System.Windows.Forms.TabPage
        Me.tblImpEmpresa = New System.Windows.Forms.TableLayoutPanel
        Me.Label70 = New System.Windows.Forms.Label
        Me.cboIVAPortesSop = New System.Windows.Forms.ComboBox
        Me.cboIVAPortesRep = New System.Windows.Forms.ComboBox
        Me.Label65 = New System.Windows.Forms.Label
        Me.btnCambioEmp = New System.Windows.Forms.Button
        Me.btnAyudaEmp = New System.Windows.Forms.Button
        Me.lblTituloPaso2 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.cboIVARepercutidoE = New System.Windows.Forms.ComboBox
        Me.cboIVARepercutidoEmp = New System.Windows.Forms.ComboBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.cboIVASoportadoEmp = New System.Windows.Forms.ComboBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.cboIVASoportadoE = New System.Windows.Forms.ComboBox
        Me.Label64 = New System.Windows.Forms.Label
        Me.TabArt = New System.Windows.Forms.TabPage
        Me.tblImpArt = New System.Windows.Forms.TableLayoutPanel
        Me.cmdAplicaArticulos = New System.Windows.Forms.Button
        Me.btnAyudaArt = New System.Windows.Forms.Button
        Me.cboIVASRProDestino = New System.Windows.Forms.ComboBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.cboIVARProDestino = New System.Windows.Forms.ComboBox
        Me.chkAplicaSRPro = New System.Windows.Forms.CheckBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.cboIVASRProOrigen = New System.Windows.Forms.ComboBox
        Me.cboIVASRCliDestino = New System.Windows.Forms.ComboBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.chkAplicaRPro = New System.Windows.Forms.CheckBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.cboIVARProOrigen = New System.Windows.Forms.ComboBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.cboIVARCliDestino = New System.Windows.Forms.ComboBox
        Me.cboIVAGProOrigen = New System.Windows.Forms.ComboBox
        Me.cboIVASRCliOrigen = New System.Windows.Forms.ComboBox
        Me.cboIVAGCliDestino = New System.Windows.Forms.ComboBox
        Me.chkAplicaSRCli = New System.Windows.Forms.CheckBox
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.cboIVARCliOrigen = New System.Windows.Forms.ComboBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.cboIVAGCliOrigen = New System.Windows.Forms.ComboBox
        Me.chkAplicaRCli = New System.Windows.Forms.CheckBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.chkAplicaGCli = New System.Windows.Forms.CheckBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.chkAplicaGPro = New System.Windows.Forms.CheckBox
        Me.cboIVAGProDestino = New System.Windows.Forms.ComboBox
        Me.chkPVP = New System.Windows.Forms.CheckBox
        Me.TabRetencion = New System.Windows.Forms.TabPage
        Me.tblRetenciones = New System.Windows.Forms.TableLayoutPanel
        Me.Label67 = New System.Windows.Forms.Label
        Me.txtCodRetencion = New System.Windows.Forms.TextBox
        Me.Label66 = New System.Windows.Forms.Label
        Me.cboCuentaRetencion = New System.Windows.Forms.ComboBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.txtDesRetencion = New System.Windows.Forms.TextBox
        Me.txtPorcentajeRetencion = New System.Windows.Forms.MaskedTextBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.lstRetenciones = New System.Windows.Forms.ListView
        Me.cmdGeneraRet = New System.Windows.Forms.Button
        Me.btnAyudaRet = New System.Windows.Forms.Button
        Me.Progreso = New System.Windows.Forms.ProgressBar
        Me.Label36 = New System.Windows.Forms.Label
        Me.cmdAplicarSop = New System.Windows.Forms.Button
        Me.pnlIVAGeneralPro = New System.Windows.Forms.Panel
        Me.tblIVAGralSop = New System.Windows.Forms.TableLayoutPanel
        Me.txtDesIVAGralSop = New System.Windows.Forms.TextBox
        Me.Label41 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtIVAGeneralPro = New System.Windows.Forms.MaskedTextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.pnlIVAReducidoPro = New System.Windows.Forms.Panel
        Me.tblIVAReducidoSop = New System.Windows.Forms.TableLayoutPanel
        Me.txtDesIVAReducidoSop = New System.Windows.Forms.TextBox
        Me.Label40 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtIVAReducidoPro = New System.Windows.Forms.MaskedTextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.pnlIVASReducidoPro = New System.Windows.Forms.Panel
        Me.tblIVASReducidoSop = New System.Windows.Forms.TableLayoutPanel
        Me.Label39 = New System.Windows.Forms.Label
        Me.txtIVASReducidoPro = New System.Windows.Forms.MaskedTextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tblPrincipal.SuspendLayout()
        Me.tblBotones.SuspendLayout()
        Me.tabIVA.SuspendLayout()
        Me.TabGeneraIVA.SuspendLayout()
        Me.TabIVAs.SuspendLayout()
        Me.TabRepercutido.SuspendLayout()
        Me.tblIVARep.SuspendLayout()
        Me.pnlIVAGeneralCli.SuspendLayout()
        Me.tblIVAGralRep.SuspendLayout()
        Me.pnlIVAReducidoCli.SuspendLayout()
        Me.tblIVAReducidoRep.SuspendLayout()
        Me.pnlIVASReducidoCli.SuspendLayout()
        Me.tblIVASReducidoRep.SuspendLayout()
        Me.TabSoportado.SuspendLayout()
        Me.tblIVASoportado.SuspendLayout()
        Me.pnlIVARepGeneral.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.pnlIVASopReducido.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.pnlIVASopSReducido.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TabEmp.SuspendLayout()
        Me.tblImpEmpresa.SuspendLayout()
        Me.TabArt.SuspendLayout()
        Me.tblImpArt.SuspendLayout()
        Me.TabRetencion.SuspendLayout()
        Me.tblRetenciones.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblPrincipal
        '
        Me.tblPrincipal.ColumnCount = 4
        Me.tblPrincipal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tblPrincipal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tblPrincipal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tblPrincipal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tblPrincipal.Controls.Add(Me.tblBotones, 2, 4)
        Me.tblPrincipal.Controls.Add(Me.cboEmpImp, 1, 1)
        Me.tblPrincipal.Controls.Add(Me.tabIVA, 0, 3)
        Me.tblPrincipal.Controls.Add(Me.Progreso, 0, 4)
        Me.tblPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.tblPrincipal.Name = "tblPrincipal"
        Me.tblPrincipal.RowCount = 5
        Me.tblPrincipal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblPrincipal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.tblPrincipal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblPrincipal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblPrincipal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.tblPrincipal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblPrincipal.Size = New System.Drawing.Size(667, 590)
        Me.tblPrincipal.TabIndex = 0
        '
        'tblBotones
        '
        Me.tblBotones.ColumnCount = 3
        Me.tblPrincipal.SetColumnSpan(Me.tblBotones, 2)
        Me.tblBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.tblBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblBotones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblBotones.Controls.Add(Me.cmdSalir, 1, 0)
        Me.tblBotones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblBotones.Location = New System.Drawing.Point(335, 548)
        Me.tblBotones.Name = "tblBotones"
        Me.tblBotones.RowCount = 1
        Me.tblBotones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBotones.Size = New System.Drawing.Size(329, 39)
        Me.tblBotones.TabIndex = 1
        '
        'cmdSalir
        '
        Me.cmdSalir.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdSalir.Location = New System.Drawing.Point(184, 5)
        Me.cmdSalir.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdSalir.Name = "cmdSalir"
        Me.cmdSalir.Size = New System.Drawing.Size(130, 29)
        Me.cmdSalir.TabIndex = 81
        Me.cmdSalir.Text = "Salir"
        Me.cmdSalir.UseVisualStyleBackColor = True
        '
        'cboEmpImp
        '
        Me.tblPrincipal.SetColumnSpan(Me.cboEmpImp, 2)
        Me.cboEmpImp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmpImp.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboEmpImp.FormattingEnabled = True
        Me.cboEmpImp.Location = New System.Drawing.Point(69, 13)
        Me.cboEmpImp.Name = "cboEmpImp"
        Me.cboEmpImp.Size = New System.Drawing.Size(526, 31)
        Me.cboEmpImp.TabIndex = 0
        '
        'tabIVA
        '
        Me.tblPrincipal.SetColumnSpan(Me.tabIVA, 4)
        Me.tabIVA.Controls.Add(Me.TabGeneraIVA)
        Me.tabIVA.Controls.Add(Me.TabEmp)
        Me.tabIVA.Controls.Add(Me.TabArt)
        Me.tabIVA.Controls.Add(Me.TabRetencion)
        Me.tabIVA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabIVA.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabIVA.Location = New System.Drawing.Point(3, 58)
        Me.tabIVA.Name = "tabIVA"
        Me.tabIVA.SelectedIndex = 0
        Me.tabIVA.Size = New System.Drawing.Size(661, 484)
        Me.tabIVA.TabIndex = 1
        '
        'TabGeneraIVA
        '
        Me.TabGeneraIVA.Controls.Add(Me.TabIVAs)
        Me.TabGeneraIVA.Location = New System.Drawing.Point(4, 23)
        Me.TabGeneraIVA.Name = "TabGeneraIVA"
        Me.TabGeneraIVA.Padding = New System.Windows.Forms.Padding(3)
        Me.TabGeneraIVA.Size = New System.Drawing.Size(653, 457)
        Me.TabGeneraIVA.TabIndex = 0
        Me.TabGeneraIVA.Text = "   Creación IVA's    "
        Me.TabGeneraIVA.UseVisualStyleBackColor = True
        '
        'TabIVAs
        '
        Me.TabIVAs.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TabIVAs.Controls.Add(Me.TabRepercutido)
        Me.TabIVAs.Controls.Add(Me.TabSoportado)
        Me.TabIVAs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabIVAs.Location = New System.Drawing.Point(3, 3)
        Me.TabIVAs.Name = "TabIVAs"
        Me.TabIVAs.SelectedIndex = 0
        Me.TabIVAs.Size = New System.Drawing.Size(647, 451)
        Me.TabIVAs.TabIndex = 1
        '
        'TabRepercutido
        '
        Me.TabRepercutido.Controls.Add(Me.tblIVARep)
        Me.TabRepercutido.Location = New System.Drawing.Point(4, 4)
        Me.TabRepercutido.Name = "TabRepercutido"
        Me.TabRepercutido.Padding = New System.Windows.Forms.Padding(3)
        Me.TabRepercutido.Size = New System.Drawing.Size(639, 424)
        Me.TabRepercutido.TabIndex = 0
        Me.TabRepercutido.Text = "   IVA Repercutido   "
        Me.TabRepercutido.UseVisualStyleBackColor = True
        '
        'tblIVARep
        '
        Me.tblIVARep.ColumnCount = 7
        Me.tblIVARep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVARep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 310.0!))
        Me.tblIVARep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblIVARep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.tblIVARep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tblIVARep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblIVARep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVARep.Controls.Add(Me.btnInfoRepercutido, 1, 5)
        Me.tblIVARep.Controls.Add(Me.cmdAplicarRep, 4, 5)
        Me.tblIVARep.Controls.Add(Me.lblTituloPaso1, 1, 0)
        Me.tblIVARep.Controls.Add(Me.pnlIVAGeneralCli, 1, 2)
        Me.tblIVARep.Controls.Add(Me.pnlIVAReducidoCli, 1, 3)
        Me.tblIVARep.Controls.Add(Me.pnlIVASReducidoCli, 1, 4)
        Me.tblIVARep.Controls.Add(Me.cmdCargaDefectoRep, 5, 0)
        Me.tblIVARep.Controls.Add(Me.Label68, 3, 0)
        Me.tblIVARep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblIVARep.Location = New System.Drawing.Point(3, 3)
        Me.tblIVARep.Name = "tblIVARep"
        Me.tblIVARep.RowCount = 7
        Me.tblIVARep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblIVARep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblIVARep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.tblIVARep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.tblIVARep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.tblIVARep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblIVARep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblIVARep.Size = New System.Drawing.Size(633, 418)
        Me.tblIVARep.TabIndex = 9
        '
        'btnInfoRepercutido
        '
        Me.btnInfoRepercutido.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnInfoRepercutido.Image = CType(resources.GetObject("btnInfoRepercutido.Image"), System.Drawing.Image)
        Me.btnInfoRepercutido.Location = New System.Drawing.Point(9, 387)
        Me.btnInfoRepercutido.Margin = New System.Windows.Forms.Padding(8, 2, 7, 2)
        Me.btnInfoRepercutido.Name = "btnInfoRepercutido"
        Me.btnInfoRepercutido.Size = New System.Drawing.Size(35, 28)
        Me.btnInfoRepercutido.TabIndex = 24
        Me.btnInfoRepercutido.UseVisualStyleBackColor = True
        '
        'cmdAplicarRep
        '
        Me.tblIVARep.SetColumnSpan(Me.cmdAplicarRep, 2)
        Me.cmdAplicarRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdAplicarRep.Location = New System.Drawing.Point(506, 390)
        Me.cmdAplicarRep.Margin = New System.Windows.Forms.Padding(5, 5, 20, 5)
        Me.cmdAplicarRep.Name = "cmdAplicarRep"
        Me.cmdAplicarRep.Size = New System.Drawing.Size(105, 22)
        Me.cmdAplicarRep.TabIndex = 25
        Me.cmdAplicarRep.Text = "Generar"
        Me.cmdAplicarRep.UseVisualStyleBackColor = True
        '
        'lblTituloPaso1
        '
        Me.tblIVARep.SetColumnSpan(Me.lblTituloPaso1, 2)
        Me.lblTituloPaso1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTituloPaso1.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTituloPaso1.ForeColor = System.Drawing.Color.IndianRed
        Me.lblTituloPaso1.Location = New System.Drawing.Point(4, 3)
        Me.lblTituloPaso1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblTituloPaso1.Name = "lblTituloPaso1"
        Me.lblTituloPaso1.Size = New System.Drawing.Size(364, 35)
        Me.lblTituloPaso1.TabIndex = 0
        Me.lblTituloPaso1.Text = "I V A   R e p e r c u t i d o"
        Me.lblTituloPaso1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlIVAGeneralCli
        '
        Me.pnlIVAGeneralCli.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tblIVARep.SetColumnSpan(Me.pnlIVAGeneralCli, 5)
        Me.pnlIVAGeneralCli.Controls.Add(Me.tblIVAGralRep)
        Me.pnlIVAGeneralCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVAGeneralCli.Location = New System.Drawing.Point(4, 46)
        Me.pnlIVAGeneralCli.Name = "pnlIVAGeneralCli"
        Me.pnlIVAGeneralCli.Size = New System.Drawing.Size(624, 108)
        Me.pnlIVAGeneralCli.TabIndex = 1
        '
        'tblIVAGralRep
        '
        Me.tblIVAGralRep.ColumnCount = 8
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVAGralRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblIVAGralRep.Controls.Add(Me.chkIVAGeneralCli, 1, 1)
        Me.tblIVAGralRep.Controls.Add(Me.txtRecargoGralCli, 3, 4)
        Me.tblIVAGralRep.Controls.Add(Me.Label2, 1, 4)
        Me.tblIVAGralRep.Controls.Add(Me.txtPorIVAGeneralCli, 3, 3)
        Me.tblIVAGralRep.Controls.Add(Me.Label1, 1, 3)
        Me.tblIVAGralRep.Controls.Add(Me.Label42, 1, 2)
        Me.tblIVAGralRep.Controls.Add(Me.txtIVAGeneralRep, 3, 2)
        Me.tblIVAGralRep.Controls.Add(Me.Label38, 5, 3)
        Me.tblIVAGralRep.Controls.Add(Me.Label45, 5, 4)
        Me.tblIVAGralRep.Controls.Add(Me.chkCtaGRepercutido, 6, 1)
        Me.tblIVAGralRep.Controls.Add(Me.cboCtaIVAGRepercutido, 6, 3)
        Me.tblIVAGralRep.Controls.Add(Me.cboCtaIVAGRERepercutido, 6, 4)
        Me.tblIVAGralRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblIVAGralRep.Location = New System.Drawing.Point(0, 0)
        Me.tblIVAGralRep.Name = "tblIVAGralRep"
        Me.tblIVAGralRep.RowCount = 6
        Me.tblIVAGralRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVAGralRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAGralRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAGralRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAGralRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAGralRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVAGralRep.Size = New System.Drawing.Size(622, 106)
        Me.tblIVAGralRep.TabIndex = 7
        '
        'chkIVAGeneralCli
        '
        Me.chkIVAGeneralCli.AutoSize = True
        Me.tblIVAGralRep.SetColumnSpan(Me.chkIVAGeneralCli, 4)
        Me.chkIVAGeneralCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkIVAGeneralCli.Location = New System.Drawing.Point(13, 6)
        Me.chkIVAGeneralCli.Name = "chkIVAGeneralCli"
        Me.chkIVAGeneralCli.Size = New System.Drawing.Size(199, 19)
        Me.chkIVAGeneralCli.TabIndex = 3
        Me.chkIVAGeneralCli.Text = "Generar IVA general "
        Me.chkIVAGeneralCli.UseVisualStyleBackColor = True
        '
        'txtRecargoGralCli
        '
        Me.txtRecargoGralCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRecargoGralCli.Enabled = False
        Me.txtRecargoGralCli.Location = New System.Drawing.Point(138, 81)
        Me.txtRecargoGralCli.Name = "txtRecargoGralCli"
        Me.txtRecargoGralCli.Size = New System.Drawing.Size(54, 22)
        Me.txtRecargoGralCli.TabIndex = 8
        Me.txtRecargoGralCli.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(13, 83)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Recargo"
        '
        'txtPorIVAGeneralCli
        '
        Me.txtPorIVAGeneralCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPorIVAGeneralCli.Enabled = False
        Me.txtPorIVAGeneralCli.Location = New System.Drawing.Point(138, 56)
        Me.txtPorIVAGeneralCli.Name = "txtPorIVAGeneralCli"
        Me.txtPorIVAGeneralCli.Size = New System.Drawing.Size(54, 22)
        Me.txtPorIVAGeneralCli.TabIndex = 6
        Me.txtPorIVAGeneralCli.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(13, 58)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Porcentaje"
        '
        'Label42
        '
        Me.Label42.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label42.Location = New System.Drawing.Point(13, 33)
        Me.Label42.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(114, 17)
        Me.Label42.TabIndex = 21
        Me.Label42.Text = "Descripcion"
        '
        'txtIVAGeneralRep
        '
        Me.tblIVAGralRep.SetColumnSpan(Me.txtIVAGeneralRep, 4)
        Me.txtIVAGeneralRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVAGeneralRep.Enabled = False
        Me.txtIVAGeneralRep.Location = New System.Drawing.Point(138, 31)
        Me.txtIVAGeneralRep.Name = "txtIVAGeneralRep"
        Me.txtIVAGeneralRep.Size = New System.Drawing.Size(471, 22)
        Me.txtIVAGeneralRep.TabIndex = 5
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(218, 58)
        Me.Label38.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(53, 14)
        Me.Label38.TabIndex = 24
        Me.Label38.Text = "Cuenta"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label45.Location = New System.Drawing.Point(218, 84)
        Me.Label45.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(54, 19)
        Me.Label45.TabIndex = 25
        Me.Label45.Text = "Cuenta"
        '
        'chkCtaGRepercutido
        '
        Me.chkCtaGRepercutido.AutoSize = True
        Me.chkCtaGRepercutido.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkCtaGRepercutido.Enabled = False
        Me.chkCtaGRepercutido.Location = New System.Drawing.Point(374, 6)
        Me.chkCtaGRepercutido.Name = "chkCtaGRepercutido"
        Me.chkCtaGRepercutido.Size = New System.Drawing.Size(235, 19)
        Me.chkCtaGRepercutido.TabIndex = 4
        Me.chkCtaGRepercutido.Text = "Aplicar misma cuenta IVA anterior"
        Me.chkCtaGRepercutido.UseVisualStyleBackColor = True
        '
        'cboCtaIVAGRepercutido
        '
        Me.cboCtaIVAGRepercutido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVAGRepercutido.Enabled = False
        Me.cboCtaIVAGRepercutido.FormattingEnabled = True
        Me.cboCtaIVAGRepercutido.Location = New System.Drawing.Point(278, 56)
        Me.cboCtaIVAGRepercutido.Name = "cboCtaIVAGRepercutido"
        Me.cboCtaIVAGRepercutido.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVAGRepercutido.TabIndex = 7
        '
        'cboCtaIVAGRERepercutido
        '
        Me.cboCtaIVAGRERepercutido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVAGRERepercutido.Enabled = False
        Me.cboCtaIVAGRERepercutido.FormattingEnabled = True
        Me.cboCtaIVAGRERepercutido.Location = New System.Drawing.Point(278, 81)
        Me.cboCtaIVAGRERepercutido.Name = "cboCtaIVAGRERepercutido"
        Me.cboCtaIVAGRERepercutido.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVAGRERepercutido.TabIndex = 9
        '
        'pnlIVAReducidoCli
        '
        Me.pnlIVAReducidoCli.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tblIVARep.SetColumnSpan(Me.pnlIVAReducidoCli, 5)
        Me.pnlIVAReducidoCli.Controls.Add(Me.tblIVAReducidoRep)
        Me.pnlIVAReducidoCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVAReducidoCli.Location = New System.Drawing.Point(4, 160)
        Me.pnlIVAReducidoCli.Name = "pnlIVAReducidoCli"
        Me.pnlIVAReducidoCli.Size = New System.Drawing.Size(624, 108)
        Me.pnlIVAReducidoCli.TabIndex = 2
        '
        'tblIVAReducidoRep
        '
        Me.tblIVAReducidoRep.ColumnCount = 8
        Me.tblIVAReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVAReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblIVAReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblIVAReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblIVAReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblIVAReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblIVAReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblIVAReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVAReducidoRep.Controls.Add(Me.chkIVAReducidoCli, 1, 1)
        Me.tblIVAReducidoRep.Controls.Add(Me.txtRecargoReducidoCli, 3, 4)
        Me.tblIVAReducidoRep.Controls.Add(Me.Label5, 1, 4)
        Me.tblIVAReducidoRep.Controls.Add(Me.txtPorIVAReducidoCli, 3, 3)
        Me.tblIVAReducidoRep.Controls.Add(Me.Label6, 1, 3)
        Me.tblIVAReducidoRep.Controls.Add(Me.Label43, 1, 2)
        Me.tblIVAReducidoRep.Controls.Add(Me.txtIVAReducidoRep, 3, 2)
        Me.tblIVAReducidoRep.Controls.Add(Me.Label46, 5, 3)
        Me.tblIVAReducidoRep.Controls.Add(Me.Label55, 5, 4)
        Me.tblIVAReducidoRep.Controls.Add(Me.chkCtaRRepercutido, 6, 1)
        Me.tblIVAReducidoRep.Controls.Add(Me.cboCtaIVARRepercutido, 6, 3)
        Me.tblIVAReducidoRep.Controls.Add(Me.cboCtaIVARReRepercutido, 6, 4)
        Me.tblIVAReducidoRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblIVAReducidoRep.Location = New System.Drawing.Point(0, 0)
        Me.tblIVAReducidoRep.Name = "tblIVAReducidoRep"
        Me.tblIVAReducidoRep.RowCount = 6
        Me.tblIVAReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVAReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVAReducidoRep.Size = New System.Drawing.Size(622, 106)
        Me.tblIVAReducidoRep.TabIndex = 12
        '
        'chkIVAReducidoCli
        '
        Me.chkIVAReducidoCli.AutoSize = True
        Me.tblIVAReducidoRep.SetColumnSpan(Me.chkIVAReducidoCli, 4)
        Me.chkIVAReducidoCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkIVAReducidoCli.Location = New System.Drawing.Point(13, 6)
        Me.chkIVAReducidoCli.Name = "chkIVAReducidoCli"
        Me.chkIVAReducidoCli.Size = New System.Drawing.Size(199, 19)
        Me.chkIVAReducidoCli.TabIndex = 10
        Me.chkIVAReducidoCli.Text = "Generar IVA reducido "
        Me.chkIVAReducidoCli.UseVisualStyleBackColor = True
        '
        'txtRecargoReducidoCli
        '
        Me.txtRecargoReducidoCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRecargoReducidoCli.Enabled = False
        Me.txtRecargoReducidoCli.Location = New System.Drawing.Point(138, 81)
        Me.txtRecargoReducidoCli.Name = "txtRecargoReducidoCli"
        Me.txtRecargoReducidoCli.Size = New System.Drawing.Size(54, 22)
        Me.txtRecargoReducidoCli.TabIndex = 15
        Me.txtRecargoReducidoCli.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(13, 83)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 16)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Recargo"
        '
        'txtPorIVAReducidoCli
        '
        Me.txtPorIVAReducidoCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPorIVAReducidoCli.Enabled = False
        Me.txtPorIVAReducidoCli.Location = New System.Drawing.Point(138, 56)
        Me.txtPorIVAReducidoCli.Name = "txtPorIVAReducidoCli"
        Me.txtPorIVAReducidoCli.Size = New System.Drawing.Size(54, 22)
        Me.txtPorIVAReducidoCli.TabIndex = 13
        Me.txtPorIVAReducidoCli.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(13, 58)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 16)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Porcentaje"
        '
        'Label43
        '
        Me.Label43.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label43.Location = New System.Drawing.Point(13, 33)
        Me.Label43.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(114, 17)
        Me.Label43.TabIndex = 21
        Me.Label43.Text = "Descripcion"
        '
        'txtIVAReducidoRep
        '
        Me.tblIVAReducidoRep.SetColumnSpan(Me.txtIVAReducidoRep, 4)
        Me.txtIVAReducidoRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVAReducidoRep.Enabled = False
        Me.txtIVAReducidoRep.Location = New System.Drawing.Point(138, 31)
        Me.txtIVAReducidoRep.Name = "txtIVAReducidoRep"
        Me.txtIVAReducidoRep.Size = New System.Drawing.Size(471, 22)
        Me.txtIVAReducidoRep.TabIndex = 12
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label46.Location = New System.Drawing.Point(218, 59)
        Me.Label46.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(54, 19)
        Me.Label46.TabIndex = 23
        Me.Label46.Text = "Cuenta"
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label55.Location = New System.Drawing.Point(218, 84)
        Me.Label55.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(54, 19)
        Me.Label55.TabIndex = 24
        Me.Label55.Text = "Cuenta"
        '
        'chkCtaRRepercutido
        '
        Me.chkCtaRRepercutido.AutoSize = True
        Me.chkCtaRRepercutido.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkCtaRRepercutido.Enabled = False
        Me.chkCtaRRepercutido.Location = New System.Drawing.Point(374, 6)
        Me.chkCtaRRepercutido.Name = "chkCtaRRepercutido"
        Me.chkCtaRRepercutido.Size = New System.Drawing.Size(235, 19)
        Me.chkCtaRRepercutido.TabIndex = 11
        Me.chkCtaRRepercutido.Text = "Aplicar misma cuenta IVA anterior"
        Me.chkCtaRRepercutido.UseVisualStyleBackColor = True
        '
        'cboCtaIVARRepercutido
        '
        Me.cboCtaIVARRepercutido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVARRepercutido.Enabled = False
        Me.cboCtaIVARRepercutido.FormattingEnabled = True
        Me.cboCtaIVARRepercutido.Location = New System.Drawing.Point(278, 56)
        Me.cboCtaIVARRepercutido.Name = "cboCtaIVARRepercutido"
        Me.cboCtaIVARRepercutido.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVARRepercutido.TabIndex = 14
        '
        'cboCtaIVARReRepercutido
        '
        Me.cboCtaIVARReRepercutido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVARReRepercutido.Enabled = False
        Me.cboCtaIVARReRepercutido.FormattingEnabled = True
        Me.cboCtaIVARReRepercutido.Location = New System.Drawing.Point(278, 81)
        Me.cboCtaIVARReRepercutido.Name = "cboCtaIVARReRepercutido"
        Me.cboCtaIVARReRepercutido.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVARReRepercutido.TabIndex = 27
        '
        'pnlIVASReducidoCli
        '
        Me.pnlIVASReducidoCli.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tblIVARep.SetColumnSpan(Me.pnlIVASReducidoCli, 5)
        Me.pnlIVASReducidoCli.Controls.Add(Me.tblIVASReducidoRep)
        Me.pnlIVASReducidoCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVASReducidoCli.Location = New System.Drawing.Point(4, 274)
        Me.pnlIVASReducidoCli.Name = "pnlIVASReducidoCli"
        Me.pnlIVASReducidoCli.Size = New System.Drawing.Size(624, 108)
        Me.pnlIVASReducidoCli.TabIndex = 3
        '
        'tblIVASReducidoRep
        '
        Me.tblIVASReducidoRep.ColumnCount = 8
        Me.tblIVASReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVASReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblIVASReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblIVASReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblIVASReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblIVASReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblIVASReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblIVASReducidoRep.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVASReducidoRep.Controls.Add(Me.chkIVASReducidoCli, 1, 1)
        Me.tblIVASReducidoRep.Controls.Add(Me.txtRecargoSReducidoCli, 3, 4)
        Me.tblIVASReducidoRep.Controls.Add(Me.Label3, 1, 4)
        Me.tblIVASReducidoRep.Controls.Add(Me.txtPorIVASReducidoCli, 3, 3)
        Me.tblIVASReducidoRep.Controls.Add(Me.Label4, 1, 3)
        Me.tblIVASReducidoRep.Controls.Add(Me.Label44, 1, 2)
        Me.tblIVASReducidoRep.Controls.Add(Me.txtIVASReducidoRep, 3, 2)
        Me.tblIVASReducidoRep.Controls.Add(Me.Label56, 5, 3)
        Me.tblIVASReducidoRep.Controls.Add(Me.Label57, 5, 4)
        Me.tblIVASReducidoRep.Controls.Add(Me.chkCtaSRRepercutido, 6, 1)
        Me.tblIVASReducidoRep.Controls.Add(Me.cboCtaIVASRRepercutido, 6, 3)
        Me.tblIVASReducidoRep.Controls.Add(Me.cboCtaIVASRReRepercutido, 6, 4)
        Me.tblIVASReducidoRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblIVASReducidoRep.Location = New System.Drawing.Point(0, 0)
        Me.tblIVASReducidoRep.Name = "tblIVASReducidoRep"
        Me.tblIVASReducidoRep.RowCount = 6
        Me.tblIVASReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVASReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVASReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVASReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVASReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVASReducidoRep.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVASReducidoRep.Size = New System.Drawing.Size(622, 106)
        Me.tblIVASReducidoRep.TabIndex = 18
        '
        'chkIVASReducidoCli
        '
        Me.chkIVASReducidoCli.AutoSize = True
        Me.tblIVASReducidoRep.SetColumnSpan(Me.chkIVASReducidoCli, 5)
        Me.chkIVASReducidoCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkIVASReducidoCli.Location = New System.Drawing.Point(13, 6)
        Me.chkIVASReducidoCli.Name = "chkIVASReducidoCli"
        Me.chkIVASReducidoCli.Size = New System.Drawing.Size(259, 19)
        Me.chkIVASReducidoCli.TabIndex = 17
        Me.chkIVASReducidoCli.Text = "Generar IVA super reducido "
        Me.chkIVASReducidoCli.UseVisualStyleBackColor = True
        '
        'txtRecargoSReducidoCli
        '
        Me.txtRecargoSReducidoCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRecargoSReducidoCli.Enabled = False
        Me.txtRecargoSReducidoCli.Location = New System.Drawing.Point(138, 81)
        Me.txtRecargoSReducidoCli.Name = "txtRecargoSReducidoCli"
        Me.txtRecargoSReducidoCli.Size = New System.Drawing.Size(54, 22)
        Me.txtRecargoSReducidoCli.TabIndex = 22
        Me.txtRecargoSReducidoCli.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(13, 83)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 16)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Recargo"
        '
        'txtPorIVASReducidoCli
        '
        Me.txtPorIVASReducidoCli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPorIVASReducidoCli.Enabled = False
        Me.txtPorIVASReducidoCli.Location = New System.Drawing.Point(138, 56)
        Me.txtPorIVASReducidoCli.Name = "txtPorIVASReducidoCli"
        Me.txtPorIVASReducidoCli.Size = New System.Drawing.Size(54, 22)
        Me.txtPorIVASReducidoCli.TabIndex = 20
        Me.txtPorIVASReducidoCli.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(13, 58)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 16)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Porcentaje"
        '
        'Label44
        '
        Me.Label44.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label44.Location = New System.Drawing.Point(13, 33)
        Me.Label44.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(114, 17)
        Me.Label44.TabIndex = 21
        Me.Label44.Text = "Descripcion"
        '
        'txtIVASReducidoRep
        '
        Me.tblIVASReducidoRep.SetColumnSpan(Me.txtIVASReducidoRep, 4)
        Me.txtIVASReducidoRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVASReducidoRep.Enabled = False
        Me.txtIVASReducidoRep.Location = New System.Drawing.Point(138, 31)
        Me.txtIVASReducidoRep.Name = "txtIVASReducidoRep"
        Me.txtIVASReducidoRep.Size = New System.Drawing.Size(471, 22)
        Me.txtIVASReducidoRep.TabIndex = 19
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label56.Location = New System.Drawing.Point(218, 59)
        Me.Label56.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(54, 19)
        Me.Label56.TabIndex = 24
        Me.Label56.Text = "Cuenta"
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label57.Location = New System.Drawing.Point(218, 84)
        Me.Label57.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(54, 19)
        Me.Label57.TabIndex = 25
        Me.Label57.Text = "Cuenta"
        '
        'chkCtaSRRepercutido
        '
        Me.chkCtaSRRepercutido.AutoSize = True
        Me.chkCtaSRRepercutido.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkCtaSRRepercutido.Enabled = False
        Me.chkCtaSRRepercutido.Location = New System.Drawing.Point(374, 6)
        Me.chkCtaSRRepercutido.Name = "chkCtaSRRepercutido"
        Me.chkCtaSRRepercutido.Size = New System.Drawing.Size(235, 19)
        Me.chkCtaSRRepercutido.TabIndex = 18
        Me.chkCtaSRRepercutido.Text = "Aplicar misma cuenta IVA anterior"
        Me.chkCtaSRRepercutido.UseVisualStyleBackColor = True
        '
        'cboCtaIVASRRepercutido
        '
        Me.cboCtaIVASRRepercutido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVASRRepercutido.Enabled = False
        Me.cboCtaIVASRRepercutido.FormattingEnabled = True
        Me.cboCtaIVASRRepercutido.Location = New System.Drawing.Point(278, 56)
        Me.cboCtaIVASRRepercutido.Name = "cboCtaIVASRRepercutido"
        Me.cboCtaIVASRRepercutido.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVASRRepercutido.TabIndex = 21
        '
        'cboCtaIVASRReRepercutido
        '
        Me.cboCtaIVASRReRepercutido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVASRReRepercutido.Enabled = False
        Me.cboCtaIVASRReRepercutido.FormattingEnabled = True
        Me.cboCtaIVASRReRepercutido.Location = New System.Drawing.Point(278, 81)
        Me.cboCtaIVASRReRepercutido.Name = "cboCtaIVASRReRepercutido"
        Me.cboCtaIVASRReRepercutido.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVASRReRepercutido.TabIndex = 23
        '
        'cmdCargaDefectoRep
        '
        Me.cmdCargaDefectoRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdCargaDefectoRep.Image = CType(resources.GetObject("cmdCargaDefectoRep.Image"), System.Drawing.Image)
        Me.cmdCargaDefectoRep.Location = New System.Drawing.Point(591, 0)
        Me.cmdCargaDefectoRep.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdCargaDefectoRep.Name = "cmdCargaDefectoRep"
        Me.cmdCargaDefectoRep.Size = New System.Drawing.Size(40, 38)
        Me.cmdCargaDefectoRep.TabIndex = 16
        Me.cmdCargaDefectoRep.UseVisualStyleBackColor = True
        '
        'Label68
        '
        Me.tblIVARep.SetColumnSpan(Me.Label68, 2)
        Me.Label68.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label68.ForeColor = System.Drawing.Color.IndianRed
        Me.Label68.Location = New System.Drawing.Point(374, 5)
        Me.Label68.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(214, 33)
        Me.Label68.TabIndex = 26
        Me.Label68.Text = "Pulsar este botón para generar automáticamente los impuestos"
        '
        'TabSoportado
        '
        Me.TabSoportado.Controls.Add(Me.tblIVASoportado)
        Me.TabSoportado.Location = New System.Drawing.Point(4, 4)
        Me.TabSoportado.Name = "TabSoportado"
        Me.TabSoportado.Padding = New System.Windows.Forms.Padding(3)
        Me.TabSoportado.Size = New System.Drawing.Size(639, 424)
        Me.TabSoportado.TabIndex = 1
        Me.TabSoportado.Text = "   IVA Soportado   "
        Me.TabSoportado.UseVisualStyleBackColor = True
        '
        'tblIVASoportado
        '
        Me.tblIVASoportado.ColumnCount = 7
        Me.tblIVASoportado.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVASoportado.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 310.0!))
        Me.tblIVASoportado.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblIVASoportado.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.tblIVASoportado.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tblIVASoportado.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblIVASoportado.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVASoportado.Controls.Add(Me.Label69, 3, 0)
        Me.tblIVASoportado.Controls.Add(Me.cmdCargaDefectoSop, 5, 0)
        Me.tblIVASoportado.Controls.Add(Me.btnInfoSoportado, 1, 5)
        Me.tblIVASoportado.Controls.Add(Me.cmdAplicarSoportado, 4, 5)
        Me.tblIVASoportado.Controls.Add(Me.Label17, 1, 0)
        Me.tblIVASoportado.Controls.Add(Me.pnlIVARepGeneral, 1, 2)
        Me.tblIVASoportado.Controls.Add(Me.pnlIVASopReducido, 1, 3)
        Me.tblIVASoportado.Controls.Add(Me.pnlIVASopSReducido, 1, 4)
        Me.tblIVASoportado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblIVASoportado.Location = New System.Drawing.Point(3, 3)
        Me.tblIVASoportado.Name = "tblIVASoportado"
        Me.tblIVASoportado.RowCount = 7
        Me.tblIVASoportado.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblIVASoportado.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblIVASoportado.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.tblIVASoportado.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.tblIVASoportado.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 114.0!))
        Me.tblIVASoportado.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblIVASoportado.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblIVASoportado.Size = New System.Drawing.Size(633, 418)
        Me.tblIVASoportado.TabIndex = 10
        '
        'Label69
        '
        Me.tblIVASoportado.SetColumnSpan(Me.Label69, 2)
        Me.Label69.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label69.ForeColor = System.Drawing.Color.IndianRed
        Me.Label69.Location = New System.Drawing.Point(374, 5)
        Me.Label69.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(214, 33)
        Me.Label69.TabIndex = 50
        Me.Label69.Text = "Pulsar este botón para generar automáticamente los impuestos"
        '
        'cmdCargaDefectoSop
        '
        Me.cmdCargaDefectoSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdCargaDefectoSop.Image = CType(resources.GetObject("cmdCargaDefectoSop.Image"), System.Drawing.Image)
        Me.cmdCargaDefectoSop.Location = New System.Drawing.Point(591, 0)
        Me.cmdCargaDefectoSop.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdCargaDefectoSop.Name = "cmdCargaDefectoSop"
        Me.cmdCargaDefectoSop.Size = New System.Drawing.Size(40, 38)
        Me.cmdCargaDefectoSop.TabIndex = 26
        Me.cmdCargaDefectoSop.UseVisualStyleBackColor = True
        '
        'btnInfoSoportado
        '
        Me.btnInfoSoportado.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnInfoSoportado.Image = CType(resources.GetObject("btnInfoSoportado.Image"), System.Drawing.Image)
        Me.btnInfoSoportado.Location = New System.Drawing.Point(9, 387)
        Me.btnInfoSoportado.Margin = New System.Windows.Forms.Padding(8, 2, 7, 2)
        Me.btnInfoSoportado.Name = "btnInfoSoportado"
        Me.btnInfoSoportado.Size = New System.Drawing.Size(35, 28)
        Me.btnInfoSoportado.TabIndex = 48
        Me.btnInfoSoportado.UseVisualStyleBackColor = True
        '
        'cmdAplicarSoportado
        '
        Me.tblIVASoportado.SetColumnSpan(Me.cmdAplicarSoportado, 2)
        Me.cmdAplicarSoportado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdAplicarSoportado.Location = New System.Drawing.Point(506, 390)
        Me.cmdAplicarSoportado.Margin = New System.Windows.Forms.Padding(5, 5, 20, 5)
        Me.cmdAplicarSoportado.Name = "cmdAplicarSoportado"
        Me.cmdAplicarSoportado.Size = New System.Drawing.Size(105, 22)
        Me.cmdAplicarSoportado.TabIndex = 49
        Me.cmdAplicarSoportado.Text = "Generar"
        Me.cmdAplicarSoportado.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.tblIVASoportado.SetColumnSpan(Me.Label17, 2)
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.Color.IndianRed
        Me.Label17.Location = New System.Drawing.Point(4, 3)
        Me.Label17.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(364, 35)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "I V A   S o p o r t a d o"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlIVARepGeneral
        '
        Me.pnlIVARepGeneral.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tblIVASoportado.SetColumnSpan(Me.pnlIVARepGeneral, 5)
        Me.pnlIVARepGeneral.Controls.Add(Me.TableLayoutPanel2)
        Me.pnlIVARepGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVARepGeneral.Location = New System.Drawing.Point(4, 46)
        Me.pnlIVARepGeneral.Name = "pnlIVARepGeneral"
        Me.pnlIVARepGeneral.Size = New System.Drawing.Size(624, 108)
        Me.pnlIVARepGeneral.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 8
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.chkIVAGeneralPro, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.txtRecargoGralPro, 3, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label19, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.txtPorIVAGeneralPro, 3, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label47, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label48, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.txtIVAGeneralSop, 3, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.chkCtaGSoportado, 6, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label58, 5, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label59, 5, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.cboCtaIVAGSoportado, 6, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.cboCtaIVAGRESoportado, 6, 4)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 6
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(622, 106)
        Me.TableLayoutPanel2.TabIndex = 7
        '
        'chkIVAGeneralPro
        '
        Me.chkIVAGeneralPro.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.chkIVAGeneralPro, 5)
        Me.chkIVAGeneralPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkIVAGeneralPro.Location = New System.Drawing.Point(13, 6)
        Me.chkIVAGeneralPro.Name = "chkIVAGeneralPro"
        Me.chkIVAGeneralPro.Size = New System.Drawing.Size(259, 19)
        Me.chkIVAGeneralPro.TabIndex = 27
        Me.chkIVAGeneralPro.Text = "Generar IVA general "
        Me.chkIVAGeneralPro.UseVisualStyleBackColor = True
        '
        'txtRecargoGralPro
        '
        Me.txtRecargoGralPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRecargoGralPro.Enabled = False
        Me.txtRecargoGralPro.Location = New System.Drawing.Point(138, 81)
        Me.txtRecargoGralPro.Name = "txtRecargoGralPro"
        Me.txtRecargoGralPro.Size = New System.Drawing.Size(54, 22)
        Me.txtRecargoGralPro.TabIndex = 32
        Me.txtRecargoGralPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(13, 83)
        Me.Label19.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(79, 16)
        Me.Label19.TabIndex = 5
        Me.Label19.Text = "Recargo"
        '
        'txtPorIVAGeneralPro
        '
        Me.txtPorIVAGeneralPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPorIVAGeneralPro.Enabled = False
        Me.txtPorIVAGeneralPro.Location = New System.Drawing.Point(138, 56)
        Me.txtPorIVAGeneralPro.Name = "txtPorIVAGeneralPro"
        Me.txtPorIVAGeneralPro.Size = New System.Drawing.Size(54, 22)
        Me.txtPorIVAGeneralPro.TabIndex = 30
        Me.txtPorIVAGeneralPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label47
        '
        Me.Label47.Location = New System.Drawing.Point(13, 58)
        Me.Label47.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(79, 16)
        Me.Label47.TabIndex = 3
        Me.Label47.Text = "Porcentaje"
        '
        'Label48
        '
        Me.Label48.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label48.Location = New System.Drawing.Point(13, 33)
        Me.Label48.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(114, 17)
        Me.Label48.TabIndex = 21
        Me.Label48.Text = "Descripcion"
        '
        'txtIVAGeneralSop
        '
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtIVAGeneralSop, 4)
        Me.txtIVAGeneralSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVAGeneralSop.Enabled = False
        Me.txtIVAGeneralSop.Location = New System.Drawing.Point(138, 31)
        Me.txtIVAGeneralSop.Name = "txtIVAGeneralSop"
        Me.txtIVAGeneralSop.Size = New System.Drawing.Size(471, 22)
        Me.txtIVAGeneralSop.TabIndex = 29
        '
        'chkCtaGSoportado
        '
        Me.chkCtaGSoportado.AutoSize = True
        Me.chkCtaGSoportado.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkCtaGSoportado.Enabled = False
        Me.chkCtaGSoportado.Location = New System.Drawing.Point(374, 8)
        Me.chkCtaGSoportado.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.chkCtaGSoportado.Name = "chkCtaGSoportado"
        Me.chkCtaGSoportado.Size = New System.Drawing.Size(235, 17)
        Me.chkCtaGSoportado.TabIndex = 28
        Me.chkCtaGSoportado.Text = "Aplicar misma cuenta IVA anterior"
        Me.chkCtaGSoportado.UseVisualStyleBackColor = True
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label58.Location = New System.Drawing.Point(218, 59)
        Me.Label58.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(54, 19)
        Me.Label58.TabIndex = 25
        Me.Label58.Text = "Cuenta"
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label59.Location = New System.Drawing.Point(218, 84)
        Me.Label59.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(54, 19)
        Me.Label59.TabIndex = 26
        Me.Label59.Text = "Cuenta"
        '
        'cboCtaIVAGSoportado
        '
        Me.cboCtaIVAGSoportado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVAGSoportado.Enabled = False
        Me.cboCtaIVAGSoportado.FormattingEnabled = True
        Me.cboCtaIVAGSoportado.Location = New System.Drawing.Point(278, 56)
        Me.cboCtaIVAGSoportado.Name = "cboCtaIVAGSoportado"
        Me.cboCtaIVAGSoportado.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVAGSoportado.TabIndex = 31
        '
        'cboCtaIVAGRESoportado
        '
        Me.cboCtaIVAGRESoportado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVAGRESoportado.Enabled = False
        Me.cboCtaIVAGRESoportado.FormattingEnabled = True
        Me.cboCtaIVAGRESoportado.Location = New System.Drawing.Point(278, 81)
        Me.cboCtaIVAGRESoportado.Name = "cboCtaIVAGRESoportado"
        Me.cboCtaIVAGRESoportado.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVAGRESoportado.TabIndex = 33
        '
        'pnlIVASopReducido
        '
        Me.pnlIVASopReducido.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tblIVASoportado.SetColumnSpan(Me.pnlIVASopReducido, 5)
        Me.pnlIVASopReducido.Controls.Add(Me.TableLayoutPanel3)
        Me.pnlIVASopReducido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVASopReducido.Location = New System.Drawing.Point(4, 160)
        Me.pnlIVASopReducido.Name = "pnlIVASopReducido"
        Me.pnlIVASopReducido.Size = New System.Drawing.Size(624, 108)
        Me.pnlIVASopReducido.TabIndex = 2
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 8
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.chkIVAReducidoPro, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.txtRecargoReducidoPro, 3, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.Label49, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.txtPorIVAReducidoPro, 3, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label50, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label51, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.txtIVAReducidoSop, 3, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.chkCtaRSoportado, 6, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label60, 5, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label61, 5, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.cboCtaIVARSoportado, 6, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.cboCtaIVARReSoportado, 6, 4)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 6
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(622, 106)
        Me.TableLayoutPanel3.TabIndex = 12
        '
        'chkIVAReducidoPro
        '
        Me.chkIVAReducidoPro.AutoSize = True
        Me.TableLayoutPanel3.SetColumnSpan(Me.chkIVAReducidoPro, 5)
        Me.chkIVAReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkIVAReducidoPro.Location = New System.Drawing.Point(13, 6)
        Me.chkIVAReducidoPro.Name = "chkIVAReducidoPro"
        Me.chkIVAReducidoPro.Size = New System.Drawing.Size(259, 19)
        Me.chkIVAReducidoPro.TabIndex = 34
        Me.chkIVAReducidoPro.Text = "Generar IVA reducido "
        Me.chkIVAReducidoPro.UseVisualStyleBackColor = True
        '
        'txtRecargoReducidoPro
        '
        Me.txtRecargoReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRecargoReducidoPro.Enabled = False
        Me.txtRecargoReducidoPro.Location = New System.Drawing.Point(138, 81)
        Me.txtRecargoReducidoPro.Name = "txtRecargoReducidoPro"
        Me.txtRecargoReducidoPro.Size = New System.Drawing.Size(54, 22)
        Me.txtRecargoReducidoPro.TabIndex = 39
        Me.txtRecargoReducidoPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label49
        '
        Me.Label49.Location = New System.Drawing.Point(13, 83)
        Me.Label49.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(79, 16)
        Me.Label49.TabIndex = 11
        Me.Label49.Text = "Recargo"
        '
        'txtPorIVAReducidoPro
        '
        Me.txtPorIVAReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPorIVAReducidoPro.Enabled = False
        Me.txtPorIVAReducidoPro.Location = New System.Drawing.Point(138, 56)
        Me.txtPorIVAReducidoPro.Name = "txtPorIVAReducidoPro"
        Me.txtPorIVAReducidoPro.Size = New System.Drawing.Size(54, 22)
        Me.txtPorIVAReducidoPro.TabIndex = 37
        Me.txtPorIVAReducidoPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label50
        '
        Me.Label50.Location = New System.Drawing.Point(13, 58)
        Me.Label50.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(79, 16)
        Me.Label50.TabIndex = 9
        Me.Label50.Text = "Porcentaje"
        '
        'Label51
        '
        Me.Label51.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label51.Location = New System.Drawing.Point(13, 33)
        Me.Label51.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(114, 17)
        Me.Label51.TabIndex = 21
        Me.Label51.Text = "Descripcion"
        '
        'txtIVAReducidoSop
        '
        Me.TableLayoutPanel3.SetColumnSpan(Me.txtIVAReducidoSop, 4)
        Me.txtIVAReducidoSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVAReducidoSop.Enabled = False
        Me.txtIVAReducidoSop.Location = New System.Drawing.Point(138, 31)
        Me.txtIVAReducidoSop.Name = "txtIVAReducidoSop"
        Me.txtIVAReducidoSop.Size = New System.Drawing.Size(471, 22)
        Me.txtIVAReducidoSop.TabIndex = 36
        '
        'chkCtaRSoportado
        '
        Me.chkCtaRSoportado.AutoSize = True
        Me.chkCtaRSoportado.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkCtaRSoportado.Enabled = False
        Me.chkCtaRSoportado.Location = New System.Drawing.Point(374, 8)
        Me.chkCtaRSoportado.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.chkCtaRSoportado.Name = "chkCtaRSoportado"
        Me.chkCtaRSoportado.Size = New System.Drawing.Size(235, 17)
        Me.chkCtaRSoportado.TabIndex = 35
        Me.chkCtaRSoportado.Text = "Aplicar misma cuenta IVA anterior"
        Me.chkCtaRSoportado.UseVisualStyleBackColor = True
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label60.Location = New System.Drawing.Point(218, 59)
        Me.Label60.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(54, 19)
        Me.Label60.TabIndex = 24
        Me.Label60.Text = "Cuenta"
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label61.Location = New System.Drawing.Point(218, 84)
        Me.Label61.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(54, 19)
        Me.Label61.TabIndex = 25
        Me.Label61.Text = "Cuenta"
        '
        'cboCtaIVARSoportado
        '
        Me.cboCtaIVARSoportado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVARSoportado.Enabled = False
        Me.cboCtaIVARSoportado.FormattingEnabled = True
        Me.cboCtaIVARSoportado.Location = New System.Drawing.Point(278, 56)
        Me.cboCtaIVARSoportado.Name = "cboCtaIVARSoportado"
        Me.cboCtaIVARSoportado.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVARSoportado.TabIndex = 38
        '
        'cboCtaIVARReSoportado
        '
        Me.cboCtaIVARReSoportado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVARReSoportado.Enabled = False
        Me.cboCtaIVARReSoportado.FormattingEnabled = True
        Me.cboCtaIVARReSoportado.Location = New System.Drawing.Point(278, 81)
        Me.cboCtaIVARReSoportado.Name = "cboCtaIVARReSoportado"
        Me.cboCtaIVARReSoportado.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVARReSoportado.TabIndex = 40
        '
        'pnlIVASopSReducido
        '
        Me.pnlIVASopSReducido.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tblIVASoportado.SetColumnSpan(Me.pnlIVASopSReducido, 5)
        Me.pnlIVASopSReducido.Controls.Add(Me.TableLayoutPanel4)
        Me.pnlIVASopSReducido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVASopSReducido.Location = New System.Drawing.Point(4, 274)
        Me.pnlIVASopSReducido.Name = "pnlIVASopSReducido"
        Me.pnlIVASopSReducido.Size = New System.Drawing.Size(624, 108)
        Me.pnlIVASopSReducido.TabIndex = 3
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 8
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.chkIVASReducidoPro, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.txtRecargoSReducidoPro, 3, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.Label52, 1, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.txtPorIVASReducidoPro, 3, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.Label53, 1, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.Label54, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.txtIVASReducidoSop, 3, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.chkCtaSRSoportado, 6, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.Label62, 5, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.Label63, 5, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.cboCtaIVASRSoportado, 6, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.cboCtaIVASRReSoportado, 6, 4)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 6
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(622, 106)
        Me.TableLayoutPanel4.TabIndex = 18
        '
        'chkIVASReducidoPro
        '
        Me.chkIVASReducidoPro.AutoSize = True
        Me.TableLayoutPanel4.SetColumnSpan(Me.chkIVASReducidoPro, 5)
        Me.chkIVASReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkIVASReducidoPro.Location = New System.Drawing.Point(13, 6)
        Me.chkIVASReducidoPro.Name = "chkIVASReducidoPro"
        Me.chkIVASReducidoPro.Size = New System.Drawing.Size(259, 19)
        Me.chkIVASReducidoPro.TabIndex = 41
        Me.chkIVASReducidoPro.Text = "Generar IVA super reducido "
        Me.chkIVASReducidoPro.UseVisualStyleBackColor = True
        '
        'txtRecargoSReducidoPro
        '
        Me.txtRecargoSReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRecargoSReducidoPro.Enabled = False
        Me.txtRecargoSReducidoPro.Location = New System.Drawing.Point(138, 81)
        Me.txtRecargoSReducidoPro.Name = "txtRecargoSReducidoPro"
        Me.txtRecargoSReducidoPro.Size = New System.Drawing.Size(54, 22)
        Me.txtRecargoSReducidoPro.TabIndex = 46
        Me.txtRecargoSReducidoPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(13, 83)
        Me.Label52.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(79, 16)
        Me.Label52.TabIndex = 17
        Me.Label52.Text = "Recargo"
        '
        'txtPorIVASReducidoPro
        '
        Me.txtPorIVASReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPorIVASReducidoPro.Enabled = False
        Me.txtPorIVASReducidoPro.Location = New System.Drawing.Point(138, 56)
        Me.txtPorIVASReducidoPro.Name = "txtPorIVASReducidoPro"
        Me.txtPorIVASReducidoPro.Size = New System.Drawing.Size(54, 22)
        Me.txtPorIVASReducidoPro.TabIndex = 44
        Me.txtPorIVASReducidoPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label53
        '
        Me.Label53.Location = New System.Drawing.Point(13, 58)
        Me.Label53.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(79, 16)
        Me.Label53.TabIndex = 15
        Me.Label53.Text = "Porcentaje"
        '
        'Label54
        '
        Me.Label54.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label54.Location = New System.Drawing.Point(13, 33)
        Me.Label54.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(114, 17)
        Me.Label54.TabIndex = 21
        Me.Label54.Text = "Descripcion"
        '
        'txtIVASReducidoSop
        '
        Me.TableLayoutPanel4.SetColumnSpan(Me.txtIVASReducidoSop, 4)
        Me.txtIVASReducidoSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVASReducidoSop.Enabled = False
        Me.txtIVASReducidoSop.Location = New System.Drawing.Point(138, 31)
        Me.txtIVASReducidoSop.Name = "txtIVASReducidoSop"
        Me.txtIVASReducidoSop.Size = New System.Drawing.Size(471, 22)
        Me.txtIVASReducidoSop.TabIndex = 43
        '
        'chkCtaSRSoportado
        '
        Me.chkCtaSRSoportado.AutoSize = True
        Me.chkCtaSRSoportado.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkCtaSRSoportado.Enabled = False
        Me.chkCtaSRSoportado.Location = New System.Drawing.Point(374, 8)
        Me.chkCtaSRSoportado.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.chkCtaSRSoportado.Name = "chkCtaSRSoportado"
        Me.chkCtaSRSoportado.Size = New System.Drawing.Size(235, 17)
        Me.chkCtaSRSoportado.TabIndex = 42
        Me.chkCtaSRSoportado.Text = "Aplicar misma cuenta IVA anterior"
        Me.chkCtaSRSoportado.UseVisualStyleBackColor = True
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label62.Location = New System.Drawing.Point(218, 59)
        Me.Label62.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(54, 19)
        Me.Label62.TabIndex = 25
        Me.Label62.Text = "Cuenta"
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label63.Location = New System.Drawing.Point(218, 84)
        Me.Label63.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(54, 19)
        Me.Label63.TabIndex = 26
        Me.Label63.Text = "Cuenta"
        '
        'cboCtaIVASRSoportado
        '
        Me.cboCtaIVASRSoportado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVASRSoportado.Enabled = False
        Me.cboCtaIVASRSoportado.FormattingEnabled = True
        Me.cboCtaIVASRSoportado.Location = New System.Drawing.Point(278, 56)
        Me.cboCtaIVASRSoportado.Name = "cboCtaIVASRSoportado"
        Me.cboCtaIVASRSoportado.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVASRSoportado.TabIndex = 45
        '
        'cboCtaIVASRReSoportado
        '
        Me.cboCtaIVASRReSoportado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCtaIVASRReSoportado.Enabled = False
        Me.cboCtaIVASRReSoportado.FormattingEnabled = True
        Me.cboCtaIVASRReSoportado.Location = New System.Drawing.Point(278, 81)
        Me.cboCtaIVASRReSoportado.Name = "cboCtaIVASRReSoportado"
        Me.cboCtaIVASRReSoportado.Size = New System.Drawing.Size(331, 22)
        Me.cboCtaIVASRReSoportado.TabIndex = 47
        '
        'TabEmp
        '
        Me.TabEmp.Controls.Add(Me.tblImpEmpresa)
        Me.TabEmp.Location = New System.Drawing.Point(4, 23)
        Me.TabEmp.Name = "TabEmp"
        Me.TabEmp.Padding = New System.Windows.Forms.Padding(3)
        Me.TabEmp.Size = New System.Drawing.Size(653, 457)
        Me.TabEmp.TabIndex = 1
        Me.TabEmp.Text = "   Impuestos defecto   "
        Me.TabEmp.UseVisualStyleBackColor = True
        '
        'tblImpEmpresa
        '
        Me.tblImpEmpresa.ColumnCount = 4
        Me.tblImpEmpresa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tblImpEmpresa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.tblImpEmpresa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.tblImpEmpresa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.tblImpEmpresa.Controls.Add(Me.Label70, 1, 10)
        Me.tblImpEmpresa.Controls.Add(Me.cboIVAPortesSop, 2, 9)
        Me.tblImpEmpresa.Controls.Add(Me.cboIVAPortesRep, 2, 7)
        Me.tblImpEmpresa.Controls.Add(Me.Label65, 1, 9)
        Me.tblImpEmpresa.Controls.Add(Me.btnCambioEmp, 2, 15)
        Me.tblImpEmpresa.Controls.Add(Me.btnAyudaEmp, 1, 15)
        Me.tblImpEmpresa.Controls.Add(Me.lblTituloPaso2, 1, 1)
        Me.tblImpEmpresa.Controls.Add(Me.Label13, 1, 3)
        Me.tblImpEmpresa.Controls.Add(Me.Label16, 1, 11)
        Me.tblImpEmpresa.Controls.Add(Me.cboIVARepercutidoE, 2, 11)
        Me.tblImpEmpresa.Controls.Add(Me.cboIVARepercutidoEmp, 2, 3)
        Me.tblImpEmpresa.Controls.Add(Me.Label14, 1, 5)
        Me.tblImpEmpresa.Controls.Add(Me.cboIVASoportadoEmp, 2, 5)
        Me.tblImpEmpresa.Controls.Add(Me.Label15, 1, 13)
        Me.tblImpEmpresa.Controls.Add(Me.cboIVASoportadoE, 2, 13)
        Me.tblImpEmpresa.Controls.Add(Me.Label64, 1, 7)
        Me.tblImpEmpresa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblImpEmpresa.Location = New System.Drawing.Point(3, 3)
        Me.tblImpEmpresa.Name = "tblImpEmpresa"
        Me.tblImpEmpresa.RowCount = 17
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblImpEmpresa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblImpEmpresa.Size = New System.Drawing.Size(647, 451)
        Me.tblImpEmpresa.TabIndex = 25
        '
        'Label70
        '
        Me.tblImpEmpresa.SetColumnSpan(Me.Label70, 2)
        Me.Label70.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label70.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label70.ForeColor = System.Drawing.Color.IndianRed
        Me.Label70.Location = New System.Drawing.Point(33, 243)
        Me.Label70.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(579, 37)
        Me.Label70.TabIndex = 58
        Me.Label70.Text = "I m p u e s t o s    c a n a l "
        Me.Label70.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboIVAPortesSop
        '
        Me.cboIVAPortesSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboIVAPortesSop.FormattingEnabled = True
        Me.cboIVAPortesSop.Location = New System.Drawing.Point(296, 218)
        Me.cboIVAPortesSop.Name = "cboIVAPortesSop"
        Me.cboIVAPortesSop.Size = New System.Drawing.Size(316, 22)
        Me.cboIVAPortesSop.TabIndex = 53
        '
        'cboIVAPortesRep
        '
        Me.cboIVAPortesRep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboIVAPortesRep.FormattingEnabled = True
        Me.cboIVAPortesRep.Location = New System.Drawing.Point(296, 173)
        Me.cboIVAPortesRep.Name = "cboIVAPortesRep"
        Me.cboIVAPortesRep.Size = New System.Drawing.Size(316, 22)
        Me.cboIVAPortesRep.TabIndex = 52
        '
        'Label65
        '
        Me.Label65.Location = New System.Drawing.Point(40, 220)
        Me.Label65.Margin = New System.Windows.Forms.Padding(10, 5, 3, 0)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(242, 16)
        Me.Label65.TabIndex = 28
        Me.Label65.Text = "IVA Portes (proveedores)"
        '
        'btnCambioEmp
        '
        Me.btnCambioEmp.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnCambioEmp.Location = New System.Drawing.Point(444, 377)
        Me.btnCambioEmp.Margin = New System.Windows.Forms.Padding(7)
        Me.btnCambioEmp.Name = "btnCambioEmp"
        Me.btnCambioEmp.Size = New System.Drawing.Size(164, 26)
        Me.btnCambioEmp.TabIndex = 57
        Me.btnCambioEmp.Text = "Aplicar cambios"
        Me.btnCambioEmp.UseVisualStyleBackColor = True
        '
        'btnAyudaEmp
        '
        Me.btnAyudaEmp.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAyudaEmp.Image = CType(resources.GetObject("btnAyudaEmp.Image"), System.Drawing.Image)
        Me.btnAyudaEmp.Location = New System.Drawing.Point(38, 372)
        Me.btnAyudaEmp.Margin = New System.Windows.Forms.Padding(8, 2, 7, 2)
        Me.btnAyudaEmp.Name = "btnAyudaEmp"
        Me.btnAyudaEmp.Size = New System.Drawing.Size(35, 36)
        Me.btnAyudaEmp.TabIndex = 56
        Me.btnAyudaEmp.UseVisualStyleBackColor = True
        '
        'lblTituloPaso2
        '
        Me.tblImpEmpresa.SetColumnSpan(Me.lblTituloPaso2, 2)
        Me.lblTituloPaso2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTituloPaso2.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTituloPaso2.ForeColor = System.Drawing.Color.IndianRed
        Me.lblTituloPaso2.Location = New System.Drawing.Point(33, 13)
        Me.lblTituloPaso2.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblTituloPaso2.Name = "lblTituloPaso2"
        Me.lblTituloPaso2.Size = New System.Drawing.Size(579, 27)
        Me.lblTituloPaso2.TabIndex = 2
        Me.lblTituloPaso2.Text = "I m p u e s t o s    p o r    d e f e c t o"
        Me.lblTituloPaso2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(40, 85)
        Me.Label13.Margin = New System.Windows.Forms.Padding(10, 5, 3, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(242, 16)
        Me.Label13.TabIndex = 21
        Me.Label13.Text = "IVA Repercutido defecto (clientes)"
        '
        'Label16
        '
        Me.Label16.ForeColor = System.Drawing.Color.IndianRed
        Me.Label16.Location = New System.Drawing.Point(40, 285)
        Me.Label16.Margin = New System.Windows.Forms.Padding(10, 5, 3, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(242, 16)
        Me.Label16.TabIndex = 23
        Me.Label16.Text = "IVA Repercutido defecto (clientes)   *E*"
        '
        'cboIVARepercutidoE
        '
        Me.cboIVARepercutidoE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboIVARepercutidoE.FormattingEnabled = True
        Me.cboIVARepercutidoE.Location = New System.Drawing.Point(296, 283)
        Me.cboIVARepercutidoE.Name = "cboIVARepercutidoE"
        Me.cboIVARepercutidoE.Size = New System.Drawing.Size(316, 22)
        Me.cboIVARepercutidoE.TabIndex = 54
        '
        'cboIVARepercutidoEmp
        '
        Me.cboIVARepercutidoEmp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboIVARepercutidoEmp.FormattingEnabled = True
        Me.cboIVARepercutidoEmp.Location = New System.Drawing.Point(296, 83)
        Me.cboIVARepercutidoEmp.Name = "cboIVARepercutidoEmp"
        Me.cboIVARepercutidoEmp.Size = New System.Drawing.Size(316, 22)
        Me.cboIVARepercutidoEmp.TabIndex = 50
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(40, 130)
        Me.Label14.Margin = New System.Windows.Forms.Padding(10, 5, 3, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(242, 16)
        Me.Label14.TabIndex = 22
        Me.Label14.Text = "IVA Soportado defecto (proveedores)"
        '
        'cboIVASoportadoEmp
        '
        Me.cboIVASoportadoEmp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboIVASoportadoEmp.FormattingEnabled = True
        Me.cboIVASoportadoEmp.Location = New System.Drawing.Point(296, 128)
        Me.cboIVASoportadoEmp.Name = "cboIVASoportadoEmp"
        Me.cboIVASoportadoEmp.Size = New System.Drawing.Size(316, 22)
        Me.cboIVASoportadoEmp.TabIndex = 51
        '
        'Label15
        '
        Me.Label15.ForeColor = System.Drawing.Color.IndianRed
        Me.Label15.Location = New System.Drawing.Point(40, 330)
        Me.Label15.Margin = New System.Windows.Forms.Padding(10, 5, 3, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(242, 16)
        Me.Label15.TabIndex = 24
        Me.Label15.Text = "IVA Soportado defecto (proveedores)   *E*"
        '
        'cboIVASoportadoE
        '
        Me.cboIVASoportadoE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboIVASoportadoE.FormattingEnabled = True
        Me.cboIVASoportadoE.Location = New System.Drawing.Point(296, 328)
        Me.cboIVASoportadoE.Name = "cboIVASoportadoE"
        Me.cboIVASoportadoE.Size = New System.Drawing.Size(316, 22)
        Me.cboIVASoportadoE.TabIndex = 55
        '
        'Label64
        '
        Me.Label64.Location = New System.Drawing.Point(40, 175)
        Me.Label64.Margin = New System.Windows.Forms.Padding(10, 5, 3, 0)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(242, 16)
        Me.Label64.TabIndex = 27
        Me.Label64.Text = "IVA Portes (clientes)"
        '
        'TabArt
        '
        Me.TabArt.Controls.Add(Me.tblImpArt)
        Me.TabArt.Location = New System.Drawing.Point(4, 23)
        Me.TabArt.Name = "TabArt"
        Me.TabArt.Padding = New System.Windows.Forms.Padding(3)
        Me.TabArt.Size = New System.Drawing.Size(653, 457)
        Me.TabArt.TabIndex = 2
        Me.TabArt.Text = "   Impuestos artículos   "
        Me.TabArt.UseVisualStyleBackColor = True
        '
        'tblImpArt
        '
        Me.tblImpArt.ColumnCount = 7
        Me.tblImpArt.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblImpArt.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblImpArt.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 194.0!))
        Me.tblImpArt.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblImpArt.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 43.0!))
        Me.tblImpArt.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblImpArt.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblImpArt.Controls.Add(Me.cmdAplicaArticulos, 5, 20)
        Me.tblImpArt.Controls.Add(Me.btnAyudaArt, 2, 20)
        Me.tblImpArt.Controls.Add(Me.cboIVASRProDestino, 5, 18)
        Me.tblImpArt.Controls.Add(Me.Label26, 4, 18)
        Me.tblImpArt.Controls.Add(Me.cboIVARProDestino, 5, 16)
        Me.tblImpArt.Controls.Add(Me.chkAplicaSRPro, 1, 18)
        Me.tblImpArt.Controls.Add(Me.Label27, 2, 18)
        Me.tblImpArt.Controls.Add(Me.Label28, 4, 16)
        Me.tblImpArt.Controls.Add(Me.cboIVASRProOrigen, 3, 18)
        Me.tblImpArt.Controls.Add(Me.cboIVASRCliDestino, 5, 10)
        Me.tblImpArt.Controls.Add(Me.Label30, 4, 14)
        Me.tblImpArt.Controls.Add(Me.chkAplicaRPro, 1, 16)
        Me.tblImpArt.Controls.Add(Me.Label33, 2, 12)
        Me.tblImpArt.Controls.Add(Me.cboIVARProOrigen, 3, 16)
        Me.tblImpArt.Controls.Add(Me.Label24, 4, 10)
        Me.tblImpArt.Controls.Add(Me.Label29, 2, 16)
        Me.tblImpArt.Controls.Add(Me.cboIVARCliDestino, 5, 8)
        Me.tblImpArt.Controls.Add(Me.cboIVAGProOrigen, 3, 14)
        Me.tblImpArt.Controls.Add(Me.cboIVASRCliOrigen, 3, 10)
        Me.tblImpArt.Controls.Add(Me.cboIVAGCliDestino, 5, 6)
        Me.tblImpArt.Controls.Add(Me.chkAplicaSRCli, 1, 10)
        Me.tblImpArt.Controls.Add(Me.Label31, 2, 14)
        Me.tblImpArt.Controls.Add(Me.Label25, 2, 10)
        Me.tblImpArt.Controls.Add(Me.cboIVARCliOrigen, 3, 8)
        Me.tblImpArt.Controls.Add(Me.Label18, 2, 1)
        Me.tblImpArt.Controls.Add(Me.Label22, 4, 8)
        Me.tblImpArt.Controls.Add(Me.cboIVAGCliOrigen, 3, 6)
        Me.tblImpArt.Controls.Add(Me.chkAplicaRCli, 1, 8)
        Me.tblImpArt.Controls.Add(Me.Label32, 2, 4)
        Me.tblImpArt.Controls.Add(Me.chkAplicaGCli, 1, 6)
        Me.tblImpArt.Controls.Add(Me.Label21, 4, 6)
        Me.tblImpArt.Controls.Add(Me.Label23, 2, 8)
        Me.tblImpArt.Controls.Add(Me.Label20, 2, 6)
        Me.tblImpArt.Controls.Add(Me.chkAplicaGPro, 1, 14)
        Me.tblImpArt.Controls.Add(Me.cboIVAGProDestino, 5, 14)
        Me.tblImpArt.Controls.Add(Me.chkPVP, 2, 2)
        Me.tblImpArt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblImpArt.Location = New System.Drawing.Point(3, 3)
        Me.tblImpArt.Name = "tblImpArt"
        Me.tblImpArt.RowCount = 22
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblImpArt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tblImpArt.Size = New System.Drawing.Size(647, 451)
        Me.tblImpArt.TabIndex = 43
        '
        'cmdAplicaArticulos
        '
        Me.cmdAplicaArticulos.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdAplicaArticulos.Location = New System.Drawing.Point(466, 387)
        Me.cmdAplicaArticulos.Margin = New System.Windows.Forms.Padding(7)
        Me.cmdAplicaArticulos.Name = "cmdAplicaArticulos"
        Me.cmdAplicaArticulos.Size = New System.Drawing.Size(164, 26)
        Me.cmdAplicaArticulos.TabIndex = 72
        Me.cmdAplicaArticulos.Text = "Aplicar cambios"
        Me.cmdAplicaArticulos.UseVisualStyleBackColor = True
        '
        'btnAyudaArt
        '
        Me.btnAyudaArt.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAyudaArt.Image = CType(resources.GetObject("btnAyudaArt.Image"), System.Drawing.Image)
        Me.btnAyudaArt.Location = New System.Drawing.Point(38, 382)
        Me.btnAyudaArt.Margin = New System.Windows.Forms.Padding(8, 2, 7, 2)
        Me.btnAyudaArt.Name = "btnAyudaArt"
        Me.btnAyudaArt.Size = New System.Drawing.Size(35, 36)
        Me.btnAyudaArt.TabIndex = 71
        Me.btnAyudaArt.UseVisualStyleBackColor = True
        '
        'cboIVASRProDestino
        '
        Me.cboIVASRProDestino.Enabled = False
        Me.cboIVASRProDestino.FormattingEnabled = True
        Me.cboIVASRProDestino.Location = New System.Drawing.Point(455, 335)
        Me.cboIVASRProDestino.Name = "cboIVASRProDestino"
        Me.cboIVASRProDestino.Size = New System.Drawing.Size(179, 22)
        Me.cboIVASRProDestino.TabIndex = 70
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(412, 335)
        Me.Label26.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(37, 16)
        Me.Label26.TabIndex = 52
        Me.Label26.Text = "por"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboIVARProDestino
        '
        Me.cboIVARProDestino.Enabled = False
        Me.cboIVARProDestino.FormattingEnabled = True
        Me.cboIVARProDestino.Location = New System.Drawing.Point(455, 302)
        Me.cboIVARProDestino.Name = "cboIVARProDestino"
        Me.cboIVARProDestino.Size = New System.Drawing.Size(179, 22)
        Me.cboIVARProDestino.TabIndex = 68
        '
        'chkAplicaSRPro
        '
        Me.chkAplicaSRPro.AutoSize = True
        Me.chkAplicaSRPro.Location = New System.Drawing.Point(15, 340)
        Me.chkAplicaSRPro.Margin = New System.Windows.Forms.Padding(5, 8, 3, 3)
        Me.chkAplicaSRPro.Name = "chkAplicaSRPro"
        Me.chkAplicaSRPro.Size = New System.Drawing.Size(12, 12)
        Me.chkAplicaSRPro.TabIndex = 59
        Me.chkAplicaSRPro.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(33, 338)
        Me.Label27.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(182, 16)
        Me.Label27.TabIndex = 51
        Me.Label27.Text = "Cambiar IVA super reducido"
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(412, 302)
        Me.Label28.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(37, 16)
        Me.Label28.TabIndex = 48
        Me.Label28.Text = "por"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboIVASRProOrigen
        '
        Me.cboIVASRProOrigen.Enabled = False
        Me.cboIVASRProOrigen.FormattingEnabled = True
        Me.cboIVASRProOrigen.Location = New System.Drawing.Point(227, 335)
        Me.cboIVASRProOrigen.Name = "cboIVASRProOrigen"
        Me.cboIVASRProOrigen.Size = New System.Drawing.Size(179, 22)
        Me.cboIVASRProOrigen.TabIndex = 69
        '
        'cboIVASRCliDestino
        '
        Me.cboIVASRCliDestino.Enabled = False
        Me.cboIVASRCliDestino.FormattingEnabled = True
        Me.cboIVASRCliDestino.Location = New System.Drawing.Point(455, 194)
        Me.cboIVASRCliDestino.Name = "cboIVASRCliDestino"
        Me.cboIVASRCliDestino.Size = New System.Drawing.Size(179, 22)
        Me.cboIVASRCliDestino.TabIndex = 64
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(412, 269)
        Me.Label30.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(37, 16)
        Me.Label30.TabIndex = 44
        Me.Label30.Text = "por"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkAplicaRPro
        '
        Me.chkAplicaRPro.AutoSize = True
        Me.chkAplicaRPro.Location = New System.Drawing.Point(15, 307)
        Me.chkAplicaRPro.Margin = New System.Windows.Forms.Padding(5, 8, 3, 3)
        Me.chkAplicaRPro.Name = "chkAplicaRPro"
        Me.chkAplicaRPro.Size = New System.Drawing.Size(12, 12)
        Me.chkAplicaRPro.TabIndex = 58
        Me.chkAplicaRPro.UseVisualStyleBackColor = True
        '
        'Label33
        '
        Me.tblImpArt.SetColumnSpan(Me.Label33, 2)
        Me.Label33.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label33.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.ForeColor = System.Drawing.Color.IndianRed
        Me.Label33.Location = New System.Drawing.Point(33, 237)
        Me.Label33.Margin = New System.Windows.Forms.Padding(3, 4, 3, 0)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(373, 24)
        Me.Label33.TabIndex = 54
        Me.Label33.Text = "IVA soportado (proveedores)"
        '
        'cboIVARProOrigen
        '
        Me.cboIVARProOrigen.Enabled = False
        Me.cboIVARProOrigen.FormattingEnabled = True
        Me.cboIVARProOrigen.Location = New System.Drawing.Point(227, 297)
        Me.cboIVARProOrigen.Name = "cboIVARProOrigen"
        Me.cboIVARProOrigen.Size = New System.Drawing.Size(179, 22)
        Me.cboIVARProOrigen.TabIndex = 67
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(412, 194)
        Me.Label24.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(37, 16)
        Me.Label24.TabIndex = 52
        Me.Label24.Text = "por"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(33, 305)
        Me.Label29.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(182, 16)
        Me.Label29.TabIndex = 47
        Me.Label29.Text = "Cambiar IVA reducido"
        '
        'cboIVARCliDestino
        '
        Me.cboIVARCliDestino.Enabled = False
        Me.cboIVARCliDestino.FormattingEnabled = True
        Me.cboIVARCliDestino.Location = New System.Drawing.Point(455, 161)
        Me.cboIVARCliDestino.Name = "cboIVARCliDestino"
        Me.cboIVARCliDestino.Size = New System.Drawing.Size(179, 22)
        Me.cboIVARCliDestino.TabIndex = 62
        '
        'cboIVAGProOrigen
        '
        Me.cboIVAGProOrigen.Enabled = False
        Me.cboIVAGProOrigen.FormattingEnabled = True
        Me.cboIVAGProOrigen.Location = New System.Drawing.Point(227, 269)
        Me.cboIVAGProOrigen.Name = "cboIVAGProOrigen"
        Me.cboIVAGProOrigen.Size = New System.Drawing.Size(179, 22)
        Me.cboIVAGProOrigen.TabIndex = 65
        '
        'cboIVASRCliOrigen
        '
        Me.cboIVASRCliOrigen.Enabled = False
        Me.cboIVASRCliOrigen.FormattingEnabled = True
        Me.cboIVASRCliOrigen.Location = New System.Drawing.Point(227, 194)
        Me.cboIVASRCliOrigen.Name = "cboIVASRCliOrigen"
        Me.cboIVASRCliOrigen.Size = New System.Drawing.Size(179, 22)
        Me.cboIVASRCliOrigen.TabIndex = 63
        '
        'cboIVAGCliDestino
        '
        Me.cboIVAGCliDestino.Enabled = False
        Me.cboIVAGCliDestino.FormattingEnabled = True
        Me.cboIVAGCliDestino.Location = New System.Drawing.Point(455, 128)
        Me.cboIVAGCliDestino.Name = "cboIVAGCliDestino"
        Me.cboIVAGCliDestino.Size = New System.Drawing.Size(179, 22)
        Me.cboIVAGCliDestino.TabIndex = 60
        '
        'chkAplicaSRCli
        '
        Me.chkAplicaSRCli.AutoSize = True
        Me.chkAplicaSRCli.Location = New System.Drawing.Point(15, 199)
        Me.chkAplicaSRCli.Margin = New System.Windows.Forms.Padding(5, 8, 3, 3)
        Me.chkAplicaSRCli.Name = "chkAplicaSRCli"
        Me.chkAplicaSRCli.Size = New System.Drawing.Size(12, 12)
        Me.chkAplicaSRCli.TabIndex = 56
        Me.chkAplicaSRCli.UseVisualStyleBackColor = True
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(33, 272)
        Me.Label31.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(182, 16)
        Me.Label31.TabIndex = 43
        Me.Label31.Text = "Cambiar IVA general"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(33, 197)
        Me.Label25.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(185, 16)
        Me.Label25.TabIndex = 51
        Me.Label25.Text = "Cambiar IVA super reducido"
        '
        'cboIVARCliOrigen
        '
        Me.cboIVARCliOrigen.Enabled = False
        Me.cboIVARCliOrigen.FormattingEnabled = True
        Me.cboIVARCliOrigen.Location = New System.Drawing.Point(227, 161)
        Me.cboIVARCliOrigen.Name = "cboIVARCliOrigen"
        Me.cboIVARCliOrigen.Size = New System.Drawing.Size(179, 22)
        Me.cboIVARCliOrigen.TabIndex = 61
        '
        'Label18
        '
        Me.tblImpArt.SetColumnSpan(Me.Label18, 4)
        Me.Label18.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.IndianRed
        Me.Label18.Location = New System.Drawing.Point(33, 8)
        Me.Label18.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(492, 26)
        Me.Label18.TabIndex = 2
        Me.Label18.Text = "I m p u e s t o s     e n     a r t í c u l o s"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(412, 161)
        Me.Label22.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(37, 16)
        Me.Label22.TabIndex = 48
        Me.Label22.Text = "por"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboIVAGCliOrigen
        '
        Me.cboIVAGCliOrigen.Enabled = False
        Me.cboIVAGCliOrigen.FormattingEnabled = True
        Me.cboIVAGCliOrigen.Location = New System.Drawing.Point(227, 128)
        Me.cboIVAGCliOrigen.Name = "cboIVAGCliOrigen"
        Me.cboIVAGCliOrigen.Size = New System.Drawing.Size(179, 22)
        Me.cboIVAGCliOrigen.TabIndex = 59
        '
        'chkAplicaRCli
        '
        Me.chkAplicaRCli.AutoSize = True
        Me.chkAplicaRCli.Location = New System.Drawing.Point(15, 166)
        Me.chkAplicaRCli.Margin = New System.Windows.Forms.Padding(5, 8, 3, 3)
        Me.chkAplicaRCli.Name = "chkAplicaRCli"
        Me.chkAplicaRCli.Size = New System.Drawing.Size(12, 12)
        Me.chkAplicaRCli.TabIndex = 55
        Me.chkAplicaRCli.UseVisualStyleBackColor = True
        '
        'Label32
        '
        Me.tblImpArt.SetColumnSpan(Me.Label32, 2)
        Me.Label32.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label32.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.ForeColor = System.Drawing.Color.IndianRed
        Me.Label32.Location = New System.Drawing.Point(33, 96)
        Me.Label32.Margin = New System.Windows.Forms.Padding(3, 4, 3, 0)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(373, 24)
        Me.Label32.TabIndex = 53
        Me.Label32.Text = "IVA repercutido (clientes)"
        '
        'chkAplicaGCli
        '
        Me.chkAplicaGCli.AutoSize = True
        Me.chkAplicaGCli.Location = New System.Drawing.Point(15, 133)
        Me.chkAplicaGCli.Margin = New System.Windows.Forms.Padding(5, 8, 3, 3)
        Me.chkAplicaGCli.Name = "chkAplicaGCli"
        Me.chkAplicaGCli.Size = New System.Drawing.Size(12, 12)
        Me.chkAplicaGCli.TabIndex = 54
        Me.chkAplicaGCli.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(412, 128)
        Me.Label21.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(37, 16)
        Me.Label21.TabIndex = 44
        Me.Label21.Text = "por"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(33, 164)
        Me.Label23.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(185, 16)
        Me.Label23.TabIndex = 47
        Me.Label23.Text = "Cambiar IVA reducido"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(33, 131)
        Me.Label20.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(185, 16)
        Me.Label20.TabIndex = 43
        Me.Label20.Text = "Cambiar IVA general"
        '
        'chkAplicaGPro
        '
        Me.chkAplicaGPro.AutoSize = True
        Me.chkAplicaGPro.Location = New System.Drawing.Point(15, 274)
        Me.chkAplicaGPro.Margin = New System.Windows.Forms.Padding(5, 8, 3, 3)
        Me.chkAplicaGPro.Name = "chkAplicaGPro"
        Me.chkAplicaGPro.Size = New System.Drawing.Size(12, 12)
        Me.chkAplicaGPro.TabIndex = 57
        Me.chkAplicaGPro.UseVisualStyleBackColor = True
        '
        'cboIVAGProDestino
        '
        Me.cboIVAGProDestino.Enabled = False
        Me.cboIVAGProDestino.FormattingEnabled = True
        Me.cboIVAGProDestino.Location = New System.Drawing.Point(455, 269)
        Me.cboIVAGProDestino.Name = "cboIVAGProDestino"
        Me.cboIVAGProDestino.Size = New System.Drawing.Size(179, 22)
        Me.cboIVAGProDestino.TabIndex = 66
        '
        'chkPVP
        '
        Me.chkPVP.AutoSize = True
        Me.tblImpArt.SetColumnSpan(Me.chkPVP, 4)
        Me.chkPVP.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkPVP.Location = New System.Drawing.Point(92, 38)
        Me.chkPVP.Margin = New System.Windows.Forms.Padding(1, 3, 1, 1)
        Me.chkPVP.Name = "chkPVP"
        Me.chkPVP.Size = New System.Drawing.Size(544, 25)
        Me.chkPVP.TabIndex = 58
        Me.chkPVP.Text = "Mantener el mismo precio de venta actual (Asumir incremento de IVA. Solo ventas)"
        Me.chkPVP.UseVisualStyleBackColor = True
        '
        'TabRetencion
        '
        Me.TabRetencion.Controls.Add(Me.tblRetenciones)
        Me.TabRetencion.Location = New System.Drawing.Point(4, 23)
        Me.TabRetencion.Name = "TabRetencion"
        Me.TabRetencion.Size = New System.Drawing.Size(653, 457)
        Me.TabRetencion.TabIndex = 3
        Me.TabRetencion.Text = "   Retenciones   "
        Me.TabRetencion.UseVisualStyleBackColor = True
        '
        'tblRetenciones
        '
        Me.tblRetenciones.ColumnCount = 8
        Me.tblRetenciones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblRetenciones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tblRetenciones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 250.0!))
        Me.tblRetenciones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblRetenciones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.tblRetenciones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblRetenciones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.tblRetenciones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblRetenciones.Controls.Add(Me.Label67, 6, 6)
        Me.tblRetenciones.Controls.Add(Me.txtCodRetencion, 1, 8)
        Me.tblRetenciones.Controls.Add(Me.Label66, 1, 6)
        Me.tblRetenciones.Controls.Add(Me.cboCuentaRetencion, 6, 8)
        Me.tblRetenciones.Controls.Add(Me.Label37, 1, 1)
        Me.tblRetenciones.Controls.Add(Me.txtDesRetencion, 2, 8)
        Me.tblRetenciones.Controls.Add(Me.txtPorcentajeRetencion, 4, 8)
        Me.tblRetenciones.Controls.Add(Me.Label34, 2, 6)
        Me.tblRetenciones.Controls.Add(Me.Label35, 4, 6)
        Me.tblRetenciones.Controls.Add(Me.lstRetenciones, 1, 4)
        Me.tblRetenciones.Controls.Add(Me.cmdGeneraRet, 6, 10)
        Me.tblRetenciones.Controls.Add(Me.btnAyudaRet, 1, 10)
        Me.tblRetenciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRetenciones.Location = New System.Drawing.Point(0, 0)
        Me.tblRetenciones.Name = "tblRetenciones"
        Me.tblRetenciones.RowCount = 12
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblRetenciones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRetenciones.Size = New System.Drawing.Size(653, 457)
        Me.tblRetenciones.TabIndex = 0
        '
        'Label67
        '
        Me.Label67.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label67.ForeColor = System.Drawing.Color.IndianRed
        Me.Label67.Location = New System.Drawing.Point(451, 245)
        Me.Label67.Margin = New System.Windows.Forms.Padding(2)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(196, 22)
        Me.Label67.TabIndex = 80
        Me.Label67.Text = "Cuenta"
        Me.Label67.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCodRetencion
        '
        Me.txtCodRetencion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCodRetencion.Location = New System.Drawing.Point(7, 277)
        Me.txtCodRetencion.Name = "txtCodRetencion"
        Me.txtCodRetencion.Size = New System.Drawing.Size(94, 22)
        Me.txtCodRetencion.TabIndex = 74
        '
        'Label66
        '
        Me.Label66.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label66.ForeColor = System.Drawing.Color.IndianRed
        Me.Label66.Location = New System.Drawing.Point(6, 245)
        Me.Label66.Margin = New System.Windows.Forms.Padding(2)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(96, 22)
        Me.Label66.TabIndex = 29
        Me.Label66.Text = "Código"
        Me.Label66.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCuentaRetencion
        '
        Me.cboCuentaRetencion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCuentaRetencion.FormattingEnabled = True
        Me.cboCuentaRetencion.Location = New System.Drawing.Point(452, 277)
        Me.cboCuentaRetencion.Name = "cboCuentaRetencion"
        Me.cboCuentaRetencion.Size = New System.Drawing.Size(194, 22)
        Me.cboCuentaRetencion.TabIndex = 77
        '
        'Label37
        '
        Me.tblRetenciones.SetColumnSpan(Me.Label37, 6)
        Me.Label37.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label37.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.ForeColor = System.Drawing.Color.IndianRed
        Me.Label37.Location = New System.Drawing.Point(7, 13)
        Me.Label37.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(639, 32)
        Me.Label37.TabIndex = 3
        Me.Label37.Text = "G e n e r a c i ó n    d e    r e t e n c i o n e s"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtDesRetencion
        '
        Me.txtDesRetencion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDesRetencion.Location = New System.Drawing.Point(107, 277)
        Me.txtDesRetencion.Name = "txtDesRetencion"
        Me.txtDesRetencion.Size = New System.Drawing.Size(244, 22)
        Me.txtDesRetencion.TabIndex = 75
        '
        'txtPorcentajeRetencion
        '
        Me.txtPorcentajeRetencion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPorcentajeRetencion.Location = New System.Drawing.Point(367, 277)
        Me.txtPorcentajeRetencion.Name = "txtPorcentajeRetencion"
        Me.txtPorcentajeRetencion.Size = New System.Drawing.Size(69, 22)
        Me.txtPorcentajeRetencion.TabIndex = 76
        Me.txtPorcentajeRetencion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label34
        '
        Me.Label34.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label34.ForeColor = System.Drawing.Color.IndianRed
        Me.Label34.Location = New System.Drawing.Point(106, 245)
        Me.Label34.Margin = New System.Windows.Forms.Padding(2)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(246, 22)
        Me.Label34.TabIndex = 12
        Me.Label34.Text = "Concepto"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label35
        '
        Me.Label35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label35.ForeColor = System.Drawing.Color.IndianRed
        Me.Label35.Location = New System.Drawing.Point(366, 245)
        Me.Label35.Margin = New System.Windows.Forms.Padding(2)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(71, 22)
        Me.Label35.TabIndex = 13
        Me.Label35.Text = "%"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lstRetenciones
        '
        Me.tblRetenciones.SetColumnSpan(Me.lstRetenciones, 6)
        Me.lstRetenciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstRetenciones.Location = New System.Drawing.Point(7, 86)
        Me.lstRetenciones.Name = "lstRetenciones"
        Me.lstRetenciones.Size = New System.Drawing.Size(639, 114)
        Me.lstRetenciones.TabIndex = 73
        Me.lstRetenciones.UseCompatibleStateImageBehavior = False
        '
        'cmdGeneraRet
        '
        Me.cmdGeneraRet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdGeneraRet.Location = New System.Drawing.Point(456, 314)
        Me.cmdGeneraRet.Margin = New System.Windows.Forms.Padding(7)
        Me.cmdGeneraRet.Name = "cmdGeneraRet"
        Me.cmdGeneraRet.Size = New System.Drawing.Size(186, 26)
        Me.cmdGeneraRet.TabIndex = 79
        Me.cmdGeneraRet.Text = "Generar"
        Me.cmdGeneraRet.UseVisualStyleBackColor = True
        '
        'btnAyudaRet
        '
        Me.btnAyudaRet.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAyudaRet.Image = CType(resources.GetObject("btnAyudaRet.Image"), System.Drawing.Image)
        Me.btnAyudaRet.Location = New System.Drawing.Point(12, 309)
        Me.btnAyudaRet.Margin = New System.Windows.Forms.Padding(8, 2, 7, 2)
        Me.btnAyudaRet.Name = "btnAyudaRet"
        Me.btnAyudaRet.Size = New System.Drawing.Size(35, 36)
        Me.btnAyudaRet.TabIndex = 78
        Me.btnAyudaRet.UseVisualStyleBackColor = True
        '
        'Progreso
        '
        Me.tblPrincipal.SetColumnSpan(Me.Progreso, 2)
        Me.Progreso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Progreso.Location = New System.Drawing.Point(6, 555)
        Me.Progreso.Margin = New System.Windows.Forms.Padding(6, 10, 6, 10)
        Me.Progreso.Name = "Progreso"
        Me.Progreso.Size = New System.Drawing.Size(320, 25)
        Me.Progreso.TabIndex = 80
        Me.Progreso.Visible = False
        '
        'Label36
        '
        Me.Label36.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label36.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.ForeColor = System.Drawing.Color.IndianRed
        Me.Label36.Location = New System.Drawing.Point(4, 3)
        Me.Label36.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(624, 29)
        Me.Label36.TabIndex = 1
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdAplicarSop
        '
        Me.cmdAplicarSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdAplicarSop.Location = New System.Drawing.Point(506, 432)
        Me.cmdAplicarSop.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdAplicarSop.Name = "cmdAplicarSop"
        Me.cmdAplicarSop.Size = New System.Drawing.Size(120, 25)
        Me.cmdAplicarSop.TabIndex = 8
        Me.cmdAplicarSop.Text = "Generar"
        Me.cmdAplicarSop.UseVisualStyleBackColor = True
        '
        'pnlIVAGeneralPro
        '
        Me.pnlIVAGeneralPro.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlIVAGeneralPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVAGeneralPro.Location = New System.Drawing.Point(4, 44)
        Me.pnlIVAGeneralPro.Name = "pnlIVAGeneralPro"
        Me.pnlIVAGeneralPro.Size = New System.Drawing.Size(624, 114)
        Me.pnlIVAGeneralPro.TabIndex = 9
        '
        'tblIVAGralSop
        '
        Me.tblIVAGralSop.ColumnCount = 8
        Me.tblIVAGralSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVAGralSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblIVAGralSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblIVAGralSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tblIVAGralSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblIVAGralSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tblIVAGralSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblIVAGralSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVAGralSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblIVAGralSop.Location = New System.Drawing.Point(0, 0)
        Me.tblIVAGralSop.Name = "tblIVAGralSop"
        Me.tblIVAGralSop.RowCount = 6
        Me.tblIVAGralSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVAGralSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAGralSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAGralSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAGralSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAGralSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVAGralSop.Size = New System.Drawing.Size(622, 112)
        Me.tblIVAGralSop.TabIndex = 6
        '
        'txtDesIVAGralSop
        '
        Me.txtDesIVAGralSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDesIVAGralSop.Location = New System.Drawing.Point(138, 34)
        Me.txtDesIVAGralSop.Name = "txtDesIVAGralSop"
        Me.txtDesIVAGralSop.Size = New System.Drawing.Size(471, 22)
        Me.txtDesIVAGralSop.TabIndex = 23
        '
        'Label41
        '
        Me.Label41.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label41.Location = New System.Drawing.Point(13, 36)
        Me.Label41.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(114, 17)
        Me.Label41.TabIndex = 20
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(13, 61)
        Me.Label12.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(79, 16)
        Me.Label12.TabIndex = 3
        '
        'txtIVAGeneralPro
        '
        Me.txtIVAGeneralPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVAGeneralPro.Location = New System.Drawing.Point(138, 59)
        Me.txtIVAGeneralPro.Mask = "##0.00"
        Me.txtIVAGeneralPro.Name = "txtIVAGeneralPro"
        Me.txtIVAGeneralPro.Size = New System.Drawing.Size(84, 22)
        Me.txtIVAGeneralPro.TabIndex = 2
        Me.txtIVAGeneralPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(13, 86)
        Me.Label11.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(79, 16)
        Me.Label11.TabIndex = 5
        '
        'pnlIVAReducidoPro
        '
        Me.pnlIVAReducidoPro.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlIVAReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVAReducidoPro.Location = New System.Drawing.Point(4, 172)
        Me.pnlIVAReducidoPro.Name = "pnlIVAReducidoPro"
        Me.pnlIVAReducidoPro.Size = New System.Drawing.Size(624, 114)
        Me.pnlIVAReducidoPro.TabIndex = 10
        '
        'tblIVAReducidoSop
        '
        Me.tblIVAReducidoSop.ColumnCount = 8
        Me.tblIVAReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVAReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblIVAReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblIVAReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tblIVAReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblIVAReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tblIVAReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblIVAReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVAReducidoSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblIVAReducidoSop.Location = New System.Drawing.Point(0, 0)
        Me.tblIVAReducidoSop.Name = "tblIVAReducidoSop"
        Me.tblIVAReducidoSop.RowCount = 6
        Me.tblIVAReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVAReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVAReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVAReducidoSop.Size = New System.Drawing.Size(622, 112)
        Me.tblIVAReducidoSop.TabIndex = 12
        '
        'txtDesIVAReducidoSop
        '
        Me.txtDesIVAReducidoSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDesIVAReducidoSop.Location = New System.Drawing.Point(138, 34)
        Me.txtDesIVAReducidoSop.Name = "txtDesIVAReducidoSop"
        Me.txtDesIVAReducidoSop.Size = New System.Drawing.Size(471, 22)
        Me.txtDesIVAReducidoSop.TabIndex = 23
        '
        'Label40
        '
        Me.Label40.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label40.Location = New System.Drawing.Point(13, 36)
        Me.Label40.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(114, 17)
        Me.Label40.TabIndex = 19
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(13, 61)
        Me.Label10.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(79, 16)
        Me.Label10.TabIndex = 9
        '
        'txtIVAReducidoPro
        '
        Me.txtIVAReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVAReducidoPro.Location = New System.Drawing.Point(138, 59)
        Me.txtIVAReducidoPro.Mask = "##0.00"
        Me.txtIVAReducidoPro.Name = "txtIVAReducidoPro"
        Me.txtIVAReducidoPro.Size = New System.Drawing.Size(84, 22)
        Me.txtIVAReducidoPro.TabIndex = 8
        Me.txtIVAReducidoPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(13, 86)
        Me.Label9.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(79, 16)
        Me.Label9.TabIndex = 11
        '
        'pnlIVASReducidoPro
        '
        Me.pnlIVASReducidoPro.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlIVASReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIVASReducidoPro.Location = New System.Drawing.Point(4, 300)
        Me.pnlIVASReducidoPro.Name = "pnlIVASReducidoPro"
        Me.pnlIVASReducidoPro.Size = New System.Drawing.Size(624, 114)
        Me.pnlIVASReducidoPro.TabIndex = 11
        '
        'tblIVASReducidoSop
        '
        Me.tblIVASReducidoSop.ColumnCount = 8
        Me.tblIVASReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVASReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tblIVASReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tblIVASReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tblIVASReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblIVASReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tblIVASReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblIVASReducidoSop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tblIVASReducidoSop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblIVASReducidoSop.Location = New System.Drawing.Point(0, 0)
        Me.tblIVASReducidoSop.Name = "tblIVASReducidoSop"
        Me.tblIVASReducidoSop.RowCount = 6
        Me.tblIVASReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVASReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVASReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVASReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVASReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tblIVASReducidoSop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblIVASReducidoSop.Size = New System.Drawing.Size(622, 112)
        Me.tblIVASReducidoSop.TabIndex = 18
        '
        'Label39
        '
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Location = New System.Drawing.Point(13, 36)
        Me.Label39.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(114, 17)
        Me.Label39.TabIndex = 18
        '
        'txtIVASReducidoPro
        '
        Me.txtIVASReducidoPro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIVASReducidoPro.Location = New System.Drawing.Point(138, 59)
        Me.txtIVASReducidoPro.Mask = "##0.00"
        Me.txtIVASReducidoPro.Name = "txtIVASReducidoPro"
        Me.txtIVASReducidoPro.Size = New System.Drawing.Size(84, 22)
        Me.txtIVASReducidoPro.TabIndex = 14
        Me.txtIVASReducidoPro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(13, 61)
        Me.Label8.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(114, 17)
        Me.Label8.TabIndex = 15
        '
        'Label7
        '
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Location = New System.Drawing.Point(13, 86)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(114, 17)
        Me.Label7.TabIndex = 17
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 300
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Ayuda"
        '
        'AuditaIVA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(667, 590)
        Me.ControlBox = False
        Me.Controls.Add(Me.tblPrincipal)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AuditaIVA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Generador de impuestos"
        Me.tblPrincipal.ResumeLayout(False)
        Me.tblBotones.ResumeLayout(False)
        Me.tabIVA.ResumeLayout(False)
        Me.TabGeneraIVA.ResumeLayout(False)
        Me.TabIVAs.ResumeLayout(False)
        Me.TabRepercutido.ResumeLayout(False)
        Me.tblIVARep.ResumeLayout(False)
        Me.pnlIVAGeneralCli.ResumeLayout(False)
        Me.tblIVAGralRep.ResumeLayout(False)
        Me.tblIVAGralRep.PerformLayout()
        Me.pnlIVAReducidoCli.ResumeLayout(False)
        Me.tblIVAReducidoRep.ResumeLayout(False)
        Me.tblIVAReducidoRep.PerformLayout()
        Me.pnlIVASReducidoCli.ResumeLayout(False)
        Me.tblIVASReducidoRep.ResumeLayout(False)
        Me.tblIVASReducidoRep.PerformLayout()
        Me.TabSoportado.ResumeLayout(False)
        Me.tblIVASoportado.ResumeLayout(False)
        Me.pnlIVARepGeneral.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.pnlIVASopReducido.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.pnlIVASopSReducido.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.TabEmp.ResumeLayout(False)
        Me.tblImpEmpresa.ResumeLayout(False)
        Me.TabArt.ResumeLayout(False)
        Me.tblImpArt.ResumeLayout(False)
        Me.tblImpArt.PerformLayout()
        Me.TabRetencion.ResumeLayout(False)
        Me.tblRetenciones.ResumeLayout(False)
        Me.tblRetenciones.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
