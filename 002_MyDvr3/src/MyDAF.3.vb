' Nested classes of MyDAF each load a plugin DLL from the application folder by reflection and
' create forms or helper objects from it by type name, using the assembly's own name as the
' namespace prefix. Each constructor loads its DLL, creates an entry object, passes it the shared
' MyDVR connection through aBegins, and keeps that connection for later calls. Most open methods
' first call oCnx.qDF.aLoad with the form's name, then create the form, set members on it by late
' binding, show it, and read results back. Option Strict Off is what allows those late-bound calls
' on Object variables.
Option Strict Off
Option Explicit On

Imports MyDvr3.MyDAF
Imports MyDvr3.MySpace
Imports MySql.Data
Imports MySql.Data.MySqlClient

Imports System.ServiceProcess.ServiceController
Imports System.ServiceProcess.ServiceBase
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.IO
Imports JYS = GoogleTranslateAPI.Main 'Translate JYS.GoogleTranslate

Partial Public Class MyDAF
    Partial Public Class oAgPrtDev

        ''' <summary>
        ''' Assembly.CreateInstance returns Nothing rather than throwing when no type has that exact
        ''' name, so a misspelled name gives Nothing with no message. Exceptions such as oDLLfsc
        ''' being Nothing after a failed load are shown to the user and also give Nothing.
        ''' </summary>
        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj As Object
            oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                oGetObj = oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                oGetObj = Nothing
            End Try
        End Function

        ''' <summary>
        ''' The Object result is converted to Form implicitly. A Nothing result passes through, but
        ''' an instance that is not a Form throws InvalidCastException to the caller, outside
        ''' oGetObj's Try.
        ''' </summary>
        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            ' forms Only
            oGetObjForm = oGetObj(pNameFrm)
        End Function

        ''' <summary>
        ''' Creates a PreView form, hands it the PDF and text paths and the print options, and shows
        ''' it. aPegarPdf calls it with xCopias 1 and xPages 1, so xOid and xCanal take 0 and
        ''' xPrinter takes "".
        ''' </summary>
        Public Sub aOpenPrint(ByVal xFilePDF As String, ByVal xfileTxT As String,
                              Optional ByVal xOid As Long = 0,
                              Optional ByVal xCanal As Byte = 0,
                              Optional ByVal xPrinter As String = "",
                              Optional ByVal xCopias As Int32 = 1,
                              Optional ByVal xPages As Int32 = 1)
            Dim xForma As Object
            Try
                Cursor.Current = Cursors.WaitCursor
                xForma = oGetObjForm("PreView")
                Cursor.Current = Cursors.Default
                ' These members are late bound under Option Strict Off, so their names must match
                ' public members of the PreView type; a mismatch throws and the Catch below
                ' shows its message.
                xForma.xFilePDF = xFilePDF
                xForma.xFileTxT = xfileTxT
                xForma.xOidDoc = xOid
                xForma.xCanal = xCanal
                xForma.xPrinter = xPrinter
                xForma.xCopias = xCopias
                xForma.xPages = xPages
                ' Show is non-modal and returns at once, so clearing xForma only drops this local
                ' reference while the form stays open.
                xForma.Show()
                xForma = Nothing
            Catch ex As Exception
                ' Restores the arrow cursor, because a failure while creating the form skips the
                ' reset above.
                Cursor.Current = Cursors.Default
                MessageBox.Show("Err. " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Any exception from creating or showing the form is caught and nothing is shown to the
        ''' user.
        ''' </summary>
        Public Sub aOpenExcelEmpleadosSeccionesA()
            Dim xForms As Object
            Try
                Cursor.Current = Cursors.WaitCursor
                xForms = oGetObjForm("FltUserSA")
                Cursor.Current = Cursors.Default
                xForms.Showdialog()
                xForms = Nothing
            Catch ex As Exception
                ex = ex
            End Try
        End Sub

        Public Sub aOpenAdminFlt()
            Dim xForms As Object
            Try
                Cursor.Current = Cursors.WaitCursor
                ' aLoad is given the same name as the form before the form is created, and every
                ' method here that calls aLoad keeps that order.
                oCnx.qDF.aLoad("AgAdminFlt")
                xForms = oGetObjForm("AgAdminFlt")
                Cursor.Current = Cursors.Default
                xForms.Showdialog()
                xForms = Nothing
            Catch ex As Exception
                ex = ex
            End Try
        End Sub

        ''' <summary>
        ''' Passes the file path to the AgEditImg form, waits for the modal dialog to close, and
        ''' returns the form's aPushCancel. With no Try, errors from aLoad or the late-bound members
        ''' reach the caller.
        ''' </summary>
        Public Function aOpenEditImgMskAg(ByVal pPathNameFile As String) As Boolean
            Dim oForm As Object
            Cursor.Current = Cursors.WaitCursor
            aOpenEditImgMskAg = False
            oCnx.qDF.aLoad("AgEditImg")
            oForm = oGetObjForm("AgEditImg")
            oForm.aFileToAdd = pPathNameFile
            Cursor.Current = Cursors.Default
            oForm.Showdialog()
            aOpenEditImgMskAg = oForm.aPushCancel
            oForm = Nothing
        End Function

        ''' <summary>
        ''' Returns the form's aOidMsk after the dialog closes, or 0 if none is read. aLoadEdit runs
        ''' before ShowDialog, so the form has both ids when it opens.
        ''' </summary>
        Public Function aOpenEditMskAg(ByVal pOidRpt As Long,
                                       ByVal pOidMsk As Long) As Long

            Dim oForm As Object
            Cursor.Current = Cursors.WaitCursor
            aOpenEditMskAg = 0

            oCnx.qDF.aLoad("AgPrtEdit")
            oForm = oGetObjForm("AgPrtEdit")
            oForm.aLoadEdit(pOidRpt, pOidMsk)

            Cursor.Current = Cursors.Default
            oForm.Showdialog()
            aOpenEditMskAg = oForm.aOidMsk

            oForm = Nothing
        End Function
#Region "Mine"
        ''' <summary>
        ''' If clPDFLanvozo cannot be created, oObj is Nothing and the eTst call throws to the
        ''' caller.
        ''' </summary>
        Public Sub aGenLisLanvozo()
            Dim oObj As Object
            oObj = oGetObj("clPDFLanvozo")
            oObj.eTst()
        End Sub

        ''' <summary>
        ''' Merges documents a and b into xResult plus ".pdf", so xResult "C:\out\doc" gives
        ''' "C:\out\doc.pdf", and the preview also gets "C:\out\doc.txt". Both flags act only when
        ''' they equal the literal "Verdadero"; any other text counts as false.
        ''' </summary>
        Public Sub aPegarPdf(ByVal a As String,
                             ByVal b As String,
                             ByVal xResult As String,
                             ByVal xEsEmail As String,
                             ByVal xDelFiles As String)

            Dim oObj As Object
            oObj = oGetObj("clPDFAgTools")
            oObj._PdfResult = xResult & ".pdf"
            oObj._xDocA = a
            oObj._xDocB = b

            oObj.aUnionDocsPDF()
            ' Deletion comes after aUnionDocsPDF, so the input files are removed only once the
            ' merge call has returned. The paths are read back from the object's own properties.
            If xDelFiles = "Verdadero" Then
                If File.Exists(oObj._xDocA) Then
                    File.Delete(oObj._xDocA)
                End If
                If File.Exists(oObj._xDocB) Then
                    File.Delete(oObj._xDocB)
                End If
            End If

            ' When the result is meant for email, no preview opens and only the merged PDF
            ' remains.
            If xEsEmail <> "Verdadero" Then
                aOpenPrint(oObj._PdfResult, xResult & ".txt", , , , 1, 1)
            End If
        End Sub
#End Region
    'Global Open

        Public Sub aOpenMskAgUsNro(ByVal pIDMsk As Long,
                                   ByVal pIDRpt As Long)
            ' pIDRpt picks one of four filter forms: for example, 3 loads FltPerson and then calls
            ' aLoadRpt(pIDMsk). Any other value leaves xForma as Nothing, so the aLoadRpt call
            ' throws and the empty Catch ends the method without showing a form.
            Dim xForma As Object = Nothing

            Cursor.Current = Cursors.WaitCursor
            Try

                Select Case pIDRpt
                    Case 1
                        oCnx.qDF.aLoad("FltAlmacen")
                        xForma = oGetObjForm("FltAlmacen")
                    Case 2
                        oCnx.qDF.aLoad("FltVendCta")
                        xForma = oGetObjForm("FltVendCta")
                    Case 3
                        oCnx.qDF.aLoad("FltPerson")
                        xForma = oGetObjForm("FltPerson")
                    Case 4
                        oCnx.qDF.aLoad("FltPersonCrit")
                        xForma = oGetObjForm("FltPersonCrit")
                End Select
                xForma.aLoadRpt(pIDMsk)
                Cursor.Current = Cursors.Default
                xForma.Showdialog()
            Catch ex As Exception
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Wraps AgAcc.dll and opens its forms without a modal wait.
    ''' </summary>
    Public Class oAccountDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""
        Private oCnx As MyDVR = Nothing

        Public Sub New(ByRef pCone As MyDVR)
            Dim oObjC As Object
            Try
                ' The DLL must sit in the application's own directory. A load failure goes to the
                ' Catch, which leaves oDLLfsc as Nothing, so later oGetObj calls show an error and
                ' return Nothing.
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\AgAcc.dll")
                ' Type names are built as this simple name plus "." plus the class name; an
                ' assembly named AgAcc would give "AgAcc.AgIntroPrev".
                oSpaceName = oDLLfsc.GetName().Name.Trim()

                ' The entry object gets the connection through aBegins once per wrapper and is
                ' then released; only the assembly and the connection are kept.
                oObjC = oDLLfsc.CreateInstance(oSpaceName & ".AgAccObj")
                oObjC.aBegins(pCone)

                oObjC = Nothing
                ' oCnx is set only after aBegins succeeds, so it stays Nothing on any failure
                ' above.
                oCnx = pCone
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try

        End Sub

        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj As Object
            oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                oGetObj = oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                oGetObj = Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            ' forms Only
            oGetObjForm = oGetObj(pNameFrm)
        End Function

        ''' <summary>
        ''' These open methods have no Try. If the form cannot be created, the late-bound Show
        ''' throws NullReferenceException to the caller.
        ''' </summary>
        Public Sub aOpenIntoPrev()
            Dim oForm As Object
            oForm = oGetObjForm("AgIntroPrev")
            oForm.Show()
        End Sub

        Public Sub aOpenIntroApuntes()
            Dim oForm As Object
            oForm = oGetObjForm("AgIntroApuntes")
            oForm.Show()
        End Sub

        Public Sub aOpenTraspAccount()
            Dim oForm As Object
            oForm = oGetObjForm("AgTraspAccount")
            ' Late-bound member names are matched case-insensitively in Visual Basic, so "show"
            ' resolves to Form.Show.
            oForm.show()
        End Sub

        Public Sub aOpenClaves()
            Dim oForm As Object
            oForm = oGetObjForm("AgMntClave")
            oForm.show()
        End Sub

        Public Sub aOpenOpenClose()
            Dim oForm As Object
            oForm = oGetObjForm("AgAperturaCierre")
            oForm.show()
        End Sub

        Public Sub aOpenApProg()
            Dim oForm As Object
            oForm = oGetObjForm("AgMntApProg")
            oForm.show()
        End Sub

        Public Sub aOpenDiario()
            Dim oForm As Object
            oForm = oGetObjForm("AggDiario")
            oForm.show()
        End Sub
    End Class

    ''' <summary>
    ''' Same loading pattern as oAccountDev, but for AgDoc.dll and its AgDocObj entry object.
    ''' </summary>
    Public Class oAgDocDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""
        Private oCnx As MyDVR = Nothing

        Public Sub New(ByRef pCone As MyDVR)
            Dim oObjC As Object
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\AgDoc.dll")
                oSpaceName = oDLLfsc.GetName().Name.Trim()

                oObjC = oDLLfsc.CreateInstance(oSpaceName & ".AgDocObj")
                oObjC.aBegins(pCone)

                oObjC = Nothing
                oCnx = pCone
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try

        End Sub

        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj As Object
            oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                oGetObj = oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                oGetObj = Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            ' forms Only
            oGetObjForm = oGetObj(pNameFrm)
        End Function


        ''' <summary>
        ''' Opens IETpvFlash without a modal wait. Clearing xForma does not close the form.
        ''' </summary>
        Public Sub aOpenExImpFlash()

            Dim xForma As Object
            xForma = oGetObjForm("IETpvFlash")
            xForma.show()
            xForma = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Loads AgGoo.dll and initializes AgGooObj with the connection; here it only provides the two
    ''' factory methods.
    ''' </summary>
    Public Class oGooDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""
        Private oCnx As MyDVR = Nothing

        Public Sub New(ByRef pCone As MyDVR)
            Dim oObjC As Object
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\AgGoo.dll")
                oSpaceName = oDLLfsc.GetName().Name.Trim()

                oObjC = oDLLfsc.CreateInstance(oSpaceName & ".AgGooObj")
                oObjC.aBegins(pCone)

                oObjC = Nothing
                oCnx = pCone
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try

        End Sub

        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj As Object
            oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                oGetObj = oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                oGetObj = Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            ' forms Only
            oGetObjForm = oGetObj(pNameFrm)
        End Function
    End Class

    Partial Public Class oAgCmdDev
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""
        Friend oCnx As MyDVR = Nothing
        Friend oFrmFnd As Object = Nothing 'Form 
        Friend oDrRta As DataRow = Nothing

        Public Sub New(ByRef pCone As MyDVR)
            Dim oObjC As Object
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\AgCmd.dll")
                oSpaceName = oDLLfsc.GetName().Name.Trim()

                oObjC = oDLLfsc.CreateInstance(oSpaceName & ".AgCmdObj")
                oObjC.aBegins(pCone)

                oObjC = Nothing
                oCnx = pCone

            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try

        End Sub

        Public Function oGetObj(ByVal pNameFrm As String) As Object
            Dim oObj As Object
            oObj = Nothing
            Try
                oObj = oDLLfsc.CreateInstance(oSpaceName & "." & pNameFrm)
                oGetObj = oObj
            Catch ex As Exception
                MessageBox.Show("Err. " & ex.Message)
                oGetObj = Nothing
            End Try
        End Function

        Public Function oGetObjForm(ByVal pNameFrm As String) As Form
            oGetObjForm = oGetObj(pNameFrm)
        End Function

        ''' <summary>
        ''' Passes the dictionary type and both keys to the AgLang form before the modal dialog
        ''' opens. Dispose is called afterwards because a form shown with ShowDialog is not disposed
        ''' when it closes.
        ''' </summary>
        Public Sub aUdpLanDict(ByVal pDType As MyDVR.cL_DictionaryLan.eN_typeDic,
                               ByVal pPKey As String,
                               ByVal pSkey As String)

            Dim oForm As Object
            oCnx.qDF.aLoad("AgLang")
            oForm = oGetObjForm("AgLang")
            oForm.aUdpLan(pDType, pPKey, pSkey)
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
        End Sub

        ''' <summary>
        ''' Shows a notice dialog owned by pFormFather and returns the form's aRta value once it
        ''' closes. The starting value of 1 is replaced whenever the dialog completes, and errors
        ''' propagate because there is no Try.
        ''' </summary>
        Public Function aNtfBasic(ByRef pFormFather As Form,
                                  ByVal pTntfsBasic As MyNtfsBasic.eN_NtfsBsc,
                                  ByVal pBtns As MyNtfsBasic.eN_NtfsAsk,
                                  ByVal pTxtNoLad As String,
                                  ByVal pNameDic As String) As Integer

            Dim oAgNtfsBasicX As Object
            aNtfBasic = 1
            oCnx.qDF.aLoad("AgNtfsBasic")
            oAgNtfsBasicX = oGetObjForm("AgNtfsBasic")
            ' The notice object is built from the notice type, the text and the dictionary name,
            ' and pBtns is set on the form next as the button choice.
            oAgNtfsBasicX.aNtfsBasic = New MyNtfsBasic.cL_NtfsBasic(pTntfsBasic, pTxtNoLad, pNameDic)
            oAgNtfsBasicX.aNtfsAsk = pBtns
            ' Passing the owner makes the dialog modal to pFormFather.
            oAgNtfsBasicX.ShowDialog(pFormFather)
            aNtfBasic = oAgNtfsBasicX.aRta()
            oAgNtfsBasicX.Dispose()
            ' Focus returns to the owner after the dialog is disposed.
            pFormFather.Focus()
        End Function

    End Class

End Class
