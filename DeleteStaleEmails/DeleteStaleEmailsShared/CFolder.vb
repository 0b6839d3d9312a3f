Option Strict On
Option Explicit On

Namespace DeleteStaleEmailsShared
''' <summary>
''' A rule's folder as ProcessDirectives looks it up: by entry ID and store ID, else by path (Name).
''' </summary>
Public Class CFolder
    Private m_name As String
    Private m_entryId As String
    Private m_storeId As String


    Public Property Name As String
        Get
            Name = m_name
        End Get

        Set(value As String)
            m_name = value
        End Set
    End Property


    Public Property EntryId As String
        Get
            EntryId = m_entryId
        End Get

        Set(value As String)
            m_entryId = value
        End Set
    End Property


    Public Property StoreId As String
        Get
            StoreId = m_storeId
        End Get

        Set(value As String)
            m_storeId = value
        End Set
    End Property

End Class
End Namespace
