Imports MyDvr3

''' <summary>
''' Needs the seeded database to hold exactly two companies in usuarios.svempr, the same count
''' FormStartTests expects in its combo.
''' </summary>
Public Class BuildTests

    <Fact>
    Public Sub MyDvrReadsWritesAndHandsOutIncreasingIds()
        Dim oCone As MyDVR = Db.Abrir()
        Assert.True(oCone.aIsConected())
        Dim a As Long = oCone.ObtenerOid()
        Dim b As Long = oCone.ObtenerOid()
        ' ObtenerOid must return a strictly larger value on each call, so two calls in a row are
        ' compared.
        Assert.True(b > a)
        ' Sets the column to itself, so ESql runs a real update without changing any data.
        oCone.ESql("UPDATE usuarios.svempr SET razon_social = razon_social WHERE oid_empr = 1")
        Dim dt As DataTable = oCone.LDT("SELECT oid_empr FROM usuarios.svempr ORDER BY oid_empr")
        Assert.Equal(2, dt.Rows.Count)
        oCone.CerrarConexion()
    End Sub

End Class

Public Class FormStartTests

    <Fact>
    Public Sub FormShowsTheSampleCompanies()
        Dim f As AuditoriaIVA.AuditaIVA = Ui.Abrir()
        Dim cbo As ComboBox = Ui.Control(Of ComboBox)(f, "cboEmpImp")
        Assert.Equal(2, cbo.Items.Count)
        Assert.Contains(Ui.Mensajes, Function(m) m.Contains("ATENCI"))
        f.Close()
    End Sub

End Class
