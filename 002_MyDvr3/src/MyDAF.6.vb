' Loads several plug-in assemblies at runtime from the application folder, each wrapped by a
' nested class. Each constructor loads its assembly, passes the shared MyDVR connection to one
' bootstrap type, and then creates more types by name through late-bound oGetObj calls. oAgAppDev
' also caches the company's account name, password and two status flags. aGetCtaEmpr refreshes
' them after construction, save and delete, and most other members pass those cached values to an
' appGMail instance. Load failures are caught, so a missing assembly leaves oDLLfsc as Nothing
' instead of stopping the host.
Imports System.Data
Imports MySql.Data.MySqlClient
Imports MyDvr3.MyDVR
Partial Public Class MyDAF
    Implements IeGoDAF

    Partial Public Class oAgAppDev
        Public oSpaceName As String = ""
        ''' <summary>
        ''' True when both the cached account and password are non-blank after trimming, for example
        ''' account "x" with password "" gives False.
        ''' </summary>
        Public aHaveCtaGMEmpr As Boolean = False
        ''' <summary>
        ''' True only when an account is configured and aTestCtasGMail returned a blank string for
        ''' it, and aGetCalOfUser returns "" for every user while this is False.
        ''' </summary>
        Public aHaveConeCtaGMEmpr As Boolean = False
        Public aCtaGMEmpr As String = ""
        Public aCtaGMEmprPass As String = ""
        Public aMyPathCalGM As String = ""


        ''' <summary>
        ''' Load, bootstrap, store the connection, then read the account, in that order, because
        ''' aGetCtaEmpr needs the assembly. Any exception sets oDLLfsc to Nothing and shows the
        ''' message, so later oGetObj calls fail into their own Catch.
        ''' </summary>
        Public Sub New(ByRef pCone As MyDVR)
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\AppSuport.dll")
                ' Type names are built from the assembly's simple name, so every type asked for
                ' must live in a namespace matching that name.
                oSpaceName = oDLLfsc.GetName().Name.Trim()

                Dim oObj = oDLLfsc.CreateInstance(oSpaceName & ".appGMObj")
                ' Late-bound call: a missing appGMObj type makes CreateInstance return Nothing and
                ' this line throws into the Catch.
                oObj.aBegins(pCone)
                oObj = Nothing
                oCnx = pCone

                aGetCtaEmpr()
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing, after showing a message, when the type cannot be created or oDLLfsc is
        ''' Nothing from a failed constructor.
        ''' </summary>
        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The Object is converted to Form on return, so asking for a non-form type raises
        ''' InvalidCastException to the caller.
        ''' </summary>
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function



        ''' <summary>
        ''' Reloads the stored account into the cached fields and recomputes both flags. A
        ''' configured account is tested live, and a blank test result counts as a working
        ''' connection.
        ''' </summary>
        Friend Sub aGetCtaEmpr()
            aObjGM = oGetObj("appGMail")
            aObjGM.aLoadCtaGMToEmpr()
            aCtaGMEmpr = aObjGM.xCta
            aCtaGMEmprPass = aObjGM.xCtaPass
            aHaveCtaGMEmpr = ((aCtaGMEmpr.Trim <> "") And (aCtaGMEmprPass.Trim <> ""))
            If aHaveCtaGMEmpr Then
                aHaveConeCtaGMEmpr = (aObjGM.aTestCtasGMail(aObjGM.xCta, aObjGM.xCtaPass).ToString.Trim = "")
            Else
                aHaveConeCtaGMEmpr = False
            End If
        End Sub

        Public Function aGetFeedsUsers() As DataTable
            Return aObjGM.aGetFeedsForUsers(oCnx.cnx.aDatosSession.OidEmpr, aCtaGMEmpr, aCtaGMEmprPass)
        End Function

        ''' <summary>
        ''' Deletes the company's stored account by the session company id, then reloads so the
        ''' cached fields and flags follow the deletion.
        ''' </summary>
        Public Sub aDElCtaEmpr()
            aObjGM.aDelCtaGMToEmpr(oCnx.cnx.aDatosSession.OidEmpr)
            aGetCtaEmpr()
        End Sub

        ''' <summary>
        ''' Returns "Bad config account!..." without contacting anything when either value is blank,
        ''' otherwise whatever aTestCtasGMail returns, where blank is the success case aGetCtaEmpr
        ''' relies on.
        ''' </summary>
        Public Function aTestCnxCta(ByVal pCta As String, ByVal pKey As String) As String
            If ((pCta.Trim <> "") And (pKey.Trim <> "")) Then
                Dim oConn = oGetObj("appGMail")
                aTestCnxCta = ""
                aTestCnxCta = oConn.aTestCtasGMail(pCta, pKey)
                oConn = Nothing
            Else
                Return "Bad config account!..."
            End If
        End Function

        ''' <summary>
        ''' Blank input is ignored silently, and a save is followed by a reload so the flags reflect
        ''' the new account.
        ''' </summary>
        Public Sub aUdpCnxCta(ByVal pCta As String, ByVal pKey As String)
            If ((pCta.Trim <> "") And (pKey.Trim <> "")) Then
                aObjGM.aSaveCtaGMToEmpr(pCta, pKey)
                aGetCtaEmpr()
            End If
        End Sub

        Public Function aDELFeedCtaEmpr(ByVal pPathFeed As String) As String
            Return aObjGM.aDelFeedToGm(aCtaGMEmpr, aCtaGMEmprPass, pPathFeed)
        End Function

        Public Function aAddFeedUser(ByVal pNameUser As String) As String
            Return aObjGM.aADDcalendar(pNameUser).ToString
        End Function

        Public Function aGetCitasToFeed(ByVal pKeyFeed As String, ByVal pFi As Date,
                                       ByVal pFF As Date, ByVal pMaxReg As Long) As DataTable
            Return aObjGM.aGetCitas(pKeyFeed, pFi, pFF, pMaxReg)
        End Function

        Public Function aAddEventToFeed(ByVal pPathCalendar As String, ByVal pFromDate As Date,
                                        ByVal pToDate As Date, ByVal pTxt As String) As String
            Return aObjGM.aAddEvntFeed(pPathCalendar, pFromDate, pToDate, pTxt)
        End Function

        ''' <summary>
        ''' Looks up the user's row in aTblFeeds by aOid, for example pOidUser 42 gives the filter "
        ''' aOid = 42". If the first matching row has a stored aPathCal, that path is returned. If
        ''' it has none, a calendar is created from aNameCal and its result returned without being
        ''' written back to the row. No connection or no row gives "".
        ''' </summary>
        Public Function aGetCalOfUser(ByVal pOidUser As Long) As String
            If aHaveConeCtaGMEmpr Then
                Dim xRegs As DataRow() = Nothing
                xRegs = aTblFeeds.Select(" aOid = " & pOidUser)

                If xRegs.Length > 0 Then
                    If xRegs(0).Item("aPathCal").ToString.Trim <> "" Then
                        Return xRegs(0).Item("aPathCal").ToString.Trim
                    Else
                        Return aObjGM.aADDcalendar(xRegs(0).Item("aNameCal").ToString)
                    End If
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' The wait cursor covers config loading and instance creation and is reset before the
        ''' modal dialog blocks. Dispose is called explicitly because a form shown with ShowDialog
        ''' is not disposed when closed.
        ''' </summary>
        Public Sub aAppGMCnf(ByVal pFormFather As Form)
            Cursor.Current = Cursors.WaitCursor
            oCnx.aCNET.aLoadCnfForm("AgGMCnf")
            Dim oFrm = oGetObj("AgGMCnf")
            Cursor.Current = Cursors.Default
            oFrm.ShowDialog(pFormFather)
            oFrm.Dispose()
            oFrm = Nothing
            pFormFather.Focus()
        End Sub

        Public Sub aAppGMTestMail(ByVal pFormFather As Form)
            Cursor.Current = Cursors.WaitCursor
            oCnx.aCNET.aLoadCnfForm("TestMail")
            Dim oFrm = oGetObj("TestMail")
            Cursor.Current = Cursors.Default
            oFrm.ShowDialog(pFormFather)
            oFrm.Dispose()
            oFrm = Nothing
            pFormFather.Focus()
        End Sub

        Public Sub aAppPop3Test(ByVal pFormFather As Form)
            Cursor.Current = Cursors.WaitCursor
            oCnx.aCNET.aLoadCnfForm("TestPop3")
            Dim oFrm = oGetObj("TestPop3")
            Cursor.Current = Cursors.Default
            oFrm.ShowDialog(pFormFather)
            oFrm.Dispose()
            oFrm = Nothing
            pFormFather.Focus()
        End Sub

    End Class

    ''' <summary>
    ''' Same load-and-bootstrap pattern, bootstrapping through ObjBld.aBegins, with failures
    ''' reported by message box.
    ''' </summary>
    Public Class oAgBuilderDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""


        Public Sub New(ByRef pCone As MyDVR)
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\BuilderLib.dll")
                oSpaceName = oDLLfsc.GetName().Name.Trim()

                Dim oObj = oDLLfsc.CreateInstance(oSpaceName & ".ObjBld")
                oObj.aBegins(pCone)
                oObj = Nothing

            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub

        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                Return Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function

    End Class


    ''' <summary>
    ''' Bootstraps through hAdaObj.IniciarhAdaLib, and its oGetObj returns Nothing without showing
    ''' any message.
    ''' </summary>
    Public Class oHadaDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""

        Public Sub New(ByRef pCone As MyDVR)
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\hADA_Lib.dll")
                oSpaceName = oDLLfsc.GetName().Name.Trim()

                Dim oObj = oDLLfsc.CreateInstance(oSpaceName & ".hAdaObj")
                oObj.IniciarhAdaLib(pCone)
                oObj = Nothing

            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub


        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return oObj
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function

        ''' <summary>
        ''' xAddNew is set before Show so the form sees it when it loads, and Show is modeless, so
        ''' this returns while the form stays open.
        ''' </summary>
        Public Sub aCallUpdateHada(ByRef pParentForm As Form)
            Dim xFrmCgral As Object = oGetObjForm("ControlGeneral")
            xFrmCgral.xAddNew = 1
            xFrmCgral.Show()
            xFrmCgral = Nothing
        End Sub


    End Class


    ''' <summary>
    ''' Namespace is fixed to "Daf" instead of being read from the assembly name, so every type name
    ''' asked for must be in that namespace.
    ''' </summary>
    Public Class oGoDafDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""


        Public Sub New(ByRef pCone As MyDVR)
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\GoDAFNet.dll")
                oSpaceName = "Daf"

                Dim oObj = oDLLfsc.CreateInstance(oSpaceName & ".ObjGoDaf")
                oObj.BeginsGoDaf(pCone)
                oObj = Nothing

            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub

        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                Return oObj
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            Return oGetObj(pNameFrm)
        End Function

        Public Function aGetSearchF4Form() As Object
            Return oGetObjForm("SearchF4")
        End Function

    End Class


    Partial Public Class oCompDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""


        ''' <summary>
        ''' Unlike the other loaders, a failure here is swallowed with no message, leaving oDLLfsc
        ''' as Nothing.
        ''' </summary>
        Public Sub New(ByRef pCone As MyDVR)
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\DRARITECCompNet.dll")
                oSpaceName = oDLLfsc.GetName().Name.Trim()

                Dim oObj = oDLLfsc.CreateInstance(oSpaceName & ".NewObjCompNet")
                oObj.oBeginsComp(pCone)
                oObj = Nothing

            Catch ex As Exception
                oDLLfsc = Nothing
            End Try
        End Sub

    End Class


End Class
