Partial Public Class AuditaIVA
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    Friend oCone As New MyDvr3.MyDVR
    Dim sSql As String = ""

    Dim xNomEmpActual As String = ""
    Dim xOIDEmpActual As Integer = 0
    Dim xLenCuenta As Short = 7

    Dim xOIDIVAGeneral As Integer = 0
    Dim xOIDIVAReducido As Integer = 0
    Dim xOIDIVASReducido As Integer = 0
    Dim xOIDLinIvaG As Integer = 0
    Dim xOIDLinIvaReG As Integer = 0
    Dim xOIDLinIvaR As Integer = 0
    Dim xOIDLinIvaReR As Integer = 0
    Dim xOIDLinIvaSR As Integer = 0
    Dim xOIDLinIvaReSR As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components may be Nothing, and is only disposed on an explicit Dispose, not from the
            ' finalizer.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' The form going away (Salir or the close box) closes its connection.
            If disposing Then oCone.CerrarConexion()
        Finally
            ' In Finally so the base form is still disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
