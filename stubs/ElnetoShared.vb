' Stand-in for the engine's shared library ElnetoShared: the log (CLog) and the helpers (CYSUtil)
' that the module and the page call.

Imports System.IO

Namespace ElnetoShared

    Public Class CLog
        Private Shared ReadOnly s_lock As New Object

        ''' <summary>Appends a dated line to the section's log file in the user's data folder.</summary>
        Public Sub SaveMessage(section As String, moduleName As String, message As String, flag As Boolean)
            SyncLock s_lock
                File.AppendAllText(Path.Combine(CYSUtil.YSUtil_GetAppDataFolder(False), section & ".log"),
                                   Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & moduleName & vbTab & message & vbCrLf)
            End SyncLock
        End Sub
    End Class

    Public Class CYSUtil

        ''' <summary>The name the settings are kept under.</summary>
        Public Shared Function YSUtil_GetAppTitle() As String
            Return "ElnetoEngine"
        End Function

        ''' <summary>The user's data folder, created when missing.</summary>
        Public Shared Function YSUtil_GetAppDataFolder(common As Boolean) As String
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), YSUtil_GetAppTitle())
            Directory.CreateDirectory(folder)
            Return folder
        End Function

        Public Shared Function YSUtil_MsgBox(prompt As String, buttons As Integer, title As String) As MsgBoxResult
            Return MsgBox(prompt, CType(buttons, MsgBoxStyle), title)
        End Function

        ''' <summary>Positive when the message's value and the rule's are the same, ignoring case; an empty value never matches.</summary>
        Public Shared Function YSUtil_Compare(value As String, ruleValue As String) As Integer
            If String.IsNullOrEmpty(value) Then Return 0
            Return If(String.Equals(value, ruleValue, StringComparison.OrdinalIgnoreCase), 1, 0)
        End Function

        ''' <summary>The Outlook class name of an item, such as "MailItem".</summary>
        Public Shared Function OutlookTypeName(item As Object) As String
            Return TypeName(item)
        End Function

        ''' <summary>
        ''' Fills strings with the section's strings, keyed "0", "1", ..., from its language file
        ''' section.lng beside the engine: one key=value line each.
        ''' </summary>
        Public Shared Sub YSUtil_LoadLanguageStrings(ByRef strings As Collection, section As String)
            strings = New Collection
            For Each line As String In File.ReadAllLines(Path.Combine(Path.GetDirectoryName(GetType(CYSUtil).Assembly.Location), section & ".lng"))
                Dim equals As Integer = line.IndexOf("="c)
                If equals > 0 Then strings.Add(line.Substring(equals + 1), line.Substring(0, equals))
            Next
        End Sub

        ''' <summary>The string kept under key, "" when there is none.</summary>
        Public Shared Function YSUtil_GetHelpForControl(strings As Collection, key As String) As String
            If strings Is Nothing OrElse Not strings.Contains(key) Then Return ""
            Return CStr(strings(key))
        End Function
    End Class

End Namespace
