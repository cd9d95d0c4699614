' Stand-in for DevExpress.XtraEditors.Repository (the Properties object of each editor), written for
' this project's use: only the members src/ uses. Each one passes its settings on to the Windows
' Forms control behind the editor.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Mask

    Public Class MaskProperties
        Private m_EditMask As String = ""

        Friend Event Changed As EventHandler

        ''' <summary>The date or number pattern the editor shows while editing.</summary>
        Public Property EditMask() As String
            Get
                Return m_EditMask
            End Get
            Set(ByVal value As String)
                m_EditMask = If(value, "")
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>Settings shared by every editor: its appearance.</summary>
    Public Class RepositoryItem
        Implements ISupportInitialize

        Private ReadOnly m_Appearance As AppearanceObject

        Friend Sub New(ByVal owner As Control)
            m_Appearance = New AppearanceObject(owner)
        End Sub

        Public ReadOnly Property Appearance() As AppearanceObject
            Get
                Return m_Appearance
            End Get
        End Property

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, so each setting reaches the Windows Forms
        ''' control at once, whereas DevExpress repository items hold back updates between the two
        ''' calls.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Private ReadOnly m_Owner As TextBox

        Friend Sub New(ByVal owner As TextBox)
            MyBase.New(owner)
            m_Owner = owner
        End Sub

        Public Property MaxLength() As Integer
            Get
                ' After 0 is set, this reads back 32767 in this stub, where DevExpress returns the
                ' 0 it was given.
                Return m_Owner.MaxLength
            End Get
            Set(ByVal value As Integer)
                ' 0 means no limit of its own: the Windows Forms default then applies.
                m_Owner.MaxLength = If(value <= 0, 32767, value)
            End Set
        End Property

        Public Property PasswordChar() As Char
            Get
                Return m_Owner.PasswordChar
            End Get
            Set(ByVal value As Char)
                m_Owner.PasswordChar = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItem

        Private ReadOnly m_Owner As ComboBox
        Private ReadOnly m_Items As ComboBoxItemCollection
        Private ReadOnly m_Buttons As New EditorButtonCollection
        Private ReadOnly m_AppearanceDropDown As New AppearanceObject
        Private m_TextEditStyle As TextEditStyles = TextEditStyles.Standard

        Friend Sub New(ByVal owner As ComboBox)
            MyBase.New(owner)
            m_Owner = owner
            m_Items = New ComboBoxItemCollection(owner)
        End Sub

        Public ReadOnly Property Items() As ComboBoxItemCollection
            Get
                Return m_Items
            End Get
        End Property

        Public ReadOnly Property Buttons() As EditorButtonCollection
            Get
                Return m_Buttons
            End Get
        End Property

        Public ReadOnly Property AppearanceDropDown() As AppearanceObject
            Get
                Return m_AppearanceDropDown
            End Get
        End Property

        Public Property Sorted() As Boolean
            Get
                Return m_Owner.Sorted
            End Get
            Set(ByVal value As Boolean)
                UiThread.Run(m_Owner, Sub() m_Owner.Sorted = value, True)
            End Set
        End Property

        ''' <summary>DisableTextEditor lets the user only pick from the list.</summary>
        Public Property TextEditStyle() As TextEditStyles
            Get
                Return m_TextEditStyle
            End Get
            Set(ByVal value As TextEditStyles)
                m_TextEditStyle = value
                ' DisableTextEditor and HideTextEditor both give a list-only combo box in this
                ' stub, while DevExpress hides the text box altogether for HideTextEditor.
                Dim style As ComboBoxStyle = If(value = TextEditStyles.Standard, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
                UiThread.Run(m_Owner, Sub() m_Owner.DropDownStyle = style, True)
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private ReadOnly m_Owner As CheckBox

        Friend Sub New(ByVal owner As CheckBox)
            MyBase.New(owner)
            m_Owner = owner
        End Sub

        Public Property Caption() As String
            Get
                Return m_Owner.Text
            End Get
            Set(ByVal value As String)
                m_Owner.Text = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Private ReadOnly m_Owner As PictureBox
        Private m_BorderStyle As BorderStyles = BorderStyles.Default

        Friend Sub New(ByVal owner As PictureBox)
            MyBase.New(owner)
            m_Owner = owner
        End Sub

        Public Property BorderStyle() As BorderStyles
            Get
                Return m_BorderStyle
            End Get
            Set(ByVal value As BorderStyles)
                m_BorderStyle = value
                ' Simple, Flat, Style3D and Default all give the same single-line frame in this
                ' stub, unlike DevExpress, which draws these styles differently.
                m_Owner.BorderStyle = If(value = BorderStyles.NoBorder, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property
    End Class

    ''' <summary>Settings of the time part of a date editor's drop-down.</summary>
    Public Class RepositoryItemTimeEdit
        Inherits RepositoryItem

        Private ReadOnly m_Buttons As New EditorButtonCollection

        Friend Sub New(ByVal owner As Control)
            MyBase.New(Nothing)
        End Sub

        Public ReadOnly Property Buttons() As EditorButtonCollection
            Get
                Return m_Buttons
            End Get
        End Property
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItem

        Private ReadOnly m_DisplayFormat As New FormatInfo
        Private ReadOnly m_Mask As New DevExpress.XtraEditors.Mask.MaskProperties
        Private ReadOnly m_Buttons As New EditorButtonCollection
        Private ReadOnly m_VistaTimeProperties As RepositoryItemTimeEdit

        ''' <summary>Raised when the display format or the mask changes.</summary>
        Friend Event FormatChanged As EventHandler

        Friend Sub New(ByVal owner As Control)
            MyBase.New(owner)
            m_VistaTimeProperties = New RepositoryItemTimeEdit(owner)
            AddHandler m_DisplayFormat.Changed, AddressOf OnFormatChanged
            AddHandler m_Mask.Changed, AddressOf OnFormatChanged
        End Sub

        Private Sub OnFormatChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent FormatChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property DisplayFormat() As FormatInfo
            Get
                Return m_DisplayFormat
            End Get
        End Property

        Public ReadOnly Property Mask() As DevExpress.XtraEditors.Mask.MaskProperties
            Get
                Return m_Mask
            End Get
        End Property

        Public ReadOnly Property Buttons() As EditorButtonCollection
            Get
                Return m_Buttons
            End Get
        End Property

        Public ReadOnly Property VistaTimeProperties() As RepositoryItemTimeEdit
            Get
                Return m_VistaTimeProperties
            End Get
        End Property

        ''' <summary>The pattern dates are written with: the edit mask, else the display format.</summary>
        Friend ReadOnly Property DatePattern() As String
            Get
                If m_Mask.EditMask <> "" Then Return m_Mask.EditMask
                If m_DisplayFormat.FormatString <> "" Then Return m_DisplayFormat.FormatString
                Return "d"
            End Get
        End Property
    End Class

End Namespace
