' Queues outgoing mail in agente.hadamail, sends it later through an SMTP server whose settings
' live in agente.hadacom, and writes the result back to the mail rows and to the documents the
' mail came from. RegistrarEmail writes one row per recipient, and all rows share one oid_mail.
' EnviarMail then loads those rows into xDTMensaje, builds the message through the private
' helpers, sends it, and runs MarcarMensajesOK or MarcarMensajesError, RegEnvioDoc and
' EliminarCarpetaAdj in that order. The helpers share state through fields such as xDTMensaje,
' xIncidencia, xEstadoMail, xFechaEnvio and Adjuntos, so they only work after EnviarMail has
' filled them. The msource text built by DeterminarOrigenEnvio links a mail to its documents, and
' EnviaMailing retries the sends for a whole table of mails.
Imports System.Net.Mail
Imports System.IO
Imports System.Windows.Forms

Public Class MyEmail

#Region "Declaraciones"
    'OBJETOS
    Private oSMTP As New System.Net.Mail.SmtpClient
    ''' <summary>
    ''' The SMTP settings are filled by CargarSMTP or by the properties below, and are read by
    ''' GuardarSMTP and EnviarMail; xPass holds the password decrypted.
    ''' </summary>
    Private xAlias As String
    Private xUser As String
    Private xPass As String
    Private xHost As String
    Private xPort As String
    Private xE_SSL As Boolean
    Private xTimeOut As Integer
    ''' <summary>
    ''' The folder name is computed once, when the instance is created, so every send from this
    ''' instance uses the same folder; PrepararAdjuntos creates it on demand and EliminarCarpetaAdj
    ''' deletes it after each send.
    ''' </summary>
    Private xFolderAttach As String = (My.Application.Info.DirectoryPath & "\FA" & Date.Now.ToString("yyMMhhHHmmss")).Trim
    'VARIABLES
    Private xDTMensaje As DataTable
    Private xDe As String
    Private xPara As String
    Private xCC As String
    Private xCCO As String
    Private xAsunto As String
    Private xMensaje As String
    Private Adjuntos() As String
    ''' <summary>
    ''' Collects the problems of one send; EnviarMail clears it at the start, and any text left in
    ''' it makes the send count as failed.
    ''' </summary>
    Private xIncidencia As String = ""
    Private xFechaEnvio As DateTime
    ''' <summary>
    ''' "1" is written after a good send and "2" after a failed one, into hadamail.mstatus and
    ''' svdoc.estado_mail; RegProgramacionDoc writes "0" and DelEmail writes "-1" to svdoc.
    ''' </summary>
    Private xEstadoMail As String
    'Puntero al objeto MyDVR
    Private oDvrMail As MyDVR = Nothing
#End Region

#Region "Constructores"
    ''' <summary>
    ''' The MyDVR object given here handles every query (LDT), statement (ESql), encryption and
    ''' stored file this class uses.
    ''' </summary>
    Public Sub New(ByVal pCone As MyDVR)
        MyBase.New()
        oDvrMail = pCone
    End Sub

#End Region

#Region "Metodos para Eliminar mensajes desde Campos que tienen Envio por Mail"
    ''' <summary>
    ''' Deletes a queued mail and, when its msource points to a type "F" document, clears that
    ''' document's link to the mail.
    ''' </summary>
    Public Sub DelEmail(ByVal xOid_mail As String)
        '
        '   Ej.  xOrigen(0) = Form,xOrigen(1) = TablaForm,xOrigen(2) = XOID_DOC,xOrigen(3) = NUMERO DE DOCUMENTO
        '
        Dim xSQL As String
        Dim dt As New DataTable
        Dim dtd As New DataTable
        Dim xSrc As String
        Dim xTablaEmisor As String, xOidEmisor As String, xTipoEmisor As String, xOrg() As String
        '
        'Averiguamos si el Email tiene Origen
        '
        xSQL = "SELECT * FROM agente.hadamail WHERE oid_mail = '" & SqlTexto(xOid_mail) & "'"
        dt = oDvrMail.LDT(xSQL)
        ' When no row matches, nothing is deleted and the method returns at once.
        If dt Is Nothing OrElse dt.Rows.Count < 1 Then Return
        '
        'Averiguamos el codigo fuente del Email
        '
        xSrc = dt.Rows(0).Item("msource").ToString.Trim
        ' Split always returns at least one element, so xOrg(0) exists even when msource is empty.
        xOrg = xSrc.Split(",")
        xTipoEmisor = xOrg(0)
        '
        '   Eliminamos el Email
        '
        oDvrMail.ESql("DELETE FROM agente.hadamail WHERE oid_mail = '" & SqlTexto(xOid_mail) & "'")
        '
        'Si el código fuente es correcto se borrar el enlace
        '
        If xOrg IsNot Nothing AndAlso xOrg.Length = 4 Then
            xTablaEmisor = xOrg(1)
            xOidEmisor = xOrg(2)
            Select Case xTipoEmisor
                Case "F"
                    ' The empty oid_mail, the 1980 date and state -1 are the values this class
                    ' uses for a document with no mail.
                    xSQL = "UPDATE " & SqlIdentificador(xTablaEmisor & "svdoc") & " SET oid_mail = '', fecha_mail = '1980-01-01 00:00:00', estado_mail = '-1' WHERE oid_doc = '" & SqlTexto(xOidEmisor) & "'"
                    oDvrMail.ESql((xSQL))
                Case Else
            End Select
        End If

    End Sub
#End Region

#Region "Metodos Servidor SMTP"
    ''' <summary>
    ''' Loads the row of agente.hadacom for this oid_serv with tipo_serv 'mail' into the fields; it
    ''' returns True whether or not a row was found.
    ''' </summary>
    Public Function CargarSMTP(ByVal oid_serv As String) As Boolean
        'Carga los datos del servidor SMTP en las Propiedades del MyEmail
        'Los datos se cargan en las propiedades del MyEmail
        '
        Dim dto As DataTable
        Dim ESql = "SELECT * FROM agente.hadacom WHERE oid_serv = '" & SqlTexto(oid_serv) & "' AND tipo_serv = 'mail'"
        '
        dto = oDvrMail.LDT(ESql)
        '
        If dto IsNot Nothing AndAlso dto.Rows.Count > 0 Then
            '
            xAlias = dto.Rows(0).Item("alias").ToString
            xUser = dto.Rows(0).Item("cuenta").ToString
            ' The password is stored encrypted: DesEncripta is applied here, and GuardarSMTP
            ' applies Encripta before writing.
            xPass = oDvrMail.DesEncripta(dto.Rows(0).Item("pass").ToString)
            xHost = dto.Rows(0).Item("host").ToString
            xPort = dto.Rows(0).Item("port").ToString()
            ' An essl value other than "1" or "0" leaves xE_SSL at whatever value it had before.
            If dto.Rows(0).Item("essl").ToString = "1" Then
                xE_SSL = True
            ElseIf dto.Rows(0).Item("essl").ToString = "0" Then
                xE_SSL = False
            End If
            ' CInt throws when TimeOut is empty or not numeric; inside EnviarMail that exception
            ' reaches the outer Catch, and the mail is marked as failed.
            xTimeOut = CInt(dto.Rows(0).Item("TimeOut").ToString())
            '
        Else
            '
            xAlias = ""
            xUser = ""
            xPass = ""
            xHost = ""
            xPort = ""
            xTimeOut = 10
            xE_SSL = False

        End If
        Return True
    End Function
    ''' <summary>
    ''' Writes the current field values: modo "A" inserts and "M" updates, and any other modo writes
    ''' nothing; the function has no Return, so it yields False in every case.
    ''' </summary>
    Public Function GuardarSMTP(ByVal modo As String, Optional ByVal oid_serv As String = "") As Boolean
        'Guarda un servidor SMTP en la BD
        Dim ESql = ""
        Dim ssl As String
        If xE_SSL Then
            ssl = "1"
        Else
            ssl = "0"
        End If
        '
        Select Case modo
            Case "A"
                '
                'Alta del servidor smtp incluyendo el nombre
                '
                ESql = "INSERT INTO agente.hadacom (oid_serv,tipo_serv,alias,cuenta,"
                ESql &= "pass,host,port,essl,TimeOut) VALUES ('" & SqlTexto(oid_serv) & "','mail','"
                ' The password is encrypted before being escaped, so hadacom never holds the plain
                ' text.
                ESql &= SqlTexto(xAlias) & "','" & SqlTexto(xUser) & "','" & SqlTexto(oDvrMail.Encripta(xPass))
                ESql &= "','" & SqlTexto(xHost) & "','"
                ESql &= SqlTexto(xPort) & "','" & ssl & "','" & xTimeOut & "')"
                oDvrMail.ESql((ESql))
                '
                '   Fin del Add
                '
            Case "M"
                '
                '   Modificación del Cliente SMTP
                '
                ESql = "UPDATE agente.hadacom SET cuenta = '" & SqlTexto(xUser) & "', pass = '" & SqlTexto(oDvrMail.Encripta(xPass))
                ESql &= "', host = '" & SqlTexto(xHost) & "', port = '" & SqlTexto(xPort)
                ESql &= "', essl = " & ssl & ", TimeOut = '" & xTimeOut
                ESql &= "' WHERE oid_serv = '" & SqlTexto(oid_serv)
                ESql &= "' AND tipo_serv = 'mail'"
                ' The update changes account, password, host, port, SSL and timeout, but not
                ' alias; it matches on oid_serv and tipo_serv 'mail'.
                oDvrMail.ESql((ESql))
                '
        End Select
        '
        '   Fin del Update
        '
    End Function
#End Region

#Region "Metodos del envio de Email"

    ''' <summary>
    ''' Returns "" when the MailAddress constructor accepts the text, and the exception message
    ''' otherwise; empty or Nothing input also fails and returns a message.
    ''' </summary>
    Public Function ValidarEmail(ByVal email As String) As String
        Try
            Dim validEmail = New MailAddress(email)
            Return ""
        Catch ex As Exception
            Return ex.Message.ToString
        End Try

    End Function
    ''' <summary>
    ''' Queues a mail and returns its oid as text, or "" when an exception occurs; each valid
    ''' recipient list adds one row per address, and rows of type to, cc and cco all share that oid.
    ''' </summary>
    Public Function RegistrarEmail(ByVal xDe As String, ByVal xPara As String, ByVal xAsunto As String, ByVal xMensaje As String,
                                   ByVal xorigen As String, Optional ByVal xFechaEnvio As String = "1980-01-01 00:00:00",
                                   Optional ByVal xOid_serv As String = "-1", Optional ByVal xCC As String = "",
                                   Optional ByVal xCCO As String = "", Optional ByVal xAdjunto As String = "",
                                   Optional ByVal xPlantilla As String = "-1", Optional ByVal xBorrarAdjuntos As Boolean = False) As String
        '
        Dim ESql As String = ""
        Dim iBool As Short
        Dim Pque As String
        Dim xFprevista As DateTime
        Dim XNumero As Integer
        Dim xEjecutar As String = ""
        '
        Dim Para() As String 'Conjunto de Direcciones Email de Destinatarios en "To"
        Dim Cc() As String 'Conjunto de Direcciones Email de Destinatarios en "Cc"
        Dim Cco() As String 'Conjunto de Direcciones Email de Destinatarios en "Cco"
        '
        Dim pjto As String 'Objeto del ciclo
        Dim pjcc As String 'Objeto del ciclo
        Dim pjcco As String 'Objeto del ciclo
        '
        Try
            '
            'Grabamos la tabla de mensajes
            '
            xFprevista = Convert.ToDateTime(xFechaEnvio)
            ' One oid is drawn for the whole mail, so that EnviarMail can later read every
            ' recipient row with a single oid_mail.
            XNumero = oDvrMail.ObtenerOid(1)
            If xBorrarAdjuntos Then iBool = 1 Else iBool = 0
            '
            'Formateamos los adjuntos
            '
            If xAdjunto <> "" Then
                ' Backslashes are stored as slashes; PrepararAdjuntos turns them back into
                ' backslashes for paths on disk.
                xAdjunto = xAdjunto.Replace("\", "/")
            End If
            '
            'Formateamos la plantilla
            '
            If xPlantilla <> "" Then
                xPlantilla = xPlantilla.Replace("\", "/")
            End If
            '
            'Revisamos los destinatarios "To"
            '
            Pque = xPara.Replace(";", ",")
            ' Every address of the list is checked. If ValidarEmail rejects one, no row is
            ' written for this group and no error is raised.
            If Pque.Split(",").All(Function(d) ValidarEmail(d.Trim) = "") Then
                Para = Pque.Trim.Split(",")
                For Each pjto In Para
                    xEjecutar = "INSERT INTO agente.hadamail " &
                                "(oid_mail, mfrom, mdest, mtype, msubject, mtext, oid_body, " &
                                "oid_attach, oid_serv, msource, fprevista, del_attach) " &
                                "VALUES ('" & XNumero & "','" & SqlTexto(xDe.Trim()) & "','" & SqlTexto(pjto.Trim()) & "','" & "to" & "','" & SqlTexto(xAsunto.Trim()) & "','" & SqlTexto(xMensaje) & "','" & SqlTexto(xPlantilla) & "','" &
                                    SqlTexto(xAdjunto) & "','" & SqlTexto(xOid_serv) & "','" & SqlTexto(xorigen) & "','" & xFprevista.ToString("yyyy-MM-dd HH:mm:ss") & "','" & iBool & "')"
                    oDvrMail.ESql(xEjecutar)
                Next
            End If
            '
            'Revisamos los destinatarios "Cc"
            '
            If xCC <> "" Then
                Pque = xCC.Replace(";", ",")
                If Pque.Split(",").All(Function(d) ValidarEmail(d.Trim) = "") Then
                    Cc = Pque.Trim.Split(",")
                    For Each pjcc In Cc
                        xEjecutar = "INSERT INTO agente.hadamail " &
                                    "(oid_mail, mfrom, mdest, mtype, msubject, mtext, oid_body, " &
                                    "oid_attach, oid_serv, msource, fprevista, del_attach) " &
                                    "VALUES ('" & XNumero & "','" & SqlTexto(xDe.Trim()) & "','" & SqlTexto(pjcc.Trim()) & "','" & "cc" & "','" & SqlTexto(xAsunto.Trim()) & "','" & SqlTexto(xMensaje) & "','" & SqlTexto(xPlantilla) & "','" &
                                        SqlTexto(xAdjunto) & "','" & SqlTexto(xOid_serv) & "','" & SqlTexto(xorigen) & "','" & xFprevista.ToString("yyyy-MM-dd HH:mm:ss") & "','" & iBool & "')"
                        oDvrMail.ESql(xEjecutar)
                    Next
                End If
            End If
            '
            'Revisamos los destinatarios "Cco"
            '
            If xCCO <> "" Then
                Pque = xCCO.Replace(";", ",")
                If Pque.Split(",").All(Function(d) ValidarEmail(d.Trim) = "") Then
                    Cco = Pque.Trim.Split(",")
                    For Each pjcco In Cco
                        xEjecutar = "INSERT INTO agente.hadamail " &
                                    "(oid_mail, mfrom, mdest, mtype, msubject, mtext, oid_body, " &
                                    "oid_attach, oid_serv, msource, fprevista, del_attach) " &
                                    "VALUES ('" & XNumero & "','" & SqlTexto(xDe.Trim()) & "','" & SqlTexto(pjcco.Trim()) & "','" & "cco" & "','" & SqlTexto(xAsunto.Trim()) & "','" & SqlTexto(xMensaje) & "','" & SqlTexto(xPlantilla) & "','" &
                                        SqlTexto(xAdjunto) & "','" & SqlTexto(xOid_serv) & "','" & SqlTexto(xorigen) & "','" & xFprevista.ToString("yyyy-MM-dd HH:mm:ss") & "','" & iBool & "')"
                        oDvrMail.ESql(xEjecutar)
                    Next
                End If
            End If
            ' The oid is returned even when every list was rejected and no row was written.
            RegistrarEmail = XNumero.ToString
            ' For a four-part type "F" source, this stores the new oid and the planned date on the
            ' document.
            RegProgramacionDoc(xorigen, XNumero, xFprevista)
        Catch ex As Exception
            ' On any failure the log file is overwritten with this one error, and the rows already
            ' inserted for this oid stay in the table.
            Dim rutalog As String = "C:\ArchivosDRARITEC\ErrorRegistroMail.log"
            Dim xstream As New System.IO.StreamWriter(rutalog)
            Dim cadena As String = "Error al registrar el correo para enviar: " + ex.Message
            xstream.WriteLine(cadena)
            xstream.Flush()
            xstream.Close()

            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Builds the four-part msource "tipo,empresa,oid_doc,num_doc"; for example "F", "emp12.",
    ''' "345" and "A-10" give "F,emp12.,345,A-10". A comma inside num_doc adds parts, and then
    ''' DelEmail and RegEnvioDoc no longer treat the source as four-part.
    ''' </summary>
    Public Function DeterminarOrigenEnvio(ByVal xTipo_doc As String, ByVal xEmpresa As String, ByVal xoid_doc As String, ByVal xNum_doc As String) As String

        If xTipo_doc = "" Then
            Return ""
        Else
            Return xTipo_doc.Trim & "," & xEmpresa.Trim & "," & xoid_doc.ToString.Trim & "," & xNum_doc.Trim
        End If
    End Function

    ''' <summary>
    ''' Two-part msource "tipo,tabla". RegEnvioDoc then updates the documents listed in that table for
    ''' the mail sent.
    ''' </summary>
    Public Function DeterminarOrigenEnvio(ByVal xTipo_doc As String, ByVal xTablaDocs As String) As String

        If xTipo_doc = "" Then
            Return ""
        Else
            ' xTablaDocs is not trimmed, so spaces around it become part of the table name that
            ' RegEnvioDoc uses.
            Return xTipo_doc.Trim & "," & xTablaDocs
        End If

    End Function

    ''' <summary>
    ''' Only type "F" produces text: the invoice number, the date read from the company's svdoc, and
    ''' the company name from usuarios.svempr; every other type returns "".
    ''' </summary>
    Public Function DeterminarTextoMail(Optional ByVal xTipo_doc As String = "", Optional ByVal xEmpresa As String = "", Optional ByVal xOid_doc As String = "", Optional ByVal xNum_doc As String = "") As String

        Dim xTexto As String = ""
        Dim xfecha_doc As String = ""
        Dim xnombreEmpresa As String = ""

        If xTipo_doc = "F" Then
            Dim xdt As New DataTable
            xdt = oDvrMail.LDT("SELECT fecha_doc FROM " & SqlIdentificador(xEmpresa & "svdoc") & " WHERE oid_doc = '" & SqlTexto(xOid_doc) & "'")
            If xdt IsNot Nothing AndAlso xdt.Rows.Count >= 1 Then xfecha_doc = xdt.Rows(0).Item("fecha_doc").ToString
            ' The last character and the first three are dropped, so "emp12." gives "12"; any
            ' xEmpresa shorter than four characters makes Remove throw.
            Dim xId_empresa As String = xEmpresa.Remove(xEmpresa.Length - 1, 1).Remove(0, 3)
            xdt = oDvrMail.LDT("SELECT razon_social FROM usuarios.svempr WHERE oid_empr = '" & SqlTexto(xId_empresa) & "'")
            If xdt IsNot Nothing AndAlso xdt.Rows.Count >= 1 Then xnombreEmpresa = xdt.Rows(0).Item("razon_social").ToString
            xTexto = "Se adjunta la siguiente factura: " & Environment.NewLine & Environment.NewLine
            xTexto &= "Factura número: " & xNum_doc & Environment.NewLine
            xTexto &= "Con fecha: " & xfecha_doc & Environment.NewLine & Environment.NewLine & Environment.NewLine
            xTexto &= "Un cordial saludo," & Environment.NewLine
            xTexto &= xnombreEmpresa

        End If

        Return xTexto

    End Function

    ''' <summary>
    ''' Only type "F" gets a subject; every other type returns "".
    ''' </summary>
    Public Function DeterminarAsuntoMail(Optional ByVal xTipo_doc As String = "", Optional ByVal xNum_doc As String = "") As String

        Dim xAsunto As String = ""

        If xTipo_doc = "F" Then
            xAsunto = "DAFWin: Envio de la factura " & xNum_doc
        End If

        Return xAsunto

    End Function
    ''' <summary>
    ''' Takes a comma list of days of the month and returns the next one, from today on, at
    ''' 23:59:59; an empty list means today at 23:59:59.
    ''' </summary>
    Public Function DeterminarFechaEnvio(Optional ByVal xStrFecha_mail As String = "") As DateTime
        Dim xFecha_envio As Date = DateTime.Now
        If xStrFecha_mail <> "" Then
            Dim xfechas() As String = xStrFecha_mail.Trim.Split(",")
            Dim strFechaEnvio As String
            Dim xFechasEnvio(xfechas.Length - 1) As Date
            Dim i As Short
            Dim iBool As Boolean
            Dim xDia As Short
            For i = 0 To xfechas.Length - 1 Step 1
                ' The text is built day first and parsed by IsDate and CDate, so the result
                ' depends on the current culture reading dd/MM/yyyy.
                strFechaEnvio = xfechas(i) & "/" & DateTime.Now.ToString("MM/yyyy") & " 23:59:59"
                iBool = IsDate(strFechaEnvio)
                If iBool = False Then
                    ' A day that does not exist in this month, such as 31 in a 30-day month, is
                    ' replaced by the month's last day.
                    xDia = DateTime.DaysInMonth(DateTime.Now.Year, DateTime.Now.Month)
                    xFechasEnvio(i) = CDate(xDia & "/" & DateTime.Now.ToString("MM/yyyy") & " 23:59:59")
                Else
                    xFechasEnvio(i) = CDate(strFechaEnvio)
                End If
            Next
            ' After sorting, the first day that is not earlier than today is chosen; for example,
            ' with today the 20th and "5,25", the result is the 25th of this month.
            Array.Sort(xFechasEnvio)
            For i = 0 To xFechasEnvio.Length - 1 Step 1
                If xFechasEnvio(i).Day >= DateTime.Now.Day Then
                    xFecha_envio = xFechasEnvio(i)
                    Return xFecha_envio
                Else
                    ' When every day is earlier than today, the earliest one moves to next month;
                    ' for example, with today the 20th and "5,10", the result is the 5th of next
                    ' month.
                    If i = (xfechas.Length - 1) Then
                        xFecha_envio = xFechasEnvio(0).AddMonths(1)
                        Return xFecha_envio
                    End If
                End If
            Next
        Else
            xFecha_envio = CDate(DateTime.Now.ToString("dd/MM/yyyy 23:59:59"))
            Return xFecha_envio
        End If

    End Function

#Region "Propiedades"
    ''' <summary>
    ''' These properties read and write the same fields as CargarSMTP and GuardarSMTP; _Pass is
    ''' plain text, and it is encrypted only when GuardarSMTP saves it.
    ''' </summary>
    Public Property _Alias As String
        Set(ByVal value As String)
            xAlias = value
        End Set
        Get
            Return xAlias
        End Get
    End Property
    Public Property _User As String
        Set(ByVal value As String)
            xUser = value
        End Set
        Get
            Return xUser
        End Get
    End Property
    Public Property _Pass As String
        Set(ByVal value As String)
            xPass = value
        End Set
        Get
            Return xPass
        End Get
    End Property
    Public Property _Host As String
        Set(ByVal value As String)
            xHost = value
        End Set
        Get
            Return xHost
        End Get
    End Property

    Public Property _Port As String
        Set(ByVal value As String)
            xPort = value
        End Set
        Get
            Return xPort
        End Get
    End Property

    Public Property _TimeOut As Integer
        Set(ByVal value As Integer)
            xTimeOut = value
        End Set
        Get
            Return xTimeOut
        End Get
    End Property

    Public Property _SSL As Boolean
        Set(ByVal value As Boolean)
            xE_SSL = value
        End Set
        Get
            Return xE_SSL
        End Get
    End Property

#End Region

#End Region

#Region "Integridad de los mensajes"
    ''' <summary>
    ''' Sends one queued mail and returns "" on success, or the collected incident text;
    ''' EnviaMailing treats only "" as sent. Each result is also written to hadamail and to the
    ''' linked documents.
    ''' </summary>
    Public Function EnviarMail(ByVal oid_mail As String) As String
        'Cargamos los datos del mensaje
        'Enviamos el correo
        'Marcamos el estado del envio
        Dim ESql As String = ""
        Dim MsgAviso As String = ""
        Dim xMsg As System.Net.Mail.MailMessage
        Dim xSMTPEx As System.Net.Mail.SmtpException
        '
        Adjuntos = New String(0) {}
        '
        Try
            '
            xIncidencia = ""
            '
            'Buscamos el mensaje
            ESql = "SELECT * FROM agente.hadamail WHERE oid_mail = '" & SqlTexto(oid_mail) & "'"
            ' Every recipient row of the mail is loaded; the sender, subject and text are taken
            ' from the first row.
            xDTMensaje = oDvrMail.LDT(ESql)
            '
            'Si hay Algo....
            If xDTMensaje IsNot Nothing AndAlso xDTMensaje.Rows.Count >= 1 Then
                'Capturamos las propiedades del Email
                xDe = xDTMensaje.Rows(0).Item("mfrom").ToString
                xAsunto = xDTMensaje.Rows(0).Item("msubject").ToString
                xMensaje = xDTMensaje.Rows(0).Item("mtext").ToString
                'Construimos el Mensaje
                xMsg = ConstruirMensaje()
                If xMsg IsNot Nothing Then
                    '
                    ' Cargamos Los datos del SMTP
                    '
                    ' CON TODOS LOS DESTINATARIOS....
                    '
                    If CargarSMTP(xDTMensaje.Rows(0).Item("oid_serv").ToString) Then
                        ' The settings come from the server named in the mail row, so mails in the
                        ' same run can use different servers.
                        oSMTP.Credentials = New System.Net.NetworkCredential(_User, _Pass)
                        oSMTP.Host = _Host
                        ' Integer.Parse throws on an empty or non-numeric port, and the outer
                        ' Catch then marks the mail with state "2".
                        oSMTP.Port = Integer.Parse(_Port)
                        ' The timeout is stored in seconds and the client takes milliseconds, so
                        ' 10 becomes 10000.
                        oSMTP.Timeout = 1000 * _TimeOut
                        oSMTP.EnableSsl = _SSL
                        '
                        '   Realizamos el envio del Email
                        '
                        Try
                            ' Only an SmtpException is turned into an incident here; any other
                            ' exception goes to the outer Catch.
                            oSMTP.Send(xMsg)

                        Catch xerror As SmtpException
                            xSMTPEx = xerror
                            xIncidencia = xSMTPEx.Message
                        End Try
                        ' Disposing the attachments releases their files before EliminarCarpetaAdj
                        ' tries to delete the folder.
                        xMsg.Attachments.Dispose()
                        Threading.Thread.Sleep(1000)
                        ' The time is cut to whole seconds, and the same value is then written to
                        ' hadamail and to svdoc.
                        xFechaEnvio = CDate(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                        '
                        ' Analizamos los resultados del envio....
                        '
                        If xMsg.DeliveryNotificationOptions = DeliveryNotificationOptions.OnFailure Or xIncidencia <> "" Then
                            xIncidencia &= " - El mensaje no ha llegado correctamente a uno o más destinatarios."
                            xEstadoMail = "2"
                            ' Status rows are written first, then the documents are updated, then
                            ' the temporary folder is removed.
                            MarcarMensajesError()
                            RegEnvioDoc()
                            EliminarCarpetaAdj()
                        Else
                            xEstadoMail = "1"
                            MarcarMensajesOK()
                            RegEnvioDoc()
                            EliminarCarpetaAdj()
                            xIncidencia = ""
                            'BORRADO DEL ADJUNTO EN FUNCION DE LO QUE INDIQUE EL USUARIO 
                            If xDTMensaje.Rows(0).Item("del_attach").ToString = "1" Then
                                EliminarAdjuntos()
                            End If
                        End If
                        xMsg = Nothing
                    Else
                        xIncidencia &= " - No hay configuración para el servidor SMTP."
                    End If
                    '
                End If
                MsgAviso = xIncidencia
            End If
            Return MsgAviso
            '
        Catch ex As Exception
            ' The date written here is whatever xFechaEnvio holds from an earlier call on this
            ' instance, because this path never updates it.
            xEstadoMail = "2"
            xIncidencia &= " - " & ex.Message
            MarcarMensajesError()
            MsgAviso = xIncidencia
            Return MsgAviso
        End Try

    End Function

    ''' <summary>
    ''' Sends the mail of each row in tablaDocs, making up to three passes; it logs each result to a
    ''' file, shows a summary and then drops tablaDocs.
    ''' </summary>
    Public Sub EnviaMailing(ByVal tablaDocs As String)
        Dim xIntentos As Integer
        Dim strnomTxtaEnviar As String
        Dim hora As String = DateTime.Now.ToString
        hora = hora.Replace("/", "").Replace(" ", "").Replace(":", "")
        ' The name is the current date and time with slashes, spaces and colons removed, appended
        ' to EnvioMailing in that folder.
        strnomTxtaEnviar = "C:\ArchivosDRARITEC\EnvioMailing" & hora & ".log"
        Dim StreamTxtaEnviar As StreamWriter = New StreamWriter(strnomTxtaEnviar)
        StreamTxtaEnviar.WriteLine("LOG ENVIO DE CORREOS ELECTRONICOS DE DOCUMENTOS")
        StreamTxtaEnviar.WriteLine("-----------------------------------------------")
        StreamTxtaEnviar.WriteLine()
        StreamTxtaEnviar.Flush()
        Dim xEjecutar As String = ""
        Dim xnumFinal As Integer = 0
        Dim xnum_doc As String = ""
        Dim xDt As DataTable
        Dim xsql As String

        Dim colOk As DataColumn
        ' The added "ok" column remembers which rows have already been sent, so later passes skip
        ' them.
        colOk = New DataColumn("ok", Type.GetType("System.Byte"))
        colOk.DefaultValue = 0

        xnum_doc = ""
        ' GROUP BY oid_cue leaves one row per oid_cue, and each row must hold oid_mail and
        ' num_doc.
        xsql = "SELECT * FROM " & SqlIdentificador(tablaDocs) & " GROUP BY oid_cue"
        xDt = oDvrMail.LDT(xsql)
        xDt.Columns.Add(colOk)
        If (Not IsNothing(xDt)) AndAlso xDt.Rows.Count > 0 Then
            Dim x As Byte = 0
            ' x counts the passes 0, 1 and 2, so a failing mail is tried at most three times.
            Do
                StreamTxtaEnviar.WriteLine()
                StreamTxtaEnviar.WriteLine((x + 1) & "a PASADA DE ENVIOS")
                StreamTxtaEnviar.WriteLine("--------------------")
                StreamTxtaEnviar.WriteLine()
                xIntentos = 0
                For Each xdr As DataRow In xDt.Rows
                    xIntentos += 1
                    If xdr("ok") <> 1 Then
                        If EnviarMail(xdr("oid_mail").ToString) = "" Then
                            StreamTxtaEnviar.WriteLine("   OK       " & xdr("oid_mail").ToString)
                            xdr("ok") = 1
                            xnumFinal += 1
                        Else
                            StreamTxtaEnviar.WriteLine("   ERROR    " & xdr("oid_mail").ToString)
                            xdr("ok") = 0
                            ' Only failures in the last pass are listed; xIntentos equals the row
                            ' count only for the last row, which is therefore added without a
                            ' trailing comma.
                            If x = 2 Then
                                If xIntentos = xDt.Rows.Count Then
                                    xnum_doc += xdr("num_doc").ToString
                                Else
                                    xnum_doc &= xdr("num_doc").ToString & ","
                                End If
                            End If
                        End If
                    End If
                Next
                x += 1
            Loop While x <= 2

            StreamTxtaEnviar.WriteLine()
            StreamTxtaEnviar.WriteLine("-------------------------------")
            StreamTxtaEnviar.WriteLine()
            StreamTxtaEnviar.WriteLine("TOTAL MAILS ENVIADOS: " & xnumFinal)
            StreamTxtaEnviar.WriteLine("DOCUMENTOS NO ENVIADOS: " & xnum_doc)
            StreamTxtaEnviar.Close()
            ' The summary reports full success only when every grouped row was sent in one of the
            ' passes.
            If xnumFinal = xDt.Rows.Count Then
                MessageBox.Show("Todos los correos se han enviado correctamente." & Environment.NewLine & "Total de correos enviados: " & xnumFinal, "Información mailing", MessageBoxButtons.OK)
            Else
                MessageBox.Show("Han habido problemas en los envios de los correos." & Environment.NewLine & "Los siguientes documentos no se han enviado correctamente: " & Environment.NewLine & xnum_doc & Environment.NewLine & "Pruebe a reenviarlos manualmente.", "Información mailing", MessageBoxButtons.OK)
            End If
            ' The table is dropped only after all sends, because RegEnvioDoc reads it for two-part
            ' sources while each mail is sent.
            xEjecutar = "DROP TABLE IF EXISTS " & SqlIdentificador(tablaDocs)
            oDvrMail.ESql(xEjecutar)
            StreamTxtaEnviar.Close()
        End If

    End Sub
#Region "Funciones Privadas para el Envio de Mensaje"
    ''' <summary>
    ''' Adds each row's mdest to To, CC or Bcc according to mtype; rows with another mtype are
    ''' ignored, and invalid addresses are added to xIncidencia, separated by commas.
    ''' </summary>
    Private Sub ConstruirDestinatarios(ByRef xMsg As MailMessage)
        'Establece los destinatarios de los mensajes excepto los de adjuntos
        '
        Dim xMail As String
        For Each xFila As DataRow In xDTMensaje.Rows
            xMail = xFila.Item("mdest").ToString()
            If ValidarEmail(xMail) = "" Then
                Select Case xFila.Item("mtype").ToString()
                    Case "to" : xMsg.To.Add(xMail)
                    Case "cc" : xMsg.CC.Add(xMail)
                    Case "cco" : xMsg.Bcc.Add(xMail)
                End Select
            Else
                If xIncidencia <> "" Then
                    xIncidencia &= "," & xMail
                Else
                    xIncidencia = xMail
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Fills Adjuntos from the comma list in oid_attach and attaches each entry; for example
    ''' "12,C:/docs/a.pdf" attaches stored file 12 and the disk file C:\docs\a.pdf.
    ''' </summary>
    Private Sub PrepararAdjuntos(ByRef xMsg As MailMessage)
        'Establece los adjuntos del mensaje
        Dim esNumerico As Boolean
        Dim numero As Integer
        Dim xpathfile As String = ""
        Dim xnumarcEmp As Integer = 0
        Adjuntos = xDTMensaje.Rows(0).Item("oid_attach").ToString.Trim.Split(",")
        If Adjuntos IsNot Nothing Then
            Dim xstrOidAdj As String
            Dim dtFils As DataTable
            Dim xadj As Attachment
            Dim nomArchivo As String
            Dim xAdjFisico As Attachment
            For Each xstrOidAdj In Adjuntos
                ' A token that parses as an integer is a stored file id; any other non-empty token
                ' is a path on disk.
                esNumerico = Int32.TryParse(xstrOidAdj, numero)
                If xstrOidAdj <> "" And esNumerico = True Then
                    'ADJUNTOS DESDE LA BASE DE DATOS 
                    If Not Directory.Exists(xFolderAttach) Then Directory.CreateDirectory(xFolderAttach)
                    dtFils = oDvrMail.LDT("SELECT nombre FROM agente.archivosdb WHERE oid_file = '" & xstrOidAdj & "'")
                    If dtFils IsNot Nothing AndAlso dtFils.Rows.Count >= 1 Then
                        nomArchivo = dtFils.Rows(0).Item("nombre").ToString()
                        ' The file is written into the folder, and the path is rebuilt from the
                        ' name in archivosdb, so that name must match the file ToPath writes.
                        oDvrMail.getFile(CLng(xstrOidAdj)).ToPath(xFolderAttach)
                        xpathfile = xFolderAttach & "\" & nomArchivo
                        xadj = New System.Net.Mail.Attachment(xpathfile)
                        xMsg.Attachments.Add(xadj)
                    End If
                ElseIf xstrOidAdj <> "" And esNumerico = False Then
                    'ADJUNTOS FISICOS 
                    xstrOidAdj = xstrOidAdj.Replace("/", "\")
                    ' The Attachment constructor throws if the file is missing; ConstruirMensaje
                    ' then records the message and stops building.
                    xAdjFisico = New System.Net.Mail.Attachment(xstrOidAdj)
                    xMsg.Attachments.Add(xAdjFisico)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Replaces the body with an HTML template when oid_body names one; otherwise the plain text
    ''' from mtext stays.
    ''' </summary>
    Private Sub InsertarPlantilla(ByRef xMsg As MailMessage)
        'Inserta la plantilla específica si la hay
        Dim esNumerico As Boolean
        Dim numero As Integer
        Dim xNumOidFile As String = xDTMensaje.Rows(0).Item("oid_body").ToString
        Dim xOidFile As Integer
        esNumerico = Int32.TryParse(xNumOidFile, numero)
        If xNumOidFile <> "" And esNumerico = True Then
            ' Zero or a negative id, such as the default "-1" from RegistrarEmail, means no
            ' template, and the body is left unchanged.
            If Convert.ToInt32(xNumOidFile) > 0 Then
                xMsg.IsBodyHtml = True
                xOidFile = CInt(xNumOidFile)
                xMsg.Body = System.Text.Encoding.UTF8.GetString(CType(oDvrMail.getFile(xOidFile).ToStream(), MemoryStream).ToArray())
            End If
        ElseIf xNumOidFile <> "" And esNumerico = False Then
            ' Non-numeric text in oid_body is used as the HTML body itself.
            xMsg.IsBodyHtml = True
            xMsg.Body = xNumOidFile
        End If

    End Sub

    ''' <summary>
    ''' Builds the message from the loaded rows and always returns it, even when an exception
    ''' stopped the build partway.
    ''' </summary>
    Private Function ConstruirMensaje() As MailMessage
        'Construye el nuevo MailMessage para enviar
        Dim mnsj = New MailMessage
        Try
            ' An invalid or empty sender leaves From unset instead of throwing.
            If ValidarEmail(xDe) = "" Then
                Dim xFrom As New MailAddress(xDe)
                mnsj.From = xFrom
            End If
            ConstruirDestinatarios(mnsj)
            PrepararAdjuntos(mnsj)
            ' The text goes in first so that a template, when there is one, replaces it.
            mnsj.Body = xMensaje
            InsertarPlantilla(mnsj)
            mnsj.Subject = xAsunto
            mnsj.Priority = MailPriority.Normal
        Catch ex As Exception
            ' Steps after the failing one are skipped, and the incident text makes EnviarMail
            ' record the mail as failed.
            xIncidencia = xIncidencia & " - " & ex.Message
        End Try
        Return mnsj

    End Function

#End Region

#Region "Actualización del Estado de los Mensajes"

    ''' <summary>
    ''' Writes xEstadoMail, the send time and the incidents to every recipient row of the loaded
    ''' oid_mail.
    ''' </summary>
    Private Sub MarcarMensajesOK()
        Dim eSql As String
        eSql = "UPDATE agente.hadamail SET mstatus = " & xEstadoMail &
                    ",fenvio = '" & xFechaEnvio.ToString("yyyy-MM-dd HH:mm:ss") &
                    "',minci = '" & SqlTexto(xIncidencia) &
                    "' WHERE oid_mail = '" & SqlTexto(xDTMensaje.Rows(0).Item("oid_mail").ToString) & "'"
        oDvrMail.ESql((eSql))

    End Sub

    ''' <summary>
    ''' Runs the same update as MarcarMensajesOK; callers set xEstadoMail to "2" first.
    ''' </summary>
    Private Sub MarcarMensajesError()
        Dim eSql As String
        eSql = "UPDATE agente.hadamail SET mstatus = " & xEstadoMail &
                        ",fenvio = '" & xFechaEnvio.ToString("yyyy-MM-dd HH:mm:ss") &
                        "',minci = '" & SqlTexto(xIncidencia) &
                        "' WHERE oid_mail = '" & SqlTexto(xDTMensaje.Rows(0).Item("oid_mail").ToString) & "'"
        oDvrMail.ESql((eSql))

    End Sub

    ''' <summary>
    ''' Deletes this instance's temporary attachment folder and everything in it.
    ''' </summary>
    Private Sub EliminarCarpetaAdj()
        Try
            If Directory.Exists(xFolderAttach) Then
                My.Computer.FileSystem.DeleteDirectory(xFolderAttach, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
        Catch ex As Exception
            ' This runs after the status rows were written, so an error here reaches only the
            ' returned text, and only on the failure path, since the success path clears
            ' xIncidencia next.
            xIncidencia = xIncidencia & " - " & ex.Message
        End Try


    End Sub

    ''' <summary>
    ''' Called only after a successful send with del_attach set; it uses the Adjuntos list that
    ''' PrepararAdjuntos filled for this mail.
    ''' </summary>
    Private Sub EliminarAdjuntos()
        'SE PODRAN BORRAR LOS ADJUNTOS CUANDO EL USUARIO ASI LO INDIQUE. 
        If Adjuntos IsNot Nothing Then
            Dim xstrOidAdj As String
            For Each xstrOidAdj In Adjuntos
                ' Only the stored files (numeric ids) are deleted; paths on disk are left alone.
                If Int32.TryParse(xstrOidAdj, Nothing) Then oDvrMail.delFile(CLng(xstrOidAdj))
            Next

        End If

    End Sub

    ''' <summary>
    ''' Copies the send result to the documents named by msource: a four-part source updates one
    ''' document, a two-part source updates every document that the mailing table lists for this
    ''' mail, and any other source does nothing.
    ''' </summary>
    Private Sub RegEnvioDoc()
        Dim xDatos As String()
        Try
            xDatos = xDTMensaje.Rows(0).Item("msource").ToString.Trim.Split(",")
            If xDatos IsNot Nothing Then
                ' The document is updated only while its oid_mail still equals this mail, which is
                ' the link RegProgramacionDoc set.
                If xDatos.Length = 4 Then
                    Dim xOrigen As String = xDatos(0)
                    Dim xTablaEmisor As String = xDatos(1)
                    Dim xOidEmisor As String = xDatos(2)
                    Dim xSQL As String = "UPDATE " & SqlIdentificador(xTablaEmisor & "svdoc") & " SET fecha_mail = '" & xFechaEnvio.ToString("yyyy-MM-dd HH:mm:ss") & "', estado_mail = '" & xEstadoMail & "' WHERE oid_doc = '" & SqlTexto(xOidEmisor) & "' AND oid_mail = '" & SqlTexto(xDTMensaje.Rows(0).Item("oid_mail").ToString) & "'"
                    oDvrMail.ESql((xSQL))
                ElseIf xDatos.Length = 2 Then
                    ' xDatos(1) is the mailing table that EnviaMailing drops after the run; it
                    ' must still exist while each mail is sent.
                    Dim xTablaMailing As String = xDatos(1)
                    Dim xdt As DataTable = oDvrMail.LDT("SELECT * FROM " & SqlIdentificador(xTablaMailing) & " WHERE oid_mail = '" & SqlTexto(xDTMensaje.Rows(0).Item("oid_mail").ToString) & "'")
                    Dim xSQL As String
                    If (Not IsNothing(xdt)) AndAlso xdt.Rows.Count > 0 Then
                        For Each xdr As DataRow In xdt.Rows
                            ' Each document listed for this oid_mail is linked to it, in table
                            ' emp<oid_empresa>.svdoc.
                            xSQL = "UPDATE " & SqlIdentificador("emp" & xdr("oid_empresa").ToString & ".svdoc") & " SET fecha_mail = '" & xFechaEnvio.ToString("yyyy-MM-dd HH:mm:ss") & "', estado_mail = '" & xEstadoMail & "', oid_mail = '" & SqlTexto(xDTMensaje.Rows(0).Item("oid_mail").ToString) & "' WHERE oid_doc = '" & SqlTexto(xdr("oid_doc").ToString) & "'"
                            oDvrMail.ESql((xSQL))
                        Next
                    End If
                End If
            Else
                Exit Sub
            End If
        Catch ex As Exception
            ' Errors are shown to the user and not passed on, so the send result stands even if
            ' the documents were not updated.
            MessageBox.Show("Error en el registro de los documentos enviados: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Records the planned mail on a type "F" document: it sets oid_mail and the planned date, and
    ''' estado_mail 0 marks the mail as pending.
    ''' </summary>
    Private Sub RegProgramacionDoc(ByVal xTextoOrigen As String, ByVal xOid_mail_doc As String, ByVal xFecha As DateTime)
        Dim xDatos As String() = xTextoOrigen.Trim.Split(",")
        If (Not IsNothing(xDatos)) AndAlso (xDatos.Length >= 4) Then
            Dim xOrigen As String
            Dim xTablaEmisor As String
            Dim xOidEmisor As String
            xOrigen = xDatos(0)
            xTablaEmisor = xDatos(1)
            xOidEmisor = xDatos(2)
            Select Case xOrigen
                Case "F"
                    Dim xSQL As String
                    ' oid_mail is written without quotes, because it is the number RegistrarEmail
                    ' drew from ObtenerOid.
                    xSQL = "UPDATE " & SqlIdentificador(xTablaEmisor & "svdoc") & " SET oid_mail = " & xOid_mail_doc & ", fecha_mail = '" & xFecha.ToString("yyyy-MM-dd HH:mm:ss") & "', estado_mail = '0' WHERE oid_doc = '" & SqlTexto(xOidEmisor) & "'"
                    oDvrMail.ESql((xSQL))
                Case Else
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Uses MySqlHelper.EscapeString to escape quotes and backslashes, so the value can sit inside
    ''' single quotes; Nothing is returned unchanged.
    ''' </summary>
    Private Function SqlTexto(ByVal valor As String) As String
        'Escapa un valor de texto para incluirlo entre comillas en una sentencia SQL
        If valor Is Nothing Then Return valor
        Return MySql.Data.MySqlClient.MySqlHelper.EscapeString(valor)
    End Function

    ''' <summary>
    ''' Quotes each dot-separated part in backticks and doubles any backtick inside a part; for
    ''' example "emp12.svdoc" becomes `emp12`.`svdoc`.
    ''' </summary>
    Private Function SqlIdentificador(ByVal nombre As String) As String
        'Delimita cada parte de un nombre de tabla (esquema.tabla) para incluirlo en una sentencia SQL
        Dim partes() As String = nombre.Trim.Split("."c)
        For i As Integer = 0 To partes.Length - 1
            partes(i) = "`" & partes(i).Trim.Replace("`", "``") & "`"
        Next
        Return String.Join(".", partes)
    End Function

#End Region

#End Region

End Class
