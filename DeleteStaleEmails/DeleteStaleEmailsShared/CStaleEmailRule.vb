' Holds one stale-email rule: whether it is enabled, its order, how old a message must be and in
' which unit, the folder it watches and the sender it targets. The manager reads these fields when
' it builds queries and when it looks up a rule for a mail item. XMLText writes them out as an
' indented <Rule> element.
Option Strict On
Option Explicit On

Imports ElnetoShared.CYSUtil

Namespace DeleteStaleEmailsShared
Public Class CStaleEmailRule
    Private m_enabled As Boolean
    Private m_executionOrder As Integer
    Private m_executionAge As Integer
    ''' <summary>
    ''' The manager compares this with exactly "Minutes", "Hours" and "Days"; any other text leaves
    ''' the age unapplied.
    ''' </summary>
    Private m_executionAgeUnits As String
    Private m_name As String
    Private m_folderPath As String
    ''' <summary>
    ''' The manager tries this entry id alone first, then adds m_folderStoreId, then falls back to
    ''' m_folderPath.
    ''' </summary>
    Private m_folderEntryId As String
    Private m_folderStoreId As String
    ''' <summary>
    ''' The sender fields are alternatives. The manager's query matches an email whose name or
    ''' address contains the given text, or whose sender entry id equals m_senderEntryId, and it
    ''' leaves out empty fields.
    ''' </summary>
    Private m_senderName As String
    Private m_senderEmailAddressType As String
    Private m_senderAddress As String
    Private m_senderEntryId As String


    Public Property Enabled As Boolean
        Get
            Enabled = m_enabled
        End Get

        Set(value As Boolean)
            m_enabled = value
        End Set
    End Property


    Public Property ExecutionOrder As Integer
        Get
            ExecutionOrder = m_executionOrder
        End Get

        Set(value As Integer)
            m_executionOrder = value
        End Set
    End Property


    Public Property ExecutionAge As Integer
        Get
            ExecutionAge = m_executionAge
        End Get

        Set(value As Integer)
            m_executionAge = value
        End Set
    End Property


    Public Property ExecutionAgeUnits As String
        Get
            ExecutionAgeUnits = m_executionAgeUnits
        End Get

        Set(value As String)
            m_executionAgeUnits = value
        End Set
    End Property


    Public Property Name As String
        Get
            Name = m_name
        End Get

        Set(value As String)
            m_name = value
        End Set
    End Property


    Public Property FolderPath As String
        Get
            FolderPath = m_folderPath
        End Get

        Set(value As String)
            m_folderPath = value
        End Set
    End Property


    Public Property FolderEntryId As String
        Get
            FolderEntryId = m_folderEntryId
        End Get

        Set(value As String)
            m_folderEntryId = value
        End Set
    End Property


    Public Property FolderStoreId As String
        Get
            FolderStoreId = m_folderStoreId
        End Get

        Set(value As String)
            m_folderStoreId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the text after the last directory separator in the folder path; for example, a path
    ''' ending in Inbox and then News gives News. A path with no separator returns whole, because
    ''' LastIndexOf gives -1 and Substring(0) keeps everything.
    ''' </summary>
    Public Function FolderName() As String
        Dim myIndex As Integer

        myIndex = m_folderPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
        FolderName = m_folderPath.Substring(myIndex + 1)

    End Function


    Public Property SenderName As String
        Get
            SenderName = m_senderName
        End Get

        Set(value As String)
            m_senderName = value
        End Set
    End Property


    Public Property SenderAddress As String
        Get
            SenderAddress = m_senderAddress
        End Get

        Set(value As String)
            m_senderAddress = value
        End Set
    End Property


    Public Property SenderEmailAddressType As String
        Get
            SenderEmailAddressType = m_senderEmailAddressType
        End Get

        Set(value As String)
            m_senderEmailAddressType = value
        End Set
    End Property


    Public Property SenderEntryId As String
        Get
            SenderEntryId = m_senderEntryId
        End Get

        Set(value As String)
            m_senderEntryId = value
        End Set
    End Property


    ''' <summary>
    ''' Builds the rule with one line per field. Name, folder name and sender name go through
    ''' XMLEncode. The folder is written by its last segment only, with the entry and store ids as
    ''' attributes. Booleans and integers use their default text, for example True and 7. On error,
    ''' it shows a message box and returns an empty string.
    ''' </summary>
    Public Function XMLText() As String
        On Error GoTo ErrHandler
        XMLText = ""
        XMLText = XMLText & "<Rule>" & vbCrLf
        XMLText = XMLText & "  <Enabled>" & Enabled & "</Enabled>" & vbCrLf
        XMLText = XMLText & "  <ExecutionOrder>" & ExecutionOrder & "</ExecutionOrder>" & vbCrLf
        XMLText = XMLText & "  <ExecutionAge>" & ExecutionAge & "</ExecutionAge>" & vbCrLf
        XMLText = XMLText & "  <ExecutionAgeUnits>" & ExecutionAgeUnits & "</ExecutionAgeUnits>" & vbCrLf
        XMLText = XMLText & "  <Name>" & XMLEncode(Name) & "</Name>" & vbCrLf
        XMLText = XMLText & "  <FolderName entryId=""" & FolderEntryId & """ storeId=""" & FolderStoreId & """>" & XMLEncode(FolderName()) & "</FolderName>" & vbCrLf
        XMLText = XMLText & "  <Sender senderEmailAddressType=""" & SenderEmailAddressType & """ senderEntryId=""" & SenderEntryId & """ senderAddress=""" & SenderAddress & """>" & XMLEncode(SenderName) & "</Sender>" & vbCrLf
        XMLText = XMLText & "</Rule>" & vbCrLf

        Exit Function

ErrHandler:
        YSUtil_MsgBox("Error occurred." & "  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.CStaleEmailRule.XMLText")
        XMLText = ""
    End Function

End Class
End Namespace
