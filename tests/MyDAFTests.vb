Imports MyDvr3

' The suite's host as a program starts it: a MyDVR on the local MariaDB with the user and company chosen
' for this PC, and MyDAF loading the plug-in stand-ins beside the program. Modal windows (message boxes,
' the stand-ins' dialogs) are answered with Respuesta and their texts kept in Mensajes.
Public Module MyDAFHost
    Public Mensajes As New List(Of String)
    Public Respuesta As DialogResult = DialogResult.OK
    <ThreadStatic> Private Cerrador As Timer

    Public Sub ResponderDialogos()
        If Cerrador IsNot Nothing Then Return
        Cerrador = New Timer With {.Interval = 20}
        AddHandler Cerrador.Tick, Sub()
                                      For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If f.Modal Then
                                              Mensajes.Add(f.GetType.Name & "|" & f.Text & "|" & String.Join("|", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                              f.DialogResult = Respuesta
                                          End If
                                      Next
                                  End Sub
        Cerrador.Start()
    End Sub

    ' The library's own connection (MdlMyDVR.xConeMyDvr), as the modules reach it.
    Public Property Cone As MyDVR
        Get
            Return Campo.GetValue(Nothing)
        End Get
        Set(value As MyDVR)
            Campo.SetValue(Nothing, value)
        End Set
    End Property
    Private ReadOnly Campo As Reflection.FieldInfo = GetType(MyDVR).Assembly.GetType("MyDvr3.MdlMyDVR").GetField("xConeMyDvr", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)

    Public Function Abrir(Optional ByVal pEmpr As Long = 1) As MyDVR
        ResponderDialogos()
        Mensajes.Clear() : Respuesta = DialogResult.OK
        Dim c As MyDVR = Sesion(pEmpr)
        c.aMyDAF.aLoadAssemblys(c)
        Return c
    End Function
    ' A connection with the user and company saved for this PC, before any module is loaded.
    Public Function Sesion(Optional ByVal pEmpr As Long = 1) As MyDVR
        Dim c As MyDVR = Db.Abrir()
        c.aSaveOidEmprUserForPC(pEmpr, 1)
        c.aGetOidEmprUserForPC()
        Return c
    End Function

    Public Function Valor(ByVal c As MyDVR, ByVal sql As String) As Object
        Dim dt = c.LDT(sql)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
    End Function

    Public Function Abierta(ByVal pNombre As String) As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.FullName = pNombre)
    End Function
End Module

Public Class MyDAFLoadTests

    <Fact>
    Public Sub LoadAssemblysCreatesEveryModuleOnTheConnection()
        MyDAFHost.Cone = Nothing
        Dim c = MyDAFHost.Abrir()
        Dim d = c.aMyDAF
        For Each o As Object In {d.oAccount, d.oAgCmd, d.oAgUs, d.oAgBuilder, d.oArticulos, d.oCatalogos, d.oDocumentos, d.oFabricacion,
                                 d.oInformes, d.oMaestros, d.oPartes, d.oPDA, d.oSistema, d.oTPV, d.oHada, d.oAgDoc, d.oAgApp, d.oComp, d.oGoDAF}
            Assert.NotNull(o.oDLLfsc)
        Next
        Assert.Equal("Daf.Fabricacion.ToFab", d.oFabricacion.oGetObj("ToFab").GetType.FullName)
        Assert.Equal("DRARITECCompNet.NewObjCompNet", d.oComp.oGetObj("NewObjCompNet").GetType.FullName)
        Assert.Same(c, MyDAFHost.Cone)
        Assert.NotNull(c.oSMSDAF)
        Assert.Equal("Empresa Demo Uno S.L.", d.oEmpresa.Name)
        Assert.Equal("admin", d.oUsuario.Name)
    End Sub

    <Fact>
    Public Sub AgUsAndOnDemandLoadsSetTheLibraryConnection()
        MyDAFHost.ResponderDialogos()
        MyDAFHost.Cone = Nothing
        Dim c = MyDAFHost.Sesion()
        c.aMyDAF.aLoadAssemblysAgUs(c)
        Assert.Same(c, MyDAFHost.Cone)
        Assert.NotNull(c.oSMSDAF)
        Assert.NotNull(c.aMyDAF.oDocumentos.oDLLfsc)

        MyDAFHost.Cone = Nothing
        c = MyDAFHost.Sesion()
        c.aMyDAF.aLoadAssemblysOnDemand(c, sms:=True)
        Assert.Same(c, MyDAFHost.Cone)
        Assert.NotNull(c.oSMSDAF)
        Assert.NotNull(c.aMyDAF.oMaestros.oDLLfsc)
        Assert.Null(c.aMyDAF.oTPV)
        Assert.Null(c.aMyDAF.aGetObjDlls("AgMsg"))
    End Sub

End Class

Public Class MyDAFLookupTests

    <Fact>
    Public Sub GetObjDllsTakesTheFirstModuleThatHasTheName()
        Dim d = MyDAFHost.Abrir().aMyDAF
        Assert.Equal("Agente.AgMsg", d.aGetObjDlls("AgMsg").GetType.FullName)
        ' IETpvFlash is in GoAgente (slot 2) and in AgDoc (slot 17).
        Assert.Equal("Agente.IETpvFlash", d.aGetFormDlls("IETpvFlash").GetType.FullName)
        Assert.Equal("Daf.Tpv.AuxTickets", d.aGetObjDlls("AuxTickets").GetType.FullName)
        Assert.Null(d.aGetObjDlls("NoSuchForm"))
    End Sub

    <Fact>
    Public Sub FormFromMenuLineTakesConfigAndTitle()
        Dim c = MyDAFHost.Abrir()
        Dim f = c.aMyDAF.aGetFormDllsFromOPTmn("AgendaTel cfg1%Agenda de contactos")
        Assert.Equal("Agente.AgendaTel", f.GetType.FullName)
        Assert.Equal("Agenda de contactos", f.Text)
        Assert.Equal("cfg1", f.Tag)
        Assert.Equal("Iniciar (Modal)", Valor(c, "SELECT accion FROM usuarios.sysloguser WHERE frm = 'Agenda de contactos' ORDER BY id DESC"))
        Assert.Equal(GetType(Form), c.aMyDAF.aGetFormDllsFromOPTmn("NoSuchForm x%y").GetType)
    End Sub

End Class

Public Class MyDAFWindowTests

    <Fact>
    Public Sub WindowManagerCountsShowsHidesAndCloses()
        Dim d = MyDAFHost.Abrir().aMyDAF
        Dim cerradas As New List(Of String)
        AddHandler d.onCloseWinGODAF, Sub(e) cerradas.Add(e.Nombre)
        ' SetParent (user32) is not on Mono: the form is tracked and shown, then CargaFRM reports it and answers 0.
        Assert.Equal(0L, d.CargaFRM("AgIntroPrev A1%Previsiones"))
        Assert.Contains(MyDAFHost.Mensajes, Function(m) m.Contains("CargaFRM"))
        Assert.Equal(0L, d.CargaFRM("NoSuchForm"))
        Assert.Equal(1, d.xFrms.NroFrms)
        Dim f = d.xFrms.FRM(0)
        Assert.Equal("A1", f.Tag)
        Assert.Equal("Previsiones", f.AccessibleDescription)
        Assert.Equal(1, d.NroFrmVisibles)
        Assert.True(d.FrmActivo(f.Handle))
        d.AccionFrms(3, 0)
        Assert.Equal(0, d.NroFrmVisibles)
        d.AccionFrms(2, f.Handle)
        Assert.Equal(1, d.NroFrmVisibles)
        d.CerrarFrm(f)
        Assert.Equal({"AgIntroPrev A1"}, cerradas)
        Assert.Equal(0, d.xFrms.NroFrms)
        Assert.Equal(0, d.NroFrmVisibles)
    End Sub

    <Fact>
    Public Sub ModalFormIsLoggedAndOpenEventCarriesTheWindow()
        Dim c = MyDAFHost.Abrir()
        Dim d = c.aMyDAF
        Dim abiertas As New List(Of MyDAF.IeGoDAF.eWinGoDaf)
        AddHandler d.onOpenWinGoDAF, Sub(e) abiertas.Add(e)
        d.openWinGODAF("Stock", 77, True)
        Assert.Equal("Stock", abiertas(0).Nombre)
        Assert.Equal(77, abiertas(0).Handle)
        Assert.True(abiertas(0).esModal)
        d.CargaFRMModal("TarifaF4 T1%Tarifas")
        Assert.Contains(MyDAFHost.Mensajes, Function(m) m.StartsWith("TarifaF4|TarifaF4"))
        Assert.Equal("Iniciar (Modal)", Valor(c, "SELECT accion FROM usuarios.sysloguser WHERE frm = 'Tarifas' ORDER BY id DESC"))
    End Sub

End Class
