Option Strict Off
Option Explicit On

Imports System.Xml
Imports ElnetoShared.CYSUtil

Namespace DeleteStaleEmailsShared
''' <summary>
''' The stored rules in file order, counted from 1. They are kept in the user's data folder as
''' DeleteStaleEmailRules.xml: each rule's XMLText inside one StaleEmailRules element.
''' </summary>
Public Class CStaleEmailRules
    Private m_rules As Collection


    Public Sub New()
        m_rules = New Collection
    End Sub


    Private ReadOnly Property FileName As String
        Get
            FileName = YSUtil_GetAppDataFolder(False) & "\DeleteStaleEmailRules.xml"
        End Get
    End Property


    Public ReadOnly Property Count As Integer
        Get
            Count = m_rules.Count
        End Get
    End Property


    Default Public ReadOnly Property Item(ByVal index As Integer) As CStaleEmailRule
        Get
            Item = m_rules.Item(index)
        End Get
    End Property


    Public Sub Add(ByVal rule As CStaleEmailRule)
        m_rules.Add(rule)
    End Sub


    ''' <summary>
    ''' Returns the rule whose ExecutionOrder is executionOrder, or Nothing.
    ''' </summary>
    Public Function Find(ByVal executionOrder As Integer) As CStaleEmailRule
        Dim rule As CStaleEmailRule

        Find = Nothing
        For Each rule In m_rules
            If rule.ExecutionOrder = executionOrder Then
                Return rule
            End If
        Next
    End Function


    ''' <summary>
    ''' Removes the rule whose ExecutionOrder is executionOrder. The rules after it move up by one,
    ''' so the orders stay unique and a new rule can take Count + 1.
    ''' </summary>
    Public Sub Remove(ByVal executionOrder As Integer)
        Dim rule As CStaleEmailRule
        Dim i As Integer

        rule = Find(executionOrder)
        If rule Is Nothing Then Exit Sub

        For i = m_rules.Count To 1 Step -1
            If m_rules(i) Is rule Then
                m_rules.Remove(i)
            ElseIf m_rules(i).ExecutionOrder > executionOrder Then
                m_rules(i).ExecutionOrder = m_rules(i).ExecutionOrder - 1
            End If
        Next
    End Sub


    ''' <summary>
    ''' Reads the rules file back as XMLText wrote it: the FolderName text becomes FolderPath. It
    ''' returns False, with no rules, when the file is missing or can't be read.
    ''' </summary>
    Public Function LoadFromXML() As Boolean
        On Error GoTo ErrHandler
        Dim doc As New XmlDocument
        Dim node As XmlElement
        Dim rule As CStaleEmailRule

        LoadFromXML = False
        m_rules = New Collection
        If Not System.IO.File.Exists(FileName) Then Exit Function

        doc.Load(FileName)
        For Each node In doc.DocumentElement.SelectNodes("Rule")
            rule = New CStaleEmailRule
            rule.Enabled = CBool(node("Enabled").InnerText)
            rule.ExecutionOrder = CInt(node("ExecutionOrder").InnerText)
            rule.ExecutionAge = CInt(node("ExecutionAge").InnerText)
            rule.ExecutionAgeUnits = node("ExecutionAgeUnits").InnerText
            rule.Name = node("Name").InnerText
            With node("FolderName")
                rule.FolderPath = .InnerText
                rule.FolderEntryId = .GetAttribute("entryId")
                rule.FolderStoreId = .GetAttribute("storeId")
            End With
            With node("Sender")
                rule.SenderName = .InnerText
                rule.SenderEmailAddressType = .GetAttribute("senderEmailAddressType")
                rule.SenderEntryId = .GetAttribute("senderEntryId")
                rule.SenderAddress = .GetAttribute("senderAddress")
            End With
            m_rules.Add(rule)
        Next

        LoadFromXML = True

        Exit Function

ErrHandler:
        WriteToLog("LoadFromXML", "Could not read " & FileName & ".  Reason: " & Err.Description)
        m_rules = New Collection
        LoadFromXML = False
    End Function


    Public Sub Save()
        On Error GoTo ErrHandler
        Dim xmlText As String
        Dim rule As CStaleEmailRule

        xmlText = "<StaleEmailRules>" & vbCrLf
        For Each rule In m_rules
            xmlText = xmlText & rule.XMLText()
        Next
        xmlText = xmlText & "</StaleEmailRules>" & vbCrLf
        System.IO.File.WriteAllText(FileName, xmlText)

        Exit Sub

ErrHandler:
        YSUtil_MsgBox("Error occurred." & "  Reason: " & Err.Description, MsgBoxResult.Ok, "DeleteStaleEmails.CStaleEmailRules.Save")
    End Sub

End Class
End Namespace
