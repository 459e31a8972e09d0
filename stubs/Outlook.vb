' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): a plain in-memory host with
' the members EllaNo calls, early and late bound. Outlook itself is not rebuilt: there is no store, no
' transport and no address book beyond what the host puts in. Enum values are Outlook's.
Imports System.Text
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Enum OlSaveAsType
        olTXT = 0
        olRTF = 1
        olMSG = 3
        olHTML = 5
        olMSGUnicode = 9
        olMHTML = 10
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
        olByReference = 4
        olEmbeddeditem = 5
        olOLE = 6
    End Enum

    Public Enum OlAddressEntryUserType
        olExchangeUserAddressEntry = 0
        olExchangeRemoteUserAddressEntry = 5
        olSmtpAddressEntry = 30
    End Enum

    ''' <summary>Outlook's collections: counted and indexed from 1.</summary>
    Public MustInherit Class OutlookCollection(Of T)
        Implements IEnumerable
        Friend ReadOnly List As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                Return List(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Application
        Private ReadOnly session As [NameSpace]
        Private ReadOnly explorer As New Explorer()

        Public Sub New(ByVal CurrentUser As String, Optional ByVal LanguageID As Integer = 1033)
            session = New [NameSpace](CurrentUser)
            LanguageSettings = New LanguageSettings(LanguageID)
        End Sub

        Public ReadOnly Property Version As String = "16.0.0.0"
        Public ReadOnly Property LanguageSettings As LanguageSettings

        Public Function ActiveExplorer() As Explorer
            Return explorer
        End Function

        ''' <summary>
        ''' Type is ignored and the one session comes back for any string; Outlook supports only
        ''' "MAPI".
        ''' </summary>
        Public Function GetNamespace(ByVal Type As String) As [NameSpace]
            Return session
        End Function
    End Class

    Public Class [NameSpace]
        Private ReadOnly folders As New Dictionary(Of OlDefaultFolders, MAPIFolder)

        Public Sub New(ByVal CurrentUser As String)
            Me.CurrentUser = New Recipient(CurrentUser)
            folders(OlDefaultFolders.olFolderDeletedItems) = New MAPIFolder("Deleted Items", Me)
            folders(OlDefaultFolders.olFolderOutbox) = New MAPIFolder("Outbox", Me)
            folders(OlDefaultFolders.olFolderSentMail) = New MAPIFolder("Sent Items", Me)
            folders(OlDefaultFolders.olFolderInbox) = New MAPIFolder("Inbox", Me)
        End Sub

        Public ReadOnly Property CurrentUser As Recipient
        ''' <summary>The address book: entries that GetAddressEntryFromID finds.</summary>
        Public ReadOnly Property AddressEntries As New List(Of AddressEntry)

        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
            ' Only the four folders made in the constructor exist, so any other value throws
            ' KeyNotFoundException here, where Outlook returns that default folder.
            Return folders(FolderType)
        End Function

        Public Function GetAddressEntryFromID(ByVal ID As String) As AddressEntry
            ' An unknown ID gives Nothing in this stub; Outlook raises an error instead.
            Return AddressEntries.Find(Function(e) e.ID = ID)
        End Function
    End Class

    Public Class MAPIFolder
        Public Sub New(ByVal Name As String, ByVal Session As [NameSpace])
            Me.Name = Name
            Me.Session = Session
            Items = New Items(Me)
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Session As [NameSpace]
        Public ReadOnly Property Items As Items
    End Class

    Public Class Items
        Inherits OutlookCollection(Of OutlookItem)
        Private ReadOnly folder As MAPIFolder

        Public Event ItemAdd(ByVal Item As Object)

        Public Sub New(ByVal Folder As MAPIFolder)
            Me.folder = Folder
        End Sub

        ''' <summary>Files the item in this folder, taking it out of its old one, and raises ItemAdd.</summary>
        Public Function Add(ByVal Item As OutlookItem) As OutlookItem
            ' Outlook's Items.Add takes an item type and creates a new item; this stub instead
            ' moves the given item into the folder.
            If Item.Parent IsNot Nothing Then Item.Parent.Items.Remove(Item)
            Item.Parent = folder
            List.Add(Item)
            RaiseEvent ItemAdd(Item)
            Return Item
        End Function

        Friend Sub Remove(ByVal Item As OutlookItem)
            List.Remove(Item)
        End Sub
    End Class

    Public Class Explorer
        Private ReadOnly selected As New Selection()

        ''' <summary>A new collection at each call, as in Outlook; an item deleted since is no longer selected.</summary>
        Public ReadOnly Property Selection As Selection
            Get
                Dim current As New Selection()
                current.List.AddRange(selected.List.Where(Function(i) DirectCast(i, OutlookItem).Parent IsNot Nothing))
                Return current
            End Get
        End Property

        Public Sub AddToSelection(ByVal Item As Object)
            selected.List.Add(Item)
        End Sub

        Public Sub ClearSelection()
            selected.List.Clear()
        End Sub

        ''' <summary>Raised when the add-in hands the focus back to this window.</summary>
        Public Event Activated()

        Public Sub Activate()
            RaiseEvent Activated()
        End Sub
    End Class

    Public Class Selection
        Inherits OutlookCollection(Of Object)
    End Class

    ''' <summary>What a mail and a post have in common; Outlook itself has no such type.</summary>
    Public MustInherit Class OutlookItem
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        Public Property MessageClass As String
        Public Property CreationTime As Date = Now
        ''' <summary>Outlook gives 1 January 4501 for an item that was never received.</summary>
        Public Property ReceivedTime As Date = #1/1/4501#
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property SenderEmailType As String = "SMTP"
        ''' <summary>
        ''' Set once when the object is built; Outlook leaves EntryID empty until the item is first
        ''' saved.
        ''' </summary>
        Public ReadOnly Property EntryID As String = Guid.NewGuid().ToString("N").ToUpperInvariant()
        Public Property Parent As MAPIFolder
        Public ReadOnly Property Attachments As New Attachments()
        Public ReadOnly Property PropertyAccessor As New PropertyAccessor()
        Public Property Saved As Boolean

        Public ReadOnly Property Session As [NameSpace]
            Get
                ' An item in no folder throws NullReferenceException here, while an Outlook item
                ' always has a session.
                Return Parent.Session
            End Get
        End Property

        ''' <summary>Bytes of the item as SaveAs writes it, plus its attachments.</summary>
        Public ReadOnly Property Size As Integer
            Get
                ' Outlook reports the item's size in its store, so the numbers from this sum
                ' differ from Outlook's.
                Dim total As Integer = Encoding.UTF8.GetByteCount(AsText())
                For Each a As Attachment In Attachments
                    total += a.Size
                Next
                Return total
            End Get
        End Property

        Private Function AsText() As String
            Dim s As New StringBuilder()
            s.AppendLine("From: " & SenderName & If(SenderEmailAddress = "", "", " <" & SenderEmailAddress & ">"))
            AppendAddressees(s)
            s.AppendLine("Subject: " & Subject)
            If ReceivedTime.Year < 4501 Then s.AppendLine("Received: " & ReceivedTime.ToString("s"))
            For Each a As Attachment In Attachments
                s.AppendLine("Attachment: " & a.FileName)
            Next
            s.AppendLine()
            s.Append(Body)
            Return s.ToString()
        End Function

        ''' <summary>Writes the headers and the body as text, whatever the format asked for.</summary>
        Public Sub SaveAs(ByVal Path As String, Optional ByVal Type As Object = Nothing)
            File.WriteAllText(Path, AsText())
        End Sub

        Public Sub Save()
            ' Only the flag changes; Outlook also writes the item to its store.
            Saved = True
        End Sub

        Public Sub Delete()
            ' The item is dropped outright; Outlook moves a deleted item to Deleted Items unless
            ' it is already there.
            If Parent IsNot Nothing Then Parent.Items.Remove(Me)
            Parent = Nothing
        End Sub

        Protected Overridable Sub AppendAddressees(ByVal s As StringBuilder)
        End Sub
    End Class

    Public Class MailItem
        Inherits OutlookItem

        Public Sub New()
            MessageClass = "IPM.Note"
        End Sub

        Public Property ReceivedByName As String = ""
        Public ReadOnly Property Recipients As New Recipients()

        Protected Overrides Sub AppendAddressees(ByVal s As StringBuilder)
            s.AppendLine("To: " & String.Join("; ", Recipients.Names()))
        End Sub

        ''' <summary>Sends the mail: it is filed in the Sent Items folder of its session.</summary>
        Public Sub Send()
            ReceivedTime = Now
            ' Nothing is transmitted and the Outbox is skipped. A mail that is in no folder throws
            ' here, because Session comes from Parent.
            Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Items.Add(Me)
        End Sub
    End Class

    Public Class Recipient
        Public Sub New(ByVal Name As String, Optional ByVal Address As String = "")
            Me.Name = Name
            Me.Address = Address
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property PropertyAccessor As New PropertyAccessor()

        ''' <summary>The SMTP address, also the PR_SMTP_ADDRESS property.</summary>
        Public Property Address As String
            Get
                Return PropertyAccessor.GetProperty(PropertyAccessor.SmtpAddress)
            End Get
            Set(ByVal value As String)
                PropertyAccessor.SetProperty(PropertyAccessor.SmtpAddress, value)
            End Set
        End Property
    End Class

    Public Class Recipients
        Inherits OutlookCollection(Of Recipient)

        Public Function Add(ByVal Name As String) As Recipient
            Dim r As New Recipient(Name)
            List.Add(r)
            Return r
        End Function

        Friend Function Names() As String()
            Return List.ConvertAll(Function(r) r.Name).ToArray()
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly content As Byte()

        Public Sub New(ByVal FileName As String, ByVal Content As Byte())
            Me.FileName = FileName
            Me.content = Content
        End Sub

        Public ReadOnly Property FileName As String
        Public ReadOnly Property Type As OlAttachmentType = OlAttachmentType.olByValue

        Public ReadOnly Property DisplayName As String
            Get
                Return FileName
            End Get
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return content.Length
            End Get
        End Property

        Public Sub SaveAsFile(ByVal Path As String)
            File.WriteAllBytes(Path, content)
        End Sub
    End Class

    Public Class Attachments
        Inherits OutlookCollection(Of Attachment)

        ''' <summary>Attaches a copy of the file at Source.</summary>
        Public Function Add(ByVal Source As String) As Attachment
            Dim a As New Attachment(System.IO.Path.GetFileName(Source), File.ReadAllBytes(Source))
            List.Add(a)
            Return a
        End Function
    End Class

    ''' <summary>MAPI properties by schema name, kept per object.</summary>
    Public Class PropertyAccessor
        Friend Const SmtpAddress As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"
        Private ReadOnly values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Function GetProperty(ByVal SchemaName As String) As Object
            If Not values.ContainsKey(SchemaName) Then
                Throw New System.Runtime.InteropServices.COMException("The property """ & SchemaName & """ is unknown or cannot be found.")
            End If
            Return values(SchemaName)
        End Function

        Public Sub SetProperty(ByVal SchemaName As String, ByVal Value As Object)
            values(SchemaName) = Value
        End Sub

        Public Function BinaryToString(ByVal Value As Object) As String
            Return BitConverter.ToString(CType(Value, Byte())).Replace("-", "")
        End Function
    End Class

    Public Class AddressEntry
        Public Sub New(ByVal ID As String, ByVal Address As String, ByVal AddressEntryUserType As OlAddressEntryUserType)
            Me.ID = ID
            Me.AddressEntryUserType = AddressEntryUserType
            PropertyAccessor.SetProperty(PropertyAccessor.SmtpAddress, Address)
        End Sub

        Public ReadOnly Property ID As String
        Public ReadOnly Property AddressEntryUserType As OlAddressEntryUserType
        Public ReadOnly Property PropertyAccessor As New PropertyAccessor()

        Public Function GetExchangeUser() As ExchangeUser
            If AddressEntryUserType <> OlAddressEntryUserType.olExchangeUserAddressEntry AndAlso AddressEntryUserType <> OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then Return Nothing
            Return New ExchangeUser(PropertyAccessor.GetProperty(PropertyAccessor.SmtpAddress))
        End Function
    End Class

    Public Class ExchangeUser
        Public Sub New(ByVal PrimarySmtpAddress As String)
            Me.PrimarySmtpAddress = PrimarySmtpAddress
        End Sub

        Public ReadOnly Property PrimarySmtpAddress As String
    End Class

    ' Types the add-in only declares.
    Public Class Explorers
    End Class
    Public Class Inspector
    End Class
    Public Class Inspectors
    End Class
    ''' <summary>A post: an item without recipients.</summary>
    Public Class PostItem
        Inherits OutlookItem

        Public Sub New()
            MessageClass = "IPM.Post"
        End Sub
    End Class
    Public Class ContactItem
    End Class
    Public Class DistListItem
    End Class
    Public Class AppointmentItem
    End Class
    Public Class TaskItem
    End Class
    Public Class JournalItem
    End Class
    Public Class DocumentItem
    End Class

End Namespace
