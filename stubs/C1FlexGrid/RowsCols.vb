' Stand-in for the ComponentOne FlexGrid rows and columns, written for this project's use: only the
' members src/ uses. A row holds its own cell values and images, so rows keep their data when
' fixed rows are put in above them.
Imports System.Collections.Generic
Imports System.Drawing

Namespace C1.Win.C1FlexGrid

    ''' <summary>What rows and columns share: visibility and their own styles.</summary>
    Public MustInherit Class RowCol
        Protected ReadOnly Grid As C1FlexGrid
        Private m_Visible As Boolean = True
        Private m_Style As CellStyle
        Private m_StyleFixed As CellStyle

        Friend Sub New(ByVal grid As C1FlexGrid)
            Me.Grid = grid
        End Sub

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                Grid.RequestPaint()
            End Set
        End Property

        ''' <summary>This row's or column's style for its scrollable cells, made on first use.</summary>
        Public ReadOnly Property StyleNew() As CellStyle
            Get
                If m_Style Is Nothing Then m_Style = New CellStyle(Grid)
                Return m_Style
            End Get
        End Property

        ''' <summary>This row's or column's style for its fixed cells, made on first use.</summary>
        Public ReadOnly Property StyleFixedNew() As CellStyle
            Get
                If m_StyleFixed Is Nothing Then m_StyleFixed = New CellStyle(Grid)
                Return m_StyleFixed
            End Get
        End Property

        Friend ReadOnly Property OwnStyle() As CellStyle
            Get
                Return m_Style
            End Get
        End Property

        Friend ReadOnly Property OwnStyleFixed() As CellStyle
            Get
                Return m_StyleFixed
            End Get
        End Property
    End Class

    Public Class Row
        Inherits RowCol

        Private m_Height As Integer = -1
        ''' <summary>Cell values by column index.</summary>
        Friend ReadOnly Values As New Dictionary(Of Integer, Object)
        ''' <summary>Cell images by column index.</summary>
        Friend ReadOnly Images As New Dictionary(Of Integer, Image)

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid)
        End Sub

        ''' <summary>The height in pixels; a row never given one has the rows' DefaultSize.</summary>
        Public Property HeightDisplay() As Integer
            Get
                If m_Height < 0 Then Return Grid.Rows.DefaultSize
                Return m_Height
            End Get
            Set(ByVal value As Integer)
                m_Height = Math.Max(0, value)
                Grid.RequestPaint()
            End Set
        End Property

        Friend Sub DropColumnsFrom(ByVal count As Integer)
            For Each key As Integer In New List(Of Integer)(Values.Keys)
                If key >= count Then Values.Remove(key)
            Next
            For Each key As Integer In New List(Of Integer)(Images.Keys)
                If key >= count Then Images.Remove(key)
            Next
        End Sub
    End Class

    Public Class Column
        Inherits RowCol

        Private m_Width As Integer = -1
        Private m_TextAlignFixed As TextAlignEnum = TextAlignEnum.GeneralCenter
        Private m_ImageAlign As ImageAlignEnum = ImageAlignEnum.LeftCenter
        Private m_AllowEditing As Boolean = True
        Private m_AllowDragging As Boolean = True
        Private m_AllowResizing As Boolean = True
        Private m_AllowMerging As Boolean
        Private m_AllowSorting As Boolean = True

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid)
        End Sub

        ''' <summary>The width in pixels, or -1 for the columns' DefaultSize.</summary>
        Public Property Width() As Integer
            Get
                Return m_Width
            End Get
            Set(ByVal value As Integer)
                m_Width = value
                Grid.RequestPaint()
            End Set
        End Property

        Friend ReadOnly Property WidthDisplay() As Integer
            Get
                If m_Width < 0 Then Return Grid.Cols.DefaultSize
                Return m_Width
            End Get
        End Property

        ''' <summary>Alignment of the text in this column's fixed cells.</summary>
        Public Property TextAlignFixed() As TextAlignEnum
            Get
                Return m_TextAlignFixed
            End Get
            Set(ByVal value As TextAlignEnum)
                m_TextAlignFixed = value
                Grid.RequestPaint()
            End Set
        End Property

        ''' <summary>Where the images of this column's cells sit.</summary>
        Public Property ImageAlign() As ImageAlignEnum
            Get
                Return m_ImageAlign
            End Get
            Set(ByVal value As ImageAlignEnum)
                m_ImageAlign = value
                Grid.RequestPaint()
            End Set
        End Property

        Public Property AllowEditing() As Boolean
            Get
                Return m_AllowEditing
            End Get
            Set(ByVal value As Boolean)
                m_AllowEditing = value
            End Set
        End Property

        Public Property AllowDragging() As Boolean
            Get
                Return m_AllowDragging
            End Get
            Set(ByVal value As Boolean)
                m_AllowDragging = value
            End Set
        End Property

        Public Property AllowResizing() As Boolean
            Get
                Return m_AllowResizing
            End Get
            Set(ByVal value As Boolean)
                m_AllowResizing = value
            End Set
        End Property

        Public Property AllowMerging() As Boolean
            Get
                Return m_AllowMerging
            End Get
            Set(ByVal value As Boolean)
                m_AllowMerging = value
            End Set
        End Property

        Public Property AllowSorting() As Boolean
            Get
                Return m_AllowSorting
            End Get
            Set(ByVal value As Boolean)
                m_AllowSorting = value
            End Set
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly m_Grid As C1FlexGrid
        Private ReadOnly m_List As New List(Of Row)
        Private m_Fixed As Integer = 1
        Private m_DefaultSize As Integer = 17

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal count As Integer)
            m_Grid = grid
            For i As Integer = 1 To count
                m_List.Add(New Row(grid))
            Next
        End Sub

        Friend ReadOnly Property List() As List(Of Row)
            Get
                Return m_List
            End Get
        End Property

        Public Property Count() As Integer
            Get
                SyncLock m_Grid.SyncRoot
                    Return m_List.Count
                End SyncLock
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException("value")
                SyncLock m_Grid.SyncRoot
                    While m_List.Count > value
                        m_List.RemoveAt(m_List.Count - 1)
                    End While
                    While m_List.Count < value
                        m_List.Add(New Row(m_Grid))
                    End While
                    If m_Fixed > value Then m_Fixed = value
                End SyncLock
                m_Grid.RequestPaint()
            End Set
        End Property

        ''' <summary>
        ''' The number of header rows at the top. On a grid filled from a DataSource the data rows
        ''' stay: header rows are added above them or taken away.
        ''' </summary>
        Public Property Fixed() As Integer
            Get
                Return m_Fixed
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException("value")
                SyncLock m_Grid.SyncRoot
                    If m_Grid.IsBound Then
                        While m_Fixed < value
                            m_List.Insert(m_Fixed, New Row(m_Grid))
                            m_Fixed += 1
                        End While
                        While m_Fixed > value
                            m_List.RemoveAt(m_Fixed - 1)
                            m_Fixed -= 1
                        End While
                        m_Grid.WriteCaptions()
                    Else
                        While m_List.Count < value
                            m_List.Add(New Row(m_Grid))
                        End While
                        m_Fixed = value
                    End If
                End SyncLock
                m_Grid.RequestPaint()
            End Set
        End Property

        ''' <summary>The height of rows never given one.</summary>
        Public Property DefaultSize() As Integer
            Get
                Return m_DefaultSize
            End Get
            Set(ByVal value As Integer)
                m_DefaultSize = Math.Max(0, value)
                m_Grid.RequestPaint()
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                SyncLock m_Grid.SyncRoot
                    If index < 0 OrElse index >= m_List.Count Then Throw New IndexOutOfRangeException("Row index " & index & " is out of range.")
                    Return m_List(index)
                End SyncLock
            End Get
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly m_Grid As C1FlexGrid
        Private ReadOnly m_List As New List(Of Column)
        Private m_Fixed As Integer = 1
        ''' <summary>
        ''' The default column width is fixed at 75 in this stub, and DefaultSize below is Friend
        ''' and read-only, unlike ComponentOne FlexGrid, where Cols.DefaultSize is public and can be
        ''' set.
        ''' </summary>
        Private ReadOnly m_DefaultSize As Integer = 75

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal count As Integer)
            m_Grid = grid
            For i As Integer = 1 To count
                m_List.Add(New Column(grid))
            Next
        End Sub

        Friend ReadOnly Property List() As List(Of Column)
            Get
                Return m_List
            End Get
        End Property

        Public Property Count() As Integer
            Get
                SyncLock m_Grid.SyncRoot
                    Return m_List.Count
                End SyncLock
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException("value")
                SyncLock m_Grid.SyncRoot
                    If value < m_List.Count Then
                        m_List.RemoveRange(value, m_List.Count - value)
                        For Each r As Row In m_Grid.Rows.List
                            r.DropColumnsFrom(value)
                        Next
                    End If
                    While m_List.Count < value
                        m_List.Add(New Column(m_Grid))
                    End While
                    If m_Fixed > value Then m_Fixed = value
                End SyncLock
                m_Grid.RequestPaint()
            End Set
        End Property

        ''' <summary>The number of header columns at the left.</summary>
        Public Property Fixed() As Integer
            Get
                Return m_Fixed
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException("value")
                SyncLock m_Grid.SyncRoot
                    While m_List.Count < value
                        m_List.Add(New Column(m_Grid))
                    End While
                    m_Fixed = value
                End SyncLock
                m_Grid.RequestPaint()
            End Set
        End Property

        ''' <summary>The width of columns never given one.</summary>
        Friend ReadOnly Property DefaultSize() As Integer
            Get
                Return m_DefaultSize
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                SyncLock m_Grid.SyncRoot
                    If index < 0 OrElse index >= m_List.Count Then Throw New IndexOutOfRangeException("Column index " & index & " is out of range.")
                    Return m_List(index)
                End SyncLock
            End Get
        End Property
    End Class

End Namespace
