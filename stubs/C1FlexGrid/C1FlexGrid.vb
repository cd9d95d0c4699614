' Stand-in for the ComponentOne FlexGrid for WinForms (C1.Win.C1FlexGrid.C1FlexGrid), written for
' this project's use: only the members src/ uses. An owner-drawn control that shows cell text and
' images, unbound or filled from a DataTable. The program sets cells from worker threads: cell and
' layout changes are kept under a lock and the repaint is posted to the control's own thread.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>Guards rows, columns and cell data; held while painting.</summary>
        Friend ReadOnly SyncRoot As New Object
        Private ReadOnly m_Styles As CellStyleCollection
        Private ReadOnly m_Rows As RowCollection
        Private ReadOnly m_Cols As ColumnCollection
        Private m_DataSource As Object
        Private m_Captions As String()
        Private m_Redraw As Boolean = True
        Private m_InInit As Boolean
        Private m_PaintPending As Integer
        Private m_AutoResize As Boolean = True
        Private m_ExtendLastCol As Boolean
        Private m_ScrollBars As System.Windows.Forms.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Private m_KeyActionEnter As KeyActionEnum = KeyActionEnum.MoveDown
        Private m_AllowMerging As AllowMergingEnum = AllowMergingEnum.None
        Private m_AllowDragging As AllowDraggingEnum = AllowDraggingEnum.Columns
        Private m_BorderStyle As Util.BaseControls.BorderStyleEnum = Util.BaseControls.BorderStyleEnum.Fixed3D
        Private m_SelectionMode As SelectionModeEnum = SelectionModeEnum.Default
        Private m_HighLight As HighLightEnum = HighLightEnum.Always
        Private m_ColumnInfo As String = ""
        Private m_StyleInfo As String = ""
        Private m_CursorRow As Integer = -1
        Private m_CursorCol As Integer = -1

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            m_Styles = New CellStyleCollection(Me)
            m_Rows = New RowCollection(Me, 50)
            m_Cols = New ColumnCollection(Me, 10)
        End Sub

#Region " Cells "

        ''' <summary>The value of a cell; Nothing for a cell never set.</summary>
        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                SyncLock SyncRoot
                    CheckCell(row, col)
                    Dim value As Object = Nothing
                    m_Rows.List(row).Values.TryGetValue(col, value)
                    Return value
                End SyncLock
            End Get
            Set(ByVal value As Object)
                SyncLock SyncRoot
                    CheckCell(row, col)
                    If value Is Nothing Then
                        m_Rows.List(row).Values.Remove(col)
                    Else
                        m_Rows.List(row).Values(col) = value
                    End If
                End SyncLock
                RequestPaint()
            End Set
        End Property

        ''' <summary>Shows an image in a cell (Nothing removes it).</summary>
        Public Sub SetCellImage(ByVal row As Integer, ByVal col As Integer, ByVal newImage As Image)
            SyncLock SyncRoot
                CheckCell(row, col)
                If newImage Is Nothing Then
                    m_Rows.List(row).Images.Remove(col)
                Else
                    m_Rows.List(row).Images(col) = newImage
                End If
            End SyncLock
            RequestPaint()
        End Sub

        ''' <summary>The image a cell shows, or Nothing.</summary>
        Public Function GetCellImage(ByVal row As Integer, ByVal col As Integer) As Image
            SyncLock SyncRoot
                CheckCell(row, col)
                Dim cellImage As Image = Nothing
                m_Rows.List(row).Images.TryGetValue(col, cellImage)
                Return cellImage
            End SyncLock
        End Function

        ''' <summary>Empties every cell of values and images; rows, columns and styles stay.</summary>
        Public Sub Clear()
            SyncLock SyncRoot
                For Each r As Row In m_Rows.List
                    r.Values.Clear()
                    r.Images.Clear()
                Next
            End SyncLock
            RequestPaint()
        End Sub

        Private Sub CheckCell(ByVal row As Integer, ByVal col As Integer)
            If row < 0 OrElse row >= m_Rows.List.Count Then Throw New IndexOutOfRangeException("Row index " & row & " is out of range.")
            If col < 0 OrElse col >= m_Cols.List.Count Then Throw New IndexOutOfRangeException("Column index " & col & " is out of range.")
        End Sub

#End Region

#Region " Data source "

        ''' <summary>
        ''' Nothing or a DataTable (or DataView). A table gives one column per table column after
        ''' the fixed columns and one row per table row after the fixed rows, with its values
        ''' copied; the last fixed row gets the column names. Nothing again leaves only the fixed rows.
        ''' </summary>
        Public Property DataSource() As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As Object)
                Dim table As DataTable = Nothing
                ' The real grid also binds to other sources, such as lists and data sets, and
                ' follows later changes in the table; this stub accepts only a DataTable or
                ' DataView, throws for anything else, and copies the values once, so later edits
                ' on either side are not seen by the other.
                If TypeOf value Is DataTable Then
                    table = CType(value, DataTable)
                ElseIf TypeOf value Is DataView Then
                    table = CType(value, DataView).ToTable()
                ElseIf value IsNot Nothing Then
                    Throw New ArgumentException("DataSource must be a DataTable or a DataView.")
                End If
                SyncLock SyncRoot
                    Dim wasBound As Boolean = IsBound
                    m_DataSource = value
                    If table Is Nothing Then
                        m_Captions = Nothing
                        If wasBound Then m_Rows.Count = m_Rows.Fixed
                    Else
                        Bind(table)
                    End If
                End SyncLock
                RequestPaint()
            End Set
        End Property

        Friend ReadOnly Property IsBound() As Boolean
            Get
                Return m_DataSource IsNot Nothing
            End Get
        End Property

        Private Sub Bind(ByVal table As DataTable)
            Dim fixedCols As Integer = m_Cols.Fixed
            m_Cols.Count = fixedCols + table.Columns.Count
            Dim fixedRows As Integer = m_Rows.Fixed
            m_Rows.List.RemoveRange(fixedRows, m_Rows.List.Count - fixedRows)
            For Each dr As DataRow In table.Rows
                If dr.RowState = DataRowState.Deleted Then Continue For
                Dim r As New Row(Me)
                For c As Integer = 0 To table.Columns.Count - 1
                    r.Values(fixedCols + c) = dr(c)
                Next
                m_Rows.List.Add(r)
            Next
            ReDim m_Captions(table.Columns.Count - 1)
            For c As Integer = 0 To table.Columns.Count - 1
                m_Captions(c) = table.Columns(c).Caption
            Next
            WriteCaptions()
            If m_AutoResize Then SizeColumnsToContent(fixedCols)
        End Sub

        ''' <summary>Puts the bound table's column names into the last fixed row.</summary>
        Friend Sub WriteCaptions()
            If m_Captions Is Nothing OrElse m_Rows.Fixed = 0 Then Return
            Dim header As Row = m_Rows.List(m_Rows.Fixed - 1)
            For c As Integer = 0 To m_Captions.Length - 1
                header.Values(m_Cols.Fixed + c) = m_Captions(c)
            Next
        End Sub

        Private Sub SizeColumnsToContent(ByVal firstCol As Integer)
            For c As Integer = firstCol To m_Cols.List.Count - 1
                Dim widest As Integer = 0
                For r As Integer = 0 To m_Rows.List.Count - 1
                    Dim value As Object = Nothing
                    If m_Rows.List(r).Values.TryGetValue(c, value) Then
                        widest = Math.Max(widest, TextRenderer.MeasureText(CellText(value), CellFont(r, c)).Width)
                    End If
                Next
                m_Cols.List(c).Width = widest + 6
            Next
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property Rows() As RowCollection
            Get
                Return m_Rows
            End Get
        End Property

        Public ReadOnly Property Cols() As ColumnCollection
            Get
                Return m_Cols
            End Get
        End Property

        Public ReadOnly Property Styles() As CellStyleCollection
            Get
                Return m_Styles
            End Get
        End Property

        ''' <summary>False holds back repainting until it is set True again.</summary>
        Public Property Redraw() As Boolean
            Get
                Return m_Redraw
            End Get
            Set(ByVal value As Boolean)
                m_Redraw = value
                If value Then RequestPaint()
            End Set
        End Property

        ''' <summary>True sizes the columns to their contents when a DataSource is set.</summary>
        Public Property AutoResize() As Boolean
            Get
                Return m_AutoResize
            End Get
            Set(ByVal value As Boolean)
                m_AutoResize = value
            End Set
        End Property

        ''' <summary>True widens the last visible column to the right edge.</summary>
        Public Property ExtendLastCol() As Boolean
            Get
                Return m_ExtendLastCol
            End Get
            Set(ByVal value As Boolean)
                m_ExtendLastCol = value
                RequestPaint()
            End Set
        End Property

        ''' <summary>
        ''' The value is only stored: this stub has no scroll bars and always draws from the first
        ''' row and column, while the real grid shows scroll bars as this property asks and scrolls
        ''' its cells.
        ''' </summary>
        Public Property ScrollBars() As System.Windows.Forms.ScrollBars
            Get
                Return m_ScrollBars
            End Get
            Set(ByVal value As System.Windows.Forms.ScrollBars)
                m_ScrollBars = value
            End Set
        End Property

        Public Property KeyActionEnter() As KeyActionEnum
            Get
                Return m_KeyActionEnter
            End Get
            Set(ByVal value As KeyActionEnum)
                ' Only stored: this stub has no keyboard handling, so Enter does not move the
                ' cursor as it does in the real grid.
                m_KeyActionEnter = value
            End Set
        End Property

        Public Property AllowMerging() As AllowMergingEnum
            Get
                Return m_AllowMerging
            End Get
            Set(ByVal value As AllowMergingEnum)
                ' Only stored: this stub never merges cells when painting, unlike the real grid.
                m_AllowMerging = value
            End Set
        End Property

        Public Property AllowDragging() As AllowDraggingEnum
            Get
                Return m_AllowDragging
            End Get
            Set(ByVal value As AllowDraggingEnum)
                ' Only stored: this stub has no dragging of columns or rows, unlike the real grid.
                m_AllowDragging = value
            End Set
        End Property

        ''' <summary>The frame around the grid.</summary>
        Public Property BorderStyle() As Util.BaseControls.BorderStyleEnum
            Get
                Return m_BorderStyle
            End Get
            Set(ByVal value As Util.BaseControls.BorderStyleEnum)
                m_BorderStyle = value
                RequestPaint()
            End Set
        End Property

        Public Property SelectionMode() As SelectionModeEnum
            Get
                Return m_SelectionMode
            End Get
            Set(ByVal value As SelectionModeEnum)
                ' Only stored: this stub keeps no selection range; a click only sets the current
                ' cell.
                m_SelectionMode = value
            End Set
        End Property

        Public Property HighLight() As HighLightEnum
            Get
                Return m_HighLight
            End Get
            Set(ByVal value As HighLightEnum)
                ' The value is stored and the grid is repainted, but painting never reads it, so
                ' it has no visible effect here, unlike the real grid where it controls when the
                ' selection is highlighted.
                m_HighLight = value
                RequestPaint()
            End Set
        End Property

        ''' <summary>The designer's saved column layout; kept as given.</summary>
        Public Property ColumnInfo() As String
            Get
                Return m_ColumnInfo
            End Get
            Set(ByVal value As String)
                ' The string is never parsed: this stub's columns keep their layout whatever is
                ' set here, while the real grid rebuilds its column layout from this string.
                m_ColumnInfo = If(value, "")
            End Set
        End Property

        ''' <summary>The designer's saved styles; kept as given.</summary>
        Public Property StyleInfo() As String
            Get
                Return m_StyleInfo
            End Get
            Set(ByVal value As String)
                ' The string is never parsed: this stub's styles stay as they are, while the real
                ' grid applies the styles written in this string.
                m_StyleInfo = If(value, "")
            End Set
        End Property

#End Region

#Region " Threads "

        ''' <summary>Asks for a repaint; from another thread the request is posted to the grid's own.</summary>
        Friend Sub RequestPaint()
            If Not m_Redraw OrElse m_InInit OrElse Not IsHandleCreated Then Return
            ' The real grid, like any WinForms control, does not marshal calls made from other
            ' threads; this stub posts the repaint to the grid's own thread instead.
            If InvokeRequired Then
                If Interlocked.Exchange(m_PaintPending, 1) = 0 Then
                    Try
                        BeginInvoke(New MethodInvoker(AddressOf PendingPaint))
                    Catch ex As InvalidOperationException
                        ' The window is going away: nothing to paint.
                        Interlocked.Exchange(m_PaintPending, 0)
                    End Try
                End If
            Else
                Invalidate()
            End If
        End Sub

        Private Sub PendingPaint()
            Interlocked.Exchange(m_PaintPending, 0)
            Invalidate()
        End Sub

        ''' <summary>The nearest control, from the grid up, that has a window.</summary>
        Private Function WindowOwner() As Control
            Dim c As Control = Me
            While c IsNot Nothing
                If c.IsHandleCreated Then Return c
                c = c.Parent
            End While
            Return Nothing
        End Function

        ' Showing, hiding, moving and sizing from a worker thread are done on the window's thread,
        ' so that no window of the grid is made on a thread that does not run its messages.
        Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
            Dim owner As Control = WindowOwner()
            ' Unlike the real grid, this stub moves the call to the window's own thread when it is
            ' made from another thread.
            If owner IsNot Nothing AndAlso owner.InvokeRequired Then
                Try
                    owner.Invoke(New MethodInvoker(Sub() SetVisibleCore(value)))
                Catch ex As InvalidOperationException
                End Try
            Else
                MyBase.SetVisibleCore(value)
            End If
        End Sub

        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
            Dim owner As Control = WindowOwner()
            If owner IsNot Nothing AndAlso owner.InvokeRequired Then
                Try
                    owner.Invoke(New MethodInvoker(Sub() SetBoundsCore(x, y, width, height, specified)))
                Catch ex As InvalidOperationException
                End Try
            Else
                MyBase.SetBoundsCore(x, y, width, height, specified)
            End If
        End Sub

#End Region

#Region " Painting "

        Private Function FrameWidth() As Integer
            Select Case m_BorderStyle
                Case Util.BaseControls.BorderStyleEnum.None
                    Return 0
                Case Util.BaseControls.BorderStyleEnum.Fixed3D
                    Return 2
                Case Else
                    Return 1
            End Select
        End Function

        ''' <summary>The visible rows as {index, top, height} and columns as {index, left, width}.</summary>
        Private Sub Geometry(ByVal inner As Rectangle, ByVal rowsOut As List(Of Integer()), ByVal colsOut As List(Of Integer()))
            Dim y As Integer = inner.Top
            For r As Integer = 0 To m_Rows.List.Count - 1
                If y >= inner.Bottom Then Exit For
                Dim row As Row = m_Rows.List(r)
                If Not row.Visible OrElse row.HeightDisplay <= 0 Then Continue For
                rowsOut.Add(New Integer() {r, y, row.HeightDisplay})
                y += row.HeightDisplay
            Next
            Dim x As Integer = inner.Left
            For c As Integer = 0 To m_Cols.List.Count - 1
                If x >= inner.Right Then Exit For
                Dim col As Column = m_Cols.List(c)
                If Not col.Visible OrElse col.WidthDisplay <= 0 Then Continue For
                colsOut.Add(New Integer() {c, x, col.WidthDisplay})
                x += col.WidthDisplay
            Next
            If m_ExtendLastCol AndAlso colsOut.Count > 0 Then
                ' Only a last column that really is the last visible one is widened.
                Dim last As Integer() = colsOut(colsOut.Count - 1)
                Dim anyLater As Boolean = False
                For c As Integer = last(0) + 1 To m_Cols.List.Count - 1
                    If m_Cols.List(c).Visible AndAlso m_Cols.List(c).WidthDisplay > 0 Then anyLater = True
                Next
                If Not anyLater AndAlso last(1) + last(2) < inner.Right Then last(2) = inner.Right - last(1)
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            SyncLock SyncRoot
                Dim fw As Integer = FrameWidth()
                Dim inner As New Rectangle(fw, fw, Math.Max(0, Width - 2 * fw), Math.Max(0, Height - 2 * fw))
                Using b As New SolidBrush(ColorOr(m_Styles.EmptyArea.BackColor, SystemColors.AppWorkspace))
                    g.FillRectangle(b, ClientRectangle)
                End Using

                Dim rowsGeo As New List(Of Integer())
                Dim colsGeo As New List(Of Integer())
                Geometry(inner, rowsGeo, colsGeo)
                Dim state As Drawing2D.GraphicsState = g.Save()
                g.SetClip(inner)
                For Each rg As Integer() In rowsGeo
                    For Each cg As Integer() In colsGeo
                        DrawCell(g, rg(0), cg(0), New Rectangle(cg(1), rg(1), cg(2), rg(2)))
                    Next
                Next
                g.Restore(state)
            End SyncLock

            Select Case m_BorderStyle
                Case Util.BaseControls.BorderStyleEnum.FixedSingle
                    ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
                Case Util.BaseControls.BorderStyleEnum.Fixed3D
                    ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken)
                Case Util.BaseControls.BorderStyleEnum.Light3D
                    ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.SunkenOuter)
            End Select
            MyBase.OnPaint(e)
        End Sub

        Private Function IsFixedCell(ByVal r As Integer, ByVal c As Integer) As Boolean
            Return r < m_Rows.Fixed OrElse c < m_Cols.Fixed
        End Function

        ''' <summary>
        ''' The styles that apply to a cell, lowest first: the grid's Normal or Fixed style, the
        ''' column's, the row's, for a fixed cell the column's and row's fixed styles, and Focus for
        ''' the current cell.
        ''' </summary>
        Private Function CellLayers(ByVal r As Integer, ByVal c As Integer) As List(Of CellStyle)
            Dim row As Row = m_Rows.List(r)
            Dim col As Column = m_Cols.List(c)
            Dim isFixed As Boolean = IsFixedCell(r, c)
            Dim layers As New List(Of CellStyle)
            layers.Add(If(isFixed, m_Styles.Fixed, m_Styles.Normal))
            layers.Add(col.OwnStyle)
            layers.Add(row.OwnStyle)
            If isFixed Then
                layers.Add(col.OwnStyleFixed)
                layers.Add(row.OwnStyleFixed)
            ElseIf Focused AndAlso r = m_CursorRow AndAlso c = m_CursorCol Then
                layers.Add(m_Styles.Focus)
            End If
            layers.RemoveAll(Function(s) s Is Nothing)
            Return layers
        End Function

        Private Function CellFont(ByVal r As Integer, ByVal c As Integer) As Font
            Dim f As Font = Font
            For Each s As CellStyle In CellLayers(r, c)
                If s.Font IsNot Nothing Then f = s.Font
            Next
            Return f
        End Function

        Private Shared Function CellText(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString
        End Function

        Private Shared Function ColorOr(ByVal c As Color, ByVal fallback As Color) As Color
            Return If(c.IsEmpty, fallback, c)
        End Function

        Private Sub DrawCell(ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal rect As Rectangle)
            Dim row As Row = m_Rows.List(r)
            Dim col As Column = m_Cols.List(c)
            Dim back As Color = Color.Empty
            Dim fore As Color = Color.Empty
            Dim f As Font = Font
            Dim lineStyle As BorderStyleEnum = BorderStyleEnum.None
            Dim lineColor As Color = SystemColors.ControlDark
            For Each s As CellStyle In CellLayers(r, c)
                If Not s.BackColor.IsEmpty Then back = s.BackColor
                If Not s.ForeColor.IsEmpty Then fore = s.ForeColor
                If s.Font IsNot Nothing Then f = s.Font
                If s.Border.HasStyle Then lineStyle = s.Border.Style
                If s.Border.HasColor Then lineColor = s.Border.Color
            Next
            Using b As New SolidBrush(ColorOr(back, SystemColors.Window))
                g.FillRectangle(b, rect)
            End Using

            Dim state As Drawing2D.GraphicsState = g.Save()
            g.IntersectClip(rect)
            Dim img As Image = Nothing
            If row.Images.TryGetValue(c, img) Then
                Dim size As Size = img.Size
                Dim place As Integer = col.ImageAlign
                Dim x As Integer = AlignedStart(rect.Left + 2, rect.Width - 4, size.Width, place \ 3)
                Dim y As Integer = AlignedStart(rect.Top, rect.Height, size.Height, place Mod 3)
                g.DrawImage(img, New Rectangle(x, y, size.Width, size.Height))
            End If

            Dim value As Object = Nothing
            row.Values.TryGetValue(c, value)
            Dim text As String = CellText(value)
            If text <> "" Then
                ' Scrollable cells here are always drawn GeneralCenter, because this stub ignores
                ' the column's TextAlign, which the real grid uses for those cells.
                Dim align As Integer = If(IsFixedCell(r, c), col.TextAlignFixed, TextAlignEnum.GeneralCenter)
                Dim horizontal As Integer = align \ 3
                If horizontal = 3 Then horizontal = If(IsNumber(value), 2, 0)
                Dim flags As TextFormatFlags = TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis
                Select Case horizontal
                    Case 0 : flags = flags Or TextFormatFlags.Left
                    Case 1 : flags = flags Or TextFormatFlags.HorizontalCenter
                    Case Else : flags = flags Or TextFormatFlags.Right
                End Select
                Select Case align Mod 3
                    Case 0 : flags = flags Or TextFormatFlags.Top
                    Case 1 : flags = flags Or TextFormatFlags.VerticalCenter
                    Case Else : flags = flags Or TextFormatFlags.Bottom
                End Select
                Dim textRect As New Rectangle(rect.Left + 2, rect.Top, Math.Max(0, rect.Width - 4), rect.Height)
                TextRenderer.DrawText(g, text, f, textRect, ColorOr(fore, SystemColors.WindowText), flags)
            End If
            g.Restore(state)

            If lineStyle <> BorderStyleEnum.None Then
                Using p As New Pen(lineColor)
                    g.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                    g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                End Using
            End If
        End Sub

        ''' <summary>The start of an item of the given size in a span: part 0 start, 1 middle, 2 end.</summary>
        Private Shared Function AlignedStart(ByVal start As Integer, ByVal span As Integer, ByVal size As Integer, ByVal part As Integer) As Integer
            Select Case part
                Case 0 : Return start
                Case 1 : Return start + (span - size) \ 2
                Case Else : Return start + span - size
            End Select
        End Function

        Private Shared Function IsNumber(ByVal value As Object) As Boolean
            Return TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse TypeOf value Is Byte _
                OrElse TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal
        End Function

#End Region

#Region " Mouse and focus "

        ' A click makes the cell under the mouse the current cell (shown with Styles.Focus).
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If CanFocus Then Focus()
            SyncLock SyncRoot
                Dim fw As Integer = FrameWidth()
                Dim inner As New Rectangle(fw, fw, Math.Max(0, Width - 2 * fw), Math.Max(0, Height - 2 * fw))
                Dim rowsGeo As New List(Of Integer())
                Dim colsGeo As New List(Of Integer())
                Geometry(inner, rowsGeo, colsGeo)
                For Each rg As Integer() In rowsGeo
                    If e.Y < rg(1) OrElse e.Y >= rg(1) + rg(2) Then Continue For
                    For Each cg As Integer() In colsGeo
                        If e.X < cg(1) OrElse e.X >= cg(1) + cg(2) Then Continue For
                        If Not IsFixedCell(rg(0), cg(0)) Then
                            m_CursorRow = rg(0)
                            m_CursorCol = cg(0)
                        End If
                    Next
                Next
            End SyncLock
            Invalidate()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            Invalidate()
        End Sub

#End Region

#Region " ISupportInitialize "

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_InInit = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_InInit = False
            RequestPaint()
        End Sub

#End Region

    End Class

End Namespace
