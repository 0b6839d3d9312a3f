' Stand-in for Redemption, the MAPI library that the module and the dialog reach through
' CreateObject("SSOutlook.SSRDOSession"): only the members they call, over the Mailbox that
' Outlook's NameSpace.MAPIOBJECT hands on. PickFolder and ShowAddressBook stand for Outlook's own
' dialogs: a plain modal list (ListPicker).

Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    ''' <summary>
    ''' Wraps the shared Mailbox for the session: folder and address lookups by entry ID throw
    ''' COMException when nothing matches, while lookup by path answers Nothing; folders, items and
    ''' messages wrap Outlook objects, MAPITable builds a DataTable of a folder's messages, and both
    ''' pickers go through ListPicker's modal list.
    ''' </summary>
    Public Enum rdoDefaultFolders
        olFolderInbox = 6
    End Enum

    <ProgId("SSOutlook.SSRDOSession")>
    Public Class RDOSession
        Private m_mailbox As Mailbox

        Public Property MAPIOBJECT As Object
            Get
                Return m_mailbox
            End Get
            Set(value As Object)
                m_mailbox = CType(value, Mailbox)
            End Set
        End Property

        ''' <summary>Raises, as MAPI does, when no folder has that entry ID (in that store, when one is given).</summary>
        Public Function GetFolderFromID(entryId As String, Optional storeId As String = "") As RDOFolder
            Return Wrap(NotFound(m_mailbox.FindFolder(entryId, storeId)))
        End Function

        Public Function GetFolderFromPath(path As String) As RDOFolder
            Return Wrap(m_mailbox.FindFolderByPath(path))
        End Function

        Public Function GetDefaultFolder(folder As rdoDefaultFolders) As RDOFolder
            ' The folder argument is ignored and the Inbox always comes back, unlike Redemption,
            ' which returns the default folder asked for.
            Return Wrap(m_mailbox.Inbox)
        End Function

        Public Function GetRDOObjectFromOutlookObject(item As Object) As RDOMail
            ' Only Outlook mail items convert; any other object throws InvalidCastException,
            ' whereas Redemption also converts folders and other Outlook items.
            Return New RDOMail(CType(item, Outlook.MailItem))
        End Function

        Public Function GetAddressEntryFromID(entryId As String) As RDOAddressEntry
            Return NotFound(m_mailbox.AddressBook.Find(Function(a) a.EntryID = entryId))
        End Function

        Private Shared Function NotFound(Of T As Class)(found As T) As T
            If found Is Nothing Then Throw New COMException("The entry ID is not found.", &H8004010F)
            Return found
        End Function

        Public ReadOnly Property AddressBook As RDOAddressBook
            Get
                Return New RDOAddressBook With {.Mailbox = m_mailbox}
            End Get
        End Property

        ''' <summary>Lists the folders with the one passed in preselected; Nothing on Cancel.</summary>
        Public Function PickFolder(folder As RDOFolder, caption As String) As RDOFolder
            Dim folders() As Outlook.Folder = m_mailbox.Folders
            Dim paths = Array.ConvertAll(folders, Function(f) f.FolderPath)
            Dim chosen As Integer = ListPicker.Pick(caption, paths, If(folder Is Nothing, "", folder.FolderPath))
            Return If(chosen < 0, Nothing, Wrap(folders(chosen)))
        End Function

        Private Function Wrap(folder As Outlook.Folder) As RDOFolder
            Return If(folder Is Nothing, Nothing, New RDOFolder2(folder))
        End Function
    End Class

    Public Class RDOFolder
        Protected m_folder As Outlook.Folder

        Public Sub New(folder As Outlook.Folder)
            m_folder = folder
        End Sub

        Public ReadOnly Property FolderPath As String
            Get
                Return m_folder.FolderPath
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return m_folder.EntryID
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return m_folder.StoreID
            End Get
        End Property

        Public ReadOnly Property Items As RDOItems
            Get
                Return New RDOItems With {.Folder = m_folder}
            End Get
        End Property
    End Class

    Public Class RDOFolder2
        Inherits RDOFolder

        Public Sub New(folder As Outlook.Folder)
            MyBase.New(folder)
        End Sub
    End Class

    Public Class RDOItems
        Friend Folder As Outlook.Folder

        ''' <summary>A new, unsaved message of this folder: it is not among the folder's items.</summary>
        Public Function Add() As RDOMail
            Return New RDOMail(New Outlook.MailItem With {.Parent = Folder})
        End Function

        Public ReadOnly Property MAPITable As MAPITable
            Get
                Return New MAPITable With {.Folder = Folder}
            End Get
        End Property
    End Class

    Public Class MAPITable
        Friend Folder As Outlook.Folder

        ''' <summary>
        ''' Runs "SELECT ... FROM Items WHERE ... [ORDER BY ...]" over the folder's messages; the WHERE
        ''' and ORDER BY text go to DataTable.Select as they stand.
        ''' </summary>
        Public Function ExecSQL(sql As String) As ADODB.Recordset
            ' Only the WHERE and optional ORDER BY text are used, so a query without WHERE throws.
            ' The column list is ignored and every row has all seven columns, unlike Redemption,
            ' which returns just the named ones.
            Dim m = Text.RegularExpressions.Regex.Match(sql, "^SELECT .*? FROM Items WHERE (?<where>.*?)( ORDER BY (?<order>.*))?$",
                                                         Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline)
            If Not m.Success Then Throw New ArgumentException("Unsupported SQL: " & sql)
            Dim table As New DataTable With {.Locale = Globalization.CultureInfo.InvariantCulture}
            For Each name As String In {"Subject", "SenderName", "SenderEmailAddress", "SenderEmailType", "SenderEntryId", "EntryId"}
                table.Columns.Add(name, GetType(String))
            Next
            table.Columns.Add("ReceivedTime", GetType(Date))
            For Each mail As Outlook.MailItem In Folder.Messages()
                table.Rows.Add(mail.Subject, mail.SenderName, mail.SenderEmailAddress, mail.SenderEmailType,
                               Folder.Mailbox.SenderEntryId(mail), mail.EntryID, mail.ReceivedTime)
            Next
            Return New ADODB.Recordset(table.Select(m.Groups("where").Value, m.Groups("order").Value))
        End Function
    End Class

    Public Class RDOMail
        Private m_mail As Outlook.MailItem
        Private m_recipients As New RDORecipients

        Public Sub New(mail As Outlook.MailItem)
            m_mail = mail
            If mail.Parent IsNot Nothing Then m_recipients.Mailbox = mail.Parent.Mailbox
        End Sub

        Public Property Subject As String
            Get
                Return m_mail.Subject
            End Get
            Set(value As String)
                m_mail.Subject = value
            End Set
        End Property

        ''' <summary>Replaces the CC recipients with one to be resolved by ResolveAll.</summary>
        Public WriteOnly Property CC As String
            Set(value As String)
                m_recipients.List.RemoveAll(Function(r) r.Type = 2)
                m_recipients.List.Add(New RDORecipient With {.Name = value, .Type = 2})
            End Set
        End Property

        Public ReadOnly Property Recipients As RDORecipients
            Get
                Return m_recipients
            End Get
        End Property

        Public ReadOnly Property SenderEntryID As String
            Get
                Return m_recipients.Mailbox.SenderEntryId(m_mail)
            End Get
        End Property

        Public Sub Delete()
            m_mail.Delete()
        End Sub
    End Class

    Public Class RDORecipients
        Friend ReadOnly List As New List(Of RDORecipient)
        Friend Mailbox As Mailbox

        Public Function Add(entry As RDOAddressEntry) As RDORecipient
            If entry Is Nothing Then Return Nothing
            Dim recipient As New RDORecipient With {.AddressEntry = entry, .Name = entry.Name, .Address = entry.Address, .Type = 1}
            List.Add(recipient)
            Return recipient
        End Function

        ''' <summary>Resolves each recipient by name or address against the address book; True when all resolve.</summary>
        Public Function ResolveAll(Optional showDialog As Object = Nothing) As Boolean
            ' showDialog is ignored, so no dialog opens for an unresolved name, unlike Redemption,
            ' which can show one.
            ResolveAll = True
            For Each recipient As RDORecipient In List
                If recipient.AddressEntry Is Nothing AndAlso Mailbox IsNot Nothing Then
                    recipient.AddressEntry = Mailbox.AddressBook.Find(
                        Function(a) String.Equals(a.Name, recipient.Name, StringComparison.OrdinalIgnoreCase) OrElse
                                    String.Equals(a.Address, recipient.Name, StringComparison.OrdinalIgnoreCase))
                End If
                If recipient.AddressEntry Is Nothing Then
                    ResolveAll = False
                Else
                    recipient.Name = recipient.AddressEntry.Name
                    recipient.Address = recipient.AddressEntry.Address
                End If
            Next
        End Function

        Public Sub Clear()
            List.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As RDORecipient
            Get
                Return List(index - 1)
            End Get
        End Property
    End Class

    Public Class RDORecipient
        Friend Type As Integer
        Public Property Name As String
        Public Property Address As String
        Public Property AddressEntry As RDOAddressEntry
    End Class

    Public Class RDOAddressEntry
        Public Property Name As String
        Public Property Type As String
        Public Property Address As String
        Public Property EntryID As String
    End Class

    Public Class RDOAddressBook
        Friend Mailbox As Mailbox

        ''' <summary>
        ''' Lists the address book with the first resolved recipient passed in preselected, and answers
        ''' the chosen entry as the one recipient; Nothing on Cancel.
        ''' </summary>
        Public Function ShowAddressBook(recipients As RDORecipients, title As String, multiple As Boolean, showCC As Boolean,
                                        max As Integer, label As String) As RDORecipients
            ' multiple, showCC, max and label are ignored, so at most one entry comes back, unlike
            ' Redemption's dialog, which honours them.
            Dim current As String = ""
            If recipients IsNot Nothing AndAlso recipients.Count > 0 AndAlso recipients(1).AddressEntry IsNot Nothing Then
                current = recipients(1).AddressEntry.Name
            End If
            Dim chosen As Integer = ListPicker.Pick(title, Mailbox.AddressBook.ConvertAll(Function(a) a.Name).ToArray(), current)
            If chosen < 0 Then Return Nothing
            Dim result As New RDORecipients
            result.Add(Mailbox.AddressBook(chosen))
            Return result
        End Function
    End Class

    ''' <summary>A plain modal list with OK and Cancel: the index chosen, or -1 on Cancel.</summary>
    Public Class ListPicker
        Inherits Form

        Public ReadOnly List As New ListBox With {.Name = "lstChoices", .Dock = DockStyle.Fill}

        Public Shared Function Pick(title As String, choices() As String, current As String) As Integer
            Using picker As New ListPicker
                picker.Text = title
                picker.List.Items.AddRange(choices)
                picker.List.SelectedIndex = Array.IndexOf(choices, current)
                Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
                Dim ok As New Button With {.Name = "cmdOK", .Text = "OK", .DialogResult = DialogResult.OK}
                buttons.Controls.AddRange({ok, New Button With {.Name = "cmdCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel}})
                picker.Controls.AddRange({picker.List, buttons})
                picker.AcceptButton = ok
                If picker.ShowDialog() <> DialogResult.OK Then Return -1
                Return picker.List.SelectedIndex
            End Using
        End Function
    End Class

End Namespace
