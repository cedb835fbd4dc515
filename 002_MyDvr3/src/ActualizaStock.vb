Public Class ActualizaStock
    Dim bCalcularStock As Boolean = False
    Dim bCalcularSeries As Boolean = False
    Dim bConsulta As Boolean = False
    Dim bReprocesarSeries As Boolean = False
    Public bProcesar As Boolean = False
    Public WithEvents oStock As MyCtrlStock
    Dim ls As MyCtrlStock.tGStock
    Public FechaDoc As String

    Dim cFechaIni As String
    Dim iEle(5) As Integer
    Public Series As String
    Public TransaccionSeries As Long
    Public ResultadoSerie As String
    Public OidLote As Long

    WriteOnly Property RecalculoSeries() As Boolean
        Set(ByVal value As Boolean)
            bCalcularSeries = value
        End Set
    End Property
    WriteOnly Property RecalculoStock() As Boolean
        Set(ByVal value As Boolean)
            bCalcularStock = value
        End Set
    End Property
    WriteOnly Property Consulta() As Boolean
        Set(ByVal value As Boolean)
            bConsulta = value
        End Set
    End Property
    WriteOnly Property Procesar() As Boolean
        Set(ByVal value As Boolean)
            bProcesar = value
        End Set
    End Property


    ''' <summary>
    ''' Shows the form modally and blocks until the FinControlStock handler disposes it. Fecha is
    ''' not read here.
    ''' </summary>
    Friend Sub RecalcularStockMod(ByVal Fecha As String)
        Me.ShowDialog()
    End Sub


    Private Sub ActualizaStock_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

    End Sub

    ''' <summary>
    ''' Maximum is set before Value so that Value never falls outside the range, which would throw.
    ''' The designer sets Minimum to 1, so ProActual must be at least 1.
    ''' </summary>
    Private Sub oStock_ProcesandoControlStock(ByVal e As MyCtrlStock.evCtrlStock) Handles oStock.ProcesandoControlStock
        Prog.Maximum = e.ProTotal
        Prog.Value = e.ProActual
        Info.Text = e.Descrip
        ' Repaints straight away instead of waiting for queued paint messages.
        Me.Refresh()
    End Sub

    Private Sub oStock_FinControlStock(ByVal e As MyCtrlStock.evCtrlStock) Handles oStock.FinControlStock
        Prog.Visible = False
        Info.Visible = False
        ' Disposing the form also closes it, which ends the ShowDialog call in RecalcularStockMod.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' The bar and text start hidden in the designer and appear only once processing begins.
    ''' </summary>
    Private Sub oStock_IniciaControlStock(ByVal e As MyCtrlStock.evCtrlStock) Handles oStock.IniciaControlStock
        Prog.Visible = True
        Info.Visible = True
    End Sub
End Class
