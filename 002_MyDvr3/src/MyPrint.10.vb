Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Net
Imports System.IO
Imports System.Data
Imports MySql.Data.MySqlClient

Imports System.Text

Imports MyDvr3.MyUser

Partial Public Module MyPrint
    Partial Public Class zMascXml
        Public Enum alin
            Izquierda = 0
            Derecha = 1
            Centro = 2
        End Enum

        Public Enum tipoSec
            SoloFinal = 0
            SoloInicio = 1
        End Enum

        Partial Public Structure IdXml

            ''' <summary>
            ''' Adds or updates a name/value pair, matching names regardless of case because both
            ''' the stored name and the lookup name are lower-cased. A new name is appended at index
            ''' it, after which it grows by one; a known name only has its value replaced. For
            ''' example, addid("Id","5") followed by addid("ID","7") leaves a single entry
            ''' {"id","7"}.
            ''' </summary>
            Public Sub addid(ByVal name As String, ByVal value As String)
                Dim ix As Integer = -1
                ' When t has not been created yet, the search is skipped and ReDim Preserve
                ' creates the array for the first entry.
                If Not IsNothing(t) Then
                    For i As Short = 0 To it - 1
                        If t(i)(0) = name.ToLower Then
                            ix = i
                            Exit For
                        End If
                    Next
                End If

                Dim v() As Object
                If ix = -1 Then
                    ReDim Preserve t(it)
                    v = New Object() {name.ToLower, value}
                    t(it) = v
                    it = it + 1
                Else
                    t(ix)(1) = value
                End If
            End Sub
        End Structure
    End Class
End Module


''' <summary>
''' Wraps one company's SMS gateway account. The constructor loads the stored settings and saved
''' message templates from the database. SendSMS and the credit query post form-encoded requests to
''' the configured gateway URL, SaveDatSMS writes the current settings and templates back, and
''' registrarHistorico logs a processed notification.
''' </summary>
Public Class MySMS

    Public Enum MySMSPeticion
        envio = 1
        ncreditos = 2
    End Enum


    ''' <summary>
    ''' Database helper used for every query, insert and encryption call, so the constructor must
    ''' set it before any setter or save runs.
    ''' </summary>
    Friend oCnx As MyDVR

    ''' <summary>
    ''' Company key that scopes every read, delete and insert made by this class.
    ''' </summary>
    Private xOidEmpr As Int32 = 0

    Private xdominio As String = ""
    Public Property _dominio()  'Código servicio
        Get
            Return xdominio
        End Get
        Set(value)
            xdominio = value
        End Set
    End Property

    Private xlogin As String = ""
    Public Property _login()
        Get
            Return xlogin
        End Get
        Set(value)
            xlogin = value
        End Set
    End Property

    Private xpassword As String = ""
    Public Property _password()
        Get
            Return xpassword
        End Get
        Set(value)
            xpassword = value
        End Set
    End Property

    Private xRespuestaSrv As String = ""
    Public ReadOnly Property _respuestaSMS()  'Respuesta cadena del servicio de SMS
        Get
            Return xRespuestaSrv
        End Get

    End Property

    Private xRemitente As String = ""
    Public Property _remitente() As String  'Remitente
        Get
            Return xRemitente
        End Get
        Set(value As String)
            xRemitente = value
        End Set
    End Property

    Private xcreditos As Int32 = 0
    ''' <summary>
    ''' Unlike the other settings, which are stored only by SaveDatSMS, assigning this value writes
    ''' it straight to the database by deleting the old row and inserting the new one.
    ''' </summary>
    Public Property _creditoEmpresa() As Integer  'Número de creditos contratados por la empresa
        Get
            Return xcreditos
        End Get
        Set(value As Integer)
            oCnx.ESql("DELETE FROM usuarios.syscnfempresa WHERE oid_empr=" & xOidEmpr & " AND clave='CnfAgUssms' AND opcion='AgUsCreditos'")
            oCnx.ESql("INSERT INTO usuarios.syscnfempresa (oid_empr,clave,opcion,valor) VALUES (" & xOidEmpr & ",'CnfAgUssms','AgUsCreditos'," & value.ToString & ")")
            xcreditos = value
        End Set
    End Property

    Private xcreditopdteempresa As Int32 = 0
    ''' <summary>
    ''' Each read sends a live request to the gateway, so it costs a network round trip and gives 0
    ''' when the request or parsing fails.
    ''' </summary>
    Public ReadOnly Property _creditoPdteConsumo() As Integer  'Número de creditos pendientes de servicio
        Get
            xcreditopdteempresa = creditosPendientes()
            Return xcreditopdteempresa
        End Get

    End Property

    Private xDTSMS As DataTable = Nothing
    Public Property _dtMensajesGuardados()  'Plantillas guardas-tabla agente.texsms
        Get
            Return xDTSMS
        End Get
        Set(value)
            xDTSMS = value
        End Set
    End Property

    Private xQrySMS As String = ""
    ''' <summary>
    ''' Keeps the template query built by LoadDatSMSEmpresa so callers can run it again to reload
    ''' the distinct templates.
    ''' </summary>
    Public ReadOnly Property _QueryDistinctMsg()  'Query con los mensajes distintos. uso interno
        Get
            Return xQrySMS
        End Get

    End Property

    ' The gateway address can be set with the appSettings key "SmsGatewayUrl" of the program's config.
    Private xUrlWebRequest = If(System.Configuration.ConfigurationManager.AppSettings("SmsGatewayUrl"), "http://www.altiria.net/api/http")

    ''' <summary>
    ''' Any exception during loading is swallowed, so a failed load leaves the object with its empty
    ''' defaults instead of stopping construction.
    ''' </summary>
    Sub New(ByVal pCnx As MyDVR, ByVal poidemp As Int32)
        Try
            xOidEmpr = poidemp
            oCnx = pCnx
            LoadDatSMSEmpresa()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces all of the company's SMS settings and templates. Deleting every CnfAgUssms row
    ''' first leaves one row per option after the inserts. Domain, login and password go through
    ''' Encripta, which LoadDatSMSEmpresa reverses with DesEncripta, while the sender and credits
    ''' are stored as plain text.
    ''' </summary>
    Public Sub SaveDatSMS()
        Dim qry As String = "INSERT INTO " & oCnx.aDB.Usuarios & "syscnfempresa (oid_empr,clave,opcion,valor) VALUES ("
        oCnx.ESql("DELETE FROM " & oCnx.aDB.Usuarios & "syscnfempresa WHERE oid_empr=" & xOidEmpr & " AND clave='CnfAgUssms'") 'Borra todos remitentes previos empresa
        oCnx.ESql("DELETE FROM " & oCnx.aDB.Agente & "texsms WHERE oid_empr=" & xOidEmpr) 'Borra las plantillas guardadas
        oCnx.ESql(qry & xOidEmpr & ",'CnfAgUssms','AgUsSMSDomain','" & oCnx.Encripta(xdominio) & "')") 'Grabar dominio
        oCnx.ESql(qry & xOidEmpr & ",'CnfAgUssms','AgUsSMSLogin','" & oCnx.Encripta(xlogin) & "')") 'Grabar login
        oCnx.ESql(qry & xOidEmpr & ",'CnfAgUssms','AgUsSMSPwrd','" & oCnx.Encripta(xpassword) & "')") 'Grabar Password
        oCnx.ESql(qry & xOidEmpr & ",'CnfAgUssms','AgUsSMSRmte','" & MySqlHelper.EscapeString(If(xRemitente, "")) & "')") 'Grabar Remitente
        oCnx.ESql(qry & xOidEmpr & ",'CnfAgUssms','AgUsCreditos','" & xcreditos & "')") 'Actualizar Créditos

        '-------texsms
        For Each row As DataRow In xDTSMS.Rows
            ' Blank or whitespace-only templates are not saved.
            If row("mensaje").ToString.Trim <> "" Then
                oCnx.ESql("INSERT INTO " & oCnx.aDB.Agente & "texsms (oid_empr,msg) VALUES  ('" & xOidEmpr & "', '" & MySqlHelper.EscapeString(row("mensaje").ToString) & "')") 'Grabar plantilla guardada
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the URL-encoded form body for the gateway. A credit query gives
    ''' "cmd=getcredit&amp;domainId=...&amp;login=...&amp;passwd=...". A send also adds dest and
    ''' msg, plus senderId only when a sender is set.
    ''' </summary>
    Private Function stringMensaje(ByVal nP As MySMSPeticion, Optional ByVal xDestino As String = "", Optional ByVal xmsg As String = "") As String
        Dim cmd As String = ""
        Select Case nP
            Case MySMSPeticion.envio
                cmd = "sendsms"
            Case MySMSPeticion.ncreditos
                cmd = "getcredit"
        End Select
        Dim xCadena As String = "cmd=" & WebUtility.UrlEncode(cmd.ToString)
        xCadena &= "&domainId=" & WebUtility.UrlEncode(xdominio)
        xCadena &= "&login=" & WebUtility.UrlEncode(xlogin)
        xCadena &= "&passwd=" & WebUtility.UrlEncode(xpassword)
        If nP = MySMSPeticion.envio Then
            xCadena &= "&dest=" & WebUtility.UrlEncode(xDestino)
            xCadena &= "&msg=" & WebUtility.UrlEncode(xmsg)

            If xRemitente <> "" Then
                xCadena &= "&senderId=" & WebUtility.UrlEncode(xRemitente)
            End If

        End If

        Return xCadena.ToString

    End Function

    ''' <summary>
    ''' Posts a credit query and parses the reply. When the reply contains "OK", the text after the
    ''' first colon becomes the count, so "OK:125" gives 125. A reply without "OK" reaches the end
    ''' of the function and returns the Integer default of 0. A parse or network error is caught and
    ''' also returns 0.
    ''' </summary>
    Private Function creditosPendientes() As Integer
        Dim objReq As System.Net.HttpWebRequest
        Dim objResp As System.Net.WebResponse = Nothing
        Dim objSR As System.IO.StreamReader = Nothing
        Try

            Dim xCadena As String = stringMensaje(MySMSPeticion.ncreditos)
            Dim bytedata As Byte() = System.Text.Encoding.GetEncoding("utf-8").GetBytes(xCadena)

            objReq = CType(System.Net.WebRequest.Create(xUrlWebRequest), HttpWebRequest)
            objReq.Method = "POST"
            objReq.ContentType = "application/x-www-form-urlencoded"
            objReq.ContentLength = CType(bytedata.Length, Long)

            Dim obStream As IO.Stream

            obStream = objReq.GetRequestStream
            obStream.Write(bytedata, 0, bytedata.Length)
            obStream.Close()
            'Aquí se envía la solicitud
            objResp = objReq.GetResponse()

            ' Obtiene la respuesta
            Dim encode As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            objSR = New System.IO.StreamReader(objResp.GetResponseStream, encode)
            ' The raw reply is kept so callers can inspect it through _respuestaSMS.
            xRespuestaSrv = objSR.ReadToEnd() 'lee la respuesta cadena
            If xRespuestaSrv.Contains("OK") Then
                Dim nCreditos As Integer = CInt(xRespuestaSrv.Substring(xRespuestaSrv.IndexOf(":") + 1, xRespuestaSrv.Length - (xRespuestaSrv.IndexOf(":") + 1)))
                objResp.Close()
                objSR.Close()
                Return nCreditos
            End If
            objResp.Close()
            objSR.Close()

        Catch ex As Exception
            If Not objSR Is Nothing Then objSR.Close()
            If Not objResp Is Nothing Then objResp.Close()
            objReq = Nothing
            Return 0
        End Try

    End Function


    ''' <summary>
    ''' Fills the fields from the company's CnfAgUssms rows, matching option names without regard to
    ''' case. Unknown options are ignored, and if an option appears twice the later row wins.
    ''' </summary>
    Private Sub LoadDatSMSEmpresa() 'Carga datos de SMS empresa
        Dim dtRes = oCnx.LDT("SELECT opcion, valor FROM " & oCnx.aDB.Usuarios & "syscnfempresa WHERE oid_empr=" & xOidEmpr & " AND clave='CnfAgUssms'")
        If Not dtRes Is Nothing AndAlso dtRes.Rows.Count > 0 Then
            For i As Int32 = 0 To dtRes.Rows.Count - 1
                Dim op As String = dtRes.Rows(i)("opcion").ToString.ToLower
                If op = "agussmsdomain" Then
                    xdominio = oCnx.DesEncripta(dtRes.Rows(i)("valor").ToString)
                ElseIf op = "agussmslogin" Then
                    xlogin = oCnx.DesEncripta(dtRes.Rows(i)("valor").ToString)
                ElseIf op = "agussmspwrd" Then
                    xpassword = oCnx.DesEncripta(dtRes.Rows(i)("valor").ToString)
                ElseIf op = "aguscreditos" Then
                    ' A non-numeric value makes CInt throw, which ends the load before the
                    ' templates are read; the constructor then swallows the exception.
                    xcreditos = CInt(dtRes.Rows(i)("valor").ToString)
                ElseIf op = "agussmsrmte" Then
                    xRemitente = dtRes.Rows(i)("valor").ToString
                End If
            Next
        End If
        dtRes = Nothing

        ' Loads each distinct trimmed template once, so duplicates saved earlier appear only one
        ' time in the table.
        xQrySMS = "SELECT distinct(trim(msg)) as mensaje FROM " & oCnx.aDB.Agente & "texsms WHERE oid_empr = " & cVt.ToDB(xOidEmpr) & " ORDER BY msg"
        xDTSMS = oCnx.LDT(xQrySMS)
    End Sub

    ''' <summary>
    ''' Posts one message to the destination and returns True only when the gateway reply contains
    ''' "OK". A network or stream error is caught and returns False.
    ''' </summary>
    Public Function SendSMS(ByVal xDest As String, ByVal xMsg As String) As Boolean
        Dim OH As System.Net.HttpWebRequest
        Dim xsend As Boolean = False
        Dim objResp As System.Net.HttpWebResponse = Nothing
        Dim objSR As System.IO.StreamReader = Nothing
        Try

            Dim xCadena As String = stringMensaje(MySMSPeticion.envio, xDest, xMsg)
            Dim bytedata As Byte() = System.Text.Encoding.GetEncoding("utf-8").GetBytes(xCadena)

            OH = CType(System.Net.WebRequest.Create(xUrlWebRequest), HttpWebRequest)
            OH.Method = "POST"
            OH.ContentType = "application/x-www-form-urlencoded"
            OH.ContentLength = CType(bytedata.Length, Long)

            Dim obStream As IO.Stream

            obStream = OH.GetRequestStream
            obStream.Write(bytedata, 0, bytedata.Length)
            obStream.Close()
            'Aquí se envía la solicitud
            objResp = CType(OH.GetResponse(), HttpWebResponse)
            ' Obtiene la respuesta
            Dim encode As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            objSR = New System.IO.StreamReader(objResp.GetResponseStream, encode)
            xRespuestaSrv = objSR.ReadToEnd() 'lee la respuesta cadena
            If xRespuestaSrv.Contains("OK") Then
                xsend = True
            End If
            objResp.Close()
            objSR.Close()
            Return xsend

        Catch ex As Exception
            If Not objSR Is Nothing Then objSR.Close()
            If Not objResp Is Nothing Then objResp.Close()
            OH = Nothing
            xsend = False
            Return xsend
        Finally
            ' The credit refresh in this Finally block overwrites xRespuestaSrv, so the send reply
            ' is saved first and restored afterwards. This leaves _respuestaSMS showing the send
            ' result, and it also happens when the send failed.
            Dim xRespEnvio As String = xRespuestaSrv
            xcreditopdteempresa = creditosPendientes()
            xRespuestaSrv = xRespEnvio
        End Try
    End Function

    ''' <summary>
    ''' Records a notification marked 'procesado', with the current time written to both timestamp
    ''' columns. A null recipient or subject is stored as an empty string after escaping.
    ''' </summary>
    Public Sub registrarHistorico(ByVal idperuser As Int64, ByVal xPara As String, ByVal xAsunto As String)
        oCnx.ESql("INSERT INTO agente.agentfs (std, idcita, idperuser, typentfs, fhntfs, medio ,txtntfs ,rlts ,para, fhpross) VALUES  ('1', 0," & idperuser & ",1, '" & DateTime.Now.ToString("yyyy-MM.dd HH:mm:ss") & "', '" & MySqlHelper.EscapeString(If(xPara, "")) & "','" & MySqlHelper.EscapeString(If(xAsunto, "")) & "', 'procesado',''  ,'" & DateTime.Now.ToString("yyyy-MM.dd HH:mm:ss") & "')")
    End Sub

End Class
