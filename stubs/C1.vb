' Stand-ins for the ComponentOne controls (C1.Win.C1Command, C1.Win.C1FlexGrid, C1.Win.C1Input,
' C1.Win.C1SuperTooltip) that the page and the dialog use: plain WinForms controls with the members
' their designers and UC1 use; the visual-style settings are taken and kept.

Imports System.ComponentModel

Namespace C1.Win.C1Command

    Public Enum TabStyleEnum
        Office2010
    End Enum

    Public Enum VisualStyle
        Office2007Blue
    End Enum

    Public Class C1DockingTab
        Inherits TabControl
        Implements ISupportInitialize

        Public Property TabsSpacing As Integer
        Public Property TabStyle As TabStyleEnum
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1DockingTabPage
        Inherits TabPage
    End Class

End Namespace

Namespace C1.Win.C1Input

    Public Enum VisualStyle
        Office2007Blue
        Office2010Blue
    End Enum

    Public Class C1Button
        Inherits Button

        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
    End Class

End Namespace

Namespace C1.Win.C1SuperTooltip

    Public Class C1SuperLabel
        Inherits Label
    End Class

End Namespace

Namespace C1.Win.C1FlexGrid

    Public Enum VisualStyle
        Office2010Blue
    End Enum

    Public Enum FocusRectEnum
        None
    End Enum

    Public Enum SelectionModeEnum
        Row
    End Enum

    Public Enum ClearFlags
        UserData
    End Enum

    Public Class RowColEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' A grid on a ListView in details view: row 0 is the fixed header row (the column captions),
    ''' rows 1 and on are the ListView's items; whole rows are selected.
    ''' </summary>
    Public Class C1FlexGrid
        Inherits ListView
        Implements ISupportInitialize

        Private m_settingWidth As Boolean
        Private m_extendLastCol As Boolean

        Public Event AfterResizeColumn As EventHandler(Of RowColEventArgs)

        Public Sub New()
            View = View.Details
            FullRowSelect = True
            MultiSelect = False
            HideSelection = False
            Cols = New ColumnCollection(Me)
            Rows = New RowCollection(Me)
        End Sub

        Public ReadOnly Property Cols As ColumnCollection
        Public ReadOnly Property Rows As RowCollection
        ''' <summary>
        ''' AllowEditing, FocusRect, ColumnInfo and SelectionMode are only stored here: the ListView
        ''' is never editable and always selects one whole row.
        ''' </summary>
        Public Property AllowEditing As Boolean
        Public Property FocusRect As FocusRectEnum
        Public Property ColumnInfo As String
        Public Property SelectionMode As SelectionModeEnum
        Public Property VisualStyle As VisualStyle

        Public Property ExtendLastCol As Boolean
            Get
                Return m_extendLastCol
            End Get
            Set(value As Boolean)
                m_extendLastCol = value
                FitLastCol()
            End Set
        End Property

        ''' <summary>Appends a row whose tab-separated fields fill the columns in order.</summary>
        Public Sub AddItem(text As String)
            Dim fields() As String = text.Split(ControlChars.Tab)
            Dim row As New ListViewItem(fields(0))
            For i As Integer = 1 To Columns.Count - 1
                row.SubItems.Add(If(i < fields.Length, fields(i), ""))
            Next
            Items.Add(row)
        End Sub

        Default Public Shadows ReadOnly Property Item(row As Integer, col As Integer) As Object
            Get
                If row = 0 Then Return Columns(col).Text
                ' Cells come back as text, with Column.DataType ignored, whereas C1FlexGrid
                ' returns the stored value in the column's type.
                Return Items(row - 1).SubItems(col).Text
            End Get
        End Property

        ''' <summary>The selected row; the first row while none is selected.</summary>
        Public ReadOnly Property RowSel As Integer
            Get
                If SelectedIndices.Count > 0 Then Return SelectedIndices(0) + 1
                Return If(Items.Count > 0, 1, -1)
            End Get
        End Property

        ''' <summary>
        ''' Every item is removed whatever the flags, whereas C1FlexGrid's Clear with UserData
        ''' clears only user data and keeps the rows.
        ''' </summary>
        Public Overloads Sub Clear(flags As ClearFlags)
            Items.Clear()
        End Sub

        Friend Sub SetWidth(column As ColumnHeader, width As Integer)
            m_settingWidth = True
            column.Width = width
            m_settingWidth = False
            FitLastCol()
        End Sub

        Private Sub FitLastCol()
            If Not m_extendLastCol OrElse Columns.Count = 0 OrElse m_settingWidth Then Return
            Dim others As Integer = 0
            For i As Integer = 0 To Columns.Count - 2
                others += Columns(i).Width
            Next
            m_settingWidth = True
            Columns(Columns.Count - 1).Width = Math.Max(ClientSize.Width - others - 4, 40)
            m_settingWidth = False
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(e As ColumnWidthChangedEventArgs)
            MyBase.OnColumnWidthChanged(e)
            If m_settingWidth Then Return
            FitLastCol()
            ' These event args carry no row or column, unlike C1FlexGrid's, which name the resized
            ' column.
            RaiseEvent AfterResizeColumn(Me, New RowColEventArgs)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ColumnCollection
        Private m_grid As C1FlexGrid

        Friend Sub New(grid As C1FlexGrid)
            m_grid = grid
        End Sub

        Public Property Count As Integer
            Get
                Return m_grid.Columns.Count
            End Get
            Set(value As Integer)
                While m_grid.Columns.Count > value
                    m_grid.Columns.RemoveAt(m_grid.Columns.Count - 1)
                End While
                While m_grid.Columns.Count < value
                    m_grid.Columns.Add(New ColumnHeader)
                End While
            End Set
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return New Column With {.Grid = m_grid, .Header = m_grid.Columns(index)}
            End Get
        End Property
    End Class

    ''' <summary>A column: a hidden column keeps its width for when it is shown again.</summary>
    Public Class Column
        Friend Grid As C1FlexGrid
        Friend Header As ColumnHeader

        Private Class State
            Public Visible As Boolean = True
            Public Width As Integer
            Public DataType As Type
        End Class

        Private ReadOnly Property Kept As State
            Get
                If Header.Tag Is Nothing Then Header.Tag = New State With {.Width = Header.Width}
                Return CType(Header.Tag, State)
            End Get
        End Property

        Public Property Caption As String
            Get
                Return Header.Text
            End Get
            Set(value As String)
                Header.Text = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return Header.Name
            End Get
            Set(value As String)
                Header.Name = value
            End Set
        End Property

        Public Property DataType As Type
            Get
                Return Kept.DataType
            End Get
            Set(value As Type)
                Kept.DataType = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Kept.Visible
            End Get
            Set(value As Boolean)
                Kept.Visible = value
                Grid.SetWidth(Header, If(value, Kept.Width, 0))
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return If(Kept.Visible, Header.Width, Kept.Width)
            End Get
            Set(value As Integer)
                Kept.Width = value
                If Kept.Visible Then Grid.SetWidth(Header, value)
            End Set
        End Property
    End Class

    Public Class RowCollection
        Private m_grid As C1FlexGrid

        Friend Sub New(grid As C1FlexGrid)
            m_grid = grid
        End Sub

        ''' <summary>The rows with the fixed header row: 1 leaves the header only.</summary>
        Public Property Count As Integer
            Get
                Return m_grid.Items.Count + 1
            End Get
            Set(value As Integer)
                ' A larger count adds no rows here, whereas C1FlexGrid appends empty ones.
                While m_grid.Items.Count > value - 1
                    m_grid.Items.RemoveAt(m_grid.Items.Count - 1)
                End While
            End Set
        End Property

        ''' <summary>
        ''' Fixed and DefaultSize are only stored: the header stays the one fixed row, and row
        ''' heights don't change.
        ''' </summary>
        Public Property Fixed As Integer = 1
        Public Property DefaultSize As Integer
    End Class

End Namespace
