' Plugs a "Delete Stale Emails" module into the engine through IModuleAPI: users create or edit
' rules for deleting old mail from a sender in a folder, and a timer periodically runs the
' deletion work. YSStartup keeps the engine. YSExplorerOpen then builds a Redemption session on
' Outlook's MAPI session, seeds first-run settings and the rules file, adds the button and starts
' the timer, so it must run before the button or the timer can work. YSButtonAction loads the
' rules from XML and opens the edit form for each chosen message. The form's AllDone event adds or
' saves the rule, using the rule list, current rule and adding flag that YSButtonAction left in
' the fields.
Option Strict Off
Option Explicit On

Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class CDeleteStaleEmails
    Implements ElnetoInterfaceEngine.IModuleAPI

    ''' <summary>
    ''' YSButtonAction treats only the inspector id specially; any other id, including the
    ''' explorer's, takes the path that walks the explorer selection.
    ''' </summary>
    Private Const m_inspectorButtonId As Integer = 1
    Private Const m_explorerButtonId As Integer = 2

    ''' <summary>
    ''' Set once in YSStartup and used for the Outlook application and for adding buttons; after
    ''' YSShutdown it is Nothing, so later button presses or ticks end in their error handlers.
    ''' </summary>
    Private m_engine As ElnetoInterfaceEngine.IEngineAPI
    ''' <summary>
    ''' Created in YSExplorerOpen and handed to each rule manager and work form; it stays Nothing
    ''' until an explorer has opened.
    ''' </summary>
    Private m_rdoSession As Redemption.RDOSession
    ''' <summary>
    ''' WithEvents wires TimerTick to m_timer_Tick; assigning a new timer moves the handler to it.
    ''' </summary>
    Private WithEvents m_timer As ElnetoTimers.COutlookTimer

    ''' <summary>
    ''' Shared between YSButtonAction and AllDone: the list is reloaded on each button press and set
    ''' to Nothing by AllDone, and the flag tells AllDone whether to append the rule before saving.
    ''' </summary>
    Private m_staleEmailRules As DeleteStaleEmailsShared.CStaleEmailRules
    Private m_staleEmailRule As DeleteStaleEmailsShared.CStaleEmailRule
    Private m_addingNewRule As Boolean
    ''' <summary>
    ''' WithEvents so that the form's AllDone event reaches m_frmEditStaleEmailRule_AllDone.
    ''' </summary>
    Private WithEvents m_frmEditStaleEmailRule As frmEditStaleEmailRule

    Private Sub Class_Terminate()
        m_engine = Nothing
    End Sub

    Private ReadOnly Property Key() As String Implements ElnetoInterfaceEngine.IModuleAPI.Key

        Get
            ' Under Option Strict Off the integer is converted to a string. YSStartup saves the
            ' same number as AddInId.
            Key = DeleteStaleEmailsShared.SharedGlobals.m_addInId
        End Get
    End Property

    Private ReadOnly Property RegistryName() As String Implements ElnetoInterfaceEngine.IModuleAPI.RegistryName

        Get
            RegistryName = "DeleteStaleEmails"
        End Get
    End Property

    Private ReadOnly Property FriendlyName() As String Implements ElnetoInterfaceEngine.IModuleAPI.FriendlyName

        Get
            FriendlyName = "Delete Stale Emails"
        End Get
    End Property

    Private ReadOnly Property User() As String Implements ElnetoInterfaceEngine.IModuleAPI.User

        Get
            ' Reads the UserName value from the module's registry section under the application
            ' title, giving an empty string when it has never been saved.
            User = GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "UserName", "")
        End Get
    End Property

    Private ReadOnly Property Version() As String Implements ElnetoInterfaceEngine.IModuleAPI.Version
        Get
            ' Reports the version of this assembly, not of the engine.
            Version = My.Application.Info.Version.ToString
        End Get

    End Property

    ''' <summary>
    ''' Only the first engine passed in is kept. The function returns 0 even after an error, because
    ''' the handler falls through to the end without setting a value.
    ''' </summary>
    Private Function YSStartup(ByRef Engine As Object) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSStartup

        On Error GoTo ErrorHandler


        If m_engine Is Nothing Then m_engine = Engine

        SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "AddInId", DeleteStaleEmailsShared.SharedGlobals.m_addInId)

        Return 0

ErrorHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.Startup")
        Err.Clear()

    End Function

    ''' <summary>
    ''' Stopping the timer before releasing it means no tick can run against the session and engine
    ''' that are released next. The result is 0 on success and on error.
    ''' </summary>
    Private Function YSShutdown() As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSShutdown

        On Error GoTo ErrorHandler

        Dim Log As New ElnetoShared.CLog
        Log.SaveMessage("DeleteStaleEmails", "Shutdown", "DeleteStaleEmails is stopping", False)
        Log = Nothing

        If Not m_timer Is Nothing Then
            m_timer.StopTimer()
            m_timer = Nothing
        End If

        m_rdoSession = Nothing
        m_staleEmailRules = Nothing
        m_engine = Nothing


        Exit Function

ErrorHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error ocurred during shutdown.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.YSShutdown")

    End Function

    ''' <summary>
    ''' Ignores the message and always answers "No Error".
    ''' </summary>
    Private Function YSSendMessage(ByRef theMessage As String) As String Implements ElnetoInterfaceEngine.IModuleAPI.YSSendMessage
        YSSendMessage = "No Error"
    End Function

    ''' <summary>
    ''' Runs on each explorer open; every run builds a new session and timer and replaces the
    ''' previous ones.
    ''' </summary>
    Private Function YSExplorerOpen(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerOpen

        On Error GoTo ErrorHandler

        With m_engine.olApp.GetNamespace("MAPI")
            m_rdoSession = CType(CreateObject("SSOutlook.SSRDOSession", ""), Redemption.RDOSession)
            ' Handing Redemption Outlook's MAPIOBJECT makes the RDO session reuse Outlook's
            ' logged-on profile rather than log on separately.
            m_rdoSession.MAPIOBJECT = .MAPIOBJECT

            ' Must come before the timer setup, because on first run it writes TimerGranularity
            ' and copies the rules file that the timer work and the button need.
            EnsureDefaultSettings()

            ' Reset to "False" on every explorer open, whatever value an earlier run left.
            SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "ProcessingDirectives", "False")

            m_engine.YSAddButtonExplorer(Me, m_explorerButtonId, 160, "Create Stale Email Rule", True, explorer, "DeleteStaleEmails", "Delete Stale Emails")

            ' The timer of an explorer opened earlier is stopped before it is replaced.
            If Not m_timer Is Nothing Then m_timer.StopTimer()
            m_timer = New ElnetoTimers.COutlookTimer
            m_timer.CallerSection = "DeleteStaleEmails"
            m_timer.CallerFriendlyName = "Delete Stale Emails"

            ' TimerGranularity is in minutes, with 30 as the default; a value that is not numeric
            ' makes CType throw, and the handler then runs with the new timer created but not
            ' started.
            Dim delay As Integer = CType(GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "TimerGranularity", 30), Integer)
            ' For example, the default 30 gives an interval of 30 times MILLISECONDSperMINUTE.
            m_timer.Interval = MILLISECONDSperMINUTE * delay
            m_timer.StartTimer()

        End With

        Exit Function

ErrorHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.YSExplorerOpen")

    End Function

    ''' <summary>
    ''' Explorer close, activate and deactivate need no work here and return 0.
    ''' </summary>
    Private Function YSExplorerClose(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerClose

    End Function

    Private Function YSExplorerActivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerActivate

    End Function

    Private Function YSExplorerDeactivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerDeactivate

    End Function

    ''' <summary>
    ''' Every inspector that opens gets the button with the inspector id, so YSButtonAction knows to
    ''' act on that window's item; there is no error handler, so failures go back to the engine.
    ''' </summary>
    Private Function YSInspectorOpen(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorOpen

        m_engine.YSAddButtonInspector(Me, m_inspectorButtonId, 160, "Create Stale Email Rule", True, inspector, "DeleteStaleEmails", "Delete Stale Emails")

    End Function

    ''' <summary>
    ''' Inspector close, activate and deactivate need no work here and return 0.
    ''' </summary>
    Private Function YSInspectorClose(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorClose
    End Function

    Private Function YSInspectorActivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorActivate
    End Function

    Private Function YSInspectorDeactivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorDeactivate
    End Function

    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSButtonAction

        On Error GoTo ErrorHandler

        Dim RuleManager As DeleteStaleEmailsShared.CDeleteStaleEmailsManager
        Dim i As Integer
        ' A breadcrumb updated along the way so that the error message names the last step
        ' reached; for example, a failure in FetchSenderEntryId on the explorer add path reports
        ' 266.
        Dim lineNumber As Integer = 2

        ' Each press starts from the rules as saved on disk, not from the list used by an earlier
        ' press.
        m_staleEmailRules = New DeleteStaleEmailsShared.CStaleEmailRules

        Dim olApp As Outlook.Application
        Dim currentFolder As Outlook.Folder
        Dim currentExplorer As Outlook.Explorer
        Dim mailItem As Outlook.MailItem
        Dim olNamespace As Outlook.NameSpace
        Dim selectedItem As Object

        ' If the rules cannot be loaded the press does nothing and shows no message.
        If m_staleEmailRules.LoadFromXML() = True Then
            lineNumber = 4
            olApp = m_engine.olApp
            olNamespace = olApp.GetNamespace("MAPI")
            currentExplorer = olApp.ActiveExplorer()
            ' The rule's folder is taken from the active explorer's current folder even on the
            ' inspector path, so it need not be the folder that holds the open message.
            currentFolder = CType(currentExplorer.CurrentFolder, Outlook.Folder)

            ' The inspector path uses the non-blocking Show, so this method returns while the form
            ' is open and AllDone later works from the fields set here.
            If buttonId = m_inspectorButtonId Then
                lineNumber = 6
                mailItem = CType(olApp.ActiveInspector().CurrentItem, Outlook.MailItem)

                RuleManager = New DeleteStaleEmailsShared.CDeleteStaleEmailsManager(olApp) With {.RDOSession = m_rdoSession}
                ' A rule already matching this message's sender and the folder means an edit;
                ' Nothing means a new rule built from the sender's details.
                m_staleEmailRule = RuleManager.RuleExistsFor(mailItem, currentFolder)
                If m_staleEmailRule Is Nothing Then
                    lineNumber = 8
                    m_addingNewRule = True
                    m_staleEmailRule = New DeleteStaleEmailsShared.CStaleEmailRule
                    ' A new rule is numbered after the existing ones; with 3 rules loaded it gets
                    ' 4.
                    m_staleEmailRule.ExecutionOrder = m_staleEmailRules.Count + 1
                    m_staleEmailRule.Name = mailItem.SenderName
                    ' New rules start at 7 days, which the user can change in the form.
                    m_staleEmailRule.ExecutionAge = 7
                    m_staleEmailRule.ExecutionAgeUnits = "Days"
                    m_staleEmailRule.FolderEntryId = currentFolder.EntryID
                    m_staleEmailRule.FolderStoreId = currentFolder.StoreID

                    m_staleEmailRule.SenderAddress = mailItem.SenderEmailAddress
                    m_staleEmailRule.SenderEmailAddressType = mailItem.SenderEmailType
                    m_staleEmailRule.SenderName = mailItem.SenderName
                    m_staleEmailRule.SenderEntryId = RuleManager.FetchSenderEntryId(mailItem)

                    m_frmEditStaleEmailRule = New frmEditStaleEmailRule
                    m_frmEditStaleEmailRule.olNamespace = olNamespace
                    m_frmEditStaleEmailRule.staleEmailRule = m_staleEmailRule
                    m_frmEditStaleEmailRule.Show()
                Else
                    lineNumber = 10
                    m_addingNewRule = False
                    ' The dialog edits the rule in m_staleEmailRules, the list AllDone saves.
                    m_staleEmailRule = m_staleEmailRules.Find(m_staleEmailRule.ExecutionOrder)
                    m_frmEditStaleEmailRule = New frmEditStaleEmailRule
                    m_frmEditStaleEmailRule.olNamespace = olNamespace
                    m_frmEditStaleEmailRule.staleEmailRule = m_staleEmailRule
                    m_frmEditStaleEmailRule.Show()
                End If
                mailItem = Nothing
            Else
                ' Loop through selection
                lineNumber = 20
                ' Each selected item is visited, from the last to the first, and each mail item
                ' gets its own dialog.
                With currentExplorer.Selection
                    RuleManager = New DeleteStaleEmailsShared.CDeleteStaleEmailsManager(olApp) With {.RDOSession = m_rdoSession}
                    For i = .Count To 1 Step -1
                        lineNumber = 22

                        selectedItem = .Item(i)

                        ' Items that are not mail, such as meeting requests, are skipped before
                        ' the MailItem cast that would fail on them.
                        If ElnetoShared.CYSUtil.OutlookTypeName(selectedItem) = "MailItem" Then
                            mailItem = CType(selectedItem, Outlook.MailItem)

                            lineNumber = 24
                            m_staleEmailRule = RuleManager.RuleExistsFor(mailItem, currentFolder)

                            If m_staleEmailRule Is Nothing Then
                                lineNumber = 260
                                m_addingNewRule = True
                                m_staleEmailRule = New DeleteStaleEmailsShared.CStaleEmailRule
                                m_staleEmailRule.ExecutionOrder = m_staleEmailRules.Count + 1
                                m_staleEmailRule.Name = mailItem.SenderName
                                m_staleEmailRule.ExecutionAge = 7
                                m_staleEmailRule.ExecutionAgeUnits = "Days"

                                lineNumber = 262
                                m_staleEmailRule.FolderEntryId = currentFolder.EntryID
                                m_staleEmailRule.FolderStoreId = currentFolder.StoreID

                                lineNumber = 264
                                m_staleEmailRule.SenderAddress = mailItem.SenderEmailAddress
                                lineNumber = 266
                                m_staleEmailRule.SenderEmailAddressType = mailItem.SenderEmailType
                                m_staleEmailRule.SenderName = mailItem.SenderName
                                m_staleEmailRule.SenderEntryId = RuleManager.FetchSenderEntryId(mailItem)

                                m_frmEditStaleEmailRule = New frmEditStaleEmailRule
                                lineNumber = 268
                                m_frmEditStaleEmailRule.olNamespace = olNamespace
                                m_frmEditStaleEmailRule.staleEmailRule = m_staleEmailRule
                                lineNumber = 270
                                ' ShowDialog blocks until the form closes, so the selected
                                ' messages are handled one after another.
                                m_frmEditStaleEmailRule.ShowDialog()

                                DeleteStaleEmailsShared.SharedGlobals.WriteToLog("YSButtonAction", "(ExplorerAdd) - Refreshing")
                                lineNumber = 272
                                ' AllDone sets the list to Nothing whether or not the user saved,
                                ' so it is reloaded here; otherwise the next item's Count+1
                                ' numbering or Find would fail, and a rule just saved would not be
                                ' seen.
                                m_staleEmailRules = Nothing
                                lineNumber = 276
                                m_staleEmailRules = New DeleteStaleEmailsShared.CStaleEmailRules
                                m_staleEmailRules.LoadFromXML()
                            Else
                                lineNumber = 28
                                m_addingNewRule = False
                                ' Find matches on ExecutionOrder, so the rule from RuleExistsFor
                                ' must carry the same number as its entry in the freshly loaded
                                ' list.
                                m_staleEmailRule = m_staleEmailRules.Find(m_staleEmailRule.ExecutionOrder)
                                m_frmEditStaleEmailRule = New frmEditStaleEmailRule
                                m_frmEditStaleEmailRule.olNamespace = olNamespace
                                m_frmEditStaleEmailRule.staleEmailRule = m_staleEmailRule
                                m_frmEditStaleEmailRule.ShowDialog()
                                DeleteStaleEmailsShared.SharedGlobals.WriteToLog("YSButtonAction", "(ExplorerEdit) - Refreshing")
                                m_staleEmailRules = Nothing
                                m_staleEmailRules = New DeleteStaleEmailsShared.CStaleEmailRules
                                m_staleEmailRules.LoadFromXML()
                            End If
                            mailItem = Nothing
                        End If
                        selectedItem = Nothing
                    Next i
                End With
            End If
            ' Drops the Outlook COM references held by this press.
            RuleManager = Nothing
            mailItem = Nothing
            currentFolder = Nothing
            olNamespace = Nothing
            olApp = Nothing
        End If

        Exit Function

ErrorHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.YSButtonAction")

    End Function

    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSMenuAction

    End Function

    Private Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSHotkeyAction

    End Function

    Private Function YSItemEvent(ByRef EventSelector As ElnetoInterfaceEngine.EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSItemEvent

    End Function

    ''' <summary>
    ''' OK appends a new rule, saves the whole list and sets RefreshRulesWanted for whatever reads
    ''' that flag. Any other result throws away the in-memory edits, including changes to an
    ''' existing rule, because that rule object belongs to the list being discarded.
    ''' </summary>
    Private Sub m_frmEditStaleEmailRule_AllDone(ByRef results As Microsoft.VisualBasic.MsgBoxResult) Handles m_frmEditStaleEmailRule.AllDone

        On Error GoTo ErrorHandler

        DeleteStaleEmailsShared.SharedGlobals.WriteToLog("AllDone", "Result: " & results.ToString)

        If results = MsgBoxResult.Ok Then
            If m_addingNewRule Then m_staleEmailRules.Add(m_staleEmailRule)
            m_staleEmailRules.Save()
            SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "RefreshRulesWanted", "True")
        End If

        m_staleEmailRules = Nothing

        ' The handler closes the form itself, so every AllDone, whether OK or not, ends that
        ' form's edit session.
        m_frmEditStaleEmailRule.Close()
        m_frmEditStaleEmailRule = Nothing

        Exit Sub

ErrorHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.frmEditStaleEmailRule.AllDone")

    End Sub

    ''' <summary>
    ''' A missing TimerGranularity, read as the sentinel -1, marks a first run. Only then are the
    ''' defaults written and the rules file seeded, so a rules file deleted later is not restored
    ''' while the setting exists. lineNumber stays 4, so errors here always report that value.
    ''' </summary>
    Private Sub EnsureDefaultSettings()
        Const SUBNAME As String = "EnsureDefaultSettings"

        On Error GoTo ErrorHandler

        Dim lineNumber As Integer = 4
        Dim timerGranularity As Integer = CType(GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "TimerGranularity", "-1"), Integer)

        If timerGranularity = -1 Then
            ' A good place to setup all defaults if the key missing
            SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "TimerGranularity", "30")
            SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "TimerEnabled", "True")

            Dim asFilename As String
            Dim masterFile As String
            Dim i As Integer

            asFilename = ElnetoShared.CYSUtil.YSUtil_GetAppDataFolder(False) & "\DeleteStaleEmailRules.xml"

            DeleteStaleEmailsShared.SharedGlobals.WriteToLog(SUBNAME, "Looking for " & asFilename)
            ' An existing rules file in the app data folder is kept; only a missing one is copied
            ' from the installed master file.
            If My.Computer.FileSystem.FileExists(asFilename) = False Then
                masterFile = My.Application.Info.DirectoryPath() & "\DeleteStaleEmailRules.xml"
                My.Computer.FileSystem.CopyFile(masterFile, asFilename)

                ' Ensure the default rules point to the default inbox
                Dim r As DeleteStaleEmailsShared.CStaleEmailRule
                Dim rs As New DeleteStaleEmailsShared.CStaleEmailRules
                rs.LoadFromXML()
                With m_engine.olApp.GetNamespace("MAPI")
                    With .GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
                        Dim bChanged As Boolean = False
                        For i = 1 To rs.Count
                            r = rs(i)
                            ' Rules in the master file that name the folder just "Inbox" get the
                            ' real path and ids of the default inbox, because rules elsewhere are
                            ' matched by folder ids.
                            If r.FolderPath = "Inbox" Then
                                r.FolderPath = .FolderPath
                                r.FolderEntryId = .EntryID
                                r.FolderStoreId = .StoreID
                                bChanged = True
                            End If
                            r = Nothing
                        Next
                        ' The file is rewritten only when at least one rule was changed.
                        If bChanged Then rs.Save()
                    End With
                End With
            End If

        End If

        Exit Sub

ErrorHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason:" & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails." & SUBNAME)
        Err.Clear()

    End Sub

    Private Sub m_timer_Tick() Handles m_timer.TimerTick
        On Error GoTo ErrorHandler

        ' TimerEnabled is read on every tick and defaults to True, so turning it off takes effect
        ' at the next tick; a value that cannot convert to Boolean goes to the error handler.
        If CType(GetSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "DeleteStaleEmails", "TimerEnabled", "True"), Boolean) = True Then
            ' Each tick builds a new hidden work form and gives it the application and the shared
            ' RDO session before calling DoWork.
            Dim dowork As New frmDoWork
            dowork.Visible = False
            dowork.olApp = m_engine.olApp
            dowork.RDOSession = m_rdoSession
            dowork.DoWork()
        End If

        Exit Sub

ErrorHandler:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.Timer_Tick")

    End Sub
End Class
