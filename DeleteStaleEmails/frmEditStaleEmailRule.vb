' Edits one stale-email rule held in a CStaleEmailRule object, which the caller must assign,
' together with olNamespace, before the form loads. Load opens a Redemption session on the Outlook
' namespace's MAPI session, resolves the rule's folder and copies the rule into the controls and
' the four sender fields. The user can change the folder through the folder picker and the sender
' through the address book or by typing. OK writes the controls, folder and sender fields back
' into the rule, and both OK and Cancel raise AllDone with the outcome before closing.
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports ElnetoShared.CYSUtil
Imports DeleteStaleEmails.DeleteStaleEmailsShared

Public Class frmEditStaleEmailRule
    ''' <summary>
    ''' Raised once by OK or Cancel just before the form closes, carrying Ok or Cancel, so the
    ''' caller knows whether the rule was updated.
    ''' </summary>
    Event AllDone(ByRef results As MsgBoxResult)

    Private m_olNamespace As Outlook.NameSpace
    Private m_rdoSession As Redemption.RDOSession

    ''' <summary>
    ''' The four sender fields are the values saved to the rule; the text box only shows the name,
    ''' so these can hold an entry ID and address type that the text alone cannot carry.
    ''' </summary>
    Private m_senderName As String
    Private m_senderAddressType As String
    Private m_senderEmailAddress As String
    Private m_senderEntryId As String

    Private m_staleEmailRule As CStaleEmailRule
    ''' <summary>
    ''' Folder that OK saves; it stays Nothing if Load could not resolve the rule's folder and the
    ''' user has not picked one.
    ''' </summary>
    Private m_rdoFolder As Redemption.RDOFolder2

    Private m_result As MsgBoxResult
    ''' <summary>
    ''' True only while the sender text holds user edits not yet copied into the sender fields.
    ''' </summary>
    Private m_userGenerated As Boolean

    Public Property olNamespace As Outlook.NameSpace
        Set(value As Outlook.NameSpace)
            m_olNamespace = value
        End Set
        Get
            olNamespace = m_olNamespace
        End Get
    End Property

    Public Property staleEmailRule As CStaleEmailRule
        Set(value As CStaleEmailRule)
            m_staleEmailRule = value
        End Set
        Get
            staleEmailRule = m_staleEmailRule
        End Get
    End Property

    ''' <summary>
    ''' Any change of the text sets this flag, typed, pasted or deleted. Load and the address book
    ''' pick clear it after setting the text from code, so that never overwrites the stored sender
    ''' details on validation.
    ''' </summary>
    Private Sub txtFromEmail_TextChanged(sender As Object, e As EventArgs) Handles txtFromEmail.TextChanged
        m_userGenerated = True
    End Sub

    ''' <summary>
    ''' Typed text replaces the sender as a plain SMTP sender with no entry ID, so a later address
    ''' book open resolves it by name or address. If the text holds no address, such as a bare
    ''' display name, the name keeps the text and the address becomes empty.
    ''' </summary>
    Private Sub txtFromEmail_Validated(sender As Object, e As EventArgs) Handles txtFromEmail.Validated
        If m_userGenerated Then
            m_senderName = txtFromEmail.Text
            m_senderAddressType = "SMTP"
            m_senderEmailAddress = ExtractEmailAddress(txtFromEmail.Text)
            m_senderEntryId = ""
        End If
        m_userGenerated = False
    End Sub


    ''' <summary>
    ''' The picker opens on the current folder; cancelling it returns Nothing and leaves the chosen
    ''' folder unchanged.
    ''' </summary>
    Private Sub cmdChooseButton_Click(sender As Object, e As EventArgs) Handles cmdChooseButton.Click
        Dim newRDOFolder As Redemption.RDOFolder

        On Error GoTo eh
        newRDOFolder = m_rdoSession.PickFolder(m_rdoFolder, "Select the folder to monitor")
        If newRDOFolder IsNot Nothing Then
            m_rdoFolder = newRDOFolder
            txtFolderName.Text = m_rdoFolder.FolderPath
        End If
        Exit Sub
eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.EditStaleEmailRule.ChooseFolder")

    End Sub

    Private Sub cmdSelectFrom_Click(sender As System.Object, e As System.EventArgs) Handles cmdSelectFrom.Click
        Dim toLabel As String
        Dim address As Redemption.RDOAddressEntry
        Dim folder As Redemption.RDOFolder
        Dim folderItems As Redemption.RDOItems
        Dim newMail As Redemption.RDOMail
        Dim addResults As Boolean
        Dim preselectedRecipients As Redemption.RDORecipients = Nothing
        Dim chosenRecipient As Redemption.RDORecipient
        Dim addressBook As Redemption.RDOAddressBook
        Dim showResolveDialog As Boolean
        Dim chosenRecipients As Redemption.RDORecipients
        Dim ChooseMultipleNames As Boolean
        Dim iMax As Integer
        Dim ShowCC As Boolean


        On Error GoTo eh

        'Add the existing recipient in order to preselect them in the address book.
        If m_senderName <> "" Then
            showResolveDialog = False
            folder = m_rdoSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
            folderItems = folder.Items
            newMail = folderItems.Add
            newMail.Subject = "Test"
            ' The stored entry ID is the most exact match, so it is tried first; a stale ID
            ' raises, which Resume Next turns into address staying Nothing.
            If m_senderEntryId <> "" Then
                On Error Resume Next
                address = m_rdoSession.GetAddressEntryFromID(m_senderEntryId)
                On Error GoTo eh
                If address IsNot Nothing Then
                    newMail.Recipients.Add(address)
                    addResults = newMail.Recipients.ResolveAll(showResolveDialog)
                End If
            End If
            ' addResults starts as False, so a sender without an entry ID, or whose entry is gone,
            ' goes straight to the name attempt.
            If addResults = False Then
                newMail.CC = m_senderName
                addResults = newMail.Recipients.ResolveAll(showResolveDialog)
            End If
            ' The name did not resolve, so the bare email address is tried next.
            If addResults = False Then
                newMail.CC = m_senderEmailAddress
                addResults = newMail.Recipients.ResolveAll(showResolveDialog)
            End If
            ' Nothing resolved, so the address book opens with no preselection rather than with an
            ' unresolved entry.
            If addResults = False Then
                newMail.Recipients.Clear()
            End If
            preselectedRecipients = newMail.Recipients

            ' The temporary message is deleted so it is not left in the Inbox.
            newMail.Delete()
        End If

        addressBook = m_rdoSession.AddressBook
        ChooseMultipleNames = False
        ShowCC = True
        ' Single selection with a maximum of one name, shown under a "From" label.
        iMax = 1
        toLabel = "From"
        'Currently only looking at first name picked.
        chosenRecipients = addressBook.ShowAddressBook(preselectedRecipients, "Select Who The Email Is From:", ChooseMultipleNames, ShowCC, iMax, toLabel)
        If (chosenRecipients IsNot Nothing) Then
            Call SharedGlobals.WriteToLog("SelectFrom", "ChosenRecipients is valid")

            If (chosenRecipients.Count >= 1) Then
                Call SharedGlobals.WriteToLog("SelectFrom", "ChosenRecipients.Count: " & chosenRecipients.Count)
                chosenRecipient = chosenRecipients.Item(1)
                If (chosenRecipient IsNot Nothing) Then
                    Call SharedGlobals.WriteToLog("SelectFrom", "MyRecipient is valid")

                    address = chosenRecipient.AddressEntry
                    ' No address entry means a one-off address that is not in any address book, so
                    ' SMTP is assumed and no entry ID is kept.
                    If (address Is Nothing) Then
                        Call SharedGlobals.WriteToLog("SelectFrom", "MyAddressEntry is Nothing")

                        m_senderName = chosenRecipient.Name
                        m_senderAddressType = "SMTP"
                        m_senderEmailAddress = chosenRecipient.Address
                        m_senderEntryId = ""

                        txtFromEmail.Text = m_senderName
                    Else
                        Call SharedGlobals.WriteToLog("SelectFrom", "MyAddressEntry is valid")
                        m_senderName = address.Name
                        m_senderAddressType = address.Type
                        m_senderEmailAddress = address.Address
                        m_senderEntryId = address.EntryID

                        txtFromEmail.Text = m_senderName
                    End If
                End If
            End If
        End If
        ' Setting the text above fired TextChanged; clearing the flag stops Validated from
        ' overwriting the entry ID and type just taken from the address book.
        m_userGenerated = False
        Call SharedGlobals.WriteToLog("SelectFrom", "Leaving")

        newMail = Nothing
        folderItems = Nothing
        folder = Nothing
        addressBook = Nothing
        address = Nothing
        chosenRecipient = Nothing
        preselectedRecipients = Nothing
        Exit Sub

eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.EditStaleEmailRule.SelectFrom")
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo eh
        ' Execution age text is assigned to the rule as it stands; a non-numeric value depends on
        ' the rule's property type and, if it raises, lands in the handler below.
        m_staleEmailRule.Name = txtRuleName.Text
        m_staleEmailRule.ExecutionAge = txtExecutionAge.Text
        m_staleEmailRule.ExecutionAgeUnits = cboExecutionAgeUnits.Text

        ' If no folder was ever resolved or picked, this line raises, the handler shows the
        ' message, AllDone is not raised and the form stays open.
        m_staleEmailRule.FolderPath = m_rdoFolder.FolderPath
        m_staleEmailRule.FolderEntryId = m_rdoFolder.EntryID
        m_staleEmailRule.FolderStoreId = m_rdoFolder.StoreID

        m_staleEmailRule.SenderName = m_senderName
        m_staleEmailRule.SenderEmailAddressType = m_senderAddressType
        m_staleEmailRule.SenderAddress = m_senderEmailAddress
        m_staleEmailRule.SenderEntryId = m_senderEntryId

        m_result = MsgBoxResult.Ok
        RaiseEvent AllDone(m_result)
        Close()
        Exit Sub

eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.EditStaleEmailRule.Load")
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        m_result = MsgBoxResult.Cancel
        RaiseEvent AllDone(m_result)
        Close()
    End Sub

    Private Sub frmEditStaleEmailRule_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error GoTo eh
        ' The session is created by ProgID and then shares Outlook's logged-on MAPI session, so no
        ' second logon or profile prompt is needed.
        m_rdoSession = CreateObject("SSOutlook.SSRDOSession")
        m_rdoSession.MAPIOBJECT = m_olNamespace.MAPIOBJECT
        m_rdoFolder = GetRDOFolder(m_staleEmailRule.FolderEntryId, m_staleEmailRule.FolderStoreId, m_staleEmailRule.FolderPath)
        ' Called before the rule's units are applied below, so the rule's stored units replace the
        ' default this sets.
        LoadExecutionAgeUnits()

        txtRuleName.Text = m_staleEmailRule.Name
        txtExecutionAge.Text = m_staleEmailRule.ExecutionAge
        cboExecutionAgeUnits.Text = m_staleEmailRule.ExecutionAgeUnits
        ' An unresolved folder leaves the folder box empty instead of failing the load.
        If Not m_rdoFolder Is Nothing Then
            txtFolderName.Text = m_rdoFolder.FolderPath
        End If

        m_senderName = m_staleEmailRule.SenderName
        m_senderAddressType = m_staleEmailRule.SenderEmailAddressType
        m_senderEmailAddress = m_staleEmailRule.SenderAddress
        m_senderEntryId = m_staleEmailRule.SenderEntryId
        txtFromEmail.Text = m_senderName
        ' Clears the flag set by the line above, so the loaded sender keeps its stored entry ID
        ' and type.
        m_userGenerated = False

        Exit Sub

eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.EditStaleEmailRule.Load")
    End Sub

    ''' <summary>
    ''' Fixed set of units offered for the execution age, with Days as the default for a new rule.
    ''' </summary>
    Private Sub LoadExecutionAgeUnits()
        cboExecutionAgeUnits.Items.Clear()
        cboExecutionAgeUnits.Items.Add("Minutes")
        cboExecutionAgeUnits.Items.Add("Hours")
        cboExecutionAgeUnits.Items.Add("Days")
        cboExecutionAgeUnits.Text = "Days"
    End Sub

    ''' <summary>
    ''' Resolves a folder from the IDs saved in the rule, falling back to the saved path; Resume
    ''' Next turns every failed lookup into Nothing, so the caller gets either a folder or Nothing
    ''' and never an error.
    ''' </summary>
    Function GetRDOFolder(ByVal EntryId As String, ByVal StoreId As String, Optional ByVal fullPath As String = "") As Redemption.RDOFolder2
        On Error Resume Next
        Dim fromSharedFolder As Redemption.RDOFolder = Nothing

        If fromSharedFolder Is Nothing Then
            'Try the EntryId first, use the StoreId as a backup, otherwise will use the full path.
            fromSharedFolder = m_rdoSession.GetFolderFromID(EntryId)
            If fromSharedFolder Is Nothing Then
                ' Passing the store ID lets the lookup open the folder's store when the entry ID
                ' alone is not enough.
                fromSharedFolder = m_rdoSession.GetFolderFromID(EntryId, StoreId)
            End If
            ' Clears any error left by the ID lookups so it does not carry over to the path
            ' attempt or to the caller.
            Err.Clear()
        End If
        If fromSharedFolder Is Nothing Then
            ' An empty path means no path fallback, so Nothing is returned.
            If fullPath <> "" Then
                fromSharedFolder = m_rdoSession.GetFolderFromPath(fullPath)
            End If
        End If

        GetRDOFolder = fromSharedFolder
    End Function

    Private Function ExtractEmailAddress(ByVal freeFormText As String) As String
        On Error GoTo eh
        Dim myPattern As String
        Dim foundIt As String

        ' Word-bounded local part, an at sign, a domain containing a dot and a final label of two
        ' or more letters; text such as a display name alone, or a host without a dotted suffix,
        ' yields no match and an empty result.
        myPattern = "\b[A-Za-z0-9._%+-]+@[A-Za-z0-9.-]+\.[A-Za-z]{2,}\b"

        foundIt = FetchRegularExpressionMatch(freeFormText, myPattern)

        SharedGlobals.WriteToLog("ExtractEmailAddress", "Extracting email address '" & foundIt & "' from '" & freeFormText & "'")

        ExtractEmailAddress = foundIt

        Exit Function

eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.ExtractEmailAddress")
        ExtractEmailAddress = ""
    End Function

    ''' <summary>
    ''' Returns the first match of pattern in findIn, or an empty string when there is no match, the
    ''' input is empty, or an error occurs.
    ''' </summary>
    Private Function FetchRegularExpressionMatch(ByRef findIn As String, ByRef pattern As String) As String
        On Error GoTo eh
        Dim mR As System.Text.RegularExpressions.Regex
        Dim mc As System.Text.RegularExpressions.MatchCollection

        FetchRegularExpressionMatch = ""

        ' Empty input returns the empty result silently; only an empty pattern is reported to the
        ' user.
        If findIn <> "" Then
            If pattern <> "" Then
                mR = New System.Text.RegularExpressions.Regex(pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If mR.IsMatch(findIn) Then
                    mc = System.Text.RegularExpressions.Regex.Matches(findIn, pattern)
                    ' The IsMatch check above guarantees at least one match, so the first element
                    ' exists.
                    FetchRegularExpressionMatch = mc(0).Value
                End If
            Else
                YSUtil_MsgBox("Error occurred.  Reason: No pattern specified.", MsgBoxResult.Ok, ".FindRegularExpressionMatch")
            End If
        End If

        Exit Function
eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.FetchRegularExpressionMatch")
        FetchRegularExpressionMatch = ""

    End Function
End Class
