' Runs the stale-email rules against Outlook folders, deleting each matching message older than
' the rule's age and keeping a cumulative report. ProcessDirectives loads the rules and builds a
' SQL query for each one from the sender fields and a received-time cutoff. It resolves the rule's
' folder through GetRDOFolder and runs the query on that folder's MAPI table through Redemption.
' Each returned row goes to PerformActionOnEmail, which reopens the message through the Outlook
' namespace and deletes it. Report lines collect through WriteToDataFile and reach disk only with
' a final message. RDOSession must be set before ProcessDirectives or FetchSenderEntryId run.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.IO.Path
Imports System.ComponentModel
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

Namespace DeleteStaleEmailsShared
Public Class CDeleteStaleEmailsManager
    ''' <summary>
    ''' Outlook application from the constructor; PerformActionOnEmail opens each message through
    ''' its MAPI namespace, so it has to be set before ProcessDirectives runs.
    ''' </summary>
    Private m_olApp As Outlook.Application
    Private m_rdoSession As Redemption.RDOSession
    ''' <summary>
    ''' Report text for one ProcessDirectives run: cleared at the start of the run, appended to by
    ''' every WriteToDataFile call, and written to disk as a whole when a final message arrives.
    ''' </summary>
    Private m_reportMsg As String
    Private m_langStrings As Collection
    ''' <summary>
    ''' Optional; when it is Nothing, ProcessDirectives reports no progress and never checks for
    ''' cancellation.
    ''' </summary>
    Private m_backgroundWorker As BackgroundWorker
    ''' <summary>
    ''' ProcessDirectives sets Cancel on this without a Nothing check when the worker has a
    ''' cancellation pending, so it has to be assigned together with BackgroundWorker.
    ''' </summary>
    Private m_doWorkEventArgs As DoWorkEventArgs
    ''' <summary>
    ''' When True, a run that deleted at least one email ends with a summary message box.
    ''' </summary>
    Private m_viewableMessagesWanted As Boolean


    Public Property LangStrings As Collection
        Get
            LangStrings = m_langStrings
        End Get

        Set(value As Collection)
            m_langStrings = value
        End Set
    End Property



    ''' <summary>
    ''' Used for folder lookup in GetRDOFolder and in FetchSenderEntryId; the class never creates a
    ''' session itself.
    ''' </summary>
    Public Property RDOSession As Redemption.RDOSession
        Get
            RDOSession = m_rdoSession
        End Get

        Set(value As Redemption.RDOSession)
            m_rdoSession = value
        End Set
    End Property


    Public Property BackgroundWorker() As BackgroundWorker
        Get
            BackgroundWorker = m_backgroundWorker
        End Get

        Set(value As BackgroundWorker)
            m_backgroundWorker = value
        End Set
    End Property


    Public Property DoWorkEventArgs() As DoWorkEventArgs
        Get
            DoWorkEventArgs = m_doWorkEventArgs
        End Get

        Set(value As DoWorkEventArgs)
            m_doWorkEventArgs = value
        End Set
    End Property

    Public Property ViewableMessagesWanted() As Boolean
        Get
            ViewableMessagesWanted = m_viewableMessagesWanted
        End Get

        Set(value As Boolean)
            m_viewableMessagesWanted = value
        End Set
    End Property


    ''' <summary>
    ''' Only stores the Outlook application; the Redemption session, the worker and its event args
    ''' are supplied afterwards through the properties.
    ''' </summary>
    Public Sub New(olApp As Outlook.Application)
        On Error GoTo ErrHandler

        m_olApp = olApp

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred." & "  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.CEnforceTimelyManager.New")
    End Sub

    ''' <summary>
    ''' Runs every rule loaded from the XML and returns the number of emails deleted; a rule whose
    ''' folder cannot be resolved is skipped. When an error reaches the handler, a message box names
    ''' the last currentStep and the function returns 0 instead of the partial count, because only
    ''' the first assignment to ProcessDirectives is in effect.
    ''' </summary>
    Public Function ProcessDirectives() As Integer
        On Error GoTo ErrHandler
        Dim myFolderDetails As CFolder
        Dim numberOfDeletedEmails As Integer
        ' Progress marker shown as the "line" in the error message; each stage sets a distinct
        ' even value so that a failure can be located.
        Dim currentStep As Integer
        Dim abortProcessing As Boolean
        Dim percentProcessed As Double
        Dim myRDOItems As Redemption.RDOItems
        Dim myRDOFolder2 As Redemption.RDOFolder2
        Dim myMAPITable As Redemption.MAPITable
        Dim rsEmails As ADODB.Recordset
        Dim sql, senderNameClause As String
        Dim senderAddressClause, senderEntryIdClause As String
        Dim reportMsg As String
        Dim senderClauseWritten As Boolean
        Dim i As Integer
        Dim myNewDirective As CStaleEmailRule
        Dim myNewDirectives As CStaleEmailRules
        Dim sDateAndTime As Date
        Dim myRecIndex As Integer
        Dim progressReportMsg As String

        ProcessDirectives = 0
        numberOfDeletedEmails = 0
        abortProcessing = False
        currentStep = 2
        myNewDirectives = New CStaleEmailRules
        If (myNewDirectives.LoadFromXML) Then
            currentStep = 4

            WriteToLog("ProcessDirectives", "Starting to process " & myNewDirectives.Count & " directives")
            reportMsg = "Starting to process " & myNewDirectives.Count & " rules at " & Now()
            ' Starts a fresh cumulative report for this run before its first line is appended.
            m_reportMsg = ""
            WriteToDataFile(reportMsg)

            For i = 1 To myNewDirectives.Count
                currentStep = 6
                myNewDirective = myNewDirectives.Item(i)
                WriteToLog("ProcessDirectives", "Directive " & i & ": " & myNewDirective.Name)

                currentStep = 8
                senderNameClause = ""
                senderAddressClause = ""
                senderEntryIdClause = ""

                currentStep = 10
                ' The cutoff is now minus the rule's age in its unit; for example, an age of 3
                ' with units "Hours" keeps only emails received at least three hours ago. Any unit
                ' other than Minutes, Hours or Days leaves the cutoff at now, so the age has no
                ' effect.
                sDateAndTime = Now()
                If (myNewDirective.ExecutionAgeUnits = "Minutes") Then
                    sDateAndTime = sDateAndTime.AddMinutes(-myNewDirective.ExecutionAge)
                ElseIf (myNewDirective.ExecutionAgeUnits = "Hours") Then
                    sDateAndTime = sDateAndTime.AddHours(-myNewDirective.ExecutionAge)
                ElseIf (myNewDirective.ExecutionAgeUnits = "Days") Then
                    sDateAndTime = sDateAndTime.AddDays(-myNewDirective.ExecutionAge)
                End If


                currentStep = 12
                ' Name and address match as substrings ('%...%'), while the sender entry id must
                ' match exactly; each value has its single quotes doubled so it stays inside the
                ' SQL string literal.
                If (myNewDirective.SenderName <> "") Then
                    senderNameClause = "SenderName LIKE '%" & MakeSQLSafe(myNewDirective.SenderName) & "%'"
                End If

                If (myNewDirective.SenderAddress <> "") Then
                    senderAddressClause = "SenderEmailAddress LIKE '%" & MakeSQLSafe(myNewDirective.SenderAddress) & "%'"
                End If

                If (myNewDirective.SenderEntryId <> "") Then
                    senderEntryIdClause = "SenderEntryId = '" & myNewDirective.SenderEntryId.Replace("'", "''") & "'"
                End If
                ' Records whether a sender clause is already inside the parentheses, so that later
                ' clauses are joined with OR and any one sender field is enough to match.
                senderClauseWritten = False


                ' Example: SenderName Bob and SenderAddress news give WHERE (SenderName LIKE
                ' '%Bob%' OR SenderEmailAddress LIKE '%news%') AND ReceivedTime <= the cutoff.
                sql = "SELECT Subject, ReceivedTime, SenderName, SenderEmailAddress, SenderEmailType, SenderEntryId, EntryId " &
                        "FROM Items " &
                        "WHERE ("
                If (senderNameClause <> "") Then
                    sql &= senderNameClause
                    senderClauseWritten = True
                End If

                If (senderAddressClause <> "") Then
                    If (senderClauseWritten) Then
                        sql &= " OR "
                    End If
                    sql &= senderAddressClause
                    senderClauseWritten = True
                End If

                If (senderEntryIdClause <> "") Then
                    If (senderClauseWritten) Then
                        sql &= " OR "
                    End If
                    sql &= senderEntryIdClause
                End If
                sql &= ") AND "

                ' Rows come back newest first; the backward walk below relies on that order.
                sql &= "ReceivedTime <= '" & sDateAndTime.ToString("yyyy/MM/dd HH:mm:ss") & "' " &
                        "ORDER BY ReceivedTime Desc"
                WriteToLog("ProcessDirectives", "SQL: " & sql)


                currentStep = 14
                ' The folder is passed as entry id, store id and path so that GetRDOFolder can
                ' fall back from one to the next.
                myFolderDetails = New CFolder
                myFolderDetails.Name = myNewDirective.FolderPath
                myFolderDetails.EntryId = myNewDirective.FolderEntryId
                myFolderDetails.StoreId = myNewDirective.FolderStoreId

                myRDOFolder2 = GetRDOFolder(myFolderDetails)
                ' When no folder is found, the rule writes no report line and the loop moves on to
                ' the next rule.
                If (Not myRDOFolder2 Is Nothing) Then
                    currentStep = 16
                    myRDOItems = myRDOFolder2.Items

                    currentStep = 18
                    myMAPITable = myRDOItems.MAPITable

                    currentStep = 20
                    ' Redemption runs the SQL against the folder's MAPI table and returns an ADO
                    ' recordset holding only the selected columns.
                    rsEmails = myMAPITable.ExecSQL(sql)

                    currentStep = 22
                    reportMsg = "Rule " & myNewDirective.Name & " found " & rsEmails.RecordCount & " stale emails in folder " & myNewDirective.FolderPath
                    WriteToDataFile(reportMsg)

                    currentStep = 26
                    If (rsEmails.RecordCount > 0) Then
                        currentStep = 28
                        ' Because the rows are newest first, starting at the last row and stepping
                        ' with MovePrevious handles the oldest stale email first; the loop runs
                        ' once per row.
                        rsEmails.MoveLast()

                        WriteToLog("ProcessDirectives", "Found " & rsEmails.RecordCount & " emails to process")
                        For myRecIndex = 1 To rsEmails.RecordCount

                            currentStep = 30
                            WriteToLog("ProcessDirectives", "In folder " & myRDOFolder2.FolderPath & ", considering email with:")

                            currentStep = 32
                            WriteToLog("ProcessDirectives", "Subject: " & rsEmails.Fields("Subject").Value)

                            currentStep = 34
                            WriteToLog("ProcessDirectives", "ReceivedTime: " & rsEmails.Fields("ReceivedTime").Value)

                            currentStep = 36
                            WriteToLog("ProcessDirectives", "Sender: " & rsEmails.Fields("SenderName").Value)

                            currentStep = 38
                            WriteToLog("ProcessDirectives", "SenderEmailType: " & rsEmails.Fields("SenderEmailType").Value)

                            currentStep = 40
                            WriteToLog("ProcessDirectives", "SenderAddress: " & rsEmails.Fields("SenderEmailAddress").Value)

                            currentStep = 42
                            WriteToLog("ProcessDirectives", "SenderEntryId: " & rsEmails.Fields("SenderEntryId").Value)


                            currentStep = 50
                            If (Not m_backgroundWorker Is Nothing) Then
                                ' Percent of this rule's rows done, rounded by CInt; for example,
                                ' row 3 of 8 gives 37.5, which becomes 38. The percentage starts
                                ' again near 0 for each rule, while the message names the rule, as
                                ' in "Rule 2 of 5: name".
                                percentProcessed = CInt((myRecIndex / rsEmails.RecordCount) * 100)
                                progressReportMsg = "Rule " & i & " of " & myNewDirectives.Count & ": " & myNewDirective.Name
                                m_backgroundWorker.ReportProgress(percentProcessed,
                                     progressReportMsg)
                                WriteToLog("ProcessDirectives", "Progress: " & percentProcessed)
                            End If

                            currentStep = 60
                            ' Only rows whose message was found and deleted are counted; a failed
                            ' row is reported by PerformActionOnEmail's own handler and the walk
                            ' goes on.
                            If (PerformActionOnEmail(rsEmails)) Then
                                numberOfDeletedEmails = numberOfDeletedEmails + 1
                            End If

                            currentStep = 62
                            ' Cancellation is checked after each email, so the current deletion
                            ' always finishes first. The partial report is flushed as final,
                            ' Cancel tells the worker the run was cancelled, and abortProcessing
                            ' also breaks the outer rule loop.
                            If (Not m_backgroundWorker Is Nothing AndAlso m_backgroundWorker.CancellationPending) Then
                                WriteToLog("ProcessDirectives", "*** User cancelled ***")

                                progressReportMsg = "Processing cancelled.  " & numberOfDeletedEmails & " were deleted."
                                WriteToDataFile(progressReportMsg, True)
                                m_doWorkEventArgs.Cancel = True
                                abortProcessing = True
                                Exit For
                            End If

                            currentStep = 64
                            rsEmails.MovePrevious()
                        Next myRecIndex
                    Else
                        WriteToLog("ProcessDirectives", "There were no records to process")
                    End If
                End If
                If (abortProcessing) Then
                    Exit For
                End If
            Next i

            ' The report file and the summary are written only when something was deleted; a run
            ' that deletes nothing never writes its accumulated report.
            If ((Not abortProcessing) And numberOfDeletedEmails > 0) Then
                reportMsg = "Processing complete at " & Now().ToString() & ".  " & numberOfDeletedEmails & " were deleted."
                WriteToDataFile(reportMsg, True)
                WriteToLog("ProcessDirectives", reportMsg)
                If (m_viewableMessagesWanted) Then
                    reportMsg = "Processed " & myNewDirectives.Count & " rules and deleted " & numberOfDeletedEmails & " emails."
                    MsgBox(reportMsg, MsgBoxStyle.OkOnly, "Processing Complete")
                End If
            End If
        Else
            WriteToLog("ProcessDirectives", "Warning: Could not read the XML")
        End If

        ' Resets the stored cancel setting after every run that reaches here, including cancelled
        ' ones; the error path skips it.
        SaveSetting(YSUtil_GetAppTitle(), "DeleteStaleEmails", "CancelWanted", "False")

        Return numberOfDeletedEmails

ErrHandler:
        YSUtil_MsgBox("Error occurred at line " & currentStep & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.ProcessDirectives")
    End Function

    ''' <summary>
    ''' Resolves a rule's folder in three tries: entry id alone, entry id with store id, then the
    ''' folder path. It returns Nothing when none succeeds; an error from the path lookup also shows
    ''' a message box.
    ''' </summary>
    Private Function GetRDOFolder(myFolderDetails As CFolder) As Redemption.RDOFolder2
        On Error GoTo ErrHandler

        GetRDOFolder = Nothing
        Dim currentStep As Integer
        currentStep = 200

        Dim myRDOFolder As Redemption.RDOFolder
        ' First try to get the folder using just the entry ID, using the ID method. A lookup that
        ' fails leaves myRDOFolder Nothing, so the next one is tried.
        On Error Resume Next
        myRDOFolder = m_rdoSession.GetFolderFromID(myFolderDetails.EntryId)
        If (myRDOFolder Is Nothing) Then
            currentStep = 204
            myRDOFolder = m_rdoSession.GetFolderFromID(myFolderDetails.EntryId, myFolderDetails.StoreId)
        End If
        ' Restores normal handling so that a failing path lookup or cast reaches the handler.
        On Error GoTo ErrHandler

        If (myRDOFolder Is Nothing) Then
            myRDOFolder = m_rdoSession.GetFolderFromPath(myFolderDetails.Name)
        End If

        currentStep = 206
        Dim myRDOFolder2 As Redemption.RDOFolder2
        ' Cast to the RDOFolder2 type the caller expects; a Nothing folder stays Nothing.
        myRDOFolder2 = CType(myRDOFolder, Redemption.RDOFolder2)

        currentStep = 208
        GetRDOFolder = myRDOFolder2

        ' Clears any error left over from the Resume Next lookups before returning.
        Err.Clear()

        Exit Function

ErrHandler:
        YSUtil_MsgBox("Error occurred at line " & currentStep & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.GetRDOFolder")
    End Function

    ' Returns TRUE if the record has been deleted
    Private Function PerformActionOnEmail(ByVal myRecordset As ADODB.Recordset) As Boolean
        ' The message is reopened through the Outlook namespace by the row's EntryId, not through
        ' Redemption. An empty EntryId or an unresolved item returns False without deleting. Any
        ' error shows a message box and returns False, and ProcessDirectives then goes on with the
        ' next row.
        On Error GoTo ErrHandler
        Dim myNameSpace As Outlook.NameSpace
        Dim myEntryId As String
        ' Declared as Object, so ReceivedTime, SenderName, Subject and Delete are late-bound,
        ' which Option Strict Off permits.
        Dim myOlEmailMsg As Object
        Dim myMsg As String

        PerformActionOnEmail = False
        myOlEmailMsg = Nothing
        myNameSpace = m_olApp.GetNamespace("MAPI")
        myEntryId = myRecordset.Fields("EntryId").Value
        If (myEntryId <> "") Then
            myOlEmailMsg = myNameSpace.GetItemFromID(myEntryId)
            If (Not myOlEmailMsg Is Nothing) Then
                myMsg = "Received Date: " & myOlEmailMsg.ReceivedTime & vbTab &
                              "From: " & myOlEmailMsg.SenderName & " [" & myOlEmailMsg.SenderEmailAddress & "] " & vbTab &
                              "Subject: " & myOlEmailMsg.Subject
                WriteToLog("PerformActionOnEmail", myMsg)

                ' Delete the email message
                myOlEmailMsg.Delete()
                myOlEmailMsg = Nothing

                ' Reached only after Delete succeeds, so the report lists only emails that were
                ' deleted.
                WriteToDataFile(myMsg)

                PerformActionOnEmail = True
            End If
        End If
        myOlEmailMsg = Nothing
        myNameSpace = Nothing

        Exit Function

ErrHandler:
        YSUtil_MsgBox("Error occurred." & "  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.PerformActionOnEmail")
    End Function

    ' Make a SQL argument safe by removing the wildcard (which we add automatically)
    ' and escaping the single quotes
    Private Function MakeSQLSafe(mySQLText As String) As String
        ' For example, O'Brien* becomes O''Brien, which ProcessDirectives then wraps as
        ' '%O''Brien%'.
        Return mySQLText.Replace("*", "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Appends a line to the run's report. When finalMsg is True, it also appends the whole
    ''' accumulated report to Deleted Emails Report.txt in the app data folder, unless the
    ''' ReportWanted setting is False; a missing setting counts as True. If the write fails, it
    ''' shows a message box and returns False.
    ''' </summary>
    Private Function WriteToDataFile(reportMsg As String, Optional finalMsg As Boolean = False) As Boolean
        On Error GoTo ErrHandler
        Dim dataFilePath As String = ""

        WriteToDataFile = False
        m_reportMsg = m_reportMsg & reportMsg & vbCrLf

        ' Because users want the report to be cumulative, we cannot flush the disk buffer here. Instead,
        ' we wait until the caller tells us that we are writing the final message, and then we flush the disk buffer.
        If (finalMsg) Then
            Dim reportWanted As Boolean
            reportWanted = GetSetting(YSUtil_GetAppTitle(), "DeleteStaleEmails", "ReportWanted", True)
            If (reportWanted) Then
                Dim fileAccessor As StreamWriter
                dataFilePath = YSUtil_GetAppDataFolder(False) & "\Deleted Emails Report.txt"
                ' True opens the file for appending, so each run adds to the existing report
                ' instead of replacing it.
                fileAccessor = New StreamWriter(dataFilePath, True, System.Text.Encoding.Default)
                fileAccessor.WriteLine(m_reportMsg)
                fileAccessor.Flush()
                fileAccessor.Close()
                fileAccessor = Nothing
            End If
        End If

        WriteToDataFile = True

        Exit Function

ErrHandler:
        YSUtil_MsgBox("Error occurred." & "  Reason: " & Err.Description & "; dataFile Path: " & dataFilePath, vbOKOnly, "DeleteStaleEmails.WriteTodataFile")
        Err.Clear()
        WriteToDataFile = False
    End Function

    ''' <summary>
    ''' Maps an Outlook mail item to its Redemption object to read the sender's entry id. It returns
    ''' an empty string when the item cannot be mapped or an error occurs, and it needs RDOSession
    ''' to be set.
    ''' </summary>
    Public Function FetchSenderEntryId(olMailItem As Outlook.MailItem) As String
        On Error GoTo ErrHandler
        Dim myEntryId As String
        Dim myRedemptionMail As Redemption.RDOMail

        myEntryId = ""
        myRedemptionMail = m_rdoSession.GetRDOObjectFromOutlookObject(olMailItem)
        If (Not myRedemptionMail Is Nothing) Then
            myEntryId = myRedemptionMail.SenderEntryID
        End If
        myRedemptionMail = Nothing

        Return myEntryId

ErrHandler:
        YSUtil_MsgBox("Error occurred." & "  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.FetchSenderEntryId")
        Return myEntryId
    End Function

    ''' <summary>
    ''' Reloads the rules on every call. It returns the first rule whose folder entry id and store
    ''' id both equal the current folder's and for which YSUtil_Compare is positive against the
    ''' sender name, the address or the entry id, checked in that order; otherwise it returns
    ''' Nothing.
    ''' </summary>
    Public Function RuleExistsFor(olMailItem As Outlook.MailItem, olCurrentFolder As Outlook.Folder) As CStaleEmailRule
        On Error GoTo ErrHandler
        Dim ruleExists As Boolean
        Dim currentFolderEntryId As String
        Dim currentFolderStoreId As String
        Dim senderName As String
        Dim senderEmailAddress As String
        Dim senderEntryId As String
        Dim myRule As CStaleEmailRule
        Dim compareVal As Integer
        Dim myRules As CStaleEmailRules
        Dim i As Integer


        RuleExistsFor = Nothing
        currentFolderEntryId = olCurrentFolder.EntryID
        currentFolderStoreId = olCurrentFolder.StoreID
        senderName = olMailItem.SenderName
        senderEmailAddress = olMailItem.SenderEmailAddress
        senderEntryId = FetchSenderEntryId(olMailItem)

        myRule = Nothing
        myRules = New CStaleEmailRules()
        If (myRules.LoadFromXML()) Then
            For i = 1 To myRules.Count
                myRule = myRules.Item(i)

                If (myRule.FolderEntryId = currentFolderEntryId And myRule.FolderStoreId = currentFolderStoreId) Then
                    ruleExists = False

                    compareVal = YSUtil_Compare(senderName, myRule.SenderName)
                    If (compareVal > 0) Then
                        ruleExists = True
                        Exit For
                    End If

                    compareVal = YSUtil_Compare(senderEmailAddress, myRule.SenderAddress)
                    If (compareVal > 0) Then
                        ruleExists = True
                        Exit For
                    End If

                    compareVal = YSUtil_Compare(senderEntryId, myRule.SenderEntryId)
                    If (compareVal > 0) Then
                        ruleExists = True
                        Exit For
                    End If
                End If
                ' Clearing myRule on every pass that does not exit means a loop that finishes
                ' without a hit returns nothing.
                myRule = Nothing
            Next i

            If (ruleExists) Then
                Return myRule
            End If
        End If

        Return RuleExistsFor

ErrHandler:
        YSUtil_MsgBox("Error occurred." & "  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.RuleExistsFor")
        Return RuleExistsFor
    End Function
End Class
End Namespace
