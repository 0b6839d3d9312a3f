' Gathers what the DeleteStaleEmails parts share: an integer id, a section name that tags log
' entries, a display name and the key strings for each setting. Two helpers escape and unescape &,
' < and > for text put into XML, and a third writes a message to the log under the shared section.
Option Explicit On

Imports Microsoft.VisualBasic

Namespace DeleteStaleEmailsShared
Public Module SharedGlobals
	Public Const m_addInId As Integer = 52
	''' <summary>
	''' Without an "As" clause the constant takes the String type of its literal.
	''' </summary>
	Public Const m_section = "DeleteStaleEmails"
    Public Const m_friendlyName As String = "Delete Stale Emails"
    Public Const m_prefTimerGranularity As String = "TimerGranularity"
    Public Const m_prefTimerEnabled As String = "TimerEnabled"
    Public Const m_prefLateAfter As String = "LateAfter"
    Public Const m_prefLastTimeRun As String = "LastTimeRun"
    Public Const m_prefSubjectLineEnabled As String = "EmailSubjectLineEnabled"
    Public Const m_prefSubjectLine As String = "EmailSubjectLine"
    Public Const m_prefEmailFromEnabled As String = "EmailFromEnabled"
    Public Const m_prefEmailFrom As String = "EmailFrom"
    Public Const m_prefBodyEnabled As String = "EmailBodyEnabled"
    Public Const m_prefBody As String = "EmailBody"
    Public Const m_prefReportWanted As String = "ReportWanted"
    Public Const m_prefCancelWanted As String = "CancelWanted"
	Public Const m_prefSaveAll = "SaveAll"
    Public Const m_prefProcessingDirectives As String = "ProcessingDirectives"

    ''' <summary>
    ''' Only &amp;, &lt; and &gt; are replaced, so quotes and apostrophes pass through unchanged;
    ''' for example "a&lt;b&amp;c" becomes "a&amp;lt;b&amp;amp;c".
    ''' </summary>
    Public Function XMLEncode(ByVal expression As String) As String
        Dim theValue As String

        theValue = expression
        ' Ampersands go first; otherwise the "&" in "&lt;" and "&gt;" would be escaped again.
        theValue = Replace(theValue, "&", "&amp;")
        theValue = Replace(theValue, "<", "&lt;")
        theValue = Replace(theValue, ">", "&gt;")
        XMLEncode = theValue
    End Function

    ''' <summary>
    ''' Reverses XMLEncode, so XMLDecode(XMLEncode(s)) returns s for any string; for example
    ''' "x&amp;gt;y" becomes "x&gt;y".
    ''' </summary>
    Public Function XMLDecode(ByVal expression As String) As String
        Dim theValue As String

        theValue = expression
        ' "&amp;" is undone last, so "&amp;lt;" decodes to "&lt;" as XMLEncode made it.
        theValue = Replace(theValue, "&lt;", "<")
        theValue = Replace(theValue, "&gt;", ">")
        theValue = Replace(theValue, "&amp;", "&")
        XMLDecode = theValue
    End Function

    ''' <summary>
    ''' Creates a new CLog on each call and passes it the shared section, the caller's module name,
    ''' the message and False.
    ''' </summary>
    Public Sub WriteToLog(ByVal moduleName As String, ByVal message As String)
        Dim log As New ElnetoShared.CLog

        With log
            .SaveMessage(SharedGlobals.m_section, moduleName, message, False)
        End With
        log = Nothing
    End Sub
End Module
End Namespace
