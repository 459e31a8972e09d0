' Stand-in for the OBSALIN archive client program and its automation object (ProgIds
' "OBSALIN.Professional" and "OBSALIN.Office"), which these machines lack. One archive per process, as one
' running client: a folder tree under the client folder that the registry names (HKLM
' Software\OBSALIN Digital\Obsalin32.1\Options, value Syslog; Obsalin32.2 for the Office edition).
' Registers are folders; a filed document is its file plus a plain text file beside it, "<file>.info.txt",
' with its short name, date, mask, type, colour, index fields, links, references, attachments and memo.
' The postbox is the folder Postbox beside the archive. The client's own user interface (index form, tree
' dialog, window commands) answers as if the user confirmed what it preselects; no scripts exist here.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

Namespace Obsalin

    ''' <summary>The client's settings: archive, options, masks, document types, levels and version.</summary>
    Friend Module Settings
        Public Const ArchiveName As String = "Archive"
        Public Const PostboxName As String = "Postbox"
        Public Const Delimiter As String = "|"
        ' Documents may be filed from level 1 on; the archive has six levels below its top.
        Public Const MinDocLevel As Integer = 1
        Public Const ArchiveDepth As Integer = 6
        ' Options by number: 2 the archive printer, 3 the mail mask name, 4 to 6 the 1-based fields
        ' for sender, recipients and Outlook entry id, 13 the mask of new registers.
        Public ReadOnly Options As New Dictionary(Of Integer, String) From {{2, "OBSALIN TIFF Printer"}, {3, "Email"}, {4, "1"}, {5, "2"}, {6, "3"}, {13, "0"}}
        ' Masks by number: the name, then the names of its index fields.
        Public ReadOnly Masks As String()() = {New String() {"Free entry"}, New String() {"Email", "From", "To", "EntryID"}, New String() {"Contact", "Name"}}
        ' Document types by file extension; any other file gets the type the caller names.
        Public ReadOnly DocTypes As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {{"msg", 255}, {"txt", 256}, {"html", 257}, {"mht", 258}, {"pdf", 259}}
        Public Const DocumentType As Integer = 254
        ' The client's version, as each edition counts it.
        Public Const ProfessionalVersion As Integer = 900000
        Public Const OfficeVersion As Integer = 900000000
    End Module

    <ProgId("OBSALIN.Professional")>
    Public Class Professional
        Inherits Client

        Public Sub New()
            MyBase.New("Obsalin32.1", ProfessionalVersion)
        End Sub
    End Class

    <ProgId("OBSALIN.Office")>
    Public Class Office
        Inherits Client

        Public Sub New()
            MyBase.New("Obsalin32.2", OfficeVersion)
        End Sub
    End Class

    ''' <summary>An archive entry, or the object the client has prepared.</summary>
    Friend Class Entry
        Public Id As Integer
        Public Parent As Integer
        Public FullPath As String
        Public ShortName As String = ""
        Public XDate As String = ""
        Public Mask As Integer
        Public TypeEx As Integer
        Public DocKind As Integer
        Public Index As String = ""
        Public Memo As String = ""
        Public Guid As String = "(" & System.Guid.NewGuid().ToString().ToUpperInvariant() & ")"
        Public Fields As New SortedDictionary(Of Integer, String)
        Public Links As New List(Of String)
        Public References As New List(Of String)
        Public Attachments As New List(Of String)

        Public ReadOnly Property IsDocument As Boolean
            Get
                Return TypeEx >= DocumentType
            End Get
        End Property

        Public Function Copy() As Entry
            Dim e As Entry = DirectCast(MemberwiseClone(), Entry)
            e.Fields = New SortedDictionary(Of Integer, String)(Fields)
            e.Links = New List(Of String)(Links)
            e.References = New List(Of String)(References)
            e.Attachments = New List(Of String)(Attachments)
            Return e
        End Function

        Public Shared Function InfoFile(ByVal file As String) As String
            Return file & ".info.txt"
        End Function

        Public Sub WriteInfo(ByVal file As String)
            Dim s As New StringBuilder()
            Dim names As String() = If(Mask >= 0 And Mask < Masks.Length, Masks(Mask), New String() {"?"})
            s.AppendLine("Short: " & ShortName)
            s.AppendLine("Date: " & XDate)
            s.AppendLine("Mask: " & Mask & " " & names(0))
            s.AppendLine("Type: " & TypeEx)
            s.AppendLine("DocKind: " & DocKind)
            s.AppendLine("Guid: " & Guid)
            For Each f As KeyValuePair(Of Integer, String) In Fields
                s.AppendLine("Field " & f.Key & " " & If(f.Key + 1 < names.Length, names(f.Key + 1), "") & ": " & f.Value)
            Next
            For Each l As String In Links
                s.AppendLine("Link: " & l)
            Next
            For Each r As String In References
                s.AppendLine("Reference: " & r)
            Next
            For Each a As String In Attachments
                s.AppendLine("Attachment: " & a)
            Next
            s.AppendLine("Memo:")
            s.Append(Memo)
            System.IO.File.WriteAllText(InfoFile(file), s.ToString())
        End Sub

        ''' <summary>Reads a filed document back from its info file.</summary>
        Public Shared Function ReadInfo(ByVal file As String) As Entry
            Dim e As New Entry() With {.FullPath = file}
            Dim lines As String() = System.IO.File.ReadAllLines(InfoFile(file))
            For i As Integer = 0 To lines.Length - 1
                Dim colon As Integer = lines(i).IndexOf(": ")
                Dim key As String = If(colon < 0, lines(i).TrimEnd(":"c), lines(i).Substring(0, colon))
                Dim value As String = If(colon < 0, "", lines(i).Substring(colon + 2))
                Select Case key.Split(" "c)(0)
                    Case "Short" : e.ShortName = value
                    Case "Date" : e.XDate = value
                    Case "Mask" : e.Mask = CInt(value.Split(" "c)(0))
                    Case "Type" : e.TypeEx = CInt(value)
                    Case "DocKind" : e.DocKind = CInt(value)
                    Case "Guid" : e.Guid = value
                    Case "Field" : e.Fields(CInt(key.Split(" "c)(1))) = value
                    Case "Link" : e.Links.Add(value)
                    Case "Reference" : e.References.Add(value)
                    Case "Attachment" : e.Attachments.Add(value)
                    Case "Memo"
                        e.Memo = String.Join(vbCrLf, lines, i + 1, lines.Length - i - 1)
                        Exit For
                End Select
            Next
            Return e
        End Function
    End Class

    ''' <summary>The running client's state for one archive folder: entries, views, postbox, cookies.</summary>
    Friend Class Archive
        Public ReadOnly Folder As String
        Public ReadOnly Postbox As String
        Public Current As Integer = 1
        Public Last As Integer
        Public View As Integer = 1
        Public ActivePostFile As String = ""
        Public Prepared As New Entry()
        Public ReadOnly Saved As New Stack(Of Entry)
        Public ReadOnly Cookies As New Dictionary(Of String, String)
        Private ReadOnly ids As New Dictionary(Of String, Integer)
        Private ReadOnly entries As New Dictionary(Of Integer, Entry)

        Public Sub New(ByVal clientFolder As String)
            Folder = Path.Combine(clientFolder, ArchiveName)
            Postbox = Path.Combine(clientFolder, PostboxName)
            Directory.CreateDirectory(Folder)
            Directory.CreateDirectory(Postbox)
            EntryAt(Folder, 0)
        End Sub

        ''' <summary>The entry of a register folder or a filed document, numbered when first seen.</summary>
        Public Function EntryAt(ByVal fullPath As String, ByVal parent As Integer) As Entry
            Dim e As Entry
            If ids.ContainsKey(fullPath) Then Return entries(ids(fullPath))
            If Directory.Exists(fullPath) Then
                e = New Entry() With {.FullPath = fullPath, .ShortName = Path.GetFileName(fullPath)}
                e.TypeEx = If(parent = 0, 0, entries(parent).TypeEx + 1)
            Else
                e = Entry.ReadInfo(fullPath)
            End If
            e.Id = ids.Count + 1
            e.Parent = parent
            ids(fullPath) = e.Id
            entries(e.Id) = e
            Return e
        End Function

        ''' <summary>Keeps the changed copy of an entry.</summary>
        Public Sub Replace(ByVal e As Entry)
            entries(e.Id) = e.Copy()
        End Sub

        Public Function EntryOf(ByVal id As Integer) As Entry
            If entries.ContainsKey(id) Then Return entries(id)
            Return Nothing
        End Function

        ''' <summary>The registers and documents directly under a register.</summary>
        Public Iterator Function Children(ByVal parent As Entry) As IEnumerable(Of Entry)
            If parent Is Nothing OrElse parent.IsDocument Then Return
            For Each d As String In Directory.GetDirectories(parent.FullPath)
                Yield EntryAt(d, parent.Id)
            Next
            For Each f As String In Directory.GetFiles(parent.FullPath)
                If File.Exists(Entry.InfoFile(f)) Then Yield EntryAt(f, parent.Id)
            Next
        End Function

        Public Iterator Function Documents(ByVal parent As Entry) As IEnumerable(Of Entry)
            For Each e As Entry In Children(parent).ToList()
                If e.IsDocument Then
                    Yield e
                Else
                    For Each d As Entry In Documents(e)
                        Yield d
                    Next
                End If
            Next
        End Function

        ''' <summary>
        ''' Resolves "#id", a path of short names from the top ("|Email|Inbox"), a path below an entry
        ''' ("|#12|Anna") and "FIELD=value" (a document with that index field); -1 when not found.
        ''' </summary>
        Public Function Lookup(ByVal key As String) As Integer
            Dim e As Entry = EntryOf(1)
            If key.Contains("=") And Not key.Contains(Delimiter) Then
                Dim name As String = key.Substring(0, key.IndexOf("="c))
                Dim value As String = key.Substring(key.IndexOf("="c) + 1)
                For Each d As Entry In Documents(EntryOf(1))
                    For Each f As KeyValuePair(Of Integer, String) In d.Fields
                        If f.Value = value And d.Mask < Masks.Length AndAlso f.Key + 1 < Masks(d.Mask).Length AndAlso String.Equals(Masks(d.Mask)(f.Key + 1), name, StringComparison.OrdinalIgnoreCase) Then Return d.Id
                    Next
                Next
                Return -1
            End If
            For Each part As String In key.Split(Delimiter(0))
                If part = "" Then Continue For
                If part.StartsWith("#") Then
                    e = EntryOf(CInt(Val(part.Substring(1))))
                Else
                    e = Children(e).FirstOrDefault(Function(c) String.Equals(c.ShortName, part, StringComparison.OrdinalIgnoreCase))
                End If
                If e Is Nothing Then Return -1
            Next
            Return e.Id
        End Function
    End Class

    ''' <summary>The client's automation object.</summary>
    Public MustInherit Class Client
        Private Shared ReadOnly Archives As New Dictionary(Of String, Archive)
        Private ReadOnly arc As Archive

        Protected Sub New(ByVal optionsKey As String, ByVal clientVersion As Integer)
            Dim clientFolder As String = Nothing
            Using k As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\OBSALIN Digital\" & optionsKey & "\Options")
                If k IsNot Nothing Then clientFolder = CStr(k.GetValue("Syslog"))
            End Using
            If String.IsNullOrEmpty(clientFolder) Then Throw New COMException("The OBSALIN client is not installed.")
            clientFolder = Path.GetFullPath(LocalPath(clientFolder))
            SyncLock Archives
                If Not Archives.ContainsKey(clientFolder) Then Archives(clientFolder) = New Archive(clientFolder)
                arc = Archives(clientFolder)
            End SyncLock
            Version = clientVersion
        End Sub

        ' The add-in hands in Windows paths.
        Private Shared Function LocalPath(ByVal p As String) As String
            Return p.Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        ' A name that the file system takes, unique in its folder.
        Private Shared Function FreeName(ByVal folder As String, ByVal name As String, ByVal extension As String) As String
            For Each c As Char In Path.GetInvalidFileNameChars().Concat("\/:*?""<>|")
                name = name.Replace(c, "_"c)
            Next
            Dim candidate As String = Path.Combine(folder, name & extension)
            Dim n As Integer = 1
            Do While File.Exists(candidate) Or Directory.Exists(candidate)
                n += 1
                candidate = Path.Combine(folder, name & " (" & n & ")" & extension)
            Loop
            Return candidate
        End Function

        Public ReadOnly Property Version As Integer
        Public ReadOnly Property EditDlgActive As Integer = 0
        Public Property ActionKey As Integer
        Public Property ScriptActionKey As Integer
        Public Property ObjInfo As Integer

        Public ReadOnly Property MinDocLevel As Integer = Settings.MinDocLevel
        Public ReadOnly Property ArchiveDepth As Integer = Settings.ArchiveDepth

        Public Function GetArcName() As String
            Return ArchiveName
        End Function

        Public Function LookupDelimiter() As String
            Return Delimiter
        End Function

        Public Function QueryOption(ByVal Number As Integer) As String
            If Options.ContainsKey(Number) Then Return Options(Number)
            Return "ERROR"
        End Function

        Public Function LookupMaskName(ByVal Name As String) As Integer
            For i As Integer = 0 To Masks.Length - 1
                If String.Equals(Masks(i)(0), Name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function LookupDocType(ByVal FileName As String, ByVal DefaultType As Integer) As Integer
            Dim ext As String = Path.GetExtension(LocalPath(FileName)).TrimStart("."c)
            If DocTypes.ContainsKey(ext) Then Return DocTypes(ext)
            Return DefaultType
        End Function

        ''' <summary>No mask is tied to a file extension in this client.</summary>
        Public Function GetDocExtMask(ByVal FileName As String) As Integer
            Return -1
        End Function

        Public Function LookupIndex(ByVal Key As String) As Integer
            Return arc.Lookup(Key)
        End Function

        ''' <summary>0 gives the current view (1 archive, 3 postbox, 4 search results); others select one.</summary>
        Public Function SelectView(ByVal View As Integer) As Integer
            If View > 0 Then arc.View = View
            Return arc.View
        End Function

        ''' <summary>-1 the entry the client shows, -2 the entry made or filed last.</summary>
        Public Function GetEntryId(ByVal Which As Integer) As Integer
            If Which = -1 Then Return arc.Current
            If Which = -2 Then Return arc.Last
            Return 0
        End Function

        Public Function GotoId(ByVal Id As Integer) As Integer
            If arc.EntryOf(Id) Is Nothing Then Return -1
            arc.Current = Id
            Return 1
        End Function

        Public Function GetGuidFromObj(ByVal Id As Integer) As String
            If arc.EntryOf(Id) Is Nothing Then Return ""
            Return arc.EntryOf(Id).Guid
        End Function

#Region "The prepared object"

        ''' <summary>Id 0 or below prepares a new object of that type and mask; a positive id loads the entry.</summary>
        Public Function PrepareObjectEx(ByVal Id As Integer, ByVal TypeEx As Integer, ByVal Mask As Integer) As Integer
            If Id > 0 Then
                If arc.EntryOf(Id) Is Nothing Then Return -1
                arc.Prepared = arc.EntryOf(Id).Copy()
            Else
                arc.Prepared = New Entry() With {.TypeEx = TypeEx, .Mask = Mask}
            End If
            Return 1
        End Function

        Public Function PrepareObject(ByVal Id As Integer, ByVal TypeEx As Integer, ByVal Mask As Integer) As Integer
            Return PrepareObjectEx(Id, TypeEx, Mask)
        End Function

        ''' <summary>1 keeps a copy of the prepared object, 2 takes the copy kept last back.</summary>
        Public Function SaveObject(ByVal Mode As Integer) As Integer
            If Mode = 1 Then arc.Saved.Push(arc.Prepared.Copy())
            If Mode = 2 Then
                If arc.Saved.Count = 0 Then Return -1
                arc.Prepared = arc.Saved.Pop()
            End If
            Return 1
        End Function

        Public Property ObjShort As String
            Get
                Return arc.Prepared.ShortName
            End Get
            Set(ByVal value As String)
                arc.Prepared.ShortName = value
            End Set
        End Property

        ''' <summary>For a new register, where it goes: "#id" or a path.</summary>
        Public Property ObjIndex As String
            Get
                Return arc.Prepared.Index
            End Get
            Set(ByVal value As String)
                arc.Prepared.Index = value
            End Set
        End Property

        Public Property ObjTypeEx As Integer
            Get
                Return arc.Prepared.TypeEx
            End Get
            Set(ByVal value As Integer)
                arc.Prepared.TypeEx = value
            End Set
        End Property

        Public Property ObjMaskNo As Integer
            Get
                Return arc.Prepared.Mask
            End Get
            Set(ByVal value As Integer)
                arc.Prepared.Mask = value
            End Set
        End Property

        Public Property ObjMemo As String
            Get
                Return arc.Prepared.Memo
            End Get
            Set(ByVal value As String)
                arc.Prepared.Memo = value
            End Set
        End Property

        Public Property ObjXDate As String
            Get
                Return arc.Prepared.XDate
            End Get
            Set(ByVal value As String)
                arc.Prepared.XDate = value
            End Set
        End Property

        ''' <summary>The colour of the prepared object.</summary>
        Public Property DocKind As Integer
            Get
                Return arc.Prepared.DocKind
            End Get
            Set(ByVal value As Integer)
                arc.Prepared.DocKind = value
            End Set
        End Property

        Public ReadOnly Property ObjMainParent As Integer
            Get
                Return arc.Prepared.Parent
            End Get
        End Property

        Public Function SetObjAttrib(ByVal Index As Integer, ByVal Value As String) As Integer
            arc.Prepared.Fields(Index) = Value
            Return 1
        End Function

        ''' <summary>
        ''' Stores the prepared object: a new register is made under ObjIndex, a loaded document gets its
        ''' info file written again. Gives the entry's id, or -1.
        ''' </summary>
        Public Function UpdateObject() As Integer
            Dim p As Entry = arc.Prepared
            Dim parent As Entry
            If p.Id > 0 Then
                If p.IsDocument Then p.WriteInfo(p.FullPath)
                arc.Replace(p)
            Else
                parent = arc.EntryOf(arc.Lookup(p.Index))
                If p.IsDocument Or parent Is Nothing OrElse parent.IsDocument Or p.ShortName = "" Then Return -1
                p = arc.Children(parent).FirstOrDefault(Function(c) Not c.IsDocument And String.Equals(c.ShortName, arc.Prepared.ShortName, StringComparison.OrdinalIgnoreCase))
                If p Is Nothing Then
                    Dim folder As String = FreeName(parent.FullPath, arc.Prepared.ShortName, "")
                    Directory.CreateDirectory(folder)
                    p = arc.EntryAt(folder, parent.Id)
                    p.ShortName = arc.Prepared.ShortName
                End If
            End If
            arc.Last = p.Id
            Return p.Id
        End Function

#End Region

#Region "Postbox and filing"

        Public ReadOnly Property ActivePostFile As String
            Get
                Return arc.ActivePostFile
            End Get
        End Property

        ''' <summary>
        ''' Copies the file into the postbox, keyworded with the prepared object, and makes it the active post
        ''' file. An empty name keywords the active post file again. Gives 1, or -1.
        ''' </summary>
        Public Function AddPostboxFile(ByVal FileName As String) As Integer
            If FileName = "" Then
                If arc.ActivePostFile = "" OrElse Not File.Exists(arc.ActivePostFile) Then Return -1
            Else
                FileName = LocalPath(FileName)
                If Not File.Exists(FileName) Then Return -1
                arc.ActivePostFile = FreeName(arc.Postbox, Path.GetFileNameWithoutExtension(FileName), Path.GetExtension(FileName))
                File.Copy(FileName, arc.ActivePostFile)
            End If
            arc.Prepared.WriteInfo(arc.ActivePostFile)
            Return 1
        End Function

        ''' <summary>
        ''' Files the active post file under the register that Target names ("#id"), named and keyworded by the
        ''' prepared object. Gives 1, or -1.
        ''' </summary>
        Public Function MoveToArchive(ByVal Target As String) As Integer
            Dim register As Entry = arc.EntryOf(arc.Lookup(Target))
            Dim post As String = arc.ActivePostFile
            Dim doc As Entry
            If register Is Nothing OrElse register.IsDocument Or post = "" OrElse Not File.Exists(post) Then Return -1
            Dim filed As String = FreeName(register.FullPath, If(arc.Prepared.ShortName = "", Path.GetFileNameWithoutExtension(post), arc.Prepared.ShortName), Path.GetExtension(post))
            File.Move(post, filed)
            File.Delete(Entry.InfoFile(post))
            If arc.Prepared.TypeEx < DocumentType Then arc.Prepared.TypeEx = DocumentType
            arc.Prepared.WriteInfo(filed)
            doc = arc.EntryAt(filed, register.Id)
            arc.Prepared = doc.Copy()
            arc.Last = doc.Id
            arc.ActivePostFile = ""
            Return 1
        End Function

        Private Function InsertAttachment(ByVal DocId As Integer, ByVal FileName As String, ByVal DisplayName As String, ByVal Number As Integer) As Integer
            Dim doc As Entry = arc.EntryOf(DocId)
            FileName = LocalPath(FileName)
            If doc Is Nothing OrElse Not doc.IsDocument Or Not File.Exists(FileName) Then Return -1
            Dim copy As String = doc.FullPath & ".att" & Number & Path.GetExtension(FileName)
            File.Copy(FileName, copy, True)
            doc.Attachments.Add(Number & " " & DisplayName & " = " & Path.GetFileName(copy))
            doc.WriteInfo(doc.FullPath)
            Return 1
        End Function

        Public Function InsertDocAttachment(ByVal DocId As Integer, ByVal FileName As String) As Integer
            Dim doc As Entry = arc.EntryOf(DocId)
            Return InsertAttachment(DocId, FileName, Path.GetFileName(LocalPath(FileName)), If(doc Is Nothing, 0, doc.Attachments.Count + 1))
        End Function

        Public Function InsertDocAttachmentEx(ByVal DocId As Integer, ByVal FileName As String, ByVal DisplayName As String, ByVal Number As Integer) As Integer
            Return InsertAttachment(DocId, FileName, DisplayName, Number)
        End Function

        ''' <summary>Links two entries, each noting the other.</summary>
        Public Function AddLink(ByVal Id1 As Integer, ByVal Id2 As Integer) As Integer
            Dim a As Entry = arc.EntryOf(Id1)
            Dim b As Entry = arc.EntryOf(Id2)
            If a Is Nothing Or b Is Nothing Then Return -1
            a.Links.Add(b.Id & " " & b.ShortName)
            b.Links.Add(a.Id & " " & a.ShortName)
            If a.IsDocument Then a.WriteInfo(a.FullPath)
            If b.IsDocument Then b.WriteInfo(b.FullPath)
            Return 1
        End Function

        ''' <summary>Files a reference to the document DocId under the register ParentId as well.</summary>
        Public Function InsertRef(ByVal DocId As Integer, ByVal Position As Integer, ByVal ParentId As Integer, ByVal Flags As Integer) As Integer
            Dim doc As Entry = arc.EntryOf(DocId)
            Dim register As Entry = arc.EntryOf(ParentId)
            If doc Is Nothing OrElse Not doc.IsDocument Or register Is Nothing Then Return -1
            doc.References.Add(register.Id & " " & register.FullPath.Substring(arc.Folder.Length).Replace(Path.DirectorySeparatorChar, Delimiter(0)))
            doc.WriteInfo(doc.FullPath)
            Return 1
        End Function

        ''' <summary>Counts the documents that match the prepared object's mask, short name and fields.</summary>
        Public Function DoSearch() As Integer
            Dim p As Entry = arc.Prepared
            Dim hits As Integer = 0
            For Each d As Entry In arc.Documents(arc.EntryOf(1))
                If d.Mask <> p.Mask Or d.ShortName.IndexOf(p.ShortName, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
                If p.Fields.All(Function(f) d.Fields.ContainsKey(f.Key) AndAlso d.Fields(f.Key).IndexOf(f.Value, StringComparison.OrdinalIgnoreCase) >= 0) Then hits += 1
            Next
            Return hits
        End Function

#End Region

#Region "Cookies and scripts"

        Public Function SetCookie(ByVal Name As String, ByVal Value As String) As Integer
            arc.Cookies(Name) = Value
            Return 1
        End Function

        Public Function GetCookie(ByVal Name As String) As String
            If arc.Cookies.ContainsKey(Name) Then Return arc.Cookies(Name)
            Return ""
        End Function

        ''' <summary>No scripts exist in this client: ActionKey stays as it is.</summary>
        Public Function RunObsalinScript(ByVal Name As String) As Integer
            Return 0
        End Function

#End Region

#Region "The client's own user interface"

        ''' <summary>The index form, confirmed as filled in.</summary>
        Public Function DoEditObject() As Integer
            Return 1
        End Function

        Public Function DoEditObjectEx(ByVal Mode As Integer, ByVal Flags As Integer, ByVal Options As Integer) As Integer
            Return 1
        End Function

        ''' <summary>The tree dialog, confirmed on the entry the client shows.</summary>
        Public Function DoSelArcTree(ByVal Mode As Integer, ByVal Title As String, ByVal Flags As Integer, ByVal Options As Integer) As Integer
            Return arc.Current
        End Function

        ''' <summary>The tree dialog opened on StartId, confirmed there.</summary>
        Public Function DoSelArcTreeEx(ByVal Mode As Integer, ByVal Title As String, ByVal Flags As Integer, ByVal Options As Integer, ByVal StartId As Integer) As Integer
            Return StartId
        End Function

        Public Function ObsalinWindow(ByVal Command As String) As Integer
            Return 1
        End Function

        Public Function BringToFront() As Integer
            Return 1
        End Function

        Public Function ClickOn(ByVal Name As String) As Integer
            Return 1
        End Function

#End Region

    End Class

End Namespace
