Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports ElnetoShared.CYSUtil
Imports DeleteStaleEmails.DeleteStaleEmailsShared

''' <summary>
''' Kept hidden: the timer tick sets olApp and RDOSession, then DoWork runs the rules.
''' </summary>
Public Class frmDoWork
    Inherits System.Windows.Forms.Form

    Private m_olApp As Outlook.Application
    Private m_rdoSession As Redemption.RDOSession


    Public Property olApp As Outlook.Application
        Get
            olApp = m_olApp
        End Get

        Set(value As Outlook.Application)
            m_olApp = value
        End Set
    End Property


    Public Property RDOSession As Redemption.RDOSession
        Get
            RDOSession = m_rdoSession
        End Get

        Set(value As Redemption.RDOSession)
            m_rdoSession = value
        End Set
    End Property


    ''' <summary>
    ''' Runs the rules unless a run is already going on: the "ProcessingDirectives" setting is the
    ''' busy flag, as in the property page's Run Now.
    ''' </summary>
    Public Sub DoWork()
        On Error GoTo DoWork_Error

        Dim deleteStaleEmailsManager As CDeleteStaleEmailsManager

        If GetSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "False") = False Then
            SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "True")

            deleteStaleEmailsManager = New CDeleteStaleEmailsManager(m_olApp)
            deleteStaleEmailsManager.RDOSession = m_rdoSession
            SharedGlobals.WriteToLog("DoWork", "Processing Directives")
            deleteStaleEmailsManager.ProcessDirectives()

            SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "False")
            deleteStaleEmailsManager = Nothing
        Else
            SharedGlobals.WriteToLog("DoWork", "Already processing directives")
        End If

        Exit Sub
DoWork_Error:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.frmDoWork.DoWork")
        SaveSetting(YSUtil_GetAppTitle, "DeleteStaleEmails", "ProcessingDirectives", "False")
    End Sub

End Class
