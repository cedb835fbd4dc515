Imports MySql.Data.MySqlClient
Imports MySql.Data.MySqlClient.MySqlTransaction
Imports System.ServiceProcess
Imports System.IO
Imports System.IO.Path
Imports System.Text

''' <summary>
''' Central database helper: it owns one MySqlConnection and sends every query through LDT
''' (statements returning rows) or ESql (statements without rows). It keeps session and
''' schema-prefix state in cnx and aDB, and stores files as numbered chunks of up to 8191 bytes.
''' aLoadObjDB builds its company prefixes from the session company, so it has to follow
''' aGetOidEmprUserForPC.
''' </summary>
Public Class MyDVR

    ''' <summary>
    ''' Filled by cL_Blds.aLoadObjMK with every row of builders.lansys whose isactive is non-zero,
    ''' sorted by nick. It stays Nothing until that runs, and it is Nothing again after a failed
    ''' query because LDT returns Nothing on a server error.
    ''' </summary>
    Public qLan As System.Data.DataTable = Nothing 'Lengujes disponibles

    ''' <summary>
    ''' LDT and LDTdef write here when they get an empty query or the server raises an error. A
    ''' successful call never clears it, so the text describes the most recent failure, not
    ''' necessarily the last call.
    ''' </summary>
    Public DTError As String

    'Control de recordset
    Public DR As MySqlDataReader
    Public DRError As String

    ''' <summary>
    ''' Stored as TipoCone in agente.SysConeAgUs. aCtrlDeadConexionAgentes skips rows whose TipoCone
    ''' is 2, so Cliente rows survive its cleanup of dead threads and only rows of other types are
    ''' candidates for deletion.
    ''' </summary>
    Public Enum MyDvrTipoCone As Integer
        Servidor = 1
        Cliente = 2
    End Enum

    Public Enum MyDvrEstadoCone As Integer
        Conectado = 1
        Desconectado = 2
    End Enum

    Public Enum MyDvrEstadoDTs As Integer
        Cargado = 1
        Descargado = 2
    End Enum

    Structure StrDataTable
        Dim Datos As DataTable
        Dim Index As Integer
        Dim Estado As MyDvrEstadoDTs
        Dim Query As String
        Dim CountRow As Long
        Dim Segundos As Double
    End Structure

    Public DTs() As StrDataTable
    Public DTsUsados, DTsLibres As Integer

    'Para guardar las variables del server
    Public ObjConeMySql As MySqlConnection
    ''' <summary>
    ''' Filled by CargarDatosServidorConectado with the variable name as key and its value as text.
    ''' </summary>
    Public VariablesServidor As New Hashtable
    Public q As String = "'"
    Public d As String = "."

    ''' <summary>
    ''' Shared scratch buffer for SQL text. Many methods of this class, plus the nested cL_Blds and
    ''' cL_DictionaryLan, write it and then execute it. After any call it only holds the last
    ''' statement built, so no code should read it expecting a value set elsewhere.
    ''' </summary>
    Public aSql As String = ""

    Public aMyDAF As MyDAF = New MyDAF

    Public oSMSDAF As MySMS = Nothing


    ''' <summary>
    ''' Holds schema prefixes that already end in a dot and are filled by aLoadObjDB. A caller
    ''' writes aDB.Proyecto &amp; "svartbmp" to get a qualified name such as emp12.svartbmp.
    ''' </summary>
    Class cL_CnxDbs

        Public Agente As String = ""
        Public DraritecComun As String = ""

        Public Proyecto As String = ""
        Public Canal As String = ""

        Public Mantener As String = ""
        Public Usuarios As String = ""
        Public ClientesDB As String = ""

        Public aAllDbsEmpr As DataTable = Nothing

        ''' <summary>
        ''' Prefixes t with the Mantener schema: with Mantener set to "mantener.", tmp("x") gives
        ''' "mantener.x". Before aLoadObjDB runs, Mantener is empty and t comes back unchanged. The
        ''' result is typed Object because no return type is declared.
        ''' </summary>
        Public Function tmp(ByVal t As String)
            Dim aTmp
            aTmp = (Mantener & t)
            Return aTmp
        End Function

    End Class

    Public aDB As New cL_CnxDbs

    Class cL_CnxCnf

        Public cnx_Host As String = ""
        Public cnx_Port As Long = 0
        Public cnx_UserDATO As String = ""
        Public cnx_PassUserDATO As String = ""
        Public cnx_IsServer As Boolean = False

        Sub aReadCNX2ByUbound(ByVal pPath As String)
            Dim aLinea As String = ""

            Try
                Dim aAllFile() As String = IO.File.ReadAllLines(pPath)

                For I As Integer = 4 To aAllFile.Length - 1

                    ' Padding with spaces lets Substring(0, 5) work on lines shorter than five
                    ' characters, empty ones included; without it those lines would throw and end
                    ' the whole read.
                    aLinea = aAllFile(I) & "                                                                                         "
                    aLinea = aLinea.Substring(0, 5).ToLower.Trim
                    Select Case aLinea

                        ' A cnx1 line is recognised but sets nothing.
                        Case "cnx1"

                        Case "cnx2"
                            ' The host is the 18 characters from column 20 and the port the 5
                            ' characters from column 60, both read from the unpadded line. The
                            ' port text is converted implicitly to Long. A cnx2 line shorter than
                            ' 65 characters, or one with a non-numeric port, throws and stops
                            ' processing of every later line.
                            cnx_Host = aAllFile(I).Substring(20, 18).Trim
                            cnx_Port = aAllFile(I).Substring(60, 5).Trim

                        Case "cnx3"
                            ' The flag becomes True when LOCAL appears anywhere on the line in any
                            ' case; "cnx3 local" and "CNX3 LOCALX" both set it.
                            Dim AX = aAllFile(I).ToUpper.Trim
                            If AX.Contains("LOCAL") Then
                                cnx_IsServer = True
                            Else
                                cnx_IsServer = False
                            End If

                    End Select

                Next I

            Catch ex As Exception
                Dim aError = ex
            End Try

        End Sub

    End Class


    ''' <summary>
    ''' Per-session identity and options. OidUser, OidEmpr and OidPerfil are filled by
    ''' aGetOidEmprUserForPC and zeroed by aDelOidEmprUserForPC. OidEmpr also builds the company
    ''' prefixes in aLoadObjDB, and aIdLan selects the language rows read by every cL_DictionaryLan
    ''' query.
    ''' </summary>
    Class cL_CnxSession

        Public aDeskOpen As Boolean = False
        Public aHaveUserEmpThisPC As Boolean = False 'Si tiene un usuario_empresa asignado para esta PC
        Public aKeyNamePC As String = ""
        Public Enum eN_ModeGraf
            Graphic
            Eco_graphic
            Eco
        End Enum

        Public OidUser As Long = 0
        Public OidEmpr As Long = 0
        Public OidPerfil As Long = 0
        Public aIdLan As Byte = 0
        Public aModeGraphic As eN_ModeGraf = eN_ModeGraf.Graphic
        Public aNameUser As String = "Nombre usuario"
        Public aNameEmpr As String = "Nombre empresa"
        Public aNamePerfil As String = "Nombre empresa"
        Public aEmailUser As String = "Eml usuario"
        Public Recupera_Num_Conta As Boolean = False
        Public Carga_Alma_Multi_Cli As Boolean = False
        Public Carga_Alma_Multi_Pro As Boolean = False
        Public IsVenCRM As Boolean = False
        Public oid_ven As Long = 0

    End Class

    ''' <summary>
    ''' Holds late-bound objects created by type name from BuilderLib.dll in the application folder.
    ''' The assembly is loaded in the constructor, and MyDVR.cnx builds this class when a MyDVR is
    ''' constructed, so a missing DLL makes MyDVR construction throw.
    ''' </summary>
    Class cL_Blds

        Public MkAgUs As Object = Nothing 'Constructor de tablas para el AgUs
        Public MkDB As Object = Nothing 'Constructor de DB

        Friend oDllMk As System.Reflection.Assembly = Nothing


        ''' <summary>
        ''' Builds the full type name from the assembly's simple name plus pNameObj and creates it
        ''' with the parameterless constructor. Assembly.CreateInstance returns Nothing for an
        ''' unknown type, and any thrown error is shown in a message box and also returns Nothing.
        ''' </summary>
        Friend Function oGetObj(ByVal pNameObj As String) As Object
            Dim oRet As Object = Nothing

            Try
                oRet = oDllMk.CreateInstance(oDllMk.GetName.Name & "." & pNameObj)
                Return oRet
            Catch ex As Exception
                Dim aErr = ex
                MessageBox.Show("Err. " & aErr.Message)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The late-bound result is converted to Form on return. A name resolving to a non-form
        ''' type therefore raises InvalidCastException out of this function, while an unknown name
        ''' gives Nothing.
        ''' </summary>
        Friend Function oGetObjForm(ByVal pNameFrm As String) As System.Windows.Forms.Form
            Return oGetObj(pNameFrm)
        End Function

        ''' <summary>
        ''' Runs after aOpenCnx has opened the connection. ObjBld is created and handed this MyDVR
        ''' first, then the language list is read, then the three dictionaries are prepared. The
        ''' dictionaries put cnx.aDatosSession.aIdLan into their queries, so the language must be
        ''' set beforehand. Only the database dictionary preloads a key group ("dbr"); the other two
        ''' start empty and fill through aLoad.
        ''' </summary>
        Friend Sub aLoadObjMK(ByVal pCnx As MyDVR)

            MkAgUs = oDllMk.CreateInstance(oDllMk.GetName.Name & ".ObjBld")
            MkAgUs.aBegins(pCnx)
            ' Rows with isactive equal to 0 are left out.
            pCnx.aSql = "SELECT * FROM builders.lansys WHERE isactive <> 0 ORDER BY nick "
            pCnx.qLan = pCnx.LDT(pCnx.aSql)

            'Instanciamos el objeto que permite traducir
            pCnx.cTrl = New Google.API.Translate.TranslateClient("")

            'Cargamos los diccionarios de Windows Forms , BD y de Notificaciones
            pCnx.qDF = New cL_DictionaryLan(pCnx)
            pCnx.qDF.aBegins(cL_DictionaryLan.eN_typeDic.frm)

            pCnx.qDDB = New cL_DictionaryLan(pCnx)
            pCnx.qDDB.aBegins(cL_DictionaryLan.eN_typeDic.db)
            pCnx.qDDB.aLoad("dbr")

            pCnx.qDNt = New cL_DictionaryLan(pCnx)
            pCnx.qDNt.aBegins(cL_DictionaryLan.eN_typeDic.ntf)

            pCnx.oGDesk = New MyGrafBin(MyGrafBin.TypeGrafBin.GBagusMDI)

        End Sub

        ''' <summary>
        ''' Creates clblddata late-bound, passes it the line arrays of three embedded resources plus
        ''' True, and returns whatever its CtrlStd reports. The three arguments are evaluated left
        ''' to right before the call, so the single temporary file reused by GetResourcesLine is
        ''' rewritten three times and each array is already in memory when CtrlStd runs.
        ''' </summary>
        Public Function aCheckDBMK() As Boolean

            MkDB = oDllMk.CreateInstance(oDllMk.GetName.Name & ".clblddata")

            Return MkDB.CtrlStd(GetResourcesLine("std"), GetResourcesLine("dflsys"), GetResourcesLine("dfldicsys"), True)

        End Function

        ''' <summary>
        ''' Turns an embedded resource into an array of text lines by writing its bytes to a fixed
        ''' file in the user's temp folder and reading them back. An unrecognised resource name
        ''' writes nothing, so the file is absent and the result is Nothing.
        ''' </summary>
        Private Function GetResourcesLine(ByVal pNameResources As String) As String()
            Dim aPath As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\aavr.aav"

            ' The previous copy is removed first so content from an earlier call is never read
            ' back. File.Delete does nothing when the file is absent; if the file is still present
            ' afterwards, the method returns Nothing instead of reading it.
            IO.File.Delete(aPath)

            If IO.File.Exists(aPath) Then
                'Salir, si no se ha podido borrar el archivo
                Return Nothing
            Else
                Select Case pNameResources.Trim.ToLower
                    Case "std"
                        IO.File.WriteAllBytes(aPath, My.Resources.std)
                    Case "dflsys"
                        IO.File.WriteAllBytes(aPath, My.Resources.dflsys)
                    Case "dfldicsys"
                        IO.File.WriteAllBytes(aPath, My.Resources.dfldicsys)
                End Select

                If IO.File.Exists(aPath) Then
                    Return IO.File.ReadAllLines(aPath)
                Else
                    Return Nothing
                End If
            End If

        End Function

        Public Sub New()
            oDllMk = Reflection.Assembly.LoadFrom( _
    (My.Application.Info.DirectoryPath & "\BuilderLib.dll"))
        End Sub

    End Class

    ''' <summary>
    ''' Groups connection settings, session state and the builder loader. Creating it also creates
    ''' cL_Blds, which loads BuilderLib.dll immediately.
    ''' </summary>
    Class cL_Cnx

        Public aDatosCnx As New cL_CnxCnf
        Public aDatosSession As New cL_CnxSession
        Public aBld As New cL_Blds

    End Class


    ''' <summary>
    ''' Caches text and tooltip rows of builders.dicsys for one dictionary type and the session
    ''' language, keyed by (pkey, skey). aBegins must run first; aLoad pulls one pkey group at a
    ''' time; aGet and aGetTT answer from the cache. On a miss, aPut writes the caller's defaults to
    ''' the database but not to the cache, so each repeat of that miss deletes and inserts again
    ''' until the group is reloaded.
    ''' </summary>
    Class cL_DictionaryLan

        Public Enum eN_typeDic
            db
            frm
            ntf
        End Enum

        Private DCnx As MyDVR = Nothing

        Private DT As System.Data.DataTable = Nothing
        Private DTA As System.Data.DataTable = Nothing

        ''' <summary>
        ''' Columns 0 and 1 of the query (pkey and skey) go here and become the table's primary key,
        ''' which is what lets Rows.Find look up by the pair.
        ''' </summary>
        Private aKeyS(2) As DataColumn

        ''' <summary>
        ''' Reused search key for Rows.Find. Element 0 must hold pkey and element 1 skey, matching
        ''' the primary key order.
        ''' </summary>
        Private aKFnd(1) As Object
        Private aNsw As DataRow = Nothing

        Public DType As eN_typeDic = eN_typeDic.db
        ''' <summary>
        ''' Comma-led list of pkeys already fetched, such as ",dbr" after aLoad("dbr"). The test in
        ''' aLoad is a substring match, so with ",dbr" stored, a later aLoad("db") returns at once
        ''' because the text contains "db".
        ''' </summary>
        Public aKeyLoad As String = ""

        ''' <summary>
        ''' Records the type and builds an empty table with the four dicsys columns. DType is
        ''' concatenated as its number (db 0, frm 1, ntf 2), and the language comes from the
        ''' session, so a later change of aIdLan needs aBegins again. If LDT returns Nothing, the
        ''' Columns access throws.
        ''' </summary>
        Public Sub aBegins(ByVal pType As eN_typeDic)
            DType = pType
            DT = Nothing

            DCnx.aSql = " SELECT dicsys.pkey, dicsys.skey, dicsys.txt, dicsys.tt  FROM builders.dicsys " & _
                        " WHERE dicsys.issys = 0 AND dicsys.idlan = " & DCnx.cnx.aDatosSession.aIdLan.ToString & _
                        " AND dicsys.iddic = " & DType & _
                        " AND dicsys.pkey ='@_@' " 'todo para que no cargue

            DT = DCnx.LDT(DCnx.aSql)

            aKeyS(0) = DT.Columns(0)
            aKeyS(1) = DT.Columns(1)

            DT.PrimaryKey = aKeyS

        End Sub
        ''' <summary>
        ''' Fetches every row of one pkey group for the current language and type and merges it into
        ''' the cache. The key is appended to aKeyLoad before the query runs, so a group whose query
        ''' fails still counts as loaded and is not retried until aCnxUdpLanDict removes it.
        ''' </summary>
        Sub aLoad(ByVal pPKey As String)

            If aKeyLoad.Contains(pPKey.Trim) Then Exit Sub

            aKeyLoad &= "," & pPKey.Trim

            DCnx.aSql = " SELECT dicsys.pkey, dicsys.skey, dicsys.txt, dicsys.tt  FROM builders.dicsys " & _
                        " WHERE dicsys.issys = 0 AND dicsys.idlan = " & DCnx.cnx.aDatosSession.aIdLan.ToString & _
                        " AND dicsys.iddic = " & DType & _
                        " AND dicsys.pkey ='" & MySqlHelper.EscapeString(pPKey.Trim) & "' "


            DTA = DCnx.LDT(DCnx.aSql)

            ' BeginLoadData suspends notifications, index maintenance and constraint checks during
            ' the bulk merge; EndLoadData restores them.
            DT.BeginLoadData()

            For Each DR As DataRow In DTA.Rows
                ' LoadDataRow matches on the primary key. A cached row with the same pkey and skey
                ' is overwritten with the server values; any other row is added.
                DT.LoadDataRow(DR.ItemArray, LoadOption.OverwriteChanges)
            Next

            DT.EndLoadData()

            DTA = Nothing

        End Sub
        ''' <summary>
        ''' Removes one (pkey, skey) entry for the session language and this type, only among rows
        ''' with issys 0. The keys are trimmed and escaped exactly as aPut stores them, so this
        ''' delete matches rows written by aPut.
        ''' </summary>
        Sub aDel(ByVal pPKey As String, ByVal pSkey As String, ByRef pTxtDfl As String, ByRef pTTDfl As String)

            DCnx.aSql = "DELETE FROM builders.dicsys WHERE (issys='0' AND idlan='" & DCnx.cnx.aDatosSession.aIdLan.ToString & "' AND iddic='" & DType & _
                        "' AND pkey='" & MySqlHelper.EscapeString(pPKey.Trim) & "' AND skey='" & MySqlHelper.EscapeString(pSkey.Trim) & "')"
            DCnx.ESql(DCnx.aSql)

        End Sub
        ''' <summary>
        ''' Returns the cached tooltip (column 3) when pIsTT is True, otherwise the text (column 2).
        ''' On a miss the defaults are stored through aPut and returned. aPut turns Nothing defaults
        ''' into "" through ByRef, so a miss with pTxtDfl Nothing and pIsTT False returns "".
        ''' </summary>
        Function aGetTT(ByVal pPKey As String, ByVal pSkey As String, ByRef pTxtDfl As String, ByRef pTTDfl As String, ByVal pIsTT As Boolean) As String

            aKFnd(0) = pPKey
            aKFnd(1) = pSkey

            aNsw = DT.Rows.Find(aKFnd)

            If aNsw Is Nothing Then
                aPut(pPKey, pSkey, pTxtDfl, pTTDfl)
                If pIsTT Then
                    Return pTTDfl
                Else
                    Return pTxtDfl
                End If
            Else

                If pIsTT Then
                    Return aNsw.ItemArray(3)
                Else
                    Return aNsw.ItemArray(2)
                End If

            End If
        End Function

        ''' <summary>
        ''' On a hit, overwrites both ByRef arguments with the cached text and tooltip. On a miss it
        ''' leaves them as passed (Nothing becomes "") and stores them as a new entry. Every
        ''' exception is swallowed, for example a Nothing cache when aBegins never succeeded, so the
        ''' caller keeps its defaults.
        ''' </summary>
        Sub aGet(ByVal pPKey As String, ByVal pSkey As String, ByRef pTxtDfl As String, ByRef pTTDfl As String)

            Try

                aKFnd(0) = pPKey
                aKFnd(1) = pSkey

                aNsw = DT.Rows.Find(aKFnd)

                If aNsw Is Nothing Then
                    aPut(pPKey, pSkey, pTxtDfl, pTTDfl)
                Else
                    pTxtDfl = aNsw.ItemArray(2)
                    pTTDfl = aNsw.ItemArray(3)
                End If

            Catch ex As Exception
                Dim aError = ex

            End Try

        End Sub


        ''' <summary>
        ''' Works as an upsert: the matching row is deleted, then inserted again with the given text
        ''' and tooltip, both trimmed and escaped. The ByRef arguments are only turned from Nothing
        ''' into "" and are not trimmed for the caller. dateadd always gets the same fixed
        ''' timestamp, and the cache is not updated.
        ''' </summary>
        Sub aPut(ByVal pPKey As String, ByVal pSkey As String, ByRef pTxtDfl As String, ByRef pTTDfl As String)

            aDel(pPKey, pSkey, pTxtDfl, pTTDfl)

            If pTxtDfl Is Nothing Then pTxtDfl = ""
            If pTTDfl Is Nothing Then pTTDfl = ""

            DCnx.aSql = "INSERT INTO builders.dicsys ( issys,idlan,iddic,pkey,skey,txt,tt,dateadd " & _
                              ")  VALUES ( '0','" _
                               & DCnx.cnx.aDatosSession.aIdLan.ToString & "','" _
                               & DType & "','" _
                               & MySqlHelper.EscapeString(pPKey.Trim) & "','" _
                               & MySqlHelper.EscapeString(pSkey.Trim) & "','" _
                               & MySqlHelper.EscapeString(pTxtDfl.Trim) & "','" _
                               & MySqlHelper.EscapeString(pTTDfl.Trim) & "','" & "1980-01-01 00:00:00') "

            DCnx.ESql(DCnx.aSql)

        End Sub

        ''' <summary>
        ''' The given MyDVR supplies the connection, the shared aSql buffer and the session language
        ''' used in every query of this dictionary.
        ''' </summary>
        Sub New(ByRef pDCnx As MyDVR)
            DCnx = pDCnx
        End Sub
    End Class

    ''' <summary>
    ''' Form, database and notification dictionaries, created by cL_Blds.aLoadObjMK. They stay
    ''' Nothing until then, and aCnxUdpLanDict dereferences them.
    ''' </summary>
    Public qDF As cL_DictionaryLan = Nothing
    Public qDDB As cL_DictionaryLan = Nothing
    Public qDNt As cL_DictionaryLan = Nothing

    Public cnx As New cL_Cnx 'Conexion al server

    Public aGblAgUs As MyAgUs.StdGBLAgUs = Nothing
    Public oGDesk As MyGrafBin = Nothing
    Public aCNET As MyCnet = Nothing
    Public aToOficce As MyToOficce = Nothing
    Public cVT As New cVt
    Public cTblTmpType As String = ""
    Public cFormFather As System.Windows.Forms.Form = Nothing

    ''' <summary>
    ''' Shared by LDT and LDTdef. Both hold the monitor on this instance while using it, so only one
    ''' of them runs at a time per MyDVR.
    ''' </summary>
    Private MyAdapta As MySqlDataAdapter
    Private CmdBuilder As MySqlCommandBuilder

    Dim cTrl As Google.API.Translate.TranslateClient = Nothing

    ''' <summary>
    ''' Holds the last table read by ObtenerOid.
    ''' </summary>
    Private OidDT As DataTable

    ''' <summary>
    ''' Appended to by EscribirLogDrv each time ESql catches a server error.
    ''' </summary>
    Private xFileDrvLog As String = Application.StartupPath & "\MDriver.log"
    ''' <summary>
    ''' Set only by BuscarControlServicio. While it is Nothing, levantarServicio and bajarServicio
    ''' both return False without acting.
    ''' </summary>
    Private SrvCtrl As ServiceController = Nothing

    Public Enum eNtypeNmDbs
        builders
        holder
        holdertmps
        common
        emp
        users
        agente
    End Enum
    ''' <summary>
    ''' Each name is used verbatim, through ToString, as a column of builders.bldoids in GetOids.
    ''' </summary>
    Public Enum eNtypeOids
        droid
        sysoid
        prtoid
    End Enum
    Private aMyTServer As New DvrTServer

#Region "Eventos"

    ''' <summary>
    ''' Raised by the addFile and addFileArt overloads during chunked uploads. AgUsFileEvLoadUnload
    ''' carries a 0 to 100 percentage from LoadFileToAgUsFile and UnLoadFileToAgUsFile.
    ''' </summary>
    Public Event Progress(ByVal e As tEventoProgress)
    Public Event initProgress(ByVal e As tEventoProgress)
    Public Event finProgress(ByVal e As tEventoProgress)
    Public Event ErrorProgress(ByVal file As String, ByVal oid As Long, ByVal msn As String)

    Public Event AgUsFileEvLoadUnload(ByVal xPorcentaje As Integer)

    ''' <summary>
    ''' In the upload methods, bytesAct is the running count of bytes sent. bytesTotal starts as the
    ''' full length, is then replaced by the bytes still left, and reaches 0 at the end.
    ''' </summary>
    Public Structure tEventoProgress
        Public oidfile As Long
        Public nombre_fichero As String
        Public descripcion As String
        Public bytesTotal As Long
        Public bytesAct As Long
    End Structure

#End Region

    ''' <summary>
    ''' Opens a connection on the mysql schema with pooling off and sets every session character set
    ''' and collation to utf8. It then lets the builder load its objects and dictionaries, and
    ''' ensures the connection-tracking table exists. Any exception is swallowed and nothing is
    ''' returned, so callers must test aIsConected; if the connection opens but a later step throws,
    ''' it stays open and the remaining steps are skipped.
    ''' </summary>
    Public Sub aOpenCnx()

        Dim nmConTemp As String = _
        "server={0};port={1};user id={2}; password={3}; database=mysql; pooling=false; Allow Zero Datetime=false; charset=utf8 "

        Dim aCadenaCnx As String = String.Format(nmConTemp, _
        cnx.aDatosCnx.cnx_Host, cnx.aDatosCnx.cnx_Port, cnx.aDatosCnx.cnx_UserDATO, cnx.aDatosCnx.cnx_PassUserDATO)

        Try

            'Tratamos de conectar
            ObjConeMySql = New MySqlConnection(aCadenaCnx)
            ObjConeMySql.Open()

            ' These run through ESql, so a rejected statement is logged to MDriver.log rather than
            ' thrown, and the next one still runs.
            ESql("set character_set_client = utf8")
            ESql("set character_set_connection = utf8")
            ESql("set character_set_database = utf8")
            ESql("set character_set_results = utf8")
            ESql("set character_set_server = utf8")
            ESql("set collation_connection = utf8_general_ci ")
            ESql("set collation_database = utf8_general_ci ")
            ESql("set collation_server = utf8_general_ci ")

            'Inicalizamos la conexion al builder
            cnx.aBld.aLoadObjMK(Me)

            'Comprobamos la tabla para controlar conexiones
            aCtrlTablaUserAgUs()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as aOpenCnx but with baseDatos as the default schema. It replaces ObjConeMySql
    ''' and runs the builder initialisation again, which rebuilds the language list and all three
    ''' dictionaries.
    ''' </summary>
    Public Sub aOpenCnxExtra(ByVal baseDatos As String)

        Dim nmConTemp As String = _
        "server={0};port={1};user id={2}; password={3}; database=" & baseDatos & "; pooling=false; Allow Zero Datetime=false; charset=utf8 "

        Dim aCadenaCnx As String = String.Format(nmConTemp, _
        cnx.aDatosCnx.cnx_Host, cnx.aDatosCnx.cnx_Port, cnx.aDatosCnx.cnx_UserDATO, cnx.aDatosCnx.cnx_PassUserDATO)

        Try

            'Tratamos de conectar
            ObjConeMySql = New MySqlConnection(aCadenaCnx)

            ObjConeMySql.Open()

            ESql("set character_set_client = utf8")
            ESql("set character_set_connection = utf8")
            ESql("set character_set_database = utf8")
            ESql("set character_set_results = utf8")
            ESql("set character_set_server = utf8")
            ESql("set collation_connection = utf8_general_ci ")
            ESql("set collation_database = utf8_general_ci ")
            ESql("set collation_server = utf8_general_ci ")

            'Inicalizamos la conexion al builder
            cnx.aBld.aLoadObjMK(Me)


            'Comprobamos la tabla para controlar conexiones
            aCtrlTablaUserAgUs()


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Forwards the update through aMyDAF.oAgCmd, then refreshes that pkey group in the matching
    ''' local dictionary; nothing happens while oAgCmd is Nothing. Replace strips every occurrence
    ''' of pPKey from aKeyLoad. So ",dbr,x" with "dbr" becomes ",,x", and a key inside a longer one
    ''' is cut too: removing "ab" turns ",abc" into ",c".
    ''' </summary>
    Public Sub aCnxUdpLanDict(ByVal pDType As cL_DictionaryLan.eN_typeDic, ByVal pPKey As String, ByVal pSkey As String)
        If Not aMyDAF.oAgCmd Is Nothing Then
            aMyDAF.oAgCmd.aUdpLanDict(pDType, pPKey, pSkey)

            Select Case pDType
                Case cL_DictionaryLan.eN_typeDic.db
                    qDDB.aKeyLoad = qDDB.aKeyLoad.Replace(pPKey, "")
                    qDDB.aLoad(pPKey)

                Case cL_DictionaryLan.eN_typeDic.frm
                    qDF.aKeyLoad = qDF.aKeyLoad.Replace(pPKey, "")
                    qDF.aLoad(pPKey)

                Case cL_DictionaryLan.eN_typeDic.ntf
                    qDNt.aKeyLoad = qDNt.aKeyLoad.Replace(pPKey, "")
                    qDNt.aLoad(pPKey)

            End Select

        End If

    End Sub


    ''' <summary>
    ''' Empty or whitespace-only text returns "" without calling the translation client. Otherwise
    ''' the text is translated from the origin key to the destination key by the client created in
    ''' aLoadObjMK.
    ''' </summary>
    Function cTTApiG(ByVal pTxtOrigen As String, ByVal pKeyTrOrigen As String, ByVal pKeyTrDest As String) As String

        If pTxtOrigen.Trim <> "" Then
            Return cTrl.Translate(pTxtOrigen, pKeyTrOrigen, pKeyTrDest) 'LanAPI Traslate....
        Else
            Return ""
        End If


    End Function

    ''' <summary>
    ''' Creates agente.SysConeAgUs only when missing, so existing rows and column definitions are
    ''' kept. It then purges rows of connections that no longer exist.
    ''' </summary>
    Private Sub aCtrlTablaUserAgUs()
        aSql = "CREATE TABLE if not exists agente.SysConeAgUs "
        aSql &= "(OidUser     INT(11)     NOT NULL DEFAULT '0', "
        aSql &= "idConeUser   INT(11)     NOT NULL DEFAULT '0', "
        aSql &= "Oid_empr     INT(11)     NOT NULL DEFAULT '0', "
        aSql &= "TipoCone     INT(1)      NOT NULL DEFAULT '0', "
        aSql &= "PC           VARCHAR(200) NOT NULL DEFAULT 'Desconocido', "
        aSql &= "Estado       VARCHAR(100) NOT NULL DEFAULT 'Conectado', "
        aSql &= "MsgUser      VARCHAR(200) NOT NULL DEFAULT '')"
        ESql(aSql)

        aCtrlDeadConexionAgentes()

    End Sub

    ''' <summary>
    ''' Collects the Id of every thread SHOW PROCESSLIST returns and deletes tracking rows whose
    ''' idConeUser is not among them, except TipoCone 2. With threads 5 and 9 the list is "5,9", and
    ''' a row with idConeUser 7 and TipoCone 1 is removed. Errors, including a Nothing result from
    ''' LDT, are swallowed before the delete runs.
    ''' </summary>
    Sub aCtrlDeadConexionAgentes()

        Try

            Dim adt As DataTable = LDT("show processlist")
            Dim aConexiones As String = ""

            For Each aRwDr As DataRow In adt.Rows

                If aConexiones.Trim <> "" Then
                    aConexiones &= ","
                End If

                ' Each Id is appended as text; a comma is added only between values, never before
                ' the first one.
                aConexiones &= aRwDr.Item("Id")

            Next

            ESql("DELETE FROM agente.sysconeagus WHERE tipoCone <> 2 AND sysconeagus.idConeUser not in (" & aConexiones & ")")
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Purges dead connections first so only live ones count. It then returns the OidUser of each
    ''' connected row of the session company as a comma-terminated list, such as "3,8,", or "" when
    ''' none exist.
    ''' </summary>
    Function aGetOidUserOnline() As String

        Dim aRet As String = ""

        aCtrlDeadConexionAgentes()

        aSql = " SELECT sysconeagus.OidUser FROM agente.sysconeagus " & _
               " WHERE sysconeagus.Estado = 'Conectado' " & _
               " AND sysconeagus.Oid_empr = " & cnx.aDatosSession.OidEmpr

        For Each aRwDR As DataRow In LDT(aSql).Rows
            aRet &= aRwDR(0) & ","
        Next

        Return aRet

    End Function

    ''' <summary>
    ''' The per-PC key is "AgUs" followed by ObteneNNPCandTS. Existing rows for that key are deleted
    ''' first, then two rows are written: USU with the user and EMP with the company, both with
    ''' oid_perfil and oid_user 0. The delete step also zeroes the session user and company, and
    ''' they stay 0 until aGetOidEmprUserForPC reads them back.
    ''' </summary>
    Sub aSaveOidEmprUserForPC(ByVal pOidEmpr As Long, ByVal pOidUser As Long)
        Dim aClave As String = "AgUs" & ObteneNNPCandTS()

        aDelOidEmprUserForPC()

        aSql = "INSERT INTO usuarios.syscnfuser (oid_perfil, oid_user, clave, opcion, valor) VALUES (0,0,'" & aClave & "','USU','" & pOidUser.ToString & "')"
        ' LDT is used for the INSERT because Fill executes the statement and returns an empty
        ' table.
        LDT(aSql)

        aSql = "INSERT INTO usuarios.syscnfuser (oid_perfil, oid_user, clave, opcion, valor) VALUES (0,0,'" & aClave & "','EMP','" & pOidEmpr.ToString & "')"
        LDT(aSql)

    End Sub
    Sub aDelOidEmprUserForPC()
        Dim aClave As String = "AgUs" & ObteneNNPCandTS()

        aSql = "DELETE FROM usuarios.syscnfuser WHERE clave='" & aClave & "'"
        LDT(aSql)

        cnx.aDatosSession.OidUser = 0
        cnx.aDatosSession.OidEmpr = 0
        cnx.aDatosSession.aHaveUserEmpThisPC = False

    End Sub

    ''' <summary>
    ''' Reads the USU and EMP rows saved for this PC into the session, matching the option name
    ''' case-insensitively. The PC counts as assigned only when both values are non-zero, and the
    ''' profile is then taken from the first matching svusers row. Nothing is reset first, so with
    ''' no saved rows the session keeps its previous user, company and flag, and OidPerfil keeps its
    ''' value when svusers has no match.
    ''' </summary>
    Sub aGetOidEmprUserForPC()
        Dim aClave As String = "AgUs" & ObteneNNPCandTS()

        Dim adt As DataTable = LDT("SELECT opcion, valor FROM usuarios.syscnfuser WHERE clave = '" & aClave.Trim & "'")

        If adt.Rows.Count <> 0 Then
            For Each adr As DataRow In adt.Rows
                If adr("opcion").ToString.ToUpper = "USU" Then
                    cnx.aDatosSession.OidUser = adr("valor")
                End If

                If adr("opcion").ToString.ToUpper = "EMP" Then
                    cnx.aDatosSession.OidEmpr = adr("valor")
                End If

            Next
        End If

        'Controlar que el user_empresa tenga permisos...

        cnx.aDatosSession.aHaveUserEmpThisPC = (cnx.aDatosSession.OidUser <> 0) And (cnx.aDatosSession.OidEmpr <> 0)
        If cnx.aDatosSession.aHaveUserEmpThisPC Then
            aSql = " SELECT svusers.oid_perfil FROM usuarios.svusers " & _
                   " WHERE svusers.oid_user = " & cnx.aDatosSession.OidUser & " AND svusers.oid_empr = " & cnx.aDatosSession.OidEmpr

            adt = LDT(aSql)
            If adt.Rows.Count > 0 Then
                cnx.aDatosSession.OidPerfil = adt.Rows(0).Item("oid_perfil")
            End If
        End If

        adt.Dispose()

    End Sub

    ''' <summary>
    ''' ServerThread is the server-side thread id of this connection, the same number SHOW
    ''' PROCESSLIST lists in its Id column, which aCtrlDeadConexionAgentes compares with idConeUser.
    ''' </summary>
    Public Function aGetIdConextion() As Long

        Return ObjConeMySql.ServerThread

    End Function

    ''' <summary>
    ''' Needs ObjConeMySql to have been created by aOpenCnx or aOpenCnxExtra. Any state other than
    ''' Open, including Connecting or Broken, counts as not connected.
    ''' </summary>
    Public Function aIsConected() As Boolean
        If ObjConeMySql.State = ConnectionState.Open Then
            Return True
        End If
        Return False
    End Function

    Public Function IsTSRuning() As Boolean
        Return aMyTServer.aIsTSRuning
    End Function


    ''' <summary>
    ''' Fixes the schema prefixes used to qualify table names. The company prefixes come from
    ''' OidEmpr: with OidEmpr 12, Proyecto is "emp12." and Canal is "emp12chan.". It must run after
    ''' the session company is known, otherwise they read "emp0.". aAllDbsEmpr lists every company
    ''' in svempr with both prefixes built by the same rule in SQL.
    ''' </summary>
    Public Sub aLoadObjDB()

        ' The second assignment wins, so Agente ends as "agente.", with the dot like the other
        ' prefixes.
        aDB.Agente = "agente"
        aDB.Agente = "agente."

        aDB.DraritecComun = "dticomun."

        aDB.Proyecto = "emp" & cnx.aDatosSession.OidEmpr.ToString.Trim & "."
        aDB.Canal = "emp" & cnx.aDatosSession.OidEmpr.ToString.Trim & "chan."
        aDB.Mantener = "mantener."
        aDB.Usuarios = "usuarios."
        aDB.ClientesDB = "clientesdb."

        aDB.aAllDbsEmpr = LDT("SELECT oid_empr, cod_empr, razon_social, concat('emp',oid_empr,'.') as NNempr, concat('emp',oid_empr,'chan.') as NNemprChan  FROM " & aDB.Usuarios & "svempr ")

    End Sub

    Public Sub aBeginsCNET()
        aCNET = New MyCnet(Me)
    End Sub

    ''' <summary>
    ''' Order matters: the global object is built around this instance, its desk configuration is
    ''' loaded, and only then is the session profile applied. OidPerfil must therefore already be
    ''' set by aGetOidEmprUserForPC.
    ''' </summary>
    Public Sub aBeginsGblAgUs()
        aGblAgUs = New MyAgUs.StdGBLAgUs(Me)
        aGblAgUs.aLoadCnfDeskAgUsToDB()

        aGblAgUs.Gblperfil.aLoadGblPerfilToAgUs(cnx.aDatosSession.OidPerfil)

    End Sub

    Public Sub aBeginsToOficce()
        aToOficce = New MyToOficce(Me)
    End Sub

    ''' <summary>
    ''' Hands out the next number from the bldoids column chosen by pType, under a write lock so two
    ''' connections cannot read the same value. With droid at 100, the call returns 100 and stores
    ''' 101. If the read or update throws, the function keeps its default 0, and Finally still
    ''' releases the lock.
    ''' </summary>
    Public Function GetOids(Optional ByVal pType As MyDVR.eNtypeOids = MyDVR.eNtypeOids.droid) As Long
        ESql("LOCK TABLES builders.bldoids WRITE")

        Try
            GetOids = LDT("SELECT " & pType.ToString & " FROM builders.bldoids").Rows(0).Item(0)
            ESql("UPDATE builders.bldoids SET " & pType.ToString & " = " & (GetOids + 1) & "")
        Catch ex As Exception

        Finally
            ESql("UNLOCK TABLES")
        End Try

    End Function

    ''' <summary>
    ''' Delegates to aCtrlTblsAndDatosAgPrt, which loads AgPrt.dll and lets its AgPrtObj apply its
    ''' table, report and mask changes.
    ''' </summary>
    Public Sub aCtrlTblLibsAgus()

        aCtrlTblsAndDatosAgPrt()

    End Sub

    ''' <summary>
    ''' Closes only an open connection, and ignores errors from Close.
    ''' </summary>
    Public Sub CerrarConexion()
        If aIsConected() Then

            Try
                ObjConeMySql.Close()
            Catch ex As Exception
                Dim aError = ex
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Runs a statement that returns no rows, and only on an open connection; in any other state
    ''' nothing happens and nothing is reported. A MySqlException is logged with the statement and
    ''' not rethrown, so callers cannot tell a rejected statement from a successful one. Other
    ''' exception types still propagate.
    ''' </summary>
    Public Sub ESql(ByVal xConsulta As String)
        If aIsConected() Then
            Dim cmdEsql As New MySqlCommand

            Try

                cmdEsql.CommandText = xConsulta
                cmdEsql.Connection = ObjConeMySql
                cmdEsql.ExecuteNonQuery()

            Catch myerror As MySqlException
                EscribirLogDrv(xConsulta, myerror.Message)

            Finally

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Reserves a block of ids from dticomun.oids under a write lock and returns the first one.
    ''' With numero at 500 and Reservas 10, it returns 500 and stores 510, so the caller owns 500 to
    ''' 509. The default Reservas of 1 hands out one id.
    ''' </summary>
    Function ObtenerOid(Optional ByVal Reservas As Long = 1) As Long

        ESql("LOCK TABLES dticomun.oids WRITE")
        OidDT = LDT("SELECT numero FROM dticomun.oids")

        ' The first cell is converted to text, then implicitly to Long when assigned to the
        ' function result.
        ObtenerOid = OidDT.Rows(0).Item(0).ToString

        'Guardar en la base de datos
        ESql("UPDATE dticomun.oids SET oids.numero = " & CStr(CLng(ObtenerOid) + Reservas) & "")

        ESql("UNLOCK TABLES")


    End Function

    Public Function LDT(ByVal xConsulta As String) As System.Data.DataTable
        ' The monitor on this instance serialises LDT and LDTdef across threads. It is reentrant,
        ' which lets LDTdef call LDT while already holding it.
        System.Threading.Monitor.Enter(Me)
        Dim datTemp As DataTable = Nothing

        datTemp = New DataTable

        ' An empty query releases the monitor here because it returns before reaching the Try
        ' whose Finally would release it.
        If xConsulta = "" Then
            DTError = "La consulta es vacia..."
            System.Threading.Monitor.Exit(Me) 'para los threads
            Return Nothing
        End If

        Try

            'Abrir la conexion
            MyAdapta = New MySqlDataAdapter(xConsulta, ObjConeMySql)
            CmdBuilder = New MySqlCommandBuilder(MyAdapta)

            ' Fill also executes statements that return no rows and yields an empty table, which
            ' is why some callers use LDT for INSERT and DELETE.
            MyAdapta.Fill(datTemp)
            'Liberar 
            MyAdapta.Dispose()
            MyAdapta = Nothing
            Return datTemp

        Catch myerror As MySql.Data.MySqlClient.MySqlException
            ' Only a MySqlException becomes Nothing plus DTError; any other exception propagates
            ' after Finally releases the monitor. Callers have to test the result for Nothing.
            DTError = String.Format(Date.Now, "DD/MM/YYYY HH:MM:SS") & ", DB Error: (" & myerror.Number & ") " & myerror.Message
            If datTemp Is Nothing = False Then datTemp = Nothing
            Return Nothing

        Finally
            System.Threading.Monitor.Exit(Me) 'para los threads
        End Try

    End Function

    ''' <summary>
    ''' Like LDT, but it then reads SHOW COLUMNS for tabla, copies each column's server default into
    ''' the matching DataColumn, and allows nulls, so new DataRows start with the server defaults.
    ''' Every column of tabla must appear in the result under the same name; a missing one leaves
    ''' Columns(name) Nothing, and that NullReferenceException is not caught. SELECT * from the same
    ''' table meets this.
    ''' </summary>
    Public Function LDTdef(ByVal xConsulta As String, ByVal tabla As String) As System.Data.DataTable
        Dim datTemp As DataTable = Nothing
        Dim Temp1 As DataTable
        Dim j As Short

        datTemp = New DataTable

        System.Threading.Monitor.Enter(Me)

        If xConsulta = "" Then
            DTError = "La consulta es vacia..."
            System.Threading.Monitor.Exit(Me)
            Return Nothing
        End If
        Try

            'Abrir la conexion
            MyAdapta = New MySqlDataAdapter(xConsulta, ObjConeMySql)
            CmdBuilder = New MySqlCommandBuilder(MyAdapta)

            MyAdapta.Fill(datTemp)
            'Liberar 
            MyAdapta.Dispose()
            MyAdapta = Nothing

            ' SHOW COLUMNS returns Field, Type, Null, Key, Default and Extra in that order, so
            ' index 0 is the name, 1 the type and 4 the default.
            Temp1 = LDT("SHOW COLUMNS FROM " & tabla)

            For j = 0 To Temp1.Rows.Count - 1
                ' Columns whose type text contains "date", such as date and datetime, get no
                ' default. A NULL default arrives through ToString as "".
                If Temp1.Rows(j).Item(1).ToString.Contains("date") Then
                Else
                    datTemp.Columns(Temp1.Rows(j).Item(0).ToString).DefaultValue = Temp1.Rows(j).Item(4).ToString
                End If
                ' Applied to every listed column, date columns included.
                datTemp.Columns(Temp1.Rows(j).Item(0).ToString).AllowDBNull = True
            Next
            Return datTemp

        Catch myerror As MySql.Data.MySqlClient.MySqlException
            DTError = String.Format(Date.Now, "DD/MM/YYYY HH:MM:SS") & ", DB Error: (" & myerror.Number & ") " & myerror.Message
            Return Nothing

        Finally
            'Liberar 
            System.Threading.Monitor.Exit(Me)

        End Try

    End Function

    ''' <summary>
    ''' Copies a DataTable into a server table named xBD &amp; xNT, dropping any table of that name
    ''' first. nModo 0 gives a TEMPORARY HEAP table, 1 TEMPORARY MEMORY, 2 a permanent HEAP table,
    ''' and 3 or more permanent MEMORY. Statements go through ESql, so a rejected CREATE or INSERT
    ''' is only logged and True can still come back. False comes only from exceptions while building
    ''' the text, such as an unconvertible date cell.
    ''' </summary>
    Public Function CreaTablaFisica(ByVal xDT As DataTable, ByVal xNT As String, Optional ByVal xBD As String = "dticomun.", Optional ByVal nModo As Integer = 0) As Boolean
        Dim xConsulta As String
        Dim i, j As Integer
        Dim NT As String = ""
        Dim MT As String = ""

        If nModo < 2 Then
            NT = " TEMPORARY "
        Else
            NT = " "
        End If

        If nModo = 0 Or nModo = 2 Then
            MT = " ENGINE=HEAP "
        Else
            MT = " ENGINE=MEMORY "
        End If

        Try

            ESql("DROP TABLE IF EXISTS " & xBD & xNT)

            xConsulta = "CREATE" & NT & "TABLE " & xBD & xNT & " ( "

            ' Each .NET type maps to a fixed column type with a NOT NULL default. Any unlisted
            ' type, such as Single or Byte, becomes varchar(250).
            For i = 0 To xDT.Columns.Count - 1
                Select Case xDT.Columns.Item(i).DataType.ToString
                    Case "System.Boolean"
                        xConsulta &= xDT.Columns.Item(i).ColumnName & " tinyint(1) NOT NULL DEFAULT '0',"
                    Case "System.String"
                        xConsulta &= xDT.Columns.Item(i).ColumnName & " varchar(250) NOT NULL DEFAULT '',"
                    Case "System.DateTime", "MySql.Data.Types.MySqlDateTime"
                        xConsulta &= xDT.Columns.Item(i).ColumnName & " datetime  NOT NULL DEFAULT '1980-01-01 00:00:00',"
                    Case "System.Date", "MySql.Data.Types.MySqlDateTime"
                        xConsulta &= xDT.Columns.Item(i).ColumnName & " datetime  NOT NULL DEFAULT '1980-01-01 00:00:00',"
                    Case "System.Double", "System.Decimal"
                        xConsulta &= xDT.Columns.Item(i).ColumnName & " double(16,8) NOT NULL DEFAULT '0.00000000',"
                    Case "System.Int16", "System.Int32", "System.Int64"
                        xConsulta &= xDT.Columns.Item(i).ColumnName & " int(11) NOT NULL DEFAULT '0',"
                    Case Else
                        xConsulta &= xDT.Columns.Item(i).ColumnName & " varchar(250) NOT NULL DEFAULT '',"
                End Select
            Next
            ' Substring drops the trailing comma left by the last column before the list is closed
            ' and the engine clause appended.
            ESql(xConsulta.Substring(0, xConsulta.Length - 1) & ")" & MT)


            ' One INSERT ... SELECT is sent per row with every value quoted. A row (True, 2.5,
            ' "ab") becomes SELECT '1','2.5' ,'ab'.
            For j = 0 To xDT.Rows.Count - 1
                xConsulta = "INSERT INTO " & xBD & xNT & " SELECT "
                For i = 0 To xDT.Columns.Count - 1
                    Select Case xDT.Columns.Item(i).DataType.ToString
                        Case "System.Boolean"
                            xConsulta &= "'" & Convert.ToInt32(xDT.Rows(j).Item(i)) & "',"
                        Case "System.DateTime", "MySql.Data.Types.MySqlDateTime"
                            xConsulta &= "'" & Convert.ToDateTime(xDT.Rows(j).Item(i).ToString).ToString("yyyy-MM-dd HH:mm:ss") & "',"
                        Case "System.Date", "MySql.Data.Types.MySqlDateTime"
                            xConsulta &= "'" & Convert.ToDateTime(xDT.Rows(j).Item(i).ToString).ToString("yyyy-MM-dd") & "',"
                        Case "System.Double", "System.Decimal"
                            ' Replacing the comma makes a decimal written under a comma-decimal
                            ' culture, such as "2,5", arrive as "2.5".
                            xConsulta &= "'" & xDT.Rows(j).Item(i).ToString.ToString.Replace(",", ".") & "' ,"
                        Case Else
                            xConsulta &= "'" & MySqlHelper.EscapeString(xDT.Rows(j).Item(i).ToString) & "',"
                    End Select
                Next
                ESql(xConsulta.Substring(0, xConsulta.Length - 1))
            Next
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns True only when it actually had to start the service, after blocking with no timeout
    ''' until the status is Running. A running service, a missing controller or any error gives
    ''' False.
    ''' </summary>
    Function levantarServicio() As Boolean
        Try
            If SrvCtrl IsNot Nothing Then
                If SrvCtrl.Status <> ServiceControllerStatus.Running Then
                    SrvCtrl.Start()
                    SrvCtrl.WaitForStatus(ServiceControllerStatus.Running)
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Mirror of levantarServicio: True only when a stop was requested and completed. False when
    ''' the service is already stopped, no controller is set, or an error occurs.
    ''' </summary>
    Function bajarServicio() As Boolean

        Try
            If SrvCtrl IsNot Nothing Then
                If SrvCtrl.Status <> ServiceControllerStatus.Stopped Then
                    SrvCtrl.Stop()
                    SrvCtrl.WaitForStatus(ServiceControllerStatus.Stopped)
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            Return False
        End Try

    End Function


#Region "ImageFile"

    ''' <summary>
    ''' Wraps the ordered chunk rows of one stored file, bytes in the registro column, and writes
    ''' them to a new file, into a folder, to a memory stream or as an Image, raising its own
    ''' progress events. fallo starts True and is cleared only when the constructor gets at least
    ''' one row. The To methods return fallo, so False means success.
    ''' </summary>
    Class MyFilePath

        Private Blobls As System.Data.DataTable
        Private Arch As System.Data.DataTable
        Private fallo As Boolean = True
        Private Nombre_fich As String = ""
        Private tamano As Double = -1
        Private oid_file As Long = 0


        ''' <summary>
        ''' Raised by ToImg, ToStream and GuardarEn. They are separate from MyDVR's events of the
        ''' same names, so handlers must be attached to the MyFilePath instance.
        ''' </summary>
        Event Progress(ByVal e As tEventoProgress)
        Event initProgress(ByVal e As tEventoProgress)
        Event finProgress(ByVal e As tEventoProgress)
        Event ErrorProgress(ByVal file As String, ByVal oid As Long, ByVal msn As String)

        Public Structure tEventoProgress
            Public oid_file As Long
            Public nombre_fichero As String
            Public descripcion As String
            Public bytesTotal As Long
            Public bytesAct As Long
        End Structure

        ''' <summary>
        ''' Keeps the chunk table and clears fallo when it has at least one row. An empty table
        ''' leaves fallo True, and a Nothing table throws on Rows, which the Catch also turns into
        ''' fallo True. Name, size and oid are set afterwards through the properties, as getFile and
        ''' getFileArt do.
        ''' </summary>
        Sub New(ByRef dtBlobs As System.Data.DataTable, ByRef dvr As MyDVR)
            Try
                If dtBlobs.Rows.Count > 0 Then
                    Blobls = dtBlobs
                    If TypeOf (Arch) Is DataTable Then
                        Nombre_fich = Blobls.Rows(0)("nombre")
                        tamano = Blobls.Rows(0)("tamano")
                        oid_file = Blobls.Rows(0)("oid_file")
                    End If
                    fallo = False
                End If
            Catch ex As Exception
                fallo = True
            End Try
        End Sub

        ''' <summary>
        ''' Writes the chunks to the exact path given and returns fallo, so False means written. An
        ''' existing file is never overwritten: it sets fallo True, which also makes every later
        ''' call on this object fail.
        ''' </summary>
        Function ToFilePath(ByVal ruta As String) As Boolean

            If fallo = False Then
                If Not IO.File.Exists(ruta) Then
                    GuardarEn(ruta)
                Else
                    fallo = True
                End If
            End If
            Return fallo

        End Function

        ''' <summary>
        ''' Writes into folder ruta under the stored file name, adding a trailing backslash when
        ''' missing, so "C:\out" plus "a.pdf" gives "C:\out\a.pdf". If that file already exists,
        ''' nothing is written and the result stays False. ruta must not be empty, because
        ''' Substring(-1) throws.
        ''' </summary>
        Function ToPath(ByVal ruta As String) As Boolean
            Dim PathCompleto As String = ""

            If TypeOf (Arch) Is DataTable Then
                fallo = True
            End If

            If fallo = False Then

                If ruta.Substring(ruta.Length - 1) <> "\" Then ruta &= "\"

                PathCompleto = ruta & Nombre_fich

                If Not IO.File.Exists(PathCompleto) Then GuardarEn(PathCompleto)
            End If

            Return fallo
        End Function

        ''' <summary>
        ''' Concatenates every chunk in row order into a memory stream and decodes it with
        ''' Image.FromStream. GDI+ needs that stream for the image's lifetime, so it is not closed
        ''' here; only the local reference is dropped. Returns Nothing when fallo is set or decoding
        ''' fails, and a failed decode also raises ErrorProgress and sets fallo.
        ''' </summary>
        Function ToImg() As Image
            Dim registro() As Byte
            Dim Strm As IO.Stream = New MemoryStream
            Dim evt As tEventoProgress
            Dim i As Integer

            Try

                evt.nombre_fichero = Nombre_fich
                evt.bytesAct = 0
                evt.bytesTotal = tamano
                evt.descripcion = "Inicio del proceso"
                evt.oid_file = oid_file

                RaiseEvent initProgress(evt)

                ToImg = Nothing

                If fallo = False Then

                    For i = 0 To Blobls.Rows.Count - 1
                        registro = Blobls.Rows(i).Item("registro")
                        Strm.Write(registro, 0, registro.Length)
                        ' bytesAct carries the length of the chunk just written minus one, not a
                        ' running total, so a full chunk reports 8190.
                        evt.bytesAct = (registro.Length) - 1
                        evt.descripcion = "Guardando en disco"
                        RaiseEvent Progress(evt)
                    Next

                    ' Rewinding is required because FromStream reads from the current position,
                    ' which is at the end after the writes.
                    Strm.Position = 0
                    ToImg = Image.FromStream(Strm)

                End If

                evt.bytesAct = tamano
                evt.descripcion = "Fin del proceso"
                RaiseEvent finProgress(evt)

                Return ToImg

            Catch ex As Exception
                fallo = True
                RaiseEvent ErrorProgress(Nombre_fich, oid_file, ex.Message)
                ToImg = Nothing
            Finally
                Strm = Nothing
            End Try

        End Function
        ''' <summary>
        ''' Same assembly as ToImg, but it returns the raw stream rewound to position 0. When fallo
        ''' is already set it returns an empty stream rather than Nothing; only an exception gives
        ''' Nothing. The caller owns the stream.
        ''' </summary>
        Function ToStream() As System.IO.Stream
            Dim registro() As Byte
            Dim Strm As IO.Stream = New MemoryStream
            Dim evt As tEventoProgress
            Dim i As Integer

            Try

                evt.nombre_fichero = Nombre_fich
                evt.bytesAct = 0
                evt.bytesTotal = tamano
                evt.descripcion = "Inicio del proceso"
                evt.oid_file = oid_file

                RaiseEvent initProgress(evt)

                If fallo = False Then

                    For i = 0 To Blobls.Rows.Count - 1
                        registro = Blobls.Rows(i).Item("registro")
                        Strm.Write(registro, 0, registro.Length)
                        evt.bytesAct = (registro.Length) - 1
                        evt.descripcion = "Guardando en disco"
                        RaiseEvent Progress(evt)
                    Next
                End If

                evt.bytesAct = tamano
                evt.descripcion = "Fin del proceso"
                RaiseEvent finProgress(evt)

                Strm.Position = 0
                Return Strm

            Catch ex As Exception
                fallo = True
                RaiseEvent ErrorProgress(Nombre_fich, oid_file, ex.Message)
                ToStream = Nothing
            Finally
                Strm = Nothing
            End Try

        End Function
        ''' <summary>
        ''' Streams each chunk to disk through a BinaryWriter. FileMode.CreateNew throws when the
        ''' file exists, and the Catch turns that into fallo True plus ErrorProgress. With YaExiste,
        ''' the existing file is opened and written from its start.
        ''' </summary>
        Private Sub GuardarEn(ByVal p As String, Optional ByVal YaExiste As Boolean = False)
            Dim registro() As Byte
            Dim evt As tEventoProgress

            Try


                evt.nombre_fichero = Nombre_fich
                evt.bytesAct = 0
                evt.bytesTotal = tamano
                evt.descripcion = "Inicio del proceso"
                evt.oid_file = oid_file

                Dim fs As IO.FileStream
                If YaExiste Then
                    fs = New IO.FileStream(p, IO.FileMode.Open)
                Else
                    fs = New IO.FileStream(p, IO.FileMode.CreateNew)
                End If
                Dim bw As New IO.BinaryWriter(fs)
                Dim i As Integer

                ' A Nothing chunk table marks failure, but the empty file is still closed and
                ' finProgress still raised.
                If TypeOf (Blobls) Is DataTable Then
                    For i = 0 To Blobls.Rows.Count - 1
                        registro = Blobls.Rows(i).Item("registro")
                        bw.Write(registro)
                        evt.bytesAct = (registro.Length) - 1
                        evt.descripcion = "Guardando en disco"
                        RaiseEvent Progress(evt)
                    Next
                Else
                    fallo = True
                End If

                bw.Close()
                fs.Close()

                evt.bytesAct = tamano
                evt.descripcion = "Fin del proceso"
                RaiseEvent finProgress(evt)

            Catch ex As Exception
                fallo = True
                RaiseEvent ErrorProgress(Nombre_fich, oid_file, ex.Message)
            End Try

        End Sub

        Public Property NombreFichero() As String
            Get
                Return Nombre_fich
            End Get
            Set(ByVal value As String)
                Nombre_fich = value
            End Set
        End Property

        Public Property TamanoFichero() As Long
            Get
                Return tamano
            End Get
            Set(ByVal value As Long)
                tamano = value
            End Set
        End Property
        Public Property OidFile() As Long
            Get
                Return oid_file
            End Get
            Set(ByVal value As Long)
                oid_file = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Builds a MyFilePath from the chunks of oid_file in agente.partesdb, ordered by pos, then
    ''' copies name and size from its agente.archivosdb row. Without that row the name stays "" and
    ''' the size -1. The oid is set in every case.
    ''' </summary>
    Public Function getFile(ByVal oid_file As Long) As MyFilePath
        Dim adt, partes As DataTable
        Dim file As MyFilePath

        ' Recuperamos las partes del blob
        partes = LDT("SELECT * FROM agente.partesdb WHERE oid_file = '" & oid_file & "' order by pos")

        file = New MyFilePath(partes, Me)

        ' Obtenemos el nomrbe del fichero y su tamaño
        adt = LDT("SELECT * FROM agente.archivosdb WHERE oid_file = '" & oid_file & "' limit 0,1")

        If Not (adt Is Nothing) = True AndAlso adt.Rows.Count = 1 Then
            file.NombreFichero = adt.Rows(0).Item("nombre").ToString
            file.TamanoFichero = adt.Rows(0).Item("tamano").ToString
        End If

        file.OidFile = oid_file

        Return file

    End Function

    ''' <summary>
    ''' Removes the chunks, then the catalogue row. Both go through ESql, so failures are only
    ''' logged. The upload methods call it to undo a partial upload.
    ''' </summary>
    Public Sub delFile(ByVal oid As Long)
        ' Eliminamos el contenido del fichero
        ESql("DELETE FROM agente.partesdb WHERE oid_file = '" & oid & "'")
        ESql("DELETE FROM agente.archivosdb WHERE oid_file = '" & oid & "'")
    End Sub

    ''' <summary>
    ''' Rebuilds the file bytes from its chunks ordered by pos. The first chunk becomes the buffer
    ''' and each later one is appended after a resize, so chunks of 8191, 8191 and 100 bytes give a
    ''' 16482-byte stream. Returns Nothing when there are no chunks.
    ''' </summary>
    Function GetOfOIDToStream(ByVal xOid As Long) As Stream

        GetOfOIDToStream = Nothing
        Dim xDataTable As DataTable

        xDataTable = LDT("SELECT * FROM agente.partesdb WHERE oid_file = '" & xOid & "' Order by pos")

        If Not (xDataTable Is Nothing) = True And xDataTable.Rows.Count > 0 Then

            Dim backbuf() As Byte
            Dim registro() As Byte
            ReDim backbuf(8191)
            Dim i As Long = 0
            Dim Strm As IO.Stream

            backbuf = xDataTable.Rows(0).Item("registro")

            For Each datRow As DataRow In xDataTable.Rows

                If i <> 0 Then
                    registro = datRow.Item("registro")
                    Array.Resize(Of Byte)(backbuf, backbuf.Length + registro.Length)
                    ' The target offset is the old length, computed after the resize as the new
                    ' length minus the chunk length.
                    Array.ConstrainedCopy(registro, 0, backbuf, backbuf.Length - registro.Length, registro.Length)
                End If
                i += 1
            Next

            Strm = New IO.MemoryStream(backbuf)

            GetOfOIDToStream = Strm

        End If


    End Function

    ''' <summary>
    ''' Same reassembly as GetOfOIDToStream, then decodes with Bitmap.FromStream without embedded
    ''' colour management and without validating image data. The memory stream stays open, as GDI+
    ''' needs it for the bitmap's lifetime.
    ''' </summary>
    Function GetFileOfOIDToImage(ByVal xOid As Long) As Image

        GetFileOfOIDToImage = Nothing
        Dim xDataTable As DataTable

        xDataTable = LDT("SELECT * FROM agente.partesdb WHERE oid_file = '" & xOid & "' Order by pos")

        If xDataTable Is Nothing = False AndAlso xDataTable.Rows.Count > 0 Then

            Dim backbuf() As Byte
            Dim registro() As Byte
            ReDim backbuf(8191)
            Dim i As Long = 0
            Dim Strm As IO.Stream

            backbuf = xDataTable.Rows(0).Item("registro")

            For Each datRow As DataRow In xDataTable.Rows

                If i <> 0 Then
                    registro = datRow.Item("registro")
                    Array.Resize(Of Byte)(backbuf, backbuf.Length + registro.Length)
                    Array.ConstrainedCopy(registro, 0, backbuf, backbuf.Length - registro.Length, registro.Length)
                End If
                i += 1
            Next
            Strm = New IO.MemoryStream(backbuf)

            GetFileOfOIDToImage = Bitmap.FromStream(Strm, False, False)

        End If


    End Function


    ''' <summary>
    ''' Uploads a stream as numbered chunks of up to 8191 bytes into agente.partesdb under a new id
    ''' from ObtenerOid. It then catalogues the file in agente.archivosdb with name, optional type,
    ''' time and bytes sent, and returns the id. The stream must start at position 0, since the last
    ''' chunk size is Length minus bytes read. Any exception after the id was taken deletes what was
    ''' written, raises ErrorProgress and returns 0.
    ''' </summary>
    Function addFile(ByVal Strm As System.IO.Stream, ByVal NombreArchivo As String, Optional ByRef TipoFich As String = "") As Long
        Dim oid As Integer = 0
        Dim xAlFCom() As Byte
        Dim cmd As MySqlCommand = New MySqlCommand
        Dim evt As tEventoProgress
        Dim bytesTotal As Long

        Dim tam As Integer = 8191
        Dim ContDoc As Integer = 1
        Dim Leer As Long = tam
        Dim Suma As Long = 0
        Dim bRet As Boolean = True

        Try
            'Leer el nuevo tamano del archivo
            bytesTotal = Strm.Length()
            'Creamos un oid para el archivo
            oid = ObtenerOid()

            cmd.Connection = ObjConeMySql

            evt.descripcion = "Inicio del proceso"
            evt.nombre_fichero = NombreArchivo
            evt.oidfile = oid
            evt.bytesTotal = bytesTotal
            evt.bytesAct = 0
            RaiseEvent initProgress(evt)

            ' Vamos añadiendo el blob
            While bRet = True
                ' Trace for 20000 bytes: two chunks of 8191 leave 3618, and since 3618 minus 8191
                ' is negative, Leer becomes 20000 minus 16382, which is 3618. An empty stream
                ' gives Leer 0 and a single empty chunk.
                If ((bytesTotal - Leer) < 0) Then
                    Leer = Strm.Length - Suma
                End If

                ReDim xAlFCom((Leer) - 1)
                Strm.Read(xAlFCom, 0, Leer)

                cmd.Parameters.Clear()
                cmd.CommandText = "INSERT INTO agente.partesdb (oid_file,pos,registro) values (?oid_file,?pos,?registro)"
                cmd.Parameters.Add("?oid_file", MySqlDbType.Int64).Value = oid
                cmd.Parameters.Add("?pos", MySqlDbType.Int64).Value = ContDoc
                cmd.Parameters.Add("?registro", MySqlDbType.Blob)
                cmd.Parameters("?registro").Direction = ParameterDirection.Input
                cmd.Parameters("?registro").Value = xAlFCom
                cmd.ExecuteNonQuery()

                ' Checked before bytesTotal is reduced, so the loop stops once this chunk has
                ' covered the remainder.
                If (bytesTotal - Leer) <= 0 Then
                    bRet = False
                End If

                bytesTotal = bytesTotal - Leer
                Suma = Suma + Leer
                ContDoc = ContDoc + 1

                evt.descripcion = "Transfiriendo"
                evt.bytesTotal = bytesTotal
                evt.bytesAct = Suma
                RaiseEvent Progress(evt)
            End While

            Strm.Close()

            ' Creamos una entrada en la tabla de ficheros
            cmd.Parameters.Clear()
            Dim SQL As String

            SQL = "INSERT INTO agente.archivosdb SET "
            SQL = SQL & " oid_file = '" & oid & "',"
            If TipoFich <> "" Then
                SQL = SQL & " tipo = '" & MySqlHelper.EscapeString(TipoFich) & "',"
            End If
            SQL = SQL & " nombre = '" & MySqlHelper.EscapeString(NombreArchivo) & "',"
            SQL = SQL & " fecha = '" & Format(Now, "yyyy-MM-d HH:mm:ss") & "',"
            SQL = SQL & " tamano = '" & Suma & "'"
            cmd.CommandText = SQL
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            evt.descripcion = "Finaliza proceso"
            evt.bytesTotal = bytesTotal
            evt.bytesAct = bytesTotal
            RaiseEvent finProgress(evt)

            addFile = oid

        Catch ex As Exception

            ' oid is still 0 when the failure came before or inside ObtenerOid; then there is
            ' nothing to delete and no event is raised.
            If oid > 0 Then
                delFile(oid)
                RaiseEvent ErrorProgress(NombreArchivo, oid, ex.Message)
                oid = 0
            End If

        Finally

            cmd = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Same chunked upload for a file on disk; a missing path returns 0 without raising any event.
    ''' The catalogue row stores the file name without its folder and the size reported by FileInfo.
    ''' </summary>
    Function addFile(ByVal path As String, Optional ByRef TipoFich As String = "") As Long
        Dim oid As Integer = 0
        Dim xAlFCom() As Byte
        Dim f As System.IO.FileStream
        Dim cmd As MySqlCommand = New MySqlCommand
        Dim evt As tEventoProgress
        Dim bytesTotal As Long

        Dim tam As Integer = 8191
        Dim ContDoc As Integer = 1
        Dim Leer As Long = tam
        Dim Suma As Long = 0
        Dim bRet As Boolean = True

        Try
            If IO.File.Exists(path) Then

                f = New System.IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
                'Leer el nuevo tamano del archivo
                bytesTotal = f.Length()
                'Creamos un oid para el archivo
                oid = ObtenerOid()

                cmd.Connection = ObjConeMySql

                evt.descripcion = "Inicio del proceso"
                evt.nombre_fichero = IO.Path.GetFileName(path)
                evt.oidfile = oid
                evt.bytesTotal = bytesTotal
                evt.bytesAct = 0
                RaiseEvent initProgress(evt)

                ' Vamos añadiendo el blob
                While bRet = True
                    If ((bytesTotal - Leer) < 0) Then
                        Leer = f.Length - Suma
                    End If

                    ReDim xAlFCom((Leer) - 1)
                    f.Read(xAlFCom, 0, Leer)

                    cmd.Parameters.Clear()
                    cmd.CommandText = "INSERT INTO agente.partesdb (oid_file,pos,registro) values (?oid_file,?pos,?registro)"
                    cmd.Parameters.Add("?oid_file", MySqlDbType.Int64).Value = oid
                    cmd.Parameters.Add("?pos", MySqlDbType.Int64).Value = ContDoc
                    cmd.Parameters.Add("?registro", MySqlDbType.Blob)
                    cmd.Parameters("?registro").Direction = ParameterDirection.Input
                    cmd.Parameters("?registro").Value = xAlFCom
                    cmd.ExecuteNonQuery()

                    If (bytesTotal - Leer) <= 0 Then
                        bRet = False
                    End If

                    bytesTotal = bytesTotal - Leer
                    Suma = Suma + Leer
                    ContDoc = ContDoc + 1

                    evt.descripcion = "Transfiriendo"
                    evt.bytesTotal = bytesTotal
                    evt.bytesAct = Suma
                    RaiseEvent Progress(evt)
                End While

                f.Close()
                Dim InfoF As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(path)

                ' Creamos una entrada en la tabla de ficheros
                cmd.Parameters.Clear()
                Dim SQL As String

                SQL = "INSERT INTO agente.archivosdb SET "
                SQL = SQL & " oid_file = '" & oid & "',"
                If TipoFich <> "" Then
                    SQL = SQL & " tipo = '" & MySqlHelper.EscapeString(TipoFich) & "',"
                End If
                SQL = SQL & " nombre = '" & MySqlHelper.EscapeString(InfoF.Name) & "',"
                SQL = SQL & " fecha = '" & Format(Now, "yyyy-MM-d HH:mm:ss") & "',"
                SQL = SQL & " tamano = '" & InfoF.Length & "'"
                cmd.CommandText = SQL
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                evt.descripcion = "Finaliza proceso"
                evt.bytesTotal = bytesTotal
                evt.bytesAct = bytesTotal
                RaiseEvent finProgress(evt)
            End If

            addFile = oid

        Catch ex As Exception

            If oid > 0 Then
                delFile(oid)
                RaiseEvent ErrorProgress(IO.Path.GetFileName(path), oid, ex.Message)
                oid = 0
            End If

        Finally

            cmd = Nothing
            f = Nothing

        End Try

    End Function

#End Region


#Region "Articulos Bitmaps"

    ''' <summary>
    ''' Builds a MyFilePath for an article picture. Chunks come from agente.partesdb under
    ''' oid_bitmap, and the name is the referencia of the matching svartbmp row in the company
    ''' schema, so aLoadObjDB must have set aDB.Proyecto. The size is forced to 0.
    ''' </summary>
    Function getFileArt(ByVal oid_art As Long, ByVal oid_bitmap As Long) As MyFilePath
        Dim adt, partes As DataTable
        Dim file As MyFilePath

        ' Recuperamos las partes del blob
        partes = LDT("SELECT * FROM agente.partesdb WHERE oid_file = '" & oid_bitmap & "' order by pos")

        file = New MyFilePath(partes, Me)

        ' Obtenemos el nomrbe del fichero
        adt = LDT("SELECT * FROM " & aDB.Proyecto & "svartbmp WHERE oid_bitmap = '" & oid_bitmap & "' AND oid_art='" & oid_art & "' limit 0,1")

        If Not (adt Is Nothing) = True And adt.Rows.Count = 1 Then
            file.NombreFichero = adt.Rows(0).Item("referencia").ToString
        End If

        file.OidFile = oid_bitmap
        file.TamanoFichero = 0
        Return file

    End Function

    ''' <summary>
    ''' The optional -1 values are part of the WHERE clause, so a call without oid_concefac and
    ''' oid_formafac only removes link rows storing -1 there. The chunks are deleted either way.
    ''' </summary>
    Public Sub delFileArt(ByVal oid_bitmap As Integer, ByVal oid_art As Integer, Optional ByVal oid_concefac As Integer = -1, Optional ByVal oid_formafac As Integer = -1)
        ' Eliminamos el contenido del fichero
        ESql("DELETE FROM agente.partesdb WHERE oid_file = '" & oid_bitmap & "'")
        ESql("DELETE FROM " & aDB.Proyecto & "svartbmp WHERE oid_bitmap = '" & oid_bitmap & "' AND oid_art = '" & oid_art & "' AND oid_formafac = '" & oid_formafac & "' AND oid_concefac = '" & oid_concefac & "'")
    End Sub

    ''' <summary>
    ''' Uploads a picture file in the same 8191-byte chunks, then links it to the article with a row
    ''' in the company svartbmp table holding the form and concept ids and the file name as
    ''' referencia. No archivosdb row is written. The link is the last insert, so an error before it
    ''' leaves no link row once delFile has removed the chunks.
    ''' </summary>
    Function addFileArt(ByVal path As String, ByVal oid_art As Integer, ByVal oid_ff As Integer, ByVal oid_cf As Integer) As Long
        Dim oid As Integer = 0
        Dim xAlFCom() As Byte
        Dim f As System.IO.FileStream
        Dim cmd As MySqlCommand = New MySqlCommand
        Dim evt As tEventoProgress
        Dim bytesTotal As Long

        Dim tam As Integer = 8191
        Dim ContDoc As Integer = 1
        Dim Leer As Long = tam
        Dim Suma As Long = 0
        Dim bRet As Boolean = True

        Try
            If IO.File.Exists(path) Then

                f = New System.IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
                'Leer el nuevo tamano del archivo
                bytesTotal = f.Length()
                'Creamos un oid para el archivo
                oid = ObtenerOid()

                cmd.Connection = ObjConeMySql

                evt.descripcion = "Inicio del proceso"
                evt.nombre_fichero = IO.Path.GetFileName(path)
                evt.oidfile = oid
                evt.bytesTotal = bytesTotal
                evt.bytesAct = 0
                RaiseEvent initProgress(evt)

                ' Vamos añadiendo el blob
                While bRet = True
                    If ((bytesTotal - Leer) < 0) Then
                        Leer = f.Length - Suma
                    End If

                    ReDim xAlFCom((Leer) - 1)
                    f.Read(xAlFCom, 0, Leer)

                    cmd.Parameters.Clear()
                    cmd.CommandText = "INSERT INTO agente.partesdb (oid_file,pos,registro) values (?oid_file,?pos,?registro)"
                    cmd.Parameters.Add("?oid_file", MySqlDbType.Int64).Value = oid
                    cmd.Parameters.Add("?pos", MySqlDbType.Int64).Value = ContDoc
                    cmd.Parameters.Add("?registro", MySqlDbType.Blob)
                    cmd.Parameters("?registro").Direction = ParameterDirection.Input
                    cmd.Parameters("?registro").Value = xAlFCom
                    cmd.ExecuteNonQuery()

                    If (bytesTotal - Leer) <= 0 Then
                        bRet = False
                    End If

                    bytesTotal = bytesTotal - Leer
                    Suma = Suma + Leer
                    ContDoc = ContDoc + 1

                    evt.descripcion = "Transfiriendo"
                    evt.bytesTotal = bytesTotal
                    evt.bytesAct = Suma
                    RaiseEvent Progress(evt)
                End While

                f.Close()

                Dim InfoF As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(path)

                ' Creamos una entrada en la tabla de ficheros
                cmd.Parameters.Clear()
                Dim SQL As String

                SQL = "INSERT INTO " & aDB.Proyecto & "svartbmp SET "
                SQL = SQL & " oid_art = '" & oid_art & "',"
                SQL = SQL & " oid_formafac = '" & oid_ff & "',"
                SQL = SQL & " oid_concefac = '" & oid_cf & "',"
                SQL = SQL & " oid_bitmap = '" & oid & "',"
                SQL = SQL & " referencia = '" & MySqlHelper.EscapeString(InfoF.Name) & "' "
                cmd.CommandText = SQL
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                evt.descripcion = "Finaliza proceso"
                evt.bytesTotal = bytesTotal
                evt.bytesAct = bytesTotal
                RaiseEvent finProgress(evt)
            End If

            addFileArt = oid

        Catch ex As Exception

            If oid > 0 Then
                delFile(oid)
                RaiseEvent ErrorProgress(IO.Path.GetFileName(path), oid, ex.Message)
                oid = 0
            End If

        Finally

            cmd = Nothing
            f = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Same upload for an in-memory image, first encoded as JPEG into a memory stream and rewound,
    ''' so the stored bytes are JPEG whatever the source format. Referencia is stored as given.
    ''' </summary>
    Function addFileArt(ByVal image As Image, ByVal Referencia As String, ByVal oid_art As Integer, ByVal oid_ff As Integer, ByVal oid_cf As Integer) As Long
        Dim oid As Integer = 0
        Dim xAlFCom() As Byte
        Dim cmd As MySqlCommand = New MySqlCommand
        Dim evt As tEventoProgress
        Dim bytesTotal As Long

        Dim tam As Integer = 8191
        Dim ContDoc As Integer = 1
        Dim Leer As Long = tam
        Dim Suma As Long = 0
        Dim bRet As Boolean = True

        Dim Stream As IO.Stream = New System.IO.MemoryStream
        Dim aFormat As Imaging.ImageFormat = Imaging.ImageFormat.Jpeg

        Try

            image.Save(Stream, aFormat)
            Stream.Position = 0

            'Leer el nuevo tamano del archivo
            bytesTotal = Stream.Length()
            'Creamos un oid para el archivo
            oid = ObtenerOid()

            cmd.Connection = ObjConeMySql

            evt.descripcion = "Inicio del proceso"
            evt.nombre_fichero = Referencia
            evt.oidfile = oid
            evt.bytesTotal = bytesTotal
            evt.bytesAct = 0
            RaiseEvent initProgress(evt)

            ' Vamos añadiendo el blob
            While bRet = True
                If ((bytesTotal - Leer) < 0) Then
                    Leer = Stream.Length - Suma
                End If

                ReDim xAlFCom((Leer) - 1)
                Stream.Read(xAlFCom, 0, Leer)

                cmd.Parameters.Clear()
                cmd.CommandText = "INSERT INTO agente.partesdb (oid_file,pos,registro) values (?oid_file,?pos,?registro)"
                cmd.Parameters.Add("?oid_file", MySqlDbType.Int64).Value = oid
                cmd.Parameters.Add("?pos", MySqlDbType.Int64).Value = ContDoc
                cmd.Parameters.Add("?registro", MySqlDbType.Blob)
                cmd.Parameters("?registro").Direction = ParameterDirection.Input
                cmd.Parameters("?registro").Value = xAlFCom
                cmd.ExecuteNonQuery()

                If (bytesTotal - Leer) <= 0 Then
                    bRet = False
                End If

                bytesTotal = bytesTotal - Leer
                Suma = Suma + Leer
                ContDoc = ContDoc + 1

                evt.descripcion = "Transfiriendo"
                evt.bytesTotal = bytesTotal
                evt.bytesAct = Suma
                RaiseEvent Progress(evt)
            End While

            Stream.Close()

            ' Creamos una entrada en la tabla de ficheros
            cmd.Parameters.Clear()
            Dim SQL As String

            SQL = "INSERT INTO " & aDB.Proyecto & "svartbmp SET "
            SQL = SQL & " oid_art = '" & oid_art & "',"
            SQL = SQL & " oid_formafac = '" & oid_ff & "',"
            SQL = SQL & " oid_concefac = '" & oid_cf & "',"
            SQL = SQL & " oid_bitmap = '" & oid & "',"
            SQL = SQL & " referencia = '" & MySqlHelper.EscapeString(Referencia) & "' "
            cmd.CommandText = SQL
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            evt.descripcion = "Finaliza proceso"
            evt.bytesTotal = bytesTotal
            evt.bytesAct = bytesTotal
            RaiseEvent finProgress(evt)

            addFileArt = oid

        Catch ex As Exception

            If oid > 0 Then
                delFile(oid)
                RaiseEvent ErrorProgress(Referencia, oid, ex.Message)
                oid = 0
            End If

        Finally

            cmd = Nothing
            Stream = Nothing

        End Try

    End Function

#End Region

#Region "Verificacion"

    ''' <summary>
    ''' Clears estado in the company's sysactualizastock for every row whose id_conexion is not a
    ''' thread currently using dticomun as its default schema. xEmpr is a schema prefix ending in a
    ''' dot, as in aDB.Proyecto. The work runs under a write lock that Finally releases.
    ''' </summary>
    Sub CtrlSysActualizastock(ByVal xEmpr As String)
        Dim bCierro As Boolean
        Dim i As Integer
        ' The array starts with one element, 0, and matching thread ids are appended after it.
        ' With threads 14 and 22 on dticomun it ends as {0, 14, 22}, and a row with id_conexion 30
        ' gets an empty estado.
        Dim IdConexiones(0) As Integer
        Dim Temp, DT As DataTable
        Dim Fila, FilaT As DataRow

        Temp = LDT("SHOW PROCESSLIST")

        Try
            For Each Fila In Temp.Rows
                If Fila.Item("db").ToString.Trim.ToUpper = "DTICOMUN" Then
                    ReDim Preserve IdConexiones(IdConexiones.Length)
                    IdConexiones(IdConexiones.Length - 1) = Fila.Item(0).ToString
                End If
            Next

            ESql("LOCK TABLES " & xEmpr & "sysactualizastock WRITE")
            DT = LDT("SELECT * FROM " & xEmpr & "sysactualizastock ")
            For Each FilaT In DT.Rows
                bCierro = False
                For i = 0 To IdConexiones.Length - 1
                    If FilaT.Item("id_conexion").ToString = IdConexiones(i) Then
                        bCierro = True
                    End If
                Next
                If bCierro = False Then
                    ESql("UPDATE " & xEmpr & "sysactualizastock SET estado= '' WHERE id_conexion=" & FilaT.Item("id_conexion"))
                End If
            Next
        Catch ex As Exception

        Finally
            ESql("UNLOCK TABLES")
            DT = Nothing
            Temp = Nothing
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Both overloads wrap the value in MySqlDateTime and return it typed as Object, because no
    ''' return type is declared.
    ''' </summary>
    Public Function DateMysql(ByVal dt As DateTime)
        Return New MySql.Data.Types.MySqlDateTime(dt)
    End Function

    Public Function DateMysql(ByVal s As String)
        Return New MySql.Data.Types.MySqlDateTime(s)
    End Function

    ''' <summary>
    ''' Supplies the suffix from which the per-PC keys in usuarios.syscnfuser are built.
    ''' </summary>
    Function ObteneNNPCandTS() As String
        Return aMyTServer.aObteneNNPCandTS()
    End Function

    ''' <summary>
    ''' Asks the server for UUID() and returns it without hyphens, 32 hexadecimal characters. If the
    ''' query gives no single row or throws, the next number from ObtenerOid is returned as text
    ''' instead, so callers must accept either form.
    ''' </summary>
    Public Function AsignarUUID() As String

        Dim aDatatable As DataTable
        AsignarUUID = ""
        Try
            aDatatable = LDT("SELECT UUID() as iUU")
            If aDatatable Is Nothing = False And aDatatable.Rows.Count = 1 Then
                AsignarUUID = aDatatable.Rows(0).Item("iUU").ToString
            Else
                AsignarUUID = ObtenerOid().ToString
            End If
        Catch ex As Exception
            AsignarUUID = ObtenerOid().ToString 'Version Anteriores...
        Finally
            aDatatable = Nothing
        End Try

        Return AsignarUUID.Replace("-", "")

    End Function

    Public Function ReadTxt(ByVal xTexto As String) As String
        xTexto = DesEncripta(xTexto)
        Return xTexto
    End Function

    Public Function WriteTxt(ByVal xTexto As String) As String
        xTexto = Encripta(xTexto)
        Return xTexto
    End Function

    ''' <summary>
    ''' Shifts each character code up by 5, so "abc" becomes "fgh". Convert.ToChar throws if the
    ''' shifted code leaves the Char range.
    ''' </summary>
    Public Function Encripta(ByVal Texto As String) As String
        Dim rTexto, Carac As String
        Dim i, Codigo As Integer
        rTexto = ""
        For i = 0 To Texto.Length - 1
            Carac = Texto.Substring(i, 1)
            Codigo = Asc(Carac) + 5
            Carac = Convert.ToChar(Codigo)
            rTexto = rTexto & Carac
        Next
        Encripta = rTexto
    End Function

    ''' <summary>
    ''' Reverses Encripta, so "fgh" becomes "abc". A character whose code is below 5 yields a
    ''' negative code, and Convert.ToChar throws.
    ''' </summary>
    Public Function DesEncripta(ByVal Texto As String) As String
        Dim rTexto, Carac As String
        Dim i, Codigo As Integer
        rTexto = ""
        For i = 0 To Texto.Length - 1
            Carac = Texto.Substring(i, 1)
            Codigo = Asc(Carac) - 5
            Carac = Convert.ToChar(Codigo)
            rTexto = rTexto & Carac
        Next
        DesEncripta = rTexto

    End Function

    ''' <summary>
    ''' Loads AgPrt.dll from the application folder on each call. When AgPrt.AgPrtObj can be
    ''' created, it starts it with this instance, then asks it to apply its changes. LoadFrom throws
    ''' if the file is missing, and that exception is not caught here.
    ''' </summary>
    Private Sub aCtrlTblsAndDatosAgPrt()

        Dim aNameAssambly As String = ""
        Dim oDllMyAgPrt As System.Reflection.Assembly = Nothing
        Dim oObj As Object = Nothing

        oDllMyAgPrt = Reflection.Assembly.LoadFrom( _
        (My.Application.Info.DirectoryPath & "\AgPrt.dll"))

        aNameAssambly = "AgPrt"

        oObj = oDllMyAgPrt.CreateInstance(aNameAssambly & ".AgPrtObj")
        If Not oObj Is Nothing Then
            oObj.aBegins(Me)

            oObj.aApplyFtoTblAndRptAndMsk()

            oObj = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Appends one framed block with time, error text and statement. The StreamWriter creates the
    ''' file when it is missing and is closed after each block.
    ''' </summary>
    Private Sub EscribirLogDrv(ByVal xConsulta As String, ByVal xSQLError As String)

        Dim xEscritor As New System.IO.StreamWriter(xFileDrvLog, True)

        xEscritor.WriteLine("=============")
        xEscritor.WriteLine("Conexión   : " & ".NET")
        xEscritor.WriteLine("Fecha/Hora : " & Date.Now.ToString("dd.MM.yyyy HH:mm:ss"))
        xEscritor.WriteLine("Error      : " & xSQLError.Trim)
        xEscritor.WriteLine("Cadena     : " & xConsulta.Trim)
        xEscritor.WriteLine("=============")
        xEscritor.Close()

    End Sub

    ''' <summary>
    ''' Finds the Windows service that runs this server and keeps its controller in SrvCtrl. It
    ''' reads the server's basedir, then scans the services registry key for an ImagePath containing
    ''' it. From that ImagePath it derives a configuration file path, and accepts the service only
    ''' if the file contains "port=" plus cnx_Port, such as "port=3306". Any failure leaves SrvCtrl
    ''' Nothing.
    ''' </summary>
    Private Sub BuscarControlServicio()


        Try
            Dim DTBase As DataTable
            Dim xDirMysql As String

            DTBase = LDT("SHOW VARIABLES like 'basedir'")

            xDirMysql = ""
            If (DTBase Is Nothing = False) AndAlso (DTBase.Rows.Count = 1) Then
                xDirMysql = DTBase.Rows.Item(0).Item("value").ToString
            End If

            Dim key As Microsoft.Win32.RegistryKey
            Dim subKey As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.LocalMachine
            Dim strKey As String = "SYSTEM\CurrentControlSet\Services\"
            Dim bControl As Boolean = False
            Dim xari As String()
            subKey = key.OpenSubKey(strKey, False)
            For Each ESubKey As String In subKey.GetSubKeyNames
                Dim SubKey2 As Microsoft.Win32.RegistryKey = subKey.OpenSubKey(ESubKey, False)
                xari = SubKey2.GetValueNames
                For j As Integer = 0 To xari.Length - 1
                    If xari(j).ToUpper = "IMAGEPATH" Then
                        Dim xValor As String = SubKey2.GetValue(xari(j))
                        If xValor.Contains(xDirMysql) Then
                            Dim xNameServicio As String
                            Dim xRutaServicio As String
                            Dim xRutaCnf As String
                            Dim xTextoCnF As String
                            xNameServicio = SubKey2.GetValue("DisplayName")
                            ' The path is cut from the first double quote on; then the service's
                            ' DisplayName and every double quote are removed, surrounding spaces
                            ' trimmed, and the rest is read as the configuration file.
                            xRutaServicio = xValor.Substring(xValor.IndexOf(""""))
                            xRutaServicio = xRutaServicio.Replace(xNameServicio, "")
                            xRutaServicio = xRutaServicio.Replace("""", "")
                            xRutaCnf = xRutaServicio.Trim(" ")
                            xTextoCnF = IO.File.ReadAllText(xRutaCnf)
                            If xTextoCnF.Contains("port=" & cnx.aDatosCnx.cnx_Port) Then

                                ' The controller is picked by DisplayName among all installed
                                ' services.
                                Dim aListaserv() As ServiceController = ServiceController.GetServices
                                For Each aserv As ServiceController In aListaserv
                                    If aserv.DisplayName = xNameServicio Then
                                        SrvCtrl = aserv
                                        Exit For
                                    End If
                                Next
                                bControl = True
                                Exit For
                            End If
                        End If
                    End If
                Next
                If bControl Then
                    Exit For
                End If
            Next
        Catch ex As Exception

            SrvCtrl = Nothing

        End Try


    End Sub


#Region "Trasladar a Files"

    ''' <summary>
    ''' Copies a local file into its own table agusfile.tmp&lt;oid&gt;, creating schema and table
    ''' when needed, in 8191-byte chunks numbered from 1, with progress through
    ''' AgUsFileEvLoadUnload. Returns the oid that names the table, or 0 for an empty path, a
    ''' missing file or a failure; on failure the table is dropped. Finally restores the cursor.
    ''' </summary>
    Function LoadFileToAgUsFile(ByVal xPathFile As String) As Long

        LoadFileToAgUsFile = 0

        If xPathFile.Trim = "" Then Exit Function
        If IO.File.Exists(xPathFile) = False Then Exit Function

        Dim oid As Long
        Dim xAlFCom() As Byte
        Dim f As System.IO.FileStream
        Dim cmd As MySqlCommand = New MySqlCommand
        Dim bytesTotal As Long = 0
        Dim bytesTotalF As Long

        Dim xSql As String = ""
        Dim xNameTbl As String

        oid = ObtenerOid()
        xNameTbl = "tmp" & oid

        ESql("CREATE DATABASE IF NOT EXISTS agusfile")

        'Creamos la tabla
        xSql = "CREATE TABLE IF NOT EXISTS " & "agusfile." & xNameTbl & ""
        xSql &= " (oid_file INT(11) DEFAULT '0' NOT NULL, "
        xSql &= "pos INT(11) DEFAULT '0' NOT NULL, "
        xSql &= "registro BLOB NOT NULL NOT NULL "
        xSql &= ")"
        ESql(xSql)

        Dim tam As Integer = 8191
        bytesTotalF = 0
        Dim ContDoc As Integer = 1
        Dim Leer As Long = tam
        Dim Suma As Long = 0
        Dim bRet As Boolean = True
        Dim aNewPct As Byte = 0

        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            f = New System.IO.FileStream(xPathFile, IO.FileMode.Open, IO.FileAccess.Read)
            'Leer el nuevo tamano del archivo
            bytesTotal = f.Length()
            bytesTotalF = bytesTotal

            cmd.Connection = ObjConeMySql

            ' Vamos añadiendo el blob 
            While bRet = True
                If ((bytesTotal - Leer) < 0) Then
                    Leer = f.Length - Suma
                End If

                ReDim xAlFCom((Leer) - 1)
                f.Read(xAlFCom, 0, Leer)

                cmd.Parameters.Clear()
                cmd.CommandText = "INSERT INTO agusfile." & xNameTbl & " (oid_file,pos,registro) values (?oid_file,?pos,?registro)"
                cmd.Parameters.Add("?oid_file", MySqlDbType.Int64).Value = oid
                cmd.Parameters.Add("?pos", MySqlDbType.Int64).Value = ContDoc
                cmd.Parameters.Add("?registro", MySqlDbType.Blob)
                cmd.Parameters("?registro").Direction = ParameterDirection.Input
                cmd.Parameters("?registro").Value = xAlFCom
                cmd.ExecuteNonQuery()

                If (bytesTotal - Leer) <= 0 Then
                    bRet = False
                End If

                bytesTotal = bytesTotal - Leer
                Suma = Suma + Leer
                ContDoc = ContDoc + 1

                ' Percentage of bytes sent, truncated: a 20000-byte file reports 40, 81 and 100
                ' for its three chunks.
                aNewPct = Math.Truncate((Suma * 100) / bytesTotalF)
                RaiseEvent AgUsFileEvLoadUnload(aNewPct)

            End While

            f.Close()

            cmd.Dispose()

            LoadFileToAgUsFile = oid


        Catch ex As Exception
            ' The table was created before the Try, so it is dropped here to leave nothing behind.
            ESql("drop table IF EXISTS agusfile." & xNameTbl)
            LoadFileToAgUsFile = 0
        Finally

            cmd = Nothing
            f = Nothing
            Windows.Forms.Cursor.Current = Cursors.Default

        End Try

    End Function

    ''' <summary>
    ''' Writes the chunks of agusfile.tmp&lt;xOidFile&gt; to xPathFile, deleting any existing file
    ''' there first. MAX(pos) gives the chunk count, and rows are fetched 50 at a time while the
    ''' offset is below it, so 120 chunks take pages at 0, 50 and 100 with progress 0, 41 and 83.
    ''' The function returns "" on every path; success shows only as the written file.
    ''' </summary>
    Function UnLoadFileToAgUsFile(ByVal xOidFile As Long, ByRef xPathFile As String) As String

        UnLoadFileToAgUsFile = ""

        Dim registro() As Byte
        Dim fs As IO.FileStream

        Dim bw As IO.BinaryWriter

        Dim dt As DataTable
        Dim xMXPos As Long
        Dim xLimIn As Long

        Dim xSql As String = ""
        Dim xNameTbl As String

        xLimIn = 0
        xNameTbl = "tmp" & xOidFile.ToString.Trim
        dt = LDT("SELECT MAX(pos) AS xP FROM agusfile." & xNameTbl)
        xMXPos = 0

        IO.File.Delete(xPathFile)

        ' A Nothing result, for example from a missing table, shows a message and returns before
        ' the target file is recreated.
        If dt Is Nothing = True Then
            MessageBox.Show("El archivo no existe en la DB", "Transferencia de archivos", MessageBoxButtons.OK)
            UnLoadFileToAgUsFile = ""
            Exit Function
        Else
            xMXPos = dt.Rows(0).Item("xP")
            dt = Nothing
        End If

        fs = New System.IO.FileStream(xPathFile, System.IO.FileMode.OpenOrCreate)
        bw = New System.IO.BinaryWriter(fs)

        While xLimIn < xMXPos

            xSql = "SELECT * FROM agusfile." & xNameTbl & " limit " & xLimIn & ",50"

            dt = LDT(xSql)

            RaiseEvent AgUsFileEvLoadUnload(Math.Truncate((xLimIn * 100) / xMXPos))

            For Each dr3 As DataRow In dt.Rows
                registro = dr3.Item("registro")
                bw.Write(registro)
            Next

            xLimIn += 50
            dt = Nothing

        End While

        bw.Close()
        fs.Close()

    End Function


#End Region

    ''' <summary>
    ''' Lee un Xls y lo deja en una Dt fisica
    ''' </summary>
    ''' <param name="xTmptable">Tabla</param>
    ''' <param name="xPathFileXls">Path del archivo xls</param>
    ''' <param name="xNroFilaInicio">Linea de Inicio</param>
    ''' <param name="xNroFilaTituloColumnas">Titulo, de las columnas, para tomar la cantidad</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Function xlsToTmpHEAPTable(ByVal xTmptable As String, ByVal xPathFileXls As String, ByVal xNroFilaInicio As Long, ByVal xNroFilaTituloColumnas As Long) As Boolean

        ' Converts the spreadsheet to CSV through Excel automation, creates xTmptable with columns
        ' Aux0 upward from the title line, and inserts every line from xNroFilaInicio to the end;
        ' both numbers are zero-based indexes into the CSV lines. The Excel step runs before the
        ' Try, so its errors propagate. Later errors return False and leave the temporary CSV on
        ' disk.
        Dim clFilasxTable As Short = 85
        Dim xNameTmpCsv As String = ""
        Dim xArrRw() As String
        Dim xArrCl() As String


        If Not IO.File.Exists(xPathFileXls) Then Return False

        ' The temporary name is built from the current minute, millisecond and second.
        xNameTmpCsv = My.Computer.FileSystem.SpecialDirectories.Temp & "\Tmp" & Date.Now.Minute.ToString & Date.Now.Millisecond.ToString & Date.Now.Second.ToString & ".csv"

        Dim XLApl As Object = CreateObject("Excel.Application")
        XLApl.Workbooks.Open(xPathFileXls)
        XLApl.ActiveWorkbook.SaveAs(xNameTmpCsv, 6) 'Delimitado por Comas
        XLApl.ActiveWorkbook.Close(1)
        XLApl.Quit()
        XLApl = Nothing
        xArrCl = Nothing

        Try


            ' Encoding.Default reads the CSV with the system's ANSI code page.
            xArrRw = IO.File.ReadAllLines(xNameTmpCsv, System.Text.Encoding.Default)

            'Creamos la tabla temp
            If CrearTblTmpXls(xTmptable, xArrRw(xNroFilaTituloColumnas)) = False Then Return False

            Dim xValues As String = ""
            Dim xCampos As String = ""
            Dim xiAux As Integer = 0

            For I As Integer = CInt(xNroFilaInicio) To xArrRw.Length - 1

                ' Fields are split on every comma, with no CSV quote handling, so cells must not
                ' contain commas. A line with more than 85 fields is cut to its first 84: 90
                ' fields fill Aux0 to Aux83.
                xArrCl = xArrRw(I).Split(",")
                If xArrCl.Length > clFilasxTable Then
                    ReDim Preserve xArrCl(clFilasxTable - 2)
                End If

                xValues = ""
                xCampos = ""
                xiAux = 0
                For Each xClm As String In xArrCl

                    If xValues.Trim <> "" Then
                        xValues &= ", "
                    End If
                    ' Single quotes, pipes and tildes are removed before escaping, so "a'b|c" is
                    ' stored as "abc".
                    xClm = xClm.Replace("'", Nothing)
                    xClm = xClm.Replace("|", Nothing)
                    xClm = xClm.Replace("~", Nothing)

                    xValues &= "'" & MySqlHelper.EscapeString(xClm.Trim) & "'"

                    xCampos &= "Aux" & xiAux & ","
                    xiAux += 1
                Next

                ' Column names are generated per line, so a shorter line fills only the leading
                ' Aux columns and the rest take the column default.
                xValues = "INSERT INTO " & xTmptable & " (" & xCampos.TrimEnd(",") & ") VALUES (" & xValues & ")"
                ESql(xValues)

            Next

            IO.File.Delete(xNameTmpCsv)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Crea una Dt Fisica
    ''' </summary>
    ''' <param name="xTmptable">Nombre f</param>
    ''' <param name="xFields">Campos fila</param>
    ''' <returns>True o False</returns>
    ''' <remarks></remarks>
    Private Function CrearTblTmpXls(ByVal xTmptable As String, ByVal xFields As String) As Boolean

        ' Counts the comma-separated fields of the title line, capped at 85, and creates that many
        ' varchar(250) columns named Aux0 upward; the title texts are replaced by these names.
        ' CREATE TABLE IF NOT EXISTS keeps an existing table unchanged. The statement goes through
        ' ESql, so True is returned even when the server rejects it.
        Dim clFilasxTable As Short = 85

        'Creamos la tabla temp
        Dim xArrCl() As String
        Dim xStr As String = ""
        Dim i As Integer = 0
        Dim nCol As Integer
        CrearTblTmpXls = False
        Try
            xArrCl = xFields.Split(",")
            xStr = ""
            i = 0
            If xArrCl.Length > clFilasxTable Then
                ReDim Preserve xArrCl(clFilasxTable - 1)
            End If
            For nCol = 0 To xArrCl.Length - 1
                xArrCl(nCol) = "Aux" & i.ToString
                i += 1
                If xStr.Trim <> "" Then
                    xStr &= ", "
                End If
                xStr &= xArrCl(nCol).Trim & " varchar(250) DEFAULT ' ' NOT NULL"
            Next
            xStr = "CREATE TABLE IF NOT EXISTS " & xTmptable & "( " & xStr & ")"
            ESql(xStr)

            CrearTblTmpXls = True

        Catch ex As Exception
            MessageBox.Show("Error, al crear las columnas de la tabla temporal.", "Problemas de configuración", MessageBoxButtons.OK)
            CrearTblTmpXls = False
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Loads SHOW VARIABLES into VariablesServidor as name and value text. Hashtable.Add rejects
    ''' duplicate keys, so a second call on the same instance throws at the first variable unless
    ''' the table was cleared.
    ''' </summary>
    Public Sub CargarDatosServidorConectado()
        Dim Temp As DataTable
        Dim Fila As DataRow

        Temp = LDT("SHOW VARIABLES")

        For Each Fila In Temp.Rows
            VariablesServidor.Add(Fila.Item(0).ToString, Fila.Item(1).ToString)
        Next

        Temp = Nothing
    End Sub

End Class
