' Stand-in for the mail store behind Outlook and Redemption: stores, nested folders, mail items and
' an address book, held in memory. A run loads it from a plain text file (see Load); tests build
' one in code.

Imports Microsoft.Office.Interop.Outlook

Public Class Mailbox
    Private m_folders As New List(Of Folder)
    Private m_stores As New List(Of String)
    Private m_nextId As Integer

    Public ReadOnly AddressBook As New List(Of Redemption.RDOAddressEntry)

    ''' <summary>Raised after a message has been deleted, on the thread that deleted it.</summary>
    Public Event Changed As EventHandler

    Public ReadOnly Property Folders As Folder()
        Get
            Return m_folders.ToArray()
        End Get
    End Property

    ''' <summary>The folder named Inbox in the first store.</summary>
    Public ReadOnly Property Inbox As Folder
        Get
            Return FindFolderByPath("\\" & m_stores(0) & "\Inbox")
        End Get
    End Property

    ''' <summary>Finds or adds a folder by its path, such as \\Mailbox\Inbox\Old, and its parents.</summary>
    Public Function AddFolder(path As String) As Folder
        Dim folder As Folder = FindFolderByPath(path)
        If folder IsNot Nothing Then Return folder
        Dim parts() As String = path.Substring(2).Split("\"c)
        If Not m_stores.Contains(parts(0)) Then m_stores.Add(parts(0))
        If parts.Length > 1 Then AddFolder(path.Substring(0, path.LastIndexOf("\"c)))
        folder = New Folder With {.Mailbox = Me, .FolderPath = path, .EntryID = NewId("F"),
                                  .StoreID = "S" & (m_stores.IndexOf(parts(0)) + 1)}
        m_folders.Add(folder)
        Return folder
    End Function

    Public Function AddMail(folder As Folder, senderName As String, senderAddress As String, senderType As String,
                            subject As String, received As Date) As MailItem
        Dim mail As New MailItem With {.Parent = folder, .EntryID = NewId("M"), .SenderName = senderName,
            .SenderEmailAddress = senderAddress, .SenderEmailType = senderType, .Subject = subject, .ReceivedTime = received}
        SyncLock Me
            folder.Items.Add(mail)
        End SyncLock
        Return mail
    End Function

    Public Function AddAddressEntry(name As String, type As String, address As String) As Redemption.RDOAddressEntry
        Dim entry As New Redemption.RDOAddressEntry With {.Name = name, .Type = type, .Address = address, .EntryID = NewId("A")}
        AddressBook.Add(entry)
        Return entry
    End Function

    ''' <summary>
    ''' Reads a mailbox file, one line each, fields split by |; blank lines and lines starting with #
    ''' are skipped:
    '''   folder|\\Mailbox\Inbox\Old
    '''   contact|name|type|address
    '''   mail|folder path|sender name|sender address|address type|subject|days since received
    ''' </summary>
    Public Shared Function Load(path As String) As Mailbox
        Dim mailbox As New Mailbox
        For Each line As String In IO.File.ReadAllLines(path)
            Dim f() As String = line.Split("|"c)
            Select Case f(0)
                Case "folder" : mailbox.AddFolder(f(1))
                Case "contact" : mailbox.AddAddressEntry(f(1), f(2), f(3))
                Case "mail" : mailbox.AddMail(mailbox.AddFolder(f(1)), f(2), f(3), f(4), f(5),
                                              Now.AddDays(-Double.Parse(f(6), Globalization.CultureInfo.InvariantCulture)))
            End Select
        Next
        Return mailbox
    End Function

    Friend Function FindFolder(entryId As String, Optional storeId As String = "") As Folder
        Return m_folders.Find(Function(f) f.EntryID = entryId AndAlso (storeId = "" OrElse f.StoreID = storeId))
    End Function

    Friend Function FindFolderByPath(path As String) As Folder
        Return m_folders.Find(Function(f) String.Equals(f.FolderPath, path, StringComparison.OrdinalIgnoreCase))
    End Function

    Friend Function FindItem(entryId As String) As MailItem
        For Each folder As Folder In m_folders
            For Each mail As MailItem In folder.Messages()
                If mail.EntryID = entryId Then Return mail
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>The entry ID of the sender's address book entry, "" when the sender has none.</summary>
    Friend Function SenderEntryId(mail As MailItem) As String
        Dim entry = AddressBook.Find(Function(a) String.Equals(a.Address, mail.SenderEmailAddress, StringComparison.OrdinalIgnoreCase))
        Return If(entry Is Nothing, "", entry.EntryID)
    End Function

    Friend Sub OnChanged()
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Private Function NewId(prefix As String) As String
        m_nextId += 1
        Return prefix & m_nextId.ToString("X8")
    End Function
End Class
