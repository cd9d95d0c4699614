' Stand-in for DevExpress.XtraEditors.Controls (editor buttons, border and text-edit styles, combo
' items), written for this project's use: only the members src/ uses.
Imports System.Collections.Generic
Imports System.Windows.Forms

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Glyph
        Combo
        DropDown
        Ellipsis
    End Enum

    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
        Flat
        Style3D
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
        HideTextEditor
    End Enum

    ''' <summary>A button shown inside an editor, such as the drop-down arrow of a combo box.</summary>
    Public Class EditorButton
        Private ReadOnly m_Kind As ButtonPredefines

        Public Sub New()
            Me.New(ButtonPredefines.Ellipsis)
        End Sub

        Public Sub New(ByVal kind As ButtonPredefines)
            m_Kind = kind
        End Sub

        ''' <summary>
        ''' Kind can only be given through the constructor in this stub, while the DevExpress
        ''' EditorButton also lets it be set afterwards.
        ''' </summary>
        Public ReadOnly Property Kind() As ButtonPredefines
            Get
                Return m_Kind
            End Get
        End Property
    End Class

    Public Class EditorButtonCollection
        Private ReadOnly m_List As New List(Of EditorButton)

        Public Sub AddRange(ByVal buttons As EditorButton())
            m_List.AddRange(buttons)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As EditorButton
            Get
                Return m_List(index)
            End Get
        End Property
    End Class

    ''' <summary>The items of a ComboBoxEdit: the list of its Windows Forms combo box.</summary>
    Public Class ComboBoxItemCollection
        Private ReadOnly m_Owner As ComboBox

        Friend Sub New(ByVal owner As ComboBox)
            m_Owner = owner
        End Sub

        Public Function Add(ByVal item As Object) As Integer
            Dim index As Integer
            DevExpress.Utils.UiThread.Run(m_Owner, Sub() index = m_Owner.Items.Add(item), True)
            Return index
        End Function

        Public Sub Clear()
            DevExpress.Utils.UiThread.Run(m_Owner, Sub() m_Owner.Items.Clear(), True)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Owner.Items.Count
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return m_Owner.Items(index)
            End Get
            Set(ByVal value As Object)
                DevExpress.Utils.UiThread.Run(m_Owner, Sub() m_Owner.Items(index) = value, True)
            End Set
        End Property
    End Class

End Namespace
