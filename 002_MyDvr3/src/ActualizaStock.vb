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
    ''' Shows the form modally and blocks until the recalculation started by Shown has run. Fecha
    ''' is the date the stock is worked out to (FechaDoc).
    ''' </summary>
    Friend Sub RecalcularStockMod(ByVal Fecha As String)
        FechaDoc = Fecha
        Me.ShowDialog()
    End Sub


    ''' <summary>
    ''' Opened modally (RecalcularStockMod), the window runs the recalculation of oStock's selected
    ''' articles itself (the steps of MyCtrlStock.CalcularExistencias) up to FechaDoc, saving when
    ''' Procesar is set, and closes. Shown without a dialog, the caller drives it through the events.
    ''' </summary>
    Private Sub ActualizaStock_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If Not (Me.Modal And bCalcularStock) Then Return
        oStock_IniciaControlStock(Nothing)
        oStock.GenerarDatosStockTemp(cFechaIni, "2999-12-31 23:59:59")
        oStock.ProcesarArticulosTemp(FechaDoc, bProcesar, ls)
        oStock.BorrarTemporalDatosDocStock()
        Me.Close()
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
        ' Disposing the form also closes it.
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
