' Stand-in for the Redemption library (RDO objects over Extended MAPI, loaded by RedemptionLoader from redemption.dll /
' redemption64.dll), through which the programs send mails and read Outlook's address books. No MAPI profile exists
' here: the session's message store is a folder, the environment variable MAPI_STORE or else <LocalApplicationData>/MAPI.
' A saved mail is written into its folder (Outbox, Drafts, ...) as an .eml file by System.Net.Mail's pickup directory;
' the global address list is the table "Entry" of AddressBook.xml in the store (columns named as the entry's properties,
' Members a list of EntryIDs separated by ";"); without that file there is no GAL and the PAB is empty.
Imports System.IO
Imports System.Net.Mail

Namespace Redemption

  Public Enum rdoDefaultFolders
    olFolderDeletedItems = 3
    olFolderOutbox = 4
    olFolderSentMail = 5
    olFolderInbox = 6
    olFolderDrafts = 16
  End Enum

  Public Enum MAPITags
    PR_PrimarySMTPAddress = &H39FE001F
    PR_OFFICE_LOCATION_A = &H3A19001E
    PR_PRIMARY_FAX_NUMBER = &H3A23001F
    PR_EMS_AB_DESCRIPTION = &H806F101E
  End Enum

  Public Class RedemptionLoader
    Public Shared Property DllLocation32Bit As String
    Public Shared Property DllLocation64Bit As String

    ''' <summary>
    ''' The DllLocation32Bit and DllLocation64Bit properties are ignored in this stub, which just
    ''' constructs a session, unlike Redemption's loader, which loads redemption.dll or
    ''' redemption64.dll from those paths.
    ''' </summary>
    Public Shared Function new_RDOSession() As RDOSession
      Return New RDOSession
    End Function
  End Class

  Public Class RDOSession
    Public ReadOnly Property LoggedOn As Boolean

    ''' <summary>The folder of the message store.</summary>
    Public Shared Function StoreDir() As String
      Dim s = Environment.GetEnvironmentVariable("MAPI_STORE")
      If String.IsNullOrEmpty(s) Then s = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "MAPI")
      Return s
    End Function

    Public Sub Logon(Optional ProfileName As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing, Optional NewSession As Object = Nothing)
      Directory.CreateDirectory(StoreDir)
      _LoggedOn = True
    End Sub

    Public Sub Logoff()
      _LoggedOn = False
    End Sub

    Public ReadOnly Property AddressBook As RDOAddressBook
      Get
        If Not _LoggedOn Then Throw New InvalidOperationException("Not logged on")
        Return New RDOAddressBook
      End Get
    End Property

    Public Function GetDefaultFolder(FolderType As rdoDefaultFolders) As RDOFolder
      If Not _LoggedOn Then Throw New InvalidOperationException("Not logged on")
      ' Substring(8) strips the "olFolder" prefix, so olFolderSentMail maps to the directory
      ' SentMail under the store; each call returns a new RDOFolder, and the directory itself is
      ' only created when a mail is first saved there.
      Return New RDOFolder(Path.Combine(StoreDir, FolderType.ToString.Substring(8)))
    End Function
  End Class

  Public Class RDOFolder
    Public ReadOnly Property FolderPath As String
    Public ReadOnly Property Items As RDOItems

    Public Sub New(dir As String)
      FolderPath = dir
      Items = New RDOItems(Me)
    End Sub
  End Class

  Public Class RDOItems
    Private ReadOnly _Folder As RDOFolder

    Public Sub New(folder As RDOFolder)
      _Folder = folder
    End Sub

    ''' <summary>
    ''' The Type argument is ignored: every item added is an RDOMail, whatever item kind is asked
    ''' for, unlike Redemption, where it selects the kind of item.
    ''' </summary>
    Public Function Add(Optional Type As Object = Nothing) As RDOMail
      Return New RDOMail(_Folder.FolderPath)
    End Function
  End Class

  Public Class RDORecipient
    Public Property Name As String
    ''' <summary>1 To, 2 Cc, 3 Bcc.</summary>
    Public Property Type As Integer = 1
  End Class

  Public Class RDORecipients
    Inherits List(Of RDORecipient)

    Public Overloads Function Add(Name As String) As RDORecipient
      Dim r As New RDORecipient With {.Name = Name}
      MyBase.Add(r)
      Return r
    End Function
  End Class

  Public Class RDOMail
    Private ReadOnly _Dir As String
    Private _File As String

    Public Property SenderEmailAddress As String = ""
    Public Property CC As String = ""
    Public Property Subject As String = ""
    Public Property Body As String = ""
    Public Property HTMLBody As String = ""
    Public ReadOnly Property Recipients As New RDORecipients
    Public ReadOnly Property Sent As Boolean

    Public Sub New(dir As String)
      _Dir = dir
    End Sub

    ''' <summary>Writes the mail into its folder as an .eml file (again on each save).</summary>
    Public Sub Save()
      Dim msg As New MailMessage With {.Subject = Subject}
      msg.From = New MailAddress(If(SenderEmailAddress.Length > 0, SenderEmailAddress, Environment.UserName & "@localhost"))
      For Each r In Recipients
        ' Recipient names are resolved against the address book only here, when the mail is saved,
        ' so a name the book lacks makes Save throw; in Redemption a mail with an unresolved
        ' recipient can still be saved.
        Dim a = New MailAddress(ResolveAddress(r.Name))
        If r.Type = 2 Then msg.CC.Add(a) Else If r.Type = 3 Then msg.Bcc.Add(a) Else msg.To.Add(a)
      Next
      For Each s In CC.Split(";"c)
        If s.Trim.Length > 0 Then msg.CC.Add(New MailAddress(ResolveAddress(s.Trim)))
      Next
      ' Only one body is written: a non-empty HTMLBody replaces Body entirely, whereas a real
      ' message keeps both the plain and the HTML body.
      msg.IsBodyHtml = HTMLBody.Length > 0
      msg.Body = If(msg.IsBodyHtml, HTMLBody, Body)
      _File = WriteEml(msg, _Dir, _File)
    End Sub

    ''' <summary>Submits the mail: it must have a recipient; it stays in the outbox, no transport runs here.</summary>
    Public Sub Send()
      If Recipients.Count = 0 Then Throw New InvalidOperationException("There must be at least one recipient")
      If _File Is Nothing Then Save()
      _Sent = True
    End Sub

    ''' <summary>An SMTP address stays (without surrounding white space); a name is looked up in the address book.</summary>
    Private Shared Function ResolveAddress(name As String) As String
      name = name.Trim
      If name.Contains("@") Then Return name
      Dim e = RDOAddressBook.Entries.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
      If e Is Nothing Then Throw New InvalidOperationException($"Could not resolve the recipient: {name}")
      Return e.SMTPAddress
    End Function

    ''' <summary>Hands the message to SmtpClient's pickup directory and names the file after the subject.</summary>
    Friend Shared Function WriteEml(msg As MailMessage, dir As String, oldFile As String) As String
      Dim tmp = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
      Directory.CreateDirectory(tmp)
      Directory.CreateDirectory(dir)
      Using client As New SmtpClient With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = tmp}
        client.Send(msg)
      End Using
      If oldFile IsNot Nothing AndAlso File.Exists(oldFile) Then File.Delete(oldFile)
      Dim f = Path.Combine(dir, $"{Now:yyyyMMdd_HHmmss_fff}_{Guid.NewGuid.ToString("N").Substring(0, 6)}.eml")
      File.Move(Directory.GetFiles(tmp)(0), f)
      Directory.Delete(tmp)
      Return f
    End Function
  End Class

  Public Class RDOAddressBook
    Friend Shared Function Entries() As List(Of RDOAddressEntry)
      Dim lst As New List(Of RDOAddressEntry)
      Dim f = Path.Combine(RDOSession.StoreDir, "AddressBook.xml")
      If File.Exists(f) Then
        Dim ds As New DataSet
        ds.ReadXml(f)
        If ds.Tables.Contains("Entry") Then
          For Each dr As DataRow In ds.Tables("Entry").Rows
            lst.Add(New RDOAddressEntry(dr))
          Next
        End If
      End If
      Return lst
    End Function

    ''' <summary>The global address list; Nothing without an address book file.</summary>
    Public ReadOnly Property GAL As RDOAddressList
      Get
        If Not File.Exists(Path.Combine(RDOSession.StoreDir, "AddressBook.xml")) Then Return Nothing
        Return New RDOAddressList(Entries)
      End Get
    End Property

    Public ReadOnly Property PAB As RDOAddressList
      Get
        Return New RDOAddressList(Entries)
      End Get
    End Property
  End Class

  Public Class RDOAddressList
    Public ReadOnly Property AddressEntries As RDOAddressEntries

    Public Sub New(entries As List(Of RDOAddressEntry))
      AddressEntries = New RDOAddressEntries(entries)
    End Sub

    ''' <summary>The entries whose name, alias or address begins with Name (ambiguous names give several).</summary>
    Public Function ResolveNameEx(Name As String) As Object
      Return New RDOAddressEntries(AddressEntries.Where(Function(e) {e.Name, e.Alias, e.SMTPAddress}.Any(Function(s) s.StartsWith(Name, StringComparison.OrdinalIgnoreCase))).ToList)
    End Function

    Public Function Search() As RDOAddressListSearch
      Return New RDOAddressListSearch(AddressEntries)
    End Function
  End Class

  Public Class RDOAddressListSearch
    Private ReadOnly _Entries As IEnumerable(Of RDOAddressEntry)
    Private ReadOnly _Fields As New Dictionary(Of MAPITags, Object)

    Public Sub New(entries As IEnumerable(Of RDOAddressEntry))
      _Entries = entries
    End Sub

    Public Property Fields(PropTag As MAPITags) As Object
      Get
        Return If(_Fields.ContainsKey(PropTag), _Fields(PropTag), Nothing)
      End Get
      Set(value As Object)
        _Fields(PropTag) = value
      End Set
    End Property

    ''' <summary>The entries whose fields equal every value set (case ignored).</summary>
    Public Function GetResults() As RDOAddressEntries
      Return New RDOAddressEntries(_Entries.Where(Function(e) _Fields.All(Function(kv) String.Equals(CStr(e.Fields(kv.Key)), CStr(kv.Value), StringComparison.OrdinalIgnoreCase))).ToList)
    End Function
  End Class

  Public Class RDOAddressEntries
    Implements IEnumerable(Of RDOAddressEntry)
    Private ReadOnly _Entries As List(Of RDOAddressEntry)

    Public Sub New(entries As List(Of RDOAddressEntry))
      _Entries = entries
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return _Entries.Count
      End Get
    End Property

    ''' <summary>By 1-based position, else by EntryID or name.</summary>
    Public Function Item(Index As Object) As RDOAddressEntry
      Dim s = CStr(Index)
      If IsNumeric(s) Then Return _Entries(CInt(s) - 1)
      Return _Entries.FirstOrDefault(Function(e) e.EntryID = s OrElse String.Equals(e.Name, s, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetEnumerator() As IEnumerator(Of RDOAddressEntry) Implements IEnumerable(Of RDOAddressEntry).GetEnumerator
      Return _Entries.GetEnumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return GetEnumerator()
    End Function
  End Class

  Public Class RDOAddressEntry
    Private ReadOnly _Row As DataRow

    Public Sub New(row As DataRow)
      _Row = row
    End Sub

    Private Function V(name As String) As String
      If Not _Row.Table.Columns.Contains(name) OrElse IsDBNull(_Row(name)) Then Return ""
      Return CStr(_Row(name))
    End Function

    Public ReadOnly Property Address As String
      Get
        Return V("Address")
      End Get
    End Property
    Public ReadOnly Property [Alias] As String
      Get
        Return V("Alias")
      End Get
    End Property
    Public ReadOnly Property AssistantName As String
      Get
        Return V("AssistantName")
      End Get
    End Property
    Public ReadOnly Property BusinessTelephoneNumber As String
      Get
        Return V("BusinessTelephoneNumber")
      End Get
    End Property
    Public ReadOnly Property City As String
      Get
        Return V("City")
      End Get
    End Property
    Public ReadOnly Property Comments As String
      Get
        Return V("Comments")
      End Get
    End Property
    Public ReadOnly Property CompanyName As String
      Get
        Return V("CompanyName")
      End Get
    End Property
    Public ReadOnly Property Department As String
      Get
        Return V("Department")
      End Get
    End Property
    Public ReadOnly Property DisplayType As Integer
      Get
        ' DisplayType is derived only from a non-empty Members column, giving 1 for a list and 0
        ' otherwise, unlike Redemption, which reads the entry's stored display type property.
        Return If(Members Is Nothing, 0, 1)
      End Get
    End Property
    Public ReadOnly Property EntryID As String
      Get
        Return V("EntryID")
      End Get
    End Property
    Public ReadOnly Property FirstName As String
      Get
        Return V("FirstName")
      End Get
    End Property
    Public ReadOnly Property JobTitle As String
      Get
        Return V("JobTitle")
      End Get
    End Property
    Public ReadOnly Property LastName As String
      Get
        Return V("LastName")
      End Get
    End Property
    Public ReadOnly Property MobileTelephoneNumber As String
      Get
        Return V("MobileTelephoneNumber")
      End Get
    End Property
    Public ReadOnly Property Name As String
      Get
        Return V("Name")
      End Get
    End Property
    Public ReadOnly Property NTAccountName As String
      Get
        Return V("NTAccountName")
      End Get
    End Property
    Public ReadOnly Property NTAccountSid As String
      Get
        Return V("NTAccountSid")
      End Get
    End Property
    Public ReadOnly Property OfficeLocation As String
      Get
        Return V("OfficeLocation")
      End Get
    End Property
    Public ReadOnly Property PostalCode As String
      Get
        Return V("PostalCode")
      End Get
    End Property
    Public ReadOnly Property SMTPAddress As String
      Get
        Return V("SMTPAddress")
      End Get
    End Property
    Public ReadOnly Property StateOrProvince As String
      Get
        Return V("StateOrProvince")
      End Get
    End Property
    Public ReadOnly Property StreetAddress As String
      Get
        Return V("StreetAddress")
      End Get
    End Property
    Public ReadOnly Property Type As String
      Get
        ' A missing or empty Type column gives "SMTP", whereas a real entry reports its stored
        ' address type, such as "EX" for an Exchange user.
        Return If(V("Type").Length > 0, V("Type"), "SMTP")
      End Get
    End Property

    ''' <summary>A MAPI property: the column named after the tag (the primary SMTP address is SMTPAddress).</summary>
    Public ReadOnly Property Fields(PropTag As Object) As Object
      Get
        Dim tag = CType(PropTag, MAPITags)
        If tag = MAPITags.PR_PrimarySMTPAddress Then Return SMTPAddress
        Dim s = V(tag.ToString)
        Return If(s.Length = 0, Nothing, s)
      End Get
    End Property

    ''' <summary>The members of a distribution list; Nothing for a single address.</summary>
    Public ReadOnly Property Members As RDOAddressEntries
      Get
        Dim ids = V("Members").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        If ids.Length = 0 Then Return Nothing
        Return New RDOAddressEntries(RDOAddressBook.Entries.Where(Function(e) ids.Contains(e.EntryID)).ToList)
      End Get
    End Property
  End Class

End Namespace
