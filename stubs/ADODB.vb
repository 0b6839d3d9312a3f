' Stand-in for ADODB's Recordset, as Redemption's MAPITable.ExecSQL answers it: the rows found,
' walked with MoveLast and MovePrevious, read through Fields(name).Value.

Namespace ADODB

    Public Class Recordset
        Private m_rows() As DataRow
        Private m_index As Integer

        Public Sub New(rows() As DataRow)
            m_rows = rows
        End Sub

        ''' <summary>
        ''' RecordCount here is always the row count, while ADODB gives -1 when the cursor can't
        ''' count.
        ''' </summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return m_rows.Length
            End Get
        End Property

        Public Sub MoveLast()
            m_index = m_rows.Length - 1
        End Sub

        Public Sub MovePrevious()
            m_index -= 1
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields With {.Row = m_rows(m_index)}
            End Get
        End Property
    End Class

    Public Class Fields
        Friend Row As DataRow

        Default Public ReadOnly Property Item(name As String) As Field
            Get
                Return New Field With {.Value = Row(name)}
            End Get
        End Property
    End Class

    Public Class Field
        Public Property Value As Object
    End Class

End Namespace
