' Loads the settings tied to one MyDVR connection's session: the company, the user and profile,
' licensed modules, folder paths and an optional add-in assembly. Each class takes the connection
' in its constructor and queries at once through LDT, using the company or user id already held in
' cnx.aDatosSession. cL_Company and cL_User store their configuration rows in tables with
' composite primary keys, so later lookups are Rows.Find calls. cL_User also writes profile,
' seller, name and e-mail back into the session, so code that reads those session fields needs a
' cL_User to have been built first.
Imports System.Globalization.CultureInfo
Imports System.Globalization
Imports Ionic.Zip
Imports MySql.Data.MySqlClient
Imports System.Drawing

Partial Public Class MyDAF
    '
    Partial Public Class cL_Company
        Public Name As String = ""
        ''' <summary>
        ''' Set from svempr.oid_logo and passed to GetFileOfOIDToImage to fill logo_company.
        ''' </summary>
        Public oid_logo As Long = 0
        Public logo_company As Image = Nothing
        ''' <summary>
        ''' Holds the one joined svempr/svcoem row for the session company; aLoadDatCmp reads only
        ''' Rows(0).
        ''' </summary>
        Friend xDTEmpr As DataTable = Nothing
        ''' <summary>
        ''' Company configuration rows keyed by (oid_empr, clave, opcion) and searched by
        ''' aGetValueEmpr.
        ''' </summary>
        Friend xDTConfig As DataTable = Nothing
        Friend oCnx As MyDVR = Nothing
        '
        Public decimales_empresa As Int16 = 2
        ''' <summary>
        ''' Decimal counts stay at 2 until aLoadDatCmp overwrites them. Price and quantity come from
        ''' svcoem, the unit-type counts from syscnfempresa, and decimales_empresa from the currency
        ''' table.
        ''' </summary>
        Public decimalesPrecio As Int16 = 2
        Public decimalesCantidad As Int16 = 2
        Public decimales_bulto As Int16 = 2
        Public decimalesPesoEmpresa As Int16 = 2
        Public decimalesPiezasEmpresa As Int16 = 2
        Public decimalesTasasEmpresa As Int16 = 2
        Public decimalesVolumenEmpresa As Int16 = 2
        '
        Public Fdecimales_empresa As String = "F2"
        ''' <summary>
        ''' Each format string is "F" plus the matching count, rebuilt whenever the count is loaded.
        ''' For example, decimalesPrecio = 3 gives "F3", and 1.5 formatted with it shows three
        ''' fractional digits.
        ''' </summary>
        Public FdecimalesPrecio As String = "F2"
        Public FdecimalesCantidad As String = "F2"
        Public Fdecimales_bulto As String = "F2"
        Public FdecimalesPesoEmpresa As String = "F2"
        Public FdecimalesPiezasEmpresa As String = "F2"
        Public FdecimalesTasasEmpresa As String = "F2"
        Public FdecimalesVolumenEmpresa As String = "F2"
        '
        Public digitos_cuenta As String = ""
        Public cambio_canal As String = ""
        Public codigo As String = ""
        ''' <summary>
        ''' Loaded from the svempr column named log.
        ''' </summary>
        Public dias_logs As Long = 0
        ''' <summary>
        ''' Loaded from svempr.cargastock; the provider flag below comes from aplica_multi_alma_pro.
        ''' </summary>
        Public Carga_Alma_Multi_Cli As Boolean = False
        Public Carga_Alma_Multi_Pro As Boolean = False
        ''' <summary>
        ''' Currency id from svcoem.oid_div, used to look up decimales_empresa in svdiv.
        ''' </summary>
        Public oid_divisa_emp As Long = 0
        '
        Public Simbolo_Decimal As String = "" 'punto o coma
        Public Simbolo_Millar As String = "" 'punto o coma
        ''' <summary>
        ''' True when the culture's decimal separator is not ".", e.g. a culture using "," gives
        ''' True.
        ''' </summary>
        Public Decimal_Definido As Boolean = False
        ''' <summary>
        ''' Order matters here. xDTConfig must be loaded and keyed before the aGetValueEmpr calls
        ''' below, because Rows.Find needs a primary key. The company query must return at least one
        ''' row, since every read uses Rows(0).
        ''' </summary>
        Friend Sub aLoadDatCmp()
            Dim dts
            ' GROUP BY on the three key columns leaves one row per key. Setting PrimaryKey on the
            ' next line would throw if duplicate key rows were present.
            xDTConfig = oCnx.LDT("SELECT * FROM usuarios.syscnfempresa WHERE oid_empr =" & oCnx.cnx.aDatosSession.OidEmpr & " GROUP BY oid_empr,clave,opcion")
            ' Key column order (oid_empr, clave, opcion) is the order aGetValueEmpr must pass
            ' values to Find.
            xDTConfig.PrimaryKey = {xDTConfig.Columns("oid_empr"), xDTConfig.Columns("clave"), xDTConfig.Columns("opcion")}
            With oCnx
                ' Joins svempr and svcoem on oid_empr for the session company; the query is built
                ' in .aSql and run through LDT.
                .aSql = "SELECT svempr.cod_empr, svempr.razon_social, svempr.cif, svcoem.oid_div,svcoem.generacabtra, svempr.log, svcoem.cuenta, "
                .aSql &= "svcoem.decimales_precio, svcoem.decimales_cantidad, svcoem.cambio_canal, svcoem.dias_riesgo, "
                .aSql &= "svcoem.oid_imp_cli, svcoem.oid_imp_cli_exp, svcoem.oid_imp_pro, svcoem.oid_imp_pro_exp, "
                .aSql &= "svempr.cargastock, svempr.aplica_multi_alma_pro, svempr.oid_almacencarga, svempr.duplicar_cif, "
                .aSql &= "svempr.oid_logo, svempr.txth, svempr.txtv, svcoem.activar_contra_prov "
                ' .aDB.Usuarios is concatenated directly before the table names, so it has to
                ' carry its own separator to form a qualified name.
                .aSql &= "FROM " & .aDB.Usuarios & "svempr, " & .aDB.Usuarios & "svcoem "
                .aSql &= "WHERE svempr.oid_empr = " & .cnx.aDatosSession.OidEmpr & " "
                .aSql &= "AND svcoem.oid_empr = svempr.oid_empr"
                xDTEmpr = .LDT(.aSql)
                '
                digitos_cuenta = xDTEmpr.Rows(0).Item("cuenta")
                '
                cambio_canal = xDTEmpr.Rows(0).Item("cambio_canal")
                ' Column values convert implicitly to the field types when assigned.
                codigo = xDTEmpr.Rows(0).Item("cod_empr")
                oid_divisa_emp = xDTEmpr.Rows(0).Item("oid_div")
                dias_logs = xDTEmpr.Rows(0).Item("log")
                Name = xDTEmpr.Rows(0).Item("razon_social")
                oid_logo = xDTEmpr.Rows(0).Item("oid_logo")
                Carga_Alma_Multi_Cli = xDTEmpr.Rows(0).Item("cargastock")
                Carga_Alma_Multi_Pro = xDTEmpr.Rows(0).Item("aplica_multi_alma_pro")
                '
                decimalesPrecio = xDTEmpr.Rows(0)!decimales_precio
                decimalesCantidad = xDTEmpr.Rows(0)!decimales_cantidad
                FdecimalesPrecio = "F" & decimalesPrecio
                FdecimalesCantidad = "F" & decimalesCantidad
                '
                decimales_bulto = aGetValueEmpr("txtdecbultos", "decimales")
                decimalesPesoEmpresa = aGetValueEmpr("txtdecpeso", "decimales")
                decimalesPiezasEmpresa = aGetValueEmpr("txtdecpiezas", "decimales")
                decimalesTasasEmpresa = aGetValueEmpr("txtdectasas", "decimales")
                decimalesVolumenEmpresa = aGetValueEmpr("txtdecvolumen", "decimales")
                '
                Fdecimales_bulto = "F" & decimales_bulto
                FdecimalesPesoEmpresa = "F" & decimalesPesoEmpresa
                FdecimalesPiezasEmpresa = "F" & decimalesPiezasEmpresa
                FdecimalesVolumenEmpresa = "F" & decimalesVolumenEmpresa
                FdecimalesTasasEmpresa = "F" & decimalesTasasEmpresa
                '
                logo_company = oCnx.GetFileOfOIDToImage(oid_logo)
                ' Currency decimals change only when exactly one svdiv row matches. Otherwise
                ' decimales_empresa keeps 2 and Fdecimales_empresa keeps "F2".
                dts = .LDT("SELECT cod_div, divisa, decimales FROM dticomun.svdiv WHERE svdiv.oid_div = " & oid_divisa_emp)
                If dts.Rows.Count = 1 Then
                    decimales_empresa = dts.Rows(0).Item("decimales")
                    Fdecimales_empresa = "F" & decimales_empresa
                End If
                ' Copies the company name into the shared session so other code reading aNameEmpr
                ' sees it.
                .cnx.aDatosSession.aNameEmpr = xDTEmpr.Rows(0).Item("razon_social")
                ' CurrentCulture is reachable unqualified through the Imports of CultureInfo. The
                ' next line reads the same culture through its full name.
                Simbolo_Decimal = CurrentCulture.NumberFormat.NumberDecimalSeparator
                Simbolo_Millar = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
                Decimal_Definido = (Simbolo_Decimal <> ".")
            End With
        End Sub
        ''' <summary>
        ''' Returns the raw valor object of the config row for the session company with the given
        ''' clave and opcion, or def when no row matches. For example, ("txtdecpeso", "decimales")
        ''' finds the row (OidEmpr, "txtdecpeso", "decimales"). The company id is passed as text,
        ''' and Find converts key values to the column types.
        ''' </summary>
        Public Function aGetValueEmpr(ByVal clave As String, ByVal opcion As String, Optional ByVal def As Object = Nothing) As Object
            Dim dr As DataRow = xDTConfig.Rows.Find({CStr(oCnx.cnx.aDatosSession.OidEmpr), clave, opcion})
            If dr IsNot Nothing Then
                Return dr!valor
            Else
                Return def
            End If
        End Function
        ''' <summary>
        ''' Loading happens inside the constructor, so the connection's session must already hold
        ''' OidEmpr when the object is created.
        ''' </summary>
        Public Sub New(ByRef pCone As MyDVR)
            oCnx = pCone
            aLoadDatCmp()
        End Sub
    End Class
    ''' <summary>
    ''' Loads the logged-in user and profile into the session, then keeps that user's configuration
    ''' rows for keyed lookup.
    ''' </summary>
    Public Class cL_User
        Public Name As String = ""
        '
        Public ctrl_contador As Boolean = True
        Public oid_ven As Long = 0
        Public oid_perfil As Long = 0
        Public IsVenCRM As Boolean = False
        Public PermiteCanal As Boolean = True
        Public oEntorno As tDatUserEntorno
        '
        Friend oCnx As MyDVR = Nothing
        ''' <summary>
        ''' Reused for two purposes. First it holds the user/profile join used to fill the session,
        ''' then it is replaced by syscnfuser rows keyed by (oid_perfil, oid_user, clave, opcion).
        ''' valor works only after that second load.
        ''' </summary>
        Friend DTSysCnf As DataTable = Nothing
        ''' <summary>
        ''' The full svusers row for the session user, read by the default property.
        ''' </summary>
        Protected DRowUsuario As DataRow = Nothing
        '
        Friend Function valor(ByVal clave As String, ByVal opcion As String, Optional ByVal def As Object = Nothing) As Object
            Dim dr As DataRow = DTSysCnf.Rows.Find({CStr(oCnx.cnx.aDatosSession.OidPerfil), CStr(oCnx.cnx.aDatosSession.OidUser), clave, opcion})
            If dr IsNot Nothing Then
                Return dr("valor")
            Else
                Return def
            End If
        End Function
        '
        Friend Sub aLoadDatUser()
            '
            With oCnx
                ' Joins svusers with svperfil to get the user's profile description alongside the
                ' user fields.
                .aSql = "SELECT svusers.oid_perfil, svperfil.per_descripcion, "
                .aSql &= "svusers.oid_ven, svusers.ident, svusers.fecha_a, "
                .aSql &= "svusers.fecha_b, svusers.correo, svusers.num_contadores, "
                .aSql &= "svusers.conf_contador, svusers.usercolor, svusers.ismodecrm "
                .aSql &= "FROM usuarios.svusers, usuarios.svperfil "
                .aSql &= "WHERE "
                .aSql &= "oid_user = " & .cnx.aDatosSession.OidUser & " "
                .aSql &= "AND svperfil.oid_perfil = svusers.oid_perfil"
                DTSysCnf = .LDT(.aSql)
                ' A separate SELECT * keeps every svusers column for the default property. Rows(0)
                ' requires the user to exist.
                DRowUsuario = .LDT("select * from " & .aDB.Usuarios & "svusers where oid_user=" & .cnx.aDatosSession.OidUser).Rows(0)
                ' From here the session is filled from the joined row; later code reads these
                ' values from aDatosSession.
                .cnx.aDatosSession.OidPerfil = DTSysCnf.Rows(0).Item("oid_perfil")
                .cnx.aDatosSession.oid_ven = DTSysCnf.Rows(0).Item("oid_ven")
                ' The flag is True for any stored value other than "0"; the same rule applies to
                ' num_contadores and conf_contador below.
                .cnx.aDatosSession.IsVenCRM = (DTSysCnf.Rows(0).Item("ismodecrm").ToString <> "0")
                .cnx.aDatosSession.aNameUser = DTSysCnf.Rows(0).Item("ident")
                .cnx.aDatosSession.aEmailUser = DTSysCnf.Rows(0).Item("correo")
                .cnx.aDatosSession.aNamePerfil = DTSysCnf.Rows(0).Item("per_descripcion")
                .cnx.aDatosSession.Recupera_Num_Conta = (DTSysCnf.Rows(0).Item("num_contadores").ToString <> "0")
                ctrl_contador = (DTSysCnf.Rows(0).Item("conf_contador").ToString <> "0")
                ' The public fields copy the session values just set, so both hold the same data
                ' after loading.
                Name = .cnx.aDatosSession.aNameUser
                oid_ven = .cnx.aDatosSession.oid_ven
                oid_perfil = .cnx.aDatosSession.OidPerfil
                IsVenCRM = .cnx.aDatosSession.IsVenCRM
                '
                .aSql = "SELECT * FROM  usuarios.syscnfuser WHERE "
                .aSql &= " oid_perfil = " & .cnx.aDatosSession.OidPerfil
                .aSql &= " AND oid_user = " & .cnx.aDatosSession.OidUser
                ' GROUP BY on the four key columns leaves one row per key, so the primary key
                ' below can be set.
                .aSql &= " GROUP BY oid_perfil,oid_user,clave,opcion"
                DTSysCnf = .LDT(.aSql)
                '
                DTSysCnf.PrimaryKey = {DTSysCnf.Columns("oid_perfil"), DTSysCnf.Columns("oid_user"), DTSysCnf.Columns("clave"), DTSysCnf.Columns("opcion")}
            End With
            '
        End Sub
        ''' <summary>
        ''' Looks up a profile setting stored under clave "cnfbtnperfil" with the given opcion,
        ''' returning def when absent.
        ''' </summary>
        Public Function aGetKeyPerfil(ByVal opcion As String, Optional ByVal def As Object = Nothing) As Object
            Return valor("cnfbtnperfil", opcion, def:=def)
        End Function
        ''' <summary>
        ''' Loading happens in the constructor; the session must already carry OidUser.
        ''' </summary>
        Public Sub New(ByRef pCone As MyDVR)
            oCnx = pCone
            aLoadDatUser()
        End Sub
        ''' <summary>
        ''' Default property: obj("correo") returns that svusers column as text. An unknown column
        ''' name makes DataRow.Item throw ArgumentException.
        ''' </summary>
        Default Public ReadOnly Property _svusers(ByVal campo As String) As Object
            Get
                Return DRowUsuario.Item(campo).ToString
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Reads the company's license rows and configuration once, in the constructor, into read-only
    ''' flags.
    ''' </summary>
    Public Class cL_Modulos
        'claves de licencia ----------------------------------------------------------------------------
        Private pSeries As Boolean = False
        Private pArtCom As Boolean = False
        Private pPDF As Boolean = False
        Private pPartes As Boolean = False
        Private pResPartes As Boolean = False
        Private pStock As Boolean = False
        Private pPresentacion As Boolean = False
        Private pAlquileres As Boolean = False
        Private pEscandallos As Boolean = False
        Private pTPV As Boolean = False
        Private pServicios As Boolean = False
        Private pComisiones As Boolean = False
        Private pResidente As Boolean = False
        Private pLiquidaciones As Boolean = False
        Private pTasas As Boolean = False
        Private pProyectos As Boolean = False
        Private pRutas As Boolean = False
        Private pMovimientos As Boolean = False
        Private pWeb As Boolean = False
        Private pAgendas As Boolean = False
        Private pTPVDesconectado As Boolean = False
        Private pBiometria As Boolean = False
        Private pControlBiometria As Boolean = False
        Private pFabricacion As Boolean = False
        Private pGestionPedidos As Boolean = False
        Private pContable As Boolean = False
        Private pPiezas As Boolean = False
        Private pPDAGP As Boolean = False
        Private pAutoventa As Boolean = False
        '----------------------------------------------------------------------------------------
        Private pPreventa As Boolean = False
        Private pAmortizaciones As Boolean = False
        Private pBalanzas As Boolean = False
        Private pEmpleados As Boolean = False
        Private pTarifasParticulares As Boolean = False
        '
        Public Sub New(ByRef pCone As MyDVR)
            ' Reads all license rows for the session company.
            Dim Dta As DataTable = pCone.LDT("SELECT * FROM usuarios.sysclaves WHERE oid_empresa = " & pCone.cnx.aDatosSession.OidEmpr)
            If Dta IsNot Nothing Then 'Son las claves de licencia
                For iCont As Integer = 0 To Dta.Rows.Count - 1
                    ' The stored value is upper-cased before comparing, so lowercase hex letters
                    ' in the database still match.
                    Dim cl As String = Dta.Rows(iCont).Item("clave").ToString.ToUpper
                    ' Each row is tested against the constants in turn and stops at its first
                    ' match. A row matching none of them changes nothing, and a repeated row just
                    ' repeats the same assignment.
                    If cl = "764BA341884A1BD017DA8032C4FB350A" Then 'SERIES
                        pSeries = True
                    ElseIf cl = "8E6767A53787AD3283141B0E31A0B3C2" Then 'ArtCom
                        pArtCom = True
                    ElseIf cl = "BCD1B68617759B1DFCFF0403A6B5A8D1" Then 'PDF
                        pPDF = True
                    ElseIf cl = "D46CF1A1C164B6404C3155D252046278" Then 'PARTES
                        pPartes = True
                    ElseIf cl = "F82422E777E3674444389CDF569B3661" Then 'STOCK
                        pStock = True
                    ElseIf cl = "5BB65D72AD0F4ECD1152F2F1B8408FC0" Then 'PRESENTACION
                        pPresentacion = True
                    ElseIf cl = "6809CC8CEADA0D7CFD69E58FA8F2F0FF" Then 'ALQUILERES
                        pAlquileres = True
                    ElseIf cl = "3185000DCBEA19C5948EB9A29C306E6B" Then 'ESCANDALLOS
                        pEscandallos = True
                    ElseIf cl = "43B294FF8ADAE3D07AA21432EE6FAC3A" Then 'TPV
                        pTPV = True
                    ElseIf cl = "D1CD0A605CFA6B16C5B94B4EB5650FD5" Then 'SERVICIOS
                        pServicios = True
                    ElseIf cl = "C66951246C1E95C38F83A43FC3C67FBD" Then 'COMISIONES
                        pComisiones = True
                    ElseIf cl = "BE86D7A420661B55D8CBCDC0ABF0ADD7" Then 'RESIDENTE
                        pResidente = True
                    ElseIf cl = "793773DF281E908F568F924F192E380B" Then 'LIQUIDACIONES
                        pLiquidaciones = True
                    ElseIf cl = "8BC3B8E27C2D541B6DE5006AB7D5D062" Then 'TASAS
                        pTasas = True
                    ElseIf cl = "771B98C12330C3AD87C39335B0485FBF" Then 'PROYECTO
                        pProyectos = True
                    ElseIf cl = "0C8F46CD665F2BD268D4E8F2D89D5EB5" Then 'RUTAS
                        pRutas = True
                    ElseIf cl = "C9DA6741399E02E89B8A4644BFCBD2A3" Then 'MOVIMIENTO
                        pMovimientos = True
                    ElseIf cl = "BC1F55F482A2DF2BEDE07C661806C4EB" Then 'WEB
                        pWeb = True
                    ElseIf cl = "2371F0406B0B4A426F99CA7E048EEAF6" Then 'AGENDAS
                        pAgendas = False
                    ElseIf cl = "4870FBD85B57EE58280BE437768F80BD" Then 'TPV DESCONECTADO
                        pTPVDesconectado = True
                    ElseIf cl = "CE98266419A1BF086BA474A8D7E73F53" Then 'BIOMETRIA
                        pBiometria = True
                    ElseIf cl = "C2342BC0887C2BE33411BD487442BFC3" Then 'CONTROL BIOMETRIA
                        pControlBiometria = True
                    ElseIf cl = "C99D6F6387A23B44D544DFEEA14EF321" Then 'FABRICACION
                        pFabricacion = True
                    ElseIf cl = "2715D30F3C3D227063FF089DF30910B4" Then 'GESTION PEDIDOS
                        pGestionPedidos = True
                    ElseIf cl = "0E3463586A20C740878E7C3534914405" Then 'CONTABLE
                        pContable = True
                    ElseIf cl = "7FCAE35796846F5C18B3C0D93957C17B" Then 'PDAGP
                        pPDAGP = True
                    ElseIf cl = "BA9A452D09970C4D31CD8C076BDD593D" Then 'PreVenta
                        pPreventa = True
                    ElseIf cl = "319C34FABE7F9554EEED9EC7A4782ACA" Then 'AUTOVENTA
                        pAutoventa = True
                    ElseIf cl = "71832253F7DBA51ED6EE506F5462C412" Then 'AMORTIZACIONES
                        pAmortizaciones = True
                    ElseIf cl = "2E51AC0DBE9A51E8061AC6B287152AC5" Then 'BALANZAS
                        pBalanzas = True
                    ElseIf cl = "B585B871762C2FCF83300BDCBCA78933" Then 'MODULO EMPLEADOS
                        pEmpleados = True
                    End If
                Next
            End If
            '
            Dta = Nothing
            'Resto de Claves
            Dta = pCone.LDT("SELECT * FROM usuarios.syscnfempresa WHERE oid_empr = " & pCone.cnx.aDatosSession.OidEmpr & " AND clave = 'ResPartes' AND opcion = 'value'")
            If Dta IsNot Nothing AndAlso Dta.Rows.Count > 0 Then
                ' The configuration value is combined with pSeries. ResPartes can be True only
                ' when the Series license was found by the loop above, which is why this step
                ' comes after it.
                pResPartes = Dta.Rows(0).Item("valor").ToString.ToBool And pSeries
            Else
                pResPartes = False
            End If
            '
            Dta = Nothing
            ' Tariff flag comes only from company configuration, not from the license rows.
            Dta = pCone.LDT("SELECT * FROM usuarios.syscnfempresa WHERE oid_empr = " & pCone.cnx.aDatosSession.OidEmpr & " AND clave = 'CnfEmprTarPar' AND opcion = 'ActivaTarPar'")
            If Dta IsNot Nothing AndAlso Dta.Rows.Count > 0 Then
                pTarifasParticulares = Dta.Rows(0).Item("valor").ToString.ToBool
            Else
                pTarifasParticulares = False
            End If

            '
        End Sub
        ''' <summary>
        ''' These properties declare no type, so they return Object holding the Boolean field.
        ''' </summary>
        Public ReadOnly Property Series()
            Get
                Return pSeries
            End Get
        End Property
        Public ReadOnly Property ArtCom()
            Get
                Return pArtCom
            End Get
        End Property
        Public ReadOnly Property PDF()
            Get
                Return pPDF
            End Get
        End Property
        Public ReadOnly Property Partes()
            Get
                Return pPartes
            End Get
        End Property
        Public ReadOnly Property ResPartes()
            Get
                Return pResPartes
            End Get
        End Property
        Public ReadOnly Property Stock()
            Get
                Return pStock
            End Get
        End Property
        Public ReadOnly Property Presentacion()
            Get
                Return pPresentacion
            End Get
        End Property
        Public ReadOnly Property Alquileres()
            Get
                Return pAlquileres
            End Get
        End Property
        Public ReadOnly Property Escandallos()
            Get
                Return pEscandallos
            End Get
        End Property
        Public ReadOnly Property TPV()
            Get
                Return pTPV
            End Get
        End Property
        Public ReadOnly Property Servicios()
            Get
                Return pServicios
            End Get
        End Property
        Public ReadOnly Property Comisiones()
            Get
                Return pComisiones
            End Get
        End Property
        Public ReadOnly Property Residente()
            Get
                Return pResidente
            End Get
        End Property
        Public ReadOnly Property Liquidaciones()
            Get
                Return pLiquidaciones
            End Get
        End Property
        Public ReadOnly Property Tasas()
            Get
                Return pTasas
            End Get
        End Property
        Public ReadOnly Property Proyectos()
            Get
                Return pProyectos
            End Get
        End Property
        Public ReadOnly Property Rutas()
            Get
                Return pRutas
            End Get
        End Property
        Public ReadOnly Property Movimientos()
            Get
                Return pMovimientos
            End Get
        End Property
        Public ReadOnly Property Web()
            Get
                Return pWeb
            End Get
        End Property
        Public ReadOnly Property Agendas()
            Get
                Return pAgendas
            End Get
        End Property
        Public ReadOnly Property TPVDesconectado()
            Get
                Return pTPVDesconectado
            End Get
        End Property
        Public ReadOnly Property Biometria()
            Get
                Return pBiometria
            End Get
        End Property
        Public ReadOnly Property ControlBiometria()
            Get
                Return pControlBiometria
            End Get
        End Property
        Public ReadOnly Property Fabricacion()
            Get
                Return pFabricacion
            End Get
        End Property
        Public ReadOnly Property GestionPedidos()
            Get
                Return pGestionPedidos
            End Get
        End Property
        Public ReadOnly Property Contable()
            Get
                Return pContable
            End Get
        End Property
        Public ReadOnly Property Piezas()
            Get
                Return pPiezas
            End Get
        End Property
        Public ReadOnly Property PDAGP()
            Get
                Return pPDAGP
            End Get
        End Property
        '
        Public ReadOnly Property AutoVenta()
            Get
                Return pAutoventa
            End Get
        End Property
        Public ReadOnly Property Amortizaciones()
            Get
                Return pAmortizaciones
            End Get
        End Property
        Public ReadOnly Property Balanzas()
            Get
                Return pBalanzas
            End Get
        End Property
        Public ReadOnly Property Empleados()
            Get
                Return pEmpleados
            End Get
        End Property
        ''' <summary>
        ''' Reflects the syscnfempresa option read in the constructor, not a license row.
        ''' </summary>
        Public ReadOnly Property TarifasParticulares()
            Get
                Return pTarifasParticulares
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Builds fixed folder paths once from the application's location; nothing here creates the
    ''' folders.
    ''' </summary>
    Public Class cL_Directorios
        Private pArchivos As String
        Private pContabilidad As String
        Private pListados As String
        Private pTemp As String
        Private pSeguridad As String
        Private pReportes As String
        Private pConfDRARITEC As String
        Private pContratos As String
        Private pModeloContrato As String
        Public Sub New()
            ' The full application folder; only its first two characters are used below, except
            ' for Reportes.
            Dim dd As String = My.Application.Info.DirectoryPath
            Dim tui As String = ""
            ' Only the drive part of the application folder is kept. For example,
            ' "C:\Programas\App" becomes "C:", so the folders sit at "C:\ArchivosDRARITEC\...".
            dd = dd.Substring(0, 2)
            tui = dd & "\" & "ArchivosDRARITEC"
            pArchivos = tui
            '
            tui = dd & "\" & "ArchivosDRARITEC" & "\" & "InfContable"
            pContabilidad = tui
            '
            tui = dd & "\" & "ArchivosDRARITEC" & "\" & "Listados"
            pListados = tui
            '
            tui = dd & "\" & "ArchivosDRARITEC" & "\" & "Seguridad"
            pSeguridad = tui
            '
            tui = dd & "\" & "ArchivosDRARITEC" & "\" & "ConfDRARITEC"
            ' Temp and ConfDRARITEC point to the same folder.
            pTemp = tui
            pConfDRARITEC = tui
            '
            tui = dd & "\" & "Contratos"
            pContratos = tui
            tui = dd & "\" & "Contratos" & "\" & "Modelos"
            pModeloContrato = tui

            '
            pReportes = My.Application.Info.DirectoryPath & "\" & "Reportes"

        End Sub
        Public ReadOnly Property Archivos()
            Get
                Return pArchivos
            End Get
        End Property
        Public ReadOnly Property Contabilidad()
            Get
                Return pContabilidad
            End Get
        End Property
        Public ReadOnly Property Listados()
            Get
                Return pListados
            End Get
        End Property
        Public ReadOnly Property Temp()
            Get
                Return pTemp
            End Get
        End Property
        Public ReadOnly Property Seguridad()
            Get
                Return pSeguridad
            End Get
        End Property
        Public ReadOnly Property Reportes()
            Get
                Return pReportes
            End Get
        End Property
        Public ReadOnly Property ConfDRARITEC()
            Get
                Return pConfDRARITEC
            End Get
        End Property
        Public ReadOnly Property Contratos()
            Get
                Return pContratos
            End Get
        End Property
        Public ReadOnly Property ModeloContrato()
            Get
                Return pModeloContrato
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Two flags that start True; nothing shown here changes them.
    ''' </summary>
    Public Class cl_Mdl
        Public Partes As Boolean = True
        Public Tpv As Boolean = True
    End Class
#Region "OCX"
    Partial Public Class oAgPrtDev
        '
        Public oDLLfsc As System.Reflection.Assembly
        Public oSpaceName As String = ""
        '
        Friend oCnx As MyDVR = Nothing
        ''' <summary>
        ''' Loads AgPrt.dll from the application folder and creates AgPrt.AgPrtObj. It then calls
        ''' aBegins on that instance with the connection through late binding and drops the
        ''' instance. Only the assembly stays in oDLLfsc. Any failure is shown in a message box and
        ''' leaves oDLLfsc as Nothing.
        ''' </summary>
        Public Sub New(ByRef pCone As MyDVR)
            Dim oObj As Object
            Try
                oDLLfsc = System.Reflection.Assembly.LoadFrom(My.Application.Info.DirectoryPath & "\" & "AgPrt.dll")
                oSpaceName = "AgPrt"
                ' CreateInstance returns Nothing when the type is missing. The call on the next
                ' line then throws and is handled by the Catch.
                oObj = oDLLfsc.CreateInstance(oSpaceName & ".AgPrtObj")
                oObj.aBegins(pCone)
                oObj = Nothing
                ' The connection is stored only after aBegins succeeds, so oCnx stays Nothing when
                ' any earlier step fails.
                oCnx = pCone
            Catch ex As Exception
                oDLLfsc = Nothing
                MessageBox.Show(ex.Message, "Err... aLoadAssemblys")
            End Try
        End Sub
    End Class
#End Region
End Class
