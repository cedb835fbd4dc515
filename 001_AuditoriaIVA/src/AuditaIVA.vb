' Declares part of a Windows Forms form with its designer control fields and class-level state (a
' DataTable, six integer account identifiers and a decimal separator string) that any method of
' the class can reach.
Imports MyDvr3

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AuditaIVA
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers bind to these controls with Handles clauses, and Friend exposes
    ''' them within the assembly.
    ''' </summary>
    Friend WithEvents cmdCargaDefectoSop As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cboCuentaRetencion As System.Windows.Forms.ComboBox
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents txtCodRetencion As System.Windows.Forms.TextBox
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents Label70 As System.Windows.Forms.Label

    ''' <summary>
    ''' Starts as Nothing until something assigns it.
    ''' </summary>
    Dim xDTAudit As DataTable

    'variables para identificadores de impuestos

    'variables para identificadores de tabla de impuestos

    'Variables para cuentas de impuestos
    Dim xOIDCtaIVAG As Integer
    Dim xOIDCtaRecG As Integer
    Dim xOIDCtaIVAR As Integer
    Dim xOIDCtaRecR As Integer
    Dim xOIDCtaIVASR As Integer
    Dim xOIDCtaRecSR As Integer

    ''' <summary>
    ''' Kept as a String rather than a Char, and Nothing until assigned.
    ''' </summary>
    Dim SeparadorDecimal As String

End Class
