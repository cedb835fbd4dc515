' Stand-in for the suite's BuilderLib plug-in (BuilderLib.dll beside the program), which is not in this repo.
' MyDVR (cL_Blds.aCheckDBMK) and MyGrafBin.ClSpt create clblddata by name and call CtrlStd; the work is
' done by MyDvr3's own MyDBMnt on the connection kept by ObjBld.aBegins.
Public Class clblddata

    ' Structure lines (D/F/I) go to MyDBMnt.aCtrlStd, then both sets of data lines (V) to aCtrlDatos.
    ' pDelAllI is received as the plug-in's signature has it; MyDBMnt takes no such flag.
    ' True when the lines were handed on without error.
    Public Function CtrlStd(ByVal pStd() As String, ByVal pDflSys() As String, ByVal pDflDicSys() As String, ByVal pDelAllI As Boolean) As Boolean
        Try
            Dim oMnt As New MyDvr3.MyDBMnt(ObjBld.oCnx)
            oMnt.aCtrlStd(pStd)
            oMnt.aCtrlDatos(pDflSys)
            oMnt.aCtrlDatos(pDflDicSys)
            Return True
        Catch ex As Exception
            Console.Error.WriteLine("BuilderLib.clblddata.CtrlStd: " & ex.ToString)
            Return False
        End Try
    End Function

    ' MyGrafBin.ClSpt's form: runs the same check with MyDvr3's own structure and data resources
    ' (cL_Blds.aCheckDBMK), then gives the focus back to the object it was given, when that is a control.
    Public Sub CtrlStd(ByVal pObjReturnFocus As Object, ByVal pDelAllI As Boolean)
        ObjBld.oCnx.cnx.aBld.aCheckDBMK()
        If TypeOf pObjReturnFocus Is System.Windows.Forms.Control Then CType(pObjReturnFocus, System.Windows.Forms.Control).Focus()
    End Sub

End Class
