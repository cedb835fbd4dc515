' Stands for Microsoft Outlook's automation object (ProgId "Outlook.Application"), which MyToOficce drives late-bound.
' No COM and no mail server here: VB's CreateObject("Outlook.Application") makes the class below. Like Outlook, one
' profile serves every instance in the process (its folders are shared). Send files the mail in Sent Items (5), and a
' copy addressed to the profile's own address (Session.CurrentUser.Address) arrives in the Inbox (6); Display keeps
' the open mail in Drafts (16); a folder's Display makes it the ActiveExplorer's CurrentFolder. Items.Restrict takes
' Outlook's filter form "[Prop] op 'value'" joined by AND (dates as dd/MM/yyyy). A template file is read as the
' mail's HTML body (plain text here, not Outlook's .msg/.oft format).
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Outlook

    ''' <summary>
    ''' No comment.
    ''' </summary>
    <ProgId("Outlook.Application")>
    Public Class Application
        Friend Shared ReadOnly oSession As New [NameSpace]
        Friend Shared oExplorer As Explorer

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return oSession
            End Get
        End Property

        Public ReadOnly Property Version As String
            Get
                Return GetType(Application).Assembly.GetName.Version.ToString
            End Get
        End Property

        Public Function ActiveExplorer() As Explorer
            Return oExplorer
        End Function

        ' 0 is a mail item, the only kind the code creates.
        Public Function CreateItem(ByVal ItemType As Integer) As MailItem
            ' Only mail items (0) are made here; Outlook also creates appointments, contacts,
            ' tasks and other items for the other type numbers.
            If ItemType <> 0 Then Throw New COMException("Item type not supported: " & ItemType)
            Return New MailItem
        End Function

        Public Function CreateItemFromTemplate(ByVal TemplatePath As String) As MailItem
            Return New MailItem With {.HTMLBody = IO.File.ReadAllText(TemplatePath)}
        End Function
    End Class

    Public Class Explorer
        Public Property CurrentFolder As MAPIFolder
    End Class

    Public Class [NameSpace]
        Private ReadOnly oFolders As New Dictionary(Of Integer, MAPIFolder)

        Public ReadOnly Property CurrentUser As New Recipient(Environment.UserName & "@" & Environment.MachineName)

        Public Function GetDefaultFolder(ByVal FolderType As Integer) As MAPIFolder
            SyncLock oFolders
                If Not oFolders.ContainsKey(FolderType) Then
                    Dim aName = If(FolderType = 5, "Sent Items", If(FolderType = 6, "Inbox", If(FolderType = 9, "Calendar", If(FolderType = 16, "Drafts", "Folder" & FolderType))))
                    oFolders(FolderType) = New MAPIFolder(aName)
                End If
                Return oFolders(FolderType)
            End SyncLock
        End Function

        ' No server to talk to: the mails sent are already filed.
        Public Sub SendAndReceive(ByVal showProgressDialog As Boolean)
        End Sub
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property Name As String
        Public ReadOnly Property Folders As New Folders
        Public ReadOnly Property Items As New Items

        Friend Sub New(ByVal pName As String)
            Name = pName
        End Sub

        Public Sub Display()
            Application.oExplorer = New Explorer With {.CurrentFolder = Me}
        End Sub
    End Class

    Public Class Folders
        Friend ReadOnly oList As New List(Of MAPIFolder)

        Public ReadOnly Property Count As Integer
            Get
                Return oList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As MAPIFolder
            Get
                Return oList(Index - 1)
            End Get
        End Property
    End Class

    Public Class Items
        Friend ReadOnly oList As New List(Of MailItem)

        Public ReadOnly Property Count As Integer
            Get
                Return oList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As MailItem
            Get
                Return oList(Index - 1)
            End Get
        End Property

        ' The items for which every condition holds; a date value is compared as a date, others as text.
        Public Function Restrict(ByVal Filter As String) As Items
            ' A condition that does not fit this pattern, such as an OR, a NOT or an unquoted
            ' value, is silently ignored here, where Outlook applies it or rejects the filter.
            Dim aConds = Regex.Matches(Filter, "\[(\w+)\]\s*(<>|>=|<=|=|>|<)\s*'([^']*)'")
            Dim oRet As New Items
            For Each m In oList
                Dim ok = True
                For Each c As Match In aConds
                    Dim v = CallByName(m, c.Groups(1).Value, CallType.Get)
                    Dim aCmp As Integer
                    If TypeOf v Is Date Then
                        aCmp = CDate(v).CompareTo(Date.ParseExact(c.Groups(3).Value.Trim, {"dd/MM/yyyy", "dd/MM/yyyy HH:mm"}, Nothing, Globalization.DateTimeStyles.None))
                    Else
                        ' Numbers are compared as text here, so '9' sorts after '10'; Outlook
                        ' compares numeric properties such as Size as numbers.
                        aCmp = String.Compare(Convert.ToString(v), c.Groups(3).Value, True)
                    End If
                    Select Case c.Groups(2).Value
                        Case "=" : ok = aCmp = 0
                        Case "<>" : ok = aCmp <> 0
                        Case ">" : ok = aCmp > 0
                        Case "<" : ok = aCmp < 0
                        Case ">=" : ok = aCmp >= 0
                        Case "<=" : ok = aCmp <= 0
                    End Select
                    If Not ok Then Exit For
                Next
                If ok Then oRet.oList.Add(m)
            Next
            Return oRet
        End Function
    End Class

    Public Class MailItem
        Public Property [To] As String = ""
        Public Property CC As String = ""
        Public Property BCC As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property HTMLBody As String = ""
        Public Property UnRead As Boolean
        Public Property SenderEmailAddress As String = ""
        Public Property SentOn As Date = #1/1/4501#
        Public Property ReceivedTime As Date = #1/1/4501#
        Public ReadOnly Property Attachments As New Attachments

        ' Bytes of the texts and the attached files.
        Public ReadOnly Property Size As Integer
            Get
                ' Counts the characters of the three texts plus the files' lengths; Outlook's Size
                ' is the stored item's size, with its headers and properties.
                Dim n = (Subject & Body & HTMLBody).Length
                For Each a In Attachments.oList
                    If IO.File.Exists(a.PathName) Then n += CInt(New IO.FileInfo(a.PathName).Length)
                Next
                Return n
            End Get
        End Property

        ' The addresses of To, CC and BCC, in that order.
        Public ReadOnly Property Recipients As Recipients
            Get
                Dim r As New Recipients
                For Each s In (Me.To & ";" & CC & ";" & BCC).Split(";"c)
                    If s.Trim <> "" Then r.oList.Add(New Recipient(s.Trim))
                Next
                Return r
            End Get
        End Property

        Public Sub Display()
            Application.oSession.GetDefaultFolder(16).Items.oList.Add(Me)
        End Sub

        Public Sub Send()
            If Recipients.Count = 0 Then Throw New COMException("Outlook does not recognize one or more names.")
            ' The same object stays usable after Send, whereas in Outlook the sent item can no
            ' longer be read through it.
            SentOn = Now : ReceivedTime = SentOn
            Application.oSession.GetDefaultFolder(16).Items.oList.Remove(Me)
            Application.oSession.GetDefaultFolder(5).Items.oList.Add(Me)
            Dim aMe = Application.oSession.CurrentUser.Address
            For i = 1 To Recipients.Count
                If String.Compare(Recipients(i).Address, aMe, True) = 0 Then
                    Dim c = CType(MemberwiseClone(), MailItem)
                    c.SenderEmailAddress = aMe : c.UnRead = True
                    Application.oSession.GetDefaultFolder(6).Items.oList.Add(c)
                    Exit For
                End If
            Next
        End Sub
    End Class

    Public Class Recipients
        Friend ReadOnly oList As New List(Of Recipient)

        Public ReadOnly Property Count As Integer
            Get
                Return oList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Recipient
            Get
                Return oList(Index - 1)
            End Get
        End Property
    End Class

    Public Class Recipient
        Public ReadOnly Property Address As String

        Friend Sub New(ByVal pAddress As String)
            Address = pAddress
        End Sub
    End Class

    Public Class Attachments
        Friend ReadOnly oList As New List(Of Attachment)

        Public ReadOnly Property Count As Integer
            Get
                Return oList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Attachment
            Get
                Return oList(Index - 1)
            End Get
        End Property

        ' A file that is not there fails, as in Outlook.
        Public Function Add(ByVal Source As String, Optional ByVal Type As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal DisplayName As Object = Nothing) As Attachment
            If Not IO.File.Exists(Source) Then Throw New COMException("Cannot find this file: " & Source)
            Dim a As New Attachment With {.PathName = Source, .DisplayName = If(DisplayName, IO.Path.GetFileName(Source)).ToString}
            oList.Add(a)
            Return a
        End Function
    End Class

    Public Class Attachment
        Public Property PathName As String
        Public Property DisplayName As String
    End Class

End Namespace
