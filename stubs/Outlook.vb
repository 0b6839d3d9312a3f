' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook), which can't be had here:
' only the members the module, the page and the start call, over one in-memory mailbox (Mailbox)
' that the Redemption stand-in shares, so that what one side deletes is gone for the other.

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderInbox = 6
    End Enum

    Public Class Application
        Private m_namespace As [NameSpace]
        Private m_explorer As Explorer
        Private m_inspector As Inspector

        Public Sub New(mailbox As Mailbox)
            m_namespace = New [NameSpace](mailbox)
            m_explorer = New Explorer With {.CurrentFolder = mailbox.Inbox}
        End Sub

        Public Function GetNamespace(type As String) As [NameSpace]
            Return m_namespace
        End Function

        Public Function ActiveExplorer() As Explorer
            Return m_explorer
        End Function

        ''' <summary>The inspector of the message window opened last; the start sets it.</summary>
        Public Property ActiveInspector() As Inspector
            Get
                Return m_inspector
            End Get
            Set(value As Inspector)
                m_inspector = value
            End Set
        End Property
    End Class

    Public Class [NameSpace]
        Private m_mailbox As Mailbox

        Public Sub New(mailbox As Mailbox)
            m_mailbox = mailbox
        End Sub

        ''' <summary>The mailbox itself, which a Redemption session takes to share it.</summary>
        Public ReadOnly Property MAPIOBJECT As Object
            Get
                Return m_mailbox
            End Get
        End Property

        Public Function GetDefaultFolder(folder As OlDefaultFolders) As Folder
            Return m_mailbox.Inbox
        End Function

        Public Function GetItemFromID(entryId As String) As MailItem
            Return m_mailbox.FindItem(entryId)
        End Function
    End Class

    Public Class Explorer
        Public Property CurrentFolder As Folder
        Public Property Selection As New Selection()
    End Class

    Public Class Selection
        Private m_items As New List(Of Object)

        Public Sub New(ParamArray items() As Object)
            m_items.AddRange(items)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Object
            Get
                Return m_items(index - 1)
            End Get
        End Property
    End Class

    Public Class Inspector
        Public Property CurrentItem As Object
    End Class

    Public Class Folder
        Friend ReadOnly Items As New List(Of MailItem)
        Friend Mailbox As Mailbox
        Public Property EntryID As String
        Public Property StoreID As String
        Public Property FolderPath As String

        ''' <summary>The messages the folder holds now.</summary>
        Public Function Messages() As MailItem()
            SyncLock Mailbox
                Return Items.ToArray()
            End SyncLock
        End Function
    End Class

    Public Class MailItem
        Friend Parent As Folder
        Public Property EntryID As String
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property SenderEmailType As String = ""
        Public Property Subject As String = ""
        Public Property ReceivedTime As Date

        ''' <summary>Takes the message out of its folder.</summary>
        Public Sub Delete()
            Dim removed As Boolean
            SyncLock Parent.Mailbox
                removed = Parent.Items.Remove(Me)
            End SyncLock
            If removed Then Parent.Mailbox.OnChanged()
        End Sub
    End Class

End Namespace
