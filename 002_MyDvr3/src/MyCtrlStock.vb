' Builds and fills working tables for checking article stock in the company's database (MEMORY and
' MyISAM engine syntax), then drops them when done. Setting the company id derives the project
' database name ("emp" plus the id), and every cross-database query uses it as a prefix. The
' constructor fixes the names of three working tables from oCone.aDB.Mantener, a fixed tag and an
' AsignarUUID value before loading its data tables. Callers add rows through InsertarArticuloStock
' and CtrlStockAgregaArtDoc, and GenerarDatosStockTemp then fills the traceability table in nine
' reported steps. All SQL is passed to oCone.ESql, and most statements are assembled in the shared
' xSTSQL field.
Partial Public Class MyCtrlStock

    Public Event IniciaControlStock As IniciaControlStockEventHandler
    Public Event ProcesandoControlStock As ProcesandoControlStockEventHandler
    Public Event FinControlStock As FinControlStockEventHandler


    Private oCone As MyDVR = Nothing
    ''' <summary>
    ''' Shared buffer for statement text: each builder method starts it with a plain assignment
    ''' before appending, so no leftover text from an earlier statement carries over.
    ''' </summary>
    Private xSTSQL As String = ""
    Private dAFecha As String = "1980-01-01 00:00:00"

    ''' <summary>
    ''' DTUltCierre must hold at least one row with a "fecha" column before GenerarDatosStockTemp
    ''' runs, because every document step reads Rows(0)("fecha") as its start date.
    ''' </summary>
    Private DTArticulos As DataTable = Nothing
    Private DTUltCierre As DataTable = Nothing

    Private xDBProyecto As String = ""
    Private xDBCanal As String = ""
    Private xOidEmpresa As Integer = 0

    Private xTblArticulos As String = "" ' Articulos con stocks
    Private xTblArtDoc As String = "" ' Documentos de stock
    Private xTblTraza As String = "" ' Transacciones aplicables para stocks
    ''' <summary>
    ''' Exposes the generated table name so code outside this class can query or join the
    ''' selected-article table under the same name.
    ''' </summary>
    Public ReadOnly Property _nombreTablaArticulos() As String
        Get
            Return Me.xTblArticulos

        End Get

    End Property

    Public ReadOnly Property _nombreTablaTraza() As String
        Get
            Return Me.xTblTraza

        End Get

    End Property
    Public ReadOnly Property _nombreTablaArticuloDoc() As String
        Get
            Return Me.xTblArtDoc

        End Get

    End Property


    ''' <summary>
    ''' Counts rows in the selected-article table each time it is read, so the value follows inserts
    ''' made after construction.
    ''' </summary>
    Public ReadOnly Property _articulosaprocesar() As Integer

        Get
            Dim DTT As DataTable
            Dim iCont As Integer = 0
            ' COUNT without GROUP BY yields exactly one row, even on an empty table, so Rows(0)
            ' exists whenever LDT returns a table.
            DTT = oCone.LDT("SELECT COUNT(oid_art) AS cont FROM " & Me.xTblArticulos)
            ' If LDT returns Nothing, or the count text is empty, the property returns 0; for
            ' example, a count of "37" becomes 37.
            If DTT IsNot Nothing Then
                If DTT.Rows(0)("cont").ToString <> "" Then
                    iCont = CInt(DTT.Rows(0)("cont").ToString)
                End If
            End If
            DTT = Nothing
            Return iCont
        End Get

    End Property

    ''' <summary>
    ''' Setting the company id also rebuilds both derived database names, so the setter must run
    ''' before any query that uses xDBProyecto.
    ''' </summary>
    Public Property _oidempresa() As Integer

        Get
            Return xOidEmpresa

        End Get
        Set(ByVal value As Integer)
            Me.xOidEmpresa = value
            ' For example, value 12 gives xDBProyecto "emp12" and xDBCanal "emp12chan".
            Me.xDBProyecto = "emp" & CStr(Me.xOidEmpresa)
            Me.xDBCanal = Me.xDBProyecto & "chan"

        End Set
    End Property


    ''' <summary>
    ''' Declared without an As clause, so it returns Object holding the string derived by the
    ''' _oidempresa setter.
    ''' </summary>
    Public ReadOnly Property _dbproyecto()

        Get
            Return xDBProyecto

        End Get

    End Property

    Public ReadOnly Property _dbcanal()

        Get
            Return xDBCanal

        End Get

    End Property

    ''' <summary>
    ''' The order matters: the company id must be set first so xDBProyecto is ready, and the table
    ''' names must be fixed before any method builds SQL with them. CInt throws OverflowException
    ''' when xOid is larger than Integer.MaxValue.
    ''' </summary>
    Public Sub New(ByRef pCone As MyDVR, ByVal xOid As Long)
        oCone = pCone
        _oidempresa = CInt(xOid)
        ' Each name is the Mantener prefix, a fixed tag and the result of its own AsignarUUID
        ' call. These names stay fixed for the object's lifetime and are the ones the _nombreTabla
        ' properties return.
        Me.xTblArticulos = oCone.aDB.Mantener & "_start" & oCone.AsignarUUID()
        Me.xTblArtDoc = oCone.aDB.Mantener & "_startdoc" & oCone.AsignarUUID()
        Me.xTblTraza = oCone.aDB.Mantener & "_sttraza" & oCone.AsignarUUID()
        ' Both loads run during construction, so they see the company database name and table
        ' names assigned above.
        Me.CargarDatosUltimoCierre()
        Me.CargaDTArticulos()


    End Sub

    ''' <summary>
    ''' Drops only the traceability and line-document tables. The selected-article and per-document
    ''' tables survive, so their rows can be reused for another pass.
    ''' </summary>
    Public Sub BorrarTemporalDatosDocStock()
        Me.BorraTablaTrazabilidad()
        Me.BorraTablasLineasDocumentos()

    End Sub



    ''' <summary>
    ''' Full cleanup: drops all four groups of working tables built by this class.
    ''' </summary>
    Public Sub BorraTablasProcesosStock()

        Me.BorraTablaArticulosSeleccionados()
        Me.BorraTablaTrazabilidad()
        Me.BorraTablaArticuloDoc()
        Me.BorraTablasLineasDocumentos()

    End Sub


#Region "Tablas estructuras"

    ''' <summary>
    ''' Drops the table before creating it, because this CREATE has no IF NOT EXISTS and would fail
    ''' if a table of that name were still present.
    ''' </summary>
    Private Sub CrearTablaArticulosSeleccionados()
        ' Crear una tabla temporal con los articulos a controlar ** Memory
        Me.BorraTablaArticulosSeleccionados()
        ' The TEMPORARY keyword is inside a comment, so this is an ordinary MEMORY table that
        ' other connections can see and that persists until dropped. The primary key on the four
        ' ids rejects a second row for the same article, formafac, concefac and warehouse.
        oCone.ESql("CREATE /*temporary*/ TABLE " & Me.xTblArticulos & _
                        " (oid_art             int(11)      NOT NULL DEFAULT '0', " & _
                        "oid_formafac        int(11)      NOT NULL DEFAULT '0', " & _
                        "oid_concefac        int(11)      NOT NULL DEFAULT '0', " & _
                        "oid_almacen         int(11)      NOT NULL DEFAULT '0', " & _
                        "cod_art             varchar(30)  NOT NULL DEFAULT '', " & _
                        "descripcion_art     varchar(100) NOT NULL DEFAULT '', " & _
                        "cod_almacen         varchar(15)  NOT NULL DEFAULT '', " & _
                        "almacen             varchar(50)  NOT NULL DEFAULT '', " & _
                        "fyh_inicio          datetime     NOT NULL DEFAULT '2999-12-31 23:59:59', " & _
                        "PRIMARY KEY(oid_art,oid_formafac,oid_concefac,oid_almacen)) ENGINE=MEMORY ")

    End Sub

    ''' <summary>
    ''' IF NOT EXISTS makes a repeat call keep the existing table and its rows instead of failing.
    ''' As a MEMORY table, its contents do not survive a server restart.
    ''' </summary>
    Private Sub CrearTablaTrazabilidadStock()
        'Crear una temporal con los datos trazables.
        xSTSQL = "CREATE /*TEMPORARY*/ TABLE IF NOT EXISTS " & Me.xTblTraza & "( "
        xSTSQL = xSTSQL & "oid_art                INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_formafac           INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_concefac           INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_almacen            INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_lote               INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_doc                INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_ldoc               INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_lin_origen         INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_cue                INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "tipo_doc               CHAR(1)        NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & "tipo_doc_origen        CHAR(1)        NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & "estado_doc             CHAR(1)        NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & "fecha                  DATETIME       NOT NULL DEFAULT '1900-01-01 00:00:00',"
        xSTSQL = xSTSQL & "cantidad               double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "precio                 double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "importe                double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "importe_descuento      double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "importe_dto_cab        double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "importe_portes         double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "aplica_portes          TINYINT(4)     NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "aplica_dto_cab         TINYINT(4)     NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "num_doc                INT(11)        NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "stock                  double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "rescli                 double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "respro                 double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "reservado_fab          double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "pendiente_tras         double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "mod_precm              double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "piezas                 double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "descripcion_desc       double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "valor_desc             double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "stock_afecha           double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "stock_reservado_cli    double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "stock_reservado_pro    double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "stock_reservado_fab    double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "stock_pdte_tras        double(16,8)   NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "precio_m_coste         double(16,8)   NOT NULL DEFAULT '0',"
        ' Every column is NOT NULL with a default, so inserts that list only some columns fill the
        ' rest with zeros, blanks or the default date.
        xSTSQL = xSTSQL & "canal                  CHAR(1)        NOT NULL DEFAULT ' ') ENGINE=MEMORY"

        oCone.ESql(xSTSQL)

    End Sub

    ''' <summary>
    ''' Copies one combination from hsffcfstock into the selected-article table, taking article code
    ''' and description from svart and warehouse code and name from svalmacen. It inserts nothing if
    ''' any of the three joins finds no match, and it fails on the primary key if that combination
    ''' was already inserted. fyh_inicio is not listed, so it takes its column default.
    ''' </summary>
    Public Sub InsertarArticuloStock(ByVal oidart As Integer, ByVal oidff As Integer, ByVal oidcf As Integer, ByVal oidalm As Integer)
        oCone.ESql("INSERT INTO " & xTblArticulos & _
                        " (oid_art,oid_formafac,oid_concefac,oid_almacen,cod_art,descripcion_art,cod_almacen,almacen) " & _
                        "SELECT hsffcfstock.oid_art, " & _
                        "hsffcfstock.oid_formafac, " & _
                        "hsffcfstock.oid_concefac, " & _
                        "hsffcfstock.oid_almacen, " & _
                        "svart.cod_art, " & _
                        "svart.descripcion_art, " & _
                        "svalmacen.cod_almacen, " & _
                        "svalmacen.almacen " & _
                        "FROM " & xDBProyecto & ".svart, " & _
                                  xDBProyecto & ".hsffcfstock, " & _
                                  xDBProyecto & ".svalmacen " & _
                        "WHERE hsffcfstock.oid_art          = " & CStr(oidart) & " " & _
                        "AND   hsffcfstock.oid_formafac     = " & CStr(oidff) & " " & _
                        "AND   hsffcfstock.oid_concefac     = " & CStr(oidcf) & " " & _
                        "AND   hsffcfstock.oid_almacen      = " & CStr(oidalm) & " " & _
                        "AND   hsffcfstock.oid_almacen      = svalmacen.oid_almacen " & _
                        "AND   hsffcfstock.oid_art          = svart.oid_art ")


    End Sub


    ''' <summary>
    ''' MyISAM table with non-unique indexes only, so the same document and article may appear
    ''' several times. Note that tipo_doc is CHAR(2) here, while the traceability table uses
    ''' CHAR(1).
    ''' </summary>
    Private Sub CrearTablaDocumentoStock()
        'Crear una temporal con los datos trazables.
        xSTSQL = "CREATE /*TEMPORARY*/ TABLE IF NOT EXISTS " & Me.xTblArtDoc & "("
        xSTSQL = xSTSQL & "oid_doc           INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_art           INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_concefac      INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_formafac      INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_almacen       INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "oid_lote          INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "tipo_doc          CHAR(2) NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & "fecha_doc         DATETIME NOT NULL DEFAULT '1980-01-01 00:00:00',"
        xSTSQL = xSTSQL & "stock             double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "res_cli           double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "res_pro           double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "res_fab           double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "previ_fab         double(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & "cantidad          double(16,8) NOT NULL DEFAULT '0', "
        xSTSQL = xSTSQL & "precio            double(16,8) NOT NULL DEFAULT '0', "
        xSTSQL = xSTSQL & "descuento         double(16,8) NOT NULL DEFAULT '0', "
        xSTSQL = xSTSQL & "portes            double(16,8) NOT NULL DEFAULT '0', "
        xSTSQL = xSTSQL & "KEY oid_doc       (oid_doc), "
        xSTSQL = xSTSQL & "KEY oid_art       (oid_art), "
        xSTSQL = xSTSQL & "KEY oid_formafac  (oid_formafac), "
        xSTSQL = xSTSQL & "KEY oid_concefac  (oid_concefac), "
        xSTSQL = xSTSQL & "KEY oid_almacen   (oid_almacen), "
        xSTSQL = xSTSQL & "KEY fecha_doc     (fecha_doc)) ENGINE=MyISAM"


        oCone.ESql(xSTSQL)

    End Sub

    ''' <summary>
    ''' Creates five TEMPORARY tables whose names are the Mantener prefix plus a fixed suffix, with
    ''' no AsignarUUID part. They are visible only to this connection. Without IF NOT EXISTS, a
    ''' second call on the same connection fails until the tables are dropped.
    ''' </summary>
    Private Sub CrearTablasLineasDocumentos()
        '******************************************************
        'Crear una temporal para tratar las líneas de documento
        '******************************************************
        'Expedientes de líneas nivel 0 (los originales)
        xSTSQL = "CREATE TEMPORARY TABLE " & Me.oCone.aDB.Mantener & "tmpldoc ("
        xSTSQL = xSTSQL & " oid_doc          INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_origen  INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " tipo_doc         CHAR(1) NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & " fecha_doc        DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00',"
        xSTSQL = xSTSQL & " piezas           DOUBLE(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " cantidad         DOUBLE(16,8) NOT NULL DEFAULT '0') ENGINE=MyISAM"
        'Expedientes de documentos nivel X (derivados)
        oCone.ESql(xSTSQL)
        ' Same columns as tmpldoc plus nivel. tmpldocdesvniv below repeats this layout exactly.
        xSTSQL = "CREATE TEMPORARY TABLE " & Me.oCone.aDB.Mantener & "tmpldocdesv ("
        xSTSQL = xSTSQL & " oid_doc          INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_origen  INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " tipo_doc         CHAR(1) NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & " fecha_doc        DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00',"
        xSTSQL = xSTSQL & " piezas           DOUBLE(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " cantidad         DOUBLE(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " nivel            INT(11) NOT NULL  DEFAULT '0') ENGINE=MyISAM"
        'Expedientes de documentos nivel X (derivados)
        'Para mejorar el tamaño de los datos y evitar Joins seguidos
        oCone.ESql(xSTSQL)
        xSTSQL = "CREATE TEMPORARY TABLE " & Me.oCone.aDB.Mantener & "tmpldocdesvniv ("
        xSTSQL = xSTSQL & " oid_doc          INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_origen  INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " tipo_doc         CHAR(1) NOT NULL DEFAULT ' ',"
        xSTSQL = xSTSQL & " fecha_doc        DATETIME NOT NULL DEFAULT '1900-01-01 00:00:00',"
        xSTSQL = xSTSQL & " piezas           DOUBLE(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " cantidad         DOUBLE(16,8) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " nivel            INT(11) NOT NULL  DEFAULT '0') ENGINE=MyISAM"
        'Expedientes de documentos referenciados
        oCone.ESql(xSTSQL)
        'Expedientes de documentos origen de referencias
        xSTSQL = "CREATE TEMPORARY TABLE " & Me.oCone.aDB.Mantener & "tmpldocref ("
        xSTSQL = xSTSQL & " oid_doc          INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_ref      INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_ref     INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " nivel            INT(11) NOT NULL  DEFAULT '0') ENGINE=MyISAM"
        'Expedientes de documentos referenciados
        'Para mejorar el tamaño de los datos y evitar Joins seguidos
        oCone.ESql(xSTSQL)
        ' Same as tmpldocref without the nivel column.
        xSTSQL = "CREATE TEMPORARY TABLE " & Me.oCone.aDB.Mantener & "tmpldocrefniv ("
        xSTSQL = xSTSQL & " oid_doc          INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc         INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_ref      INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_ldoc_ref     INT(11) NOT NULL DEFAULT '0',"
        xSTSQL = xSTSQL & " oid_doc_refusion INT(11) NOT NULL DEFAULT '0') ENGINE=MyISAM"
        'Expedientes de documentos origen de referencias
        oCone.ESql(xSTSQL)

    End Sub

    ''' <summary>
    ''' Adds secondary indexes after the rows are loaded. MySQL rejects a second run because the
    ''' index names already exist. oid_art also leads the primary key.
    ''' </summary>
    Public Sub IndexarTablaArticulosSeleccionados()
        oCone.ESql("ALTER TABLE " & xTblArticulos & _
                   " ADD KEY oid_art (oid_art), " & _
                   " ADD KEY oid_formafac (oid_formafac), " & _
                   " ADD KEY oid_concefac (oid_concefac), " & _
                   " ADD KEY oid_almacen (oid_almacen), " & _
                   " ADD KEY fyh_inicio (fyh_inicio)")

    End Sub

#End Region

#Region "Llamadas desde entidades"

    ''' <summary>
    ''' Adds one row to the per-document table for each svconcefacart row matching the article,
    ''' formafac and concefac, provided that row has ctrlstock or lote set. If none match, nothing
    ''' is inserted. The warehouse, quantity and amounts come from the parameters, not from
    ''' svconcefacart.
    ''' </summary>
    Public Sub CtrlStockAgregaArtDoc(ByVal xOIDDoc As Integer, _
                            ByVal TipoDoc As String, _
                            ByVal FechaDoc As String, _
                            ByVal xOIDArt As Integer, _
                            ByVal xOidFormafac As Integer, _
                            ByVal xOidConcefac As Integer, _
                            ByVal xOidAlmacen As Integer, _
                            ByVal Cantidad As Double, _
                            Optional ByVal Precio As Double = 0, _
                            Optional ByVal ImporteDescuento As Double = 0, _
                            Optional ByVal ImportePortes As Double = 0)

        xSTSQL = "INSERT INTO " & xTblArtDoc & " "
        xSTSQL = xSTSQL & "(oid_doc, tipo_doc, fecha_doc, oid_lote, "
        xSTSQL = xSTSQL & "oid_art, oid_formafac, oid_concefac, oid_almacen, cantidad, precio, descuento, portes) "
        ' oid_lote is always written as -1 for rows added here. Type and date pass through
        ' cVt.ToDB and cVt.ToDBFyH before being placed in the text.
        xSTSQL = xSTSQL & "SELECT " & CStr(xOIDDoc) & ", " & cVt.ToDB(TipoDoc) & ", " & cVt.ToDBFyH(FechaDoc) & ", " & CStr(-1)
        ' Numbers are formatted with InvariantCulture, so the decimal separator is always a dot
        ' whatever the machine's culture: 2.5 is written "2.5", never "2,5", which would split
        ' into two SQL values.
        xSTSQL = xSTSQL & ",oid_art, oid_formafac, oid_concefac, " & cVt.ToDB(CLng(xOidAlmacen)) & ", " & _
                            Cantidad.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & Precio.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & _
                            ImporteDescuento.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & ImportePortes.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        ' Reads from the company database derived from the _oidempresa setter, so the company id
        ' must be set before this runs.
        xSTSQL = xSTSQL & "FROM " & Me.xDBProyecto & ".svconcefacart "
        xSTSQL = xSTSQL & "WHERE oid_art = " & cVt.ToDB(CLng(xOIDArt)) & " "
        xSTSQL = xSTSQL & "AND oid_formafac = " & cVt.ToDB(CLng(xOidFormafac)) & " "
        xSTSQL = xSTSQL & "AND oid_concefac = " & cVt.ToDB(CLng(xOidConcefac)) & " "
        'Si es un artículo de control ya no nos preocupa que tenga familias/lotes
        'SOLO trabajaremos con el artículo y opcionalmente con la familia primera (ctrstock)
        'Esto último posibilita contabilizar los artículos de formas sin lote
        'Por lo tanto no estorba.
        xSTSQL = xSTSQL & "AND ((ctrlstock != 0) OR (lote != 0))"

        oCone.ESql(xSTSQL)

    End Sub


    ''' <summary>
    ''' Runs the steps in a fixed order, reporting progress as step n of 9. The traceability table
    ''' is created first because every later step depends on it, and ActualizarCamposStock runs
    ''' last, after all line sources are loaded. Document, traslado, regularización, ticket, parte
    ''' and fabricación lines all span from DTUltCierre's first "fecha" to FechaFin.
    ''' </summary>
    Public Sub GenerarDatosStockTemp(ByVal FechaIni As String, ByVal FechaFin As String)
        LanzarEventoProcesando(1, 9, "Preparando estructuras temporales")
        CrearTablaTrazabilidadStock()
        LanzarEventoProcesando(2, 9, "Preparando articulos")
        Me.TemporalLineasUltimoCierre2("", "")
        LanzarEventoProcesando(3, 9, "Preparando documentos")
        ' Called once with the first flag False and once with it True, so both variants are loaded
        ' for the same date range.
        Me.TemporalLineasDocStock(False, "", DTUltCierre.Rows(0)("fecha"), FechaFin)
        Me.TemporalLineasDocStock(True, "", DTUltCierre.Rows(0)("fecha"), FechaFin)
        LanzarEventoProcesando(4, 9, "Preparando traslados")
        Me.TemporalLineasTraslado(False, "", DTUltCierre.Rows(0)("fecha"), FechaFin, "", "")
        LanzarEventoProcesando(5, 9, "Preparando regularizaciones")
        Me.TemporalLineasRegularizacion(False, "", DTUltCierre.Rows(0)("fecha"), FechaFin, "")
        LanzarEventoProcesando(6, 9, "Preparando tickets")
        ' Uses a non-short-circuit Or: ticket lines load when either TPV flag is set, and both
        ' flag values are processed.
        If oCone.aMyDAF.oModulos.TPV Or oCone.aMyDAF.oModulos.TPVDesconectado Then
            Me.TemporalLineasTicket(False, "", DTUltCierre.Rows(0)("fecha"), FechaFin, "", "")
            Me.TemporalLineasTicket(True, "", DTUltCierre.Rows(0)("fecha"), FechaFin, "", "")
        End If
        LanzarEventoProcesando(7, 9, "Preparando partes")
        ' Uses And, so parte lines load only when both Partes and ResPartes are enabled. Progress
        ' step 7 is reported whether or not these lines load.
        If oCone.aMyDAF.oModulos.Partes And oCone.aMyDAF.oModulos.ResPartes Then
            Me.TemporalLineasParte(False, "", DTUltCierre.Rows(0)("fecha"), FechaFin, "", "")
        End If
        LanzarEventoProcesando(8, 9, "Preparando fabricaciones")
        ' Only the fabricación step takes no leading flag, and it runs only when that module is
        ' active.
        If oCone.aMyDAF.oModulos.Fabricacion Then
            Me.TemporalLineasFabricacion("", DTUltCierre.Rows(0)("fecha"), FechaFin, "", "")
        End If
        LanzarEventoProcesando(9, 9, "Actualizando campos")
        ActualizarCamposStock()

    End Sub

#End Region

End Class
