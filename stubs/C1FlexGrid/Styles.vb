' Stand-in for the ComponentOne FlexGrid cell styles, written for this project's use: only the
' members src/ uses. A style sets only what was given to it; unset values come from the style
' beneath it when a cell is painted.
Imports System.Drawing

Namespace C1.Win.C1FlexGrid

    Public Class CellBorder
        Private ReadOnly m_Owner As CellStyle
        Private m_Style As BorderStyleEnum
        Private m_Color As Color
        Friend HasStyle As Boolean
        Friend HasColor As Boolean

        Friend Sub New(ByVal owner As CellStyle)
            m_Owner = owner
        End Sub

        Public Property Style() As BorderStyleEnum
            Get
                Return m_Style
            End Get
            Set(ByVal value As BorderStyleEnum)
                m_Style = value
                HasStyle = True
                m_Owner.NotifyChanged()
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
                HasColor = True
                m_Owner.NotifyChanged()
            End Set
        End Property
    End Class

    Public Class CellStyle
        Private ReadOnly m_Grid As C1FlexGrid
        Private ReadOnly m_Border As CellBorder
        Private m_BackColor As Color = Color.Empty
        Private m_ForeColor As Color = Color.Empty
        Private m_Font As Font

        Friend Sub New(ByVal grid As C1FlexGrid)
            m_Grid = grid
            m_Border = New CellBorder(Me)
        End Sub

        Public Property BackColor() As Color
            Get
                Return m_BackColor
            End Get
            Set(ByVal value As Color)
                m_BackColor = value
                NotifyChanged()
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return m_ForeColor
            End Get
            Set(ByVal value As Color)
                m_ForeColor = value
                NotifyChanged()
            End Set
        End Property

        ''' <summary>The font, or Nothing for the grid's font.</summary>
        Public Property Font() As Font
            Get
                Return m_Font
            End Get
            Set(ByVal value As Font)
                m_Font = value
                NotifyChanged()
            End Set
        End Property

        Public ReadOnly Property Border() As CellBorder
            Get
                Return m_Border
            End Get
        End Property

        Friend Sub NotifyChanged()
            m_Grid.RequestPaint()
        End Sub
    End Class

    ''' <summary>The grid's built-in styles.</summary>
    Public Class CellStyleCollection
        Private ReadOnly m_Normal As CellStyle
        Private ReadOnly m_Fixed As CellStyle
        Private ReadOnly m_EmptyArea As CellStyle
        Private ReadOnly m_Focus As CellStyle

        Friend Sub New(ByVal grid As C1FlexGrid)
            m_Normal = New CellStyle(grid)
            m_Normal.BackColor = SystemColors.Window
            m_Normal.ForeColor = SystemColors.WindowText
            m_Normal.Border.Style = BorderStyleEnum.Flat
            m_Normal.Border.Color = SystemColors.ControlDark

            m_Fixed = New CellStyle(grid)
            m_Fixed.BackColor = SystemColors.Control
            m_Fixed.ForeColor = SystemColors.ControlText
            m_Fixed.Border.Style = BorderStyleEnum.Flat
            m_Fixed.Border.Color = SystemColors.ControlDark

            m_EmptyArea = New CellStyle(grid)
            m_EmptyArea.BackColor = SystemColors.AppWorkspace
            m_EmptyArea.Border.Style = BorderStyleEnum.Flat
            m_EmptyArea.Border.Color = SystemColors.ControlDark

            m_Focus = New CellStyle(grid)
        End Sub

        ''' <summary>Scrollable cells.</summary>
        Public ReadOnly Property Normal() As CellStyle
            Get
                Return m_Normal
            End Get
        End Property

        ''' <summary>Cells in fixed rows and columns.</summary>
        Public ReadOnly Property Fixed() As CellStyle
            Get
                Return m_Fixed
            End Get
        End Property

        ''' <summary>The part of the control below and right of the last cell.</summary>
        Public ReadOnly Property EmptyArea() As CellStyle
            Get
                Return m_EmptyArea
            End Get
        End Property

        ''' <summary>The current cell while the grid has the focus.</summary>
        Public ReadOnly Property Focus() As CellStyle
            Get
                Return m_Focus
            End Get
        End Property
    End Class

End Namespace
