''' <summary>
''' Holds the Spanish message texts for notification dialogs. cL_NtfsBasic picks the window caption,
''' caption, body text, their tooltip texts and the background colour for one notice kind.
''' cL_NtfsAskTxt supplies the texts, tooltips, colours and images of the answer buttons. Both
''' classes fill their public fields only in the constructor, choosing by an enum value, and keep no
''' other state.
''' </summary>
Public Class MyNtfsBasic
    ''' <summary>
    ''' The values are explicit and not in declaration order: Desk_NoIsUserSys is 4 although it is
    ''' declared before 2 and 3, so code storing or comparing the numbers must use these constants,
    ''' not positions.
    ''' </summary>
    Public Enum eN_NtfsBsc
        Desk_NoPassWord = 0
        Desk_NoPassWordThreeTimes = 1
        Desk_NoIsUserSys = 4
        Desk_NoTextMsgToSend = 2
        Desk_NoUserDestMsgToSend = 3
        Desk_NochkScnOutl = 5
        Desk_NotDragCita = 6
    End Enum
    ''' <summary>
    ''' Texts for one notice: pKey holds the form name passed in, and sKey holds the enum member's
    ''' name, e.g. "Desk_NoPassWord".
    ''' </summary>
    Public Class cL_NtfsBasic
        Public pKey As String = ""
        Public sKey As String = ""
        Public aColor As Color = Color.WhiteSmoke
        Public aCaptionFrm As String = ""
        Public aCaption As String = ""
        Public aCaptionTT As String = ""
        Public aTxt As String = ""
        Public aTxtNoLand As String = ""
        Public aTxtTT As String = ""
        Public aImg As Image = Nothing


        ''' <summary>
        ''' Every defined case sets the same fields and trims pTxtNoLand, so a Nothing pTxtNoLand
        ''' throws a NullReferenceException. A value outside the enum matches no case: the fields
        ''' keep their defaults (empty texts, WhiteSmoke, no image), and sKey holds the number as
        ''' text, e.g. "9".
        ''' </summary>
        Public Sub New(pTNtfs As eN_NtfsBsc, pTxtNoLand As String, pNameFrm As String)
            pKey = pNameFrm
            sKey = pTNtfs.ToString

            Select Case pTNtfs
                Case eN_NtfsBsc.Desk_NoPassWord
                    aColor = Color.WhiteSmoke
                    aCaptionFrm = "Validar clave acceso"
                    aCaption = "Clave de acceso al sistema, incorrecta."
                    aCaptionTT = "Validar sessión: requiere conocer clave de acceso. "
                    aTxt = "No ha sido posible validar,  clave acceso al sistema"
                    aTxtTT = "Si ha perdido la clave de acceso al sistema, el administrador puede asignarle una nueva clave. "
                    aTxtNoLand = pTxtNoLand.Trim
                    aImg = Nothing
                ' Shares its window caption and aTxtTT with the plain wrong-password notice; only
                ' the caption, its tooltip and the body text differ.
                Case eN_NtfsBsc.Desk_NoPassWordThreeTimes
                        aColor = Color.WhiteSmoke
                        aCaptionFrm = "Validar clave acceso"
                        aCaption = "Ha superado el número de intentos para validar sessión. "
                        aCaptionTT = "Validar sessión: Suspendida, comuníquelo al administrador "
                        aTxt = "Por restricciones de seguridad, solo se dispone de tres intentos "
                        aTxtTT = "Si ha perdido la clave de acceso al sistema, el administrador puede asignarle una nueva clave. "
                        aTxtNoLand = pTxtNoLand.Trim
                        aImg = Nothing
                Case eN_NtfsBsc.Desk_NoTextMsgToSend
                    aColor = Color.WhiteSmoke
                    aCaptionFrm = "Notificación usuarios"
                    aCaption = "Debe escribir el texto del mensaje que desea enviar antes de realizar el envío"
                    aCaptionTT = "No es posible enviar a usuarios, mensajes sin textos"
                    aTxt = "Escriba el texto del mensaje en la casilla superior, si trabaja en modo Tactil o Table, puede utilizar el teclado de la cuarta pestaña  "
                    aTxtTT = "En modo idiomas la configuración del teclado es automática "
                    aTxtNoLand = pTxtNoLand.Trim
                    aImg = Nothing
                Case eN_NtfsBsc.Desk_NoUserDestMsgToSend
                    aColor = Color.WhiteSmoke
                    aCaptionFrm = "Notificación usuarios"
                    aCaption = "Debe seleccionar al menos un destino antes de realizar el envío"
                    aCaptionTT = "Puede seleccionar uno o varios destinos para el mismo envío"
                    aTxt = "Para seleccionar destinos del envío simplemente pulse sobre el nombre del destino deseado  "
                    aTxtTT = "Los comandos de cada grupo de selección le simplificarán la agrupación de los destinos deseados"
                    aTxtNoLand = pTxtNoLand.Trim
                    aImg = Nothing
                Case eN_NtfsBsc.Desk_NoIsUserSys
                    aColor = Color.WhiteSmoke
                    aCaptionFrm = "Notificación usuarios"
                    aCaption = "No es posible acceder a esta opción desde su configuración actual"
                    aCaptionTT = "Opcion reservada para administradores de sistema"
                    aTxt = "Esta opcion permite configurar los controles de acceso al sistema, esta reservada para los usuarios con perfil administrador   "
                    aTxtTT = "Configuración acceso - perfiles usuarios "
                    aTxtNoLand = pTxtNoLand.Trim
                    aImg = Nothing
                Case eN_NtfsBsc.Desk_NochkScnOutl
                    aColor = Color.WhiteSmoke
                    aCaptionFrm = "Notificación sincronización "
                    aCaption = "Para sincronizar con el software de oficina debe seleccionar al menos una opción  "
                    aCaptionTT = "Marque alguna de las casillas en opciones de sincronización"
                    aTxt = "Debe seleccionar al menos una opción de sincronización "
                    aTxtTT = "Alguna de las opciones de sincronización debe estar activa para iniciar el proceso"
                    aTxtNoLand = pTxtNoLand.Trim
                    aImg = Nothing
                ' The only kind worded as a confirmation question; its aTxtTT is left empty.
                Case eN_NtfsBsc.Desk_NotDragCita
                    aColor = Color.WhiteSmoke
                    aCaptionFrm = "Confirmación cambios en cita "
                    aCaption = " Confirme si desea cambiar la cita "
                    aCaptionTT = "Seleccione una opcíon"
                    aTxt = "Está seguro que desea modificar los datos de la cita ? "
                    aTxtTT = ""
                    aTxtNoLand = pTxtNoLand.Trim
                    aImg = Nothing
            End Select
        End Sub
    End Class
    Public Enum eN_NtfsAsk
        Ask_NTFS
        Ask_YES_NOT
    End Enum
    ''' <summary>
    ''' Parallel arrays indexed by button number. Index 0 is never set, leaving Nothing texts and
    ''' images and Color.Empty, so buttons are numbered from 1.
    ''' </summary>
    Public Class cL_NtfsAskTxt
        Public aTexts() As String = Nothing
        Public aTts() As String = Nothing
        Public aColors() As Color = Nothing
        Public aImgs() As Image = Nothing

        ''' <summary>
        ''' Array.Resize on a Nothing array creates a new one, so the arrays are allocated here; an
        ''' undefined pTypeBtn leaves all four arrays Nothing.
        ''' </summary>
        Public Sub New(pTypeBtn As eN_NtfsAsk)
            Select Case pTypeBtn
                ' A single button at index 1 that confirms the notice has been read.
                Case eN_NtfsAsk.Ask_NTFS
                    Array.Resize(aTexts, 2) : Array.Resize(aTts, 2) : Array.Resize(aColors, 2) : Array.Resize(aImgs, 2)

                    aTexts(1) = "Confirmar notificación"
                    aTts(1) = "Pulse sobre esta acción, para confirmar la lectura y salir"
                    aColors(1) = Color.WhiteSmoke
                    aImgs(1) = Nothing

                ' Yes at index 1 and No at index 2, each with its own background colour.
                Case eN_NtfsAsk.Ask_YES_NOT
                    Array.Resize(aTexts, 3) : Array.Resize(aTts, 3) : Array.Resize(aColors, 3) : Array.Resize(aImgs, 3)

                    aTexts(1) = "Sí"
                    aTts(1) = "Responder afirmativamente a la pregunta"
                    aColors(1) = Color.Honeydew
                    aImgs(1) = Nothing

                    aTexts(2) = "No"
                    aTts(2) = "No deseo realizar esta acción "
                    aColors(2) = Color.NavajoWhite
                    aImgs(2) = Nothing
            End Select
        End Sub
    End Class

End Class
