' Lets the user maintain a list of rules (sender, age, age units, folder) shown in a grid, set
' timer and report options, and run the rules on demand. The host gives itself through SetHost.
' The control's Load event loads the language strings, builds the help and caption texts, then
' calls LoadValues to read the rules and settings. Adding or editing a rule opens a modeless
' dialog; its AllDone event saves the rules and rebuilds the grid. Run Now hands the work to a
' BackgroundWorker, guarded by a ProcessingDirectives flag in the settings store. Apply writes the
' options and column widths back to that store.
#Region "Imports"

Imports ElnetoInterfaceEngine
Imports ElnetoShared.CYSUtil
Imports DeleteStaleEmails.DeleteStaleEmailsShared
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.ComponentModel

#End Region

<ProgId("UC1_NET.UC1")> _
Partial Public Class UC1 : Inherits System.Windows.Forms.UserControl : Implements IModulePropAPI

#Region "Constants and Enumerations"

#End Region

#Region "Private Members"

    ''' <summary>
    ''' Late-bound host object; it supplies the engine, the Outlook application and the
    ''' OnStatusChange and SetHotHelp callbacks. Stays Nothing until SetHost runs, and the help and
    ''' dirty code checks for that before calling it.
    ''' </summary>
    Private m_host As Object
    Private m_engine As IEngineAPI
    ''' <summary>
    ''' Reported to the host through Dirty. SetDirty sets it and Apply clears it.
    ''' </summary>
    Private m_isDirty As Boolean
    ''' <summary>
    ''' While True, SetDirty will not mark the page dirty, so filling controls during loading does
    ''' not count as a user change.
    ''' </summary>
    Private m_initializing As Boolean
    ''' <summary>
    ''' Only ever reset to False, in LoadValues.
    ''' </summary>
    Private m_folderChanged As Boolean
    ''' <summary>
    ''' Name of the control whose help text was last sent to the host, so repeated mouse moves over
    ''' the same control send nothing new.
    ''' </summary>
    Private m_lastHotHelp As String
    ''' <summary>
    ''' Passed to the host with every hot-help update; RefreshErrorState resets it to an empty
    ''' string.
    ''' </summary>
    Private m_errorState As String
    ''' <summary>
    ''' Help texts keyed by control name, built by LoadHelpText from the even-numbered language
    ''' strings.
    ''' </summary>
    Private m_helpTexts As Collection
    ''' <summary>
    ''' Language strings, filled by YSUtil_LoadLanguageStrings and looked up by numeric string keys.
    ''' </summary>
    Private m_langStrings As Collection

    ''' <summary>
    ''' Grid column indexes. Column 0 holds the rule's execution order, hidden, and Edit and Delete
    ''' use it as the key to find the rule.
    ''' </summary>
    Private Const m_colExecutionOrderId As Integer = 0
    Private Const m_colName As Integer = 1
    Private Const m_colEmailFrom As Integer = 2
    Private Const m_colStaleAfter As Integer = 3
    Private Const m_colStaleUnits As Integer = 4
    Private Const m_colFolder As Integer = 5

    ''' <summary>
    ''' Rule collection loaded from XML; each Save writes it back.
    ''' </summary>
    Private m_staleEmailRules As CStaleEmailRules
    Private m_staleEmailRule As CStaleEmailRule 'Used to send data to/receive from dialog
    ''' <summary>
    ''' Set by Add and cleared by Edit so that AllDone knows whether to append m_staleEmailRule to
    ''' the collection or only save it.
    ''' </summary>
    Private m_addingNewRule As Boolean

#End Region
#Region "Implementation of Interface Properties"

    ReadOnly Property Dirty() As Boolean Implements ElnetoInterfaceEngine.IModulePropAPI.Dirty
        Get
            Dirty = m_isDirty
        End Get
    End Property

    ''' <summary>
    ''' Sets Enabled on every top-level child control. It then disables Run, Edit and Delete again
    ''' if the grid holds only its header row, so enabling the page never allows acting on an empty
    ''' rule list.
    ''' </summary>
    WriteOnly Property Enabled() As Boolean Implements ElnetoInterfaceEngine.IModulePropAPI.Enabled
        Set(ByVal Value As Boolean)
            Dim control As Object

            ' Late-bound access to Enabled, since control is declared as Object.
            For Each control In Me.Controls
                control.enabled = Value
            Next control

            ' Rows.Count counts the fixed header row, so 1 means there are no rules.
            If grdStaleEmailRules.Rows.Count = 1 Then
                'No rules, so can't run
                cmdRunNow.Enabled = False
                cmdEmailEdit.Enabled = False
                cmdEmailDelete.Enabled = False
            End If
        End Set
    End Property

#End Region
#Region "Implementation of Interface Methods"

    ''' <summary>
    ''' Writes the column widths and options to the settings store under the "DeleteStaleEmails"
    ''' section, then clears the dirty flag. The Folder width is not stored because ExtendLastCol
    ''' stretches that last column to fill the grid.
    ''' </summary>
    Public Sub Apply() Implements ElnetoInterfaceEngine.IModulePropAPI.Apply

        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "WidthName", grdStaleEmailRules.Cols.Item(m_colName).Width)
        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "WidthEmailFrom", grdStaleEmailRules.Cols.Item(m_colEmailFrom).Width)
        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "WidthStaleAfter", grdStaleEmailRules.Cols.Item(m_colStaleAfter).Width)
        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "WidthStaleUnits", grdStaleEmailRules.Cols.Item(m_colStaleUnits).Width)
        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "TimerEnabled", CStr(chkTimerEnabled.Checked))
        ' The granularity is stored as the raw text of the box, without checking it is a number.
        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "TimerGranularity", txtTimerGranularity.Text)
        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ReportWanted", CStr(chkReportWanted.Checked))

        m_isDirty = False
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the rules XML and restores the options, with m_initializing set so
    ''' that the CheckedChanged and TextChanged handlers do not mark the page dirty. Any error shows
    ''' a message box, and m_initializing is then left True.
    ''' </summary>
    Public Sub LoadValues() Implements ElnetoInterfaceEngine.IModulePropAPI.LoadValues
        On Error GoTo LoadValues_Error

        m_initializing = True
        m_folderChanged = False
        ' Shows the first tab each time the values are loaded.
        C1DockingTab1.SelectedIndex = 0

        'Load grid
        m_staleEmailRules = New CStaleEmailRules
        InitializeGrid()
        ' FillGrid only runs if LoadFromXML returns True; otherwise the grid keeps just its header
        ' row.
        If m_staleEmailRules.LoadFromXML Then
            FillGrid()
        End If

        ' Defaults when nothing is stored: timer enabled, granularity "30", report wanted. These
        ' are the same keys Apply writes.
        chkTimerEnabled.Checked = CBool(GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "TimerEnabled", CStr(True)))
        txtTimerGranularity.Text = GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "TimerGranularity", CStr(30))
        chkReportWanted.Checked = CBool(GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ReportWanted", CStr(True)))

        ' Cancel only makes sense while a run is in progress, so it starts disabled.
        cmdCancel.Enabled = False

        m_initializing = False

        Exit Sub
LoadValues_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.LoadValues")
    End Sub

    ''' <summary>
    ''' Called on every option change or column resize. Outside initialization it sets the dirty
    ''' flag and tells the host the status changed. It always clears the error state and the hot
    ''' help, even during initialization.
    ''' </summary>
    Private Sub SetDirty()
        If m_initializing = False Then
            m_isDirty = True
            If Not m_host Is Nothing Then
                m_host.OnStatusChange()
            End If
        End If
        RefreshErrorState()
    End Sub

    ''' <summary>
    ''' The host must be set before the Add and Edit buttons and Run Now are used, since those use
    ''' m_host.OutlookApplication. If the engine cast fails, the error is shown and m_engine stays
    ''' unset.
    ''' </summary>
    Public Sub SetHost(ByRef theHost As Object) Implements ElnetoInterfaceEngine.IModulePropAPI.SetHost
        On Error GoTo SetHost_Error

        m_host = theHost
        m_engine = CType(m_host.engine, IEngineAPI)

        Exit Sub
SetHost_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.SetHost")
    End Sub

    ''' <summary>
    ''' Answers "ok" to every message. Only "ResetHelpText" has an effect: it forgets the last
    ''' hot-help control, so the next mouse move sends its help again.
    ''' </summary>
    Public Function SendPropMessage(ByRef theMessage As String, ByRef theData As String) As String Implements ElnetoInterfaceEngine.IModulePropAPI.SendPropMessage
        SendPropMessage = "ok"

        If theMessage = "ResetHelpText" Then
            m_lastHotHelp = ""
        End If
    End Function

    ''' <summary>
    ''' Runs on the control's Load event. The order matters: the language strings must be loaded
    ''' before LoadHelpText and SetControlsWithLocalStrings read them, and the captions are set
    ''' before the values are loaded.
    ''' </summary>
    Private Sub UserControl_Show() Handles MyBase.Load
        On Error GoTo UserControl_Show_Error

        m_initializing = True

        'Load the language strings collection
        YSUtil_LoadLanguageStrings(m_langStrings, "DeleteStaleEmails")

        'Populate the HelpText Collection
        LoadHelpText()

        'Set the captions
        SetControlsWithLocalStrings()

        ' LoadValues sets m_initializing back to False before it returns. The next lines clear any
        ' dirty flag raised while the controls were being filled.
        LoadValues()

        m_isDirty = False
        m_initializing = False

        Exit Sub
UserControl_Show_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.UserControl_Show")
    End Sub

    ''' <summary>
    ''' Drops the dialog, the text collections and the host and engine references.
    ''' </summary>
    Private Sub UserControl_Terminate()
        m_frmEditStaleEmailRule = Nothing

        m_helpTexts = Nothing
        m_langStrings = Nothing
        m_host = Nothing
        m_engine = Nothing
    End Sub

#End Region
    ''' <summary>
    ''' Declared WithEvents so that the dialog's AllDone event reaches the handler below.
    ''' </summary>
    Private WithEvents m_frmEditStaleEmailRule As frmEditStaleEmailRule

#Region "Helpers"

    ''' <summary>
    ''' Resets the grid to its header row and defines the six columns in the order used by the
    ''' column constants and by the tab-separated rows from FillGrid. Stored widths are restored,
    ''' with a default of 110 each.
    ''' </summary>
    Private Sub InitializeGrid()
        On Error GoTo InitializeGrid_Error

        SharedGlobals.WriteToLog("InitializeGrid", "Starting")

        With grdStaleEmailRules
            ' Together with Rows.Count = 1, this removes every data row, so FillGrid can append
            ' rows to an empty grid.
            .Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)
            .Cols.Count = 6
            .Rows.Count = 1
            .Rows.Fixed = 1

            ' Hidden, zero-width key column. It is typed as String, and Edit and Delete convert it
            ' back with CInt.
            .Cols.Item(m_colExecutionOrderId).Caption = "ExecutionOrder"
            .Cols.Item(m_colExecutionOrderId).Name = "ExecutionOrder"
            .Cols.Item(m_colExecutionOrderId).Visible = False
            .Cols.Item(m_colExecutionOrderId).DataType = GetType(String)
            .Cols.Item(m_colExecutionOrderId).Width = 0

            .Cols.Item(m_colName).Caption = "Name"
            .Cols.Item(m_colName).Name = "Name"
            .Cols.Item(m_colName).Visible = True
            .Cols.Item(m_colName).DataType = GetType(String)
            .Cols.Item(m_colName).Width = CInt(GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "WidthName", CStr(110)))

            .Cols.Item(m_colEmailFrom).Caption = "Email From"
            .Cols.Item(m_colEmailFrom).Name = "EmailFrom"
            .Cols.Item(m_colEmailFrom).Visible = True
            .Cols.Item(m_colEmailFrom).DataType = GetType(String)
            .Cols.Item(m_colEmailFrom).Width = CInt(GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "WidthEmailFrom", CStr(110)))

            .Cols.Item(m_colStaleAfter).Caption = "Stale After"
            .Cols.Item(m_colStaleAfter).Name = "StaleAfter"
            .Cols.Item(m_colStaleAfter).Visible = True
            .Cols.Item(m_colStaleAfter).DataType = GetType(Integer)
            .Cols.Item(m_colStaleAfter).Width = CInt(GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "WidthStaleAfter", CStr(110)))


            .Cols.Item(m_colStaleUnits).Caption = "Stale Units"
            .Cols.Item(m_colStaleUnits).Name = "StaleUnits"
            .Cols.Item(m_colStaleUnits).Visible = True
            .Cols.Item(m_colStaleUnits).DataType = GetType(String)
            .Cols.Item(m_colStaleUnits).Width = CInt(GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "WidthStaleUnits", CStr(110)))

            .Cols.Item(m_colFolder).Caption = "Folder"
            .Cols.Item(m_colFolder).Name = "Folder"
            .Cols.Item(m_colFolder).Visible = True
            .Cols.Item(m_colFolder).DataType = GetType(String)

            ' Stretches Folder, the last column, over the remaining width.
            .ExtendLastCol = True
        End With

        SharedGlobals.WriteToLog("InitializeGrid", "Leaving")
        Exit Sub
InitializeGrid_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.InitializeGrid")
    End Sub

    ''' <summary>
    ''' Appends one row per rule, in collection order, then enables Run, Edit and Delete only when
    ''' there is at least one rule. The caller must call InitializeGrid first, otherwise rows are
    ''' added after the existing ones. lineNo records progress for the error message.
    ''' </summary>
    Public Sub FillGrid()
        On Error GoTo FillGrid_Error

        Dim txt As String
        Dim indx As Integer
        Dim lineNo As Integer = 2

        Cursor.Current = Cursors.WaitCursor

        lineNo = 4
        SharedGlobals.WriteToLog("FillGrid", "Rules: " & m_staleEmailRules.Count)

        Dim rule As CStaleEmailRule
        ' The rule collection is 1-based here, Item(1) through Item(Count); with zero rules the
        ' loop body never runs.
        For indx = 1 To m_staleEmailRules.Count
            rule = m_staleEmailRules.Item(indx)
            ' The sender column shows the address for SMTP senders and the display name for any
            ' other address type.
            If rule.SenderEmailAddressType = "SMTP" Then
                txt = rule.ExecutionOrder & vbTab & rule.Name & vbTab & rule.SenderAddress & vbTab & rule.ExecutionAge & vbTab & rule.ExecutionAgeUnits & vbTab & rule.FolderName
            Else
                txt = rule.ExecutionOrder & vbTab & rule.Name & vbTab & rule.SenderName & vbTab & rule.ExecutionAge & vbTab & rule.ExecutionAgeUnits & vbTab & rule.FolderName
            End If

            grdStaleEmailRules.AddItem(txt)
            rule = Nothing
        Next

        If m_staleEmailRules.Count > 0 Then
            lineNo = 22

            'Enable the Run button
            cmdRunNow.Enabled = True

            'Enable the Edit and Delete buttons
            cmdEmailEdit.Enabled = True
            cmdEmailDelete.Enabled = True
        Else
            'No rules, so can't run
            cmdRunNow.Enabled = False
            cmdEmailEdit.Enabled = False
            cmdEmailDelete.Enabled = False
        End If

        Cursor.Current = Cursors.Default

        Exit Sub
' Restores the cursor before the message box so that it does not stay as the wait cursor.
FillGrid_Error:
        Cursor.Current = Cursors.Default
        YSUtil_MsgBox("Error occurred at line " & lineNo & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.FillGrid")
    End Sub

    ''' <summary>
    ''' Clears the error state and pushes an empty hot help to the host through HandleMouseMove("").
    ''' </summary>
    Private Sub RefreshErrorState()
        m_errorState = ""
        Me.HandleMouseMove("")
    End Sub

    ''' <summary>
    ''' Sends the help for a control to the host. An empty name clears the help and forgets the last
    ''' control. A new name looks up its text in m_helpTexts and sends it. Repeating the same name
    ''' sends nothing. Nothing happens until a host is set.
    ''' </summary>
    Private Sub HandleMouseMove(ByRef theControlName As String)
        Dim hotHelp As String = ""

        If Not m_host Is Nothing Then
            If theControlName = "" Then
                m_lastHotHelp = ""
                m_host.SetHotHelp(hotHelp, m_errorState)
            ElseIf m_lastHotHelp <> theControlName Then
                m_lastHotHelp = theControlName
                hotHelp = YSUtil_GetHelpForControl(m_helpTexts, theControlName)
                SharedGlobals.WriteToLog("HandleMouseMove", "Getting hothelp for " & theControlName)
                m_host.SetHotHelp(hotHelp, m_errorState)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets captions from the odd-numbered language strings: key 2n+1 is the caption of the control
    ''' whose help text is key 2n in LoadHelpText. For example, Edit has help 0 and caption 1,
    ''' Cancel has help 28 and caption 29.
    ''' </summary>
    Private Sub SetControlsWithLocalStrings()
        cmdEmailEdit.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(1))
        cmdEmailDelete.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(3))
        cmdEmailAdd.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(5))
        grpTimerControl.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(7))
        chkTimerEnabled.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(9))
        lblTimerGranularity.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(11))
        lblTimerGranularityUnits.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(13))
        grpReports.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(15))
        chkReportWanted.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(17))
        cmdViewReport.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(19))
        grpRunNow.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(21))
        lblInstructionsBackup.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(23))
        cmdRunNow.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(25))
        lblRuleName.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(27))
        cmdCancel.Text = YSUtil_GetHelpForControl(m_langStrings, CStr(29))
    End Sub

    ''' <summary>
    ''' Builds the help texts keyed by control name from the even-numbered language strings. The
    ''' mouse handlers pass these same names to HandleMouseMove. Calling it twice would re-add the
    ''' keys, but it creates a new Collection first.
    ''' </summary>
    Private Sub LoadHelpText()
        m_helpTexts = New Collection

        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(0)), cmdEmailEdit.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(2)), cmdEmailDelete.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(4)), cmdEmailAdd.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(6)), grpTimerControl.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(8)), chkTimerEnabled.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(10)), lblTimerGranularity.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(12)), lblTimerGranularityUnits.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(14)), grpReports.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(16)), chkReportWanted.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(18)), cmdViewReport.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(20)), grpRunNow.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(22)), lblInstructionsBackup.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(24)), cmdRunNow.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(26)), lblRuleName.Name)
        m_helpTexts.Add(YSUtil_GetHelpForControl(m_langStrings, CStr(28)), cmdCancel.Name)
    End Sub

#End Region
#Region "Control Events: visibility"

    ''' <summary>
    ''' Each time the control becomes visible, it checks the "RefreshRulesWanted" setting. If it is
    ''' True, the control clears the flag first, so one request causes one reload, then reloads the
    ''' rules from XML and rebuilds the grid.
    ''' </summary>
    Private Sub UC1_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        On Error GoTo UC1_VisibleChanged_Error

        If Me.Visible Then
            SharedGlobals.WriteToLog("UC1_VisibleChanged", "Prop is now visible")
            ' The stored value is the text "False" or "True", converted by CBool.
            If CBool(GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "RefreshRulesWanted", "False")) Then
                SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "RefreshRulesWanted", "False")

                'Reload the rules and the grid
                m_staleEmailRules = Nothing
                m_staleEmailRules = New CStaleEmailRules
                m_staleEmailRules.LoadFromXML()
                InitializeGrid()
                FillGrid()
            End If
        Else
            SharedGlobals.WriteToLog("UC1_VisibleChanged", "Prop is now invisible")
        End If

        Exit Sub
UC1_VisibleChanged_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.UC1.VisibleChanged")
    End Sub

#End Region
#Region "Control Events: chk..."

    ''' <summary>
    ''' These option changes only mark the page dirty; they are saved to settings when Apply runs.
    ''' </summary>
    Private Sub chkTimerEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkTimerEnabled.CheckedChanged
        SetDirty()
    End Sub

    Private Sub txtTimerGranularity_TextChanged(sender As Object, e As EventArgs) Handles txtTimerGranularity.TextChanged
        SetDirty()
    End Sub

    Private Sub chkReportWanted_CheckedChanged(sender As Object, e As EventArgs) Handles chkReportWanted.CheckedChanged
        SetDirty()
    End Sub

#End Region
#Region "Control Events: hot help"

    ''' <summary>
    ''' Each hot-help handler passes its own control's name. Group boxes use Enter instead of
    ''' MouseMove, so their help appears when focus enters the group.
    ''' </summary>
    Private Sub cmdEmailEdit_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdEmailEdit.MouseMove
        HandleMouseMove(cmdEmailEdit.Name)
    End Sub

    Private Sub cmdEmailDelete_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdEmailDelete.MouseMove
        HandleMouseMove(cmdEmailDelete.Name)
    End Sub

    Private Sub cmdEmailAdd_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdEmailAdd.MouseMove
        HandleMouseMove(cmdEmailAdd.Name)
    End Sub

    Private Sub grpTimerControl_Enter(sender As Object, e As EventArgs) Handles grpTimerControl.Enter
        HandleMouseMove(grpTimerControl.Name)
    End Sub

    Private Sub chkTimerEnabled_MouseMove(sender As Object, e As MouseEventArgs) Handles chkTimerEnabled.MouseMove
        HandleMouseMove(chkTimerEnabled.Name)
    End Sub

    Private Sub lblTimerGranularity_MouseMove(sender As Object, e As MouseEventArgs) Handles lblTimerGranularity.MouseMove
        HandleMouseMove(lblTimerGranularity.Name)
    End Sub

    Private Sub lblTimerGranularityUnits_MouseMove(sender As Object, e As MouseEventArgs) Handles lblTimerGranularityUnits.MouseMove
        HandleMouseMove(lblTimerGranularityUnits.Name)
    End Sub

    Private Sub grpReports_Enter(sender As Object, e As EventArgs) Handles grpReports.Enter
        HandleMouseMove(grpReports.Name)
    End Sub

    Private Sub chkReportWanted_MouseMove(sender As Object, e As MouseEventArgs) Handles chkReportWanted.MouseMove
        HandleMouseMove(chkReportWanted.Name)
    End Sub

    Private Sub cmdViewReport_MouseMove(sender As Object, e As MouseEventArgs) Handles cmdViewReport.MouseMove
        HandleMouseMove(cmdViewReport.Name)
    End Sub

    Private Sub grpRunNow_Enter(sender As Object, e As EventArgs) Handles grpRunNow.Enter
        HandleMouseMove(grpRunNow.Name)
    End Sub

    Private Sub lblInstructionsBackup_MouseMove(sender As Object, e As MouseEventArgs) Handles lblInstructionsBackup.MouseMove
        HandleMouseMove(lblInstructionsBackup.Name)
    End Sub

    Private Sub cmdRunNow_MouseMove(sender As Object, e As MouseEventArgs) Handles cmdRunNow.MouseMove
        HandleMouseMove(cmdRunNow.Name)
    End Sub

    Private Sub lblRuleName_MouseMove(sender As Object, e As MouseEventArgs) Handles lblRuleName.MouseMove
        HandleMouseMove(lblRuleName.Name)
    End Sub

    Private Sub cmdCancel_MouseMove(sender As Object, e As MouseEventArgs) Handles cmdCancel.MouseMove
        HandleMouseMove(cmdCancel.Name)
    End Sub

#End Region
#Region "Control Events: grd..."

    ''' <summary>
    ''' Column widths are saved by Apply, so a resize marks the page dirty.
    ''' </summary>
    Private Sub grdStaleEmailRules_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdStaleEmailRules.AfterResizeColumn
        SetDirty()
    End Sub

    ''' <summary>
    ''' A double-click acts as Edit, but only when the Edit button is enabled. That is false when
    ''' the grid is empty or a dialog is already open.
    ''' </summary>
    Private Sub grdStaleEmailRules_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles grdStaleEmailRules.DoubleClick
        If cmdEmailEdit.Enabled Then
            Call cmdEmailEdit_Click(cmdEmailEdit, New System.EventArgs())
        End If
    End Sub

#End Region
#Region "Control Events: cmd..."

    ''' <summary>
    ''' Prepares a new rule with default values and opens the rule dialog modelessly. Add, Edit and
    ''' Delete stay disabled until AllDone re-enables them. The rule only joins the collection if
    ''' the dialog ends with OK.
    ''' </summary>
    Private Sub cmdEmailAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEmailAdd.Click
        On Error GoTo cmdEmailAdd_Click_Error

        Dim lineNo As Integer = 2

        'Create a new rule to pass to the dialog

        m_staleEmailRule = New CStaleEmailRule
        ' The new rule comes after the existing ones. With 2 rules it gets execution order 3 and
        ' the name "Rule 3". Its default age is 7 Days.
        m_staleEmailRule.ExecutionOrder = m_staleEmailRules.Count + 1
        m_staleEmailRule.Name = "Rule " & CStr(m_staleEmailRules.Count + 1)
        m_staleEmailRule.ExecutionAge = 7
        m_staleEmailRule.ExecutionAgeUnits = "Days"

        If m_staleEmailRule Is Nothing Then : Exit Sub : End If

        lineNo = 4
        Dim theNameSpace As Outlook.NameSpace
        ' The dialog receives the MAPI namespace from the host's Outlook application through late
        ' binding, so a missing host raises an error here before any button is disabled.
        theNameSpace = m_host.OutlookApplication.GetNamespace("MAPI")

        lineNo = 6
        cmdEmailAdd.Enabled = False
        cmdEmailEdit.Enabled = False
        cmdEmailDelete.Enabled = False


        lineNo = 8
        m_addingNewRule = True

        ' A new dialog is created for every add, replacing any reference already held.
        m_frmEditStaleEmailRule = New frmEditStaleEmailRule
        m_frmEditStaleEmailRule.olNamespace = theNameSpace
        m_frmEditStaleEmailRule.staleEmailRule = m_staleEmailRule
        m_frmEditStaleEmailRule.Show()

        theNameSpace = Nothing

        Exit Sub
cmdEmailAdd_Click_Error:

        YSUtil_MsgBox("Error occurred.  LastLineNumber: " & lineNo & ";  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.cmdEmailAdd_Click")
    End Sub

    ''' <summary>
    ''' Finds the rule for the selected row by the execution order in the hidden column and opens it
    ''' in the dialog. If Find returns Nothing, it returns before anything changes.
    ''' </summary>
    Private Sub cmdEmailEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEmailEdit.Click
        On Error GoTo cmdEmailEdit_Click_Error

        Dim lineNo As Integer = 2

        'Get executionOrderId
        Dim executionOrderId As Integer = CInt(grdStaleEmailRules.Item(grdStaleEmailRules.RowSel, m_colExecutionOrderId))

        'Get the appropriate rule
        m_staleEmailRule = m_staleEmailRules.Find(executionOrderId)

        If m_staleEmailRule Is Nothing Then : Exit Sub : End If

        lineNo = 4
        Dim theNameSpace As Outlook.NameSpace
        theNameSpace = m_host.OutlookApplication.GetNamespace("MAPI")

        lineNo = 6
        cmdEmailAdd.Enabled = False
        cmdEmailEdit.Enabled = False
        cmdEmailDelete.Enabled = False

        m_addingNewRule = False

        ' Reuses the dialog if one is still referenced; AllDone sets the reference to Nothing when
        ' a dialog finishes.
        If m_frmEditStaleEmailRule Is Nothing Then
            m_frmEditStaleEmailRule = New frmEditStaleEmailRule
        End If
        m_frmEditStaleEmailRule.olNamespace = theNameSpace
        m_frmEditStaleEmailRule.staleEmailRule = m_staleEmailRule

        m_frmEditStaleEmailRule.Show()

        theNameSpace = Nothing

        Exit Sub
cmdEmailEdit_Click_Error:

        YSUtil_MsgBox("Error occurred.  LastLineNumber: " & lineNo & ";  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.cmdEmailEdit_Click")
    End Sub

    ''' <summary>
    ''' Removes the selected rule by its execution order, saves the collection at once, and rebuilds
    ''' the grid. No confirmation is asked.
    ''' </summary>
    Private Sub cmdEmailDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEmailDelete.Click
        On Error GoTo cmdEmailDelete_Click_Error

        Dim lineNo As Integer = 2

        'Get executionOrderId
        Dim executionOrderId As Integer = CInt(grdStaleEmailRules.Item(grdStaleEmailRules.RowSel, m_colExecutionOrderId))

        'Get the appropriate rule
        m_staleEmailRule = m_staleEmailRules.Find(executionOrderId)

        If m_staleEmailRule Is Nothing Then : Exit Sub : End If

        lineNo = 4
        m_staleEmailRules.Remove(executionOrderId)

        lineNo = 6
        m_staleEmailRules.Save()

        ' The grid is rebuilt from the collection, not edited row by row, so the hidden keys
        ' always match what the collection now holds.
        InitializeGrid()
        FillGrid()

        lineNo = 8
        ' Repeats the button-state check FillGrid has already made for an empty list.
        If grdStaleEmailRules.Rows.Count = 1 Then
            'No rules, so can't run
            cmdRunNow.Enabled = False
            cmdEmailDelete.Enabled = False
            cmdEmailEdit.Enabled = False
        End If

        Exit Sub
cmdEmailDelete_Click_Error:

        YSUtil_MsgBox("Error occurred.  LastLineNumber: " & lineNo & ";  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.cmdEmailDelete_Click")
    End Sub

#End Region
#Region "Handle dialog event"

    ''' <summary>
    ''' Runs when the rule dialog finishes. It re-enables Add, and re-enables Edit, Delete and Run
    ''' if rows exist. On OK it appends the rule if this was an add, then saves and rebuilds the
    ''' grid. For an edit, the rule passed to the dialog is not added again; only the collection is
    ''' saved. The dialog reference is released on any result.
    ''' </summary>
    Private Sub m_frmEditStaleEmailRule_AllDone(ByRef results As MsgBoxResult) Handles m_frmEditStaleEmailRule.AllDone
        On Error GoTo m_frmEditStaleEmailRule_AllDone_Error

        'Enable the Add button
        cmdEmailAdd.Enabled = True

        ' The row count is checked before any rebuild, so after adding the first rule the buttons
        ' are enabled by FillGrid instead.
        If grdStaleEmailRules.Rows.Count > 1 Then
            'Enable the Run button
            cmdRunNow.Enabled = True

            'Enable the Edit and Delete buttons
            cmdEmailEdit.Enabled = True
            cmdEmailDelete.Enabled = True
        End If

        If results = vbOK Then
            'Need to save, reload the grid

            If m_addingNewRule Then
                m_staleEmailRules.Add(m_staleEmailRule)
            End If

            ' Save runs for both adds and edits and writes the whole collection.
            m_staleEmailRules.Save()

            InitializeGrid()
            FillGrid()
        End If

        'Release the dialog
        m_frmEditStaleEmailRule = Nothing

        Exit Sub
m_frmEditStaleEmailRule_AllDone_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.frmEditStaleEmailRule.AllDone")
    End Sub


#End Region
#Region "Control Event: Click Run button"

    ''' <summary>
    ''' Starts a run in the background. Run is disabled and Cancel enabled until RunWorkerCompleted
    ''' swaps them back. The progress bar is reset to a 0–100 range to match the percentages
    ''' reported through ProgressChanged.
    ''' </summary>
    Private Sub cmdRunNow_Click(sender As Object, e As EventArgs) Handles cmdRunNow.Click
        On Error GoTo CmdRunNow_Click_Error

        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 100
        ProgressBar1.Value = 0

        'Disable the Run button
        cmdRunNow.Enabled = False

        'Enable the Cancel button
        cmdCancel.Enabled = True

        ' Progress reporting and cancellation are switched on before RunWorkerAsync; CancelAsync
        ' and ReportProgress require them.
        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.WorkerSupportsCancellation = True
        BackgroundWorker1.RunWorkerAsync()

        Exit Sub
CmdRunNow_Click_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.CmdRunNow.Click")
    End Sub

#End Region
#Region "Control Event:Do Work: threading"

    ''' <summary>
    ''' Runs on the worker thread. The ProcessingDirectives setting acts as a busy flag shared
    ''' through the settings store: while it reads True, a new run only logs and returns. Otherwise
    ''' it sets the flag, runs the manager, and clears the flag when done or on error.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        On Error GoTo BackgroundWorker1_DoWork_Error

        'Do processing, report progress (rough percentage basis)
        Dim outlookApp As Outlook.Application
        Dim theNamespace As Outlook.NameSpace
        Dim deleteStaleEmailsManager As CDeleteStaleEmailsManager
        Dim theRDOSession As Redemption.RDOSession

        ' The stored text is compared to the Boolean False, so "False" or the missing-key default
        ' lets the run start.
        If GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "False") = False Then
            SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "True")

            outlookApp = CType(m_host.OutlookApplication, Outlook.Application)
            theNamespace = outlookApp.GetNamespace("MAPI")
            ' Creates the Redemption session through its COM ProgID and hands it the Outlook
            ' namespace's MAPIOBJECT, so it uses the same MAPI session Outlook is logged on to.
            theRDOSession = CType(CreateObject("SSOutlook.SSRDOSession"), Redemption.RDOSession)
            theRDOSession.MAPIOBJECT = theNamespace.MAPIOBJECT

            ' The manager gets the Outlook application, the session, the worker and this DoWork's
            ' event args.
            deleteStaleEmailsManager = New CDeleteStaleEmailsManager(outlookApp)
            deleteStaleEmailsManager.RDOSession = theRDOSession
            deleteStaleEmailsManager.BackgroundWorker = BackgroundWorker1
            deleteStaleEmailsManager.DoWorkEventArgs = e
            SharedGlobals.WriteToLog("DoWork", "Processing Directives")
            deleteStaleEmailsManager.ProcessDirectives()

            ' Reached only if ProcessDirectives returns without an error. The error path below
            ' clears the flag as well.
            SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "False")

            deleteStaleEmailsManager = Nothing
            theRDOSession = Nothing

            theNamespace = Nothing
            outlookApp = Nothing
        Else
            SharedGlobals.WriteToLog("DoWork", "Already processing directives")
        End If

        Exit Sub
BackgroundWorker1_DoWork_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.DoWork")
        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "False")
    End Sub

#End Region
#Region "Control Event: Stop processing"

    ''' <summary>
    ''' Asks the worker to cancel if it is running. The cancel is only a request; RunWorkerCompleted
    ''' reports the result. The busy flag in settings is cleared here as well, whether or not a run
    ''' was active.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        On Error GoTo Cancel_Clicked_Error

        SharedGlobals.WriteToLog("Cancel.Click", "Cancelling...A")

        If BackgroundWorker1.IsBusy Then
            If BackgroundWorker1.WorkerSupportsCancellation Then
                BackgroundWorker1.CancelAsync()
                SharedGlobals.WriteToLog("Cancel.Click", "Cancelling...B")
            End If
        End If

        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "False")

        Exit Sub
Cancel_Clicked_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.Cancel.Clicked")
    End Sub

#End Region
#Region "Control Event: Report Progress (and what work is being done)"

    ''' <summary>
    ''' Runs on the UI thread for each ReportProgress call. It shows the percentage on the bar and
    ''' the UserState, as text, in the rule-name label. A percentage outside 0–100 makes the bar
    ''' throw, which sends control to the message box.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        On Error GoTo BackgroundWorker1_ProgressChanged_Error

        SharedGlobals.WriteToLog("ProgressChanged", "Percentage: " & e.ProgressPercentage)

        ProgressBar1.Value = e.ProgressPercentage
        lblRuleName.Text = e.UserState
        ' Forces a repaint so the bar and label update during a long run.
        Me.Refresh()

        Exit Sub
BackgroundWorker1_ProgressChanged_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.ProgressChanged")
    End Sub

#End Region
#Region "Control Event: Completed Processing"

    ''' <summary>
    ''' Runs on the UI thread when DoWork ends. It swaps Cancel and Run back, empties the bar and
    ''' shows whether the run was cancelled. e.Cancelled is True only if DoWork marked its event
    ''' args as cancelled.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        On Error GoTo BackgroundWorker1_RunWorkerCompleted_Error

        'Disable the Cancel button
        cmdCancel.Enabled = False

        'Enable the Run button
        cmdRunNow.Enabled = True

        ProgressBar1.Value = ProgressBar1.Minimum

        If e.Cancelled Then
            lblRuleName.Text = "Cancelled."
        Else
            lblRuleName.Text = "Processing complete."
        End If

        Exit Sub
BackgroundWorker1_RunWorkerCompleted_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.ProgressChanged")
    End Sub

#End Region

    ''' <summary>
    ''' ANSI entry point of the Windows shell function used to open the chosen report with the
    ''' program associated with its file type.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String,
            ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String,
            ByVal nShowCmd As Integer) As Integer
    ''' <summary>
    ''' Standard Windows show command for a normally sized, activated window.
    ''' </summary>
    Const SW_SHOWNORMAL As Integer = 1

    ''' <summary>
    ''' Lets the user pick a report file, starting in the last folder used or, the first time, in a
    ''' subfolder of the application data folder. It remembers the chosen folder and opens the file
    ''' through the shell. Cancelling the dialog does nothing.
    ''' </summary>
    Private Sub cmdViewReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdViewReport.Click

        On Error GoTo cmdViewReport_Click_Error

        'Launch file open dialog set to the report directory

        Dim dialogResult As DialogResult
        Dim reportFileName As String
        OpenFileDialog1.Multiselect = False

        'Look for most recent folder
        Dim mruReportPath As String = GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "MRUReportPath", "")

        ' Both branches suggest the same file name; only the starting folder differs.
        If mruReportPath <> "" Then
            OpenFileDialog1.FileName = "Deleted Emails Report.txt"
            OpenFileDialog1.InitialDirectory = mruReportPath
        Else
            OpenFileDialog1.FileName = "Deleted Emails Report.txt"
            OpenFileDialog1.InitialDirectory = YSUtil_GetAppDataFolder(False) & "\Elneto Software"
        End If
        OpenFileDialog1.DefaultExt = ""

        OpenFileDialog1.Title = "Find Report Files"
        OpenFileDialog1.Filter = "Report Files (*.txt)|*.txt|All Files (*.*)|*.*"

        ' The dialog accepts only files that exist, so ShellExecute is never given a name that was
        ' typed but not found.
        OpenFileDialog1.CheckFileExists = True

        dialogResult = OpenFileDialog1.ShowDialog
        If dialogResult = Windows.Forms.DialogResult.OK Then
            reportFileName = OpenFileDialog1.FileName

            Dim pathName As String = System.IO.Path.GetDirectoryName(reportFileName)

            ' Only the folder is stored, under "MRUReportPath", so the next time the dialog opens
            ' there.
            SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "MRUReportPath", pathName)

            ' The "Open" verb uses the file association, so a .txt report opens in the default
            ' text viewer. The return code is not checked.
            ShellExecute(0, "Open", reportFileName, "", "", SW_SHOWNORMAL)
        End If

        Exit Sub
cmdViewReport_Click_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "DeleteStaleEmails.cmdViewReport")
    End Sub

End Class
