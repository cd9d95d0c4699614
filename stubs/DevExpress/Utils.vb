' Stand-in for DevExpress.Utils (appearance objects, format settings), written for this project's
' use: only the members src/ uses. An appearance bound to a control applies its colours and font
' to that control when they are set; one without a control raises Changed for its owner.
Imports System.Drawing
Imports System.Windows.Forms

Namespace DevExpress.Utils

    Public Enum FormatType
        None
        Numeric
        DateTime
        Custom
    End Enum

    ''' <summary>A display format: the format string and the kind of value it formats.</summary>
    Public Class FormatInfo
        Private m_FormatString As String = ""
        Private m_FormatType As FormatType = FormatType.None

        Friend Event Changed As EventHandler

        Public Property FormatString() As String
            Get
                Return m_FormatString
            End Get
            Set(ByVal value As String)
                m_FormatString = If(value, "")
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property FormatType() As FormatType
            Get
                Return m_FormatType
            End Get
            Set(ByVal value As FormatType)
                m_FormatType = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    ''' <summary>Which of an appearance's settings are in use.</summary>
    Public Class AppearanceOptions
        Private ReadOnly m_Owner As AppearanceObject
        Private m_UseBackColor As Boolean
        Private m_UseForeColor As Boolean
        Private m_UseFont As Boolean
        Private m_UseBorderColor As Boolean

        Friend Sub New(ByVal owner As AppearanceObject)
            m_Owner = owner
        End Sub

        Public Property UseBackColor() As Boolean
            Get
                Return m_UseBackColor
            End Get
            Set(ByVal value As Boolean)
                m_UseBackColor = value
                m_Owner.Apply()
            End Set
        End Property

        Public Property UseForeColor() As Boolean
            Get
                Return m_UseForeColor
            End Get
            Set(ByVal value As Boolean)
                m_UseForeColor = value
                m_Owner.Apply()
            End Set
        End Property

        Public Property UseFont() As Boolean
            Get
                Return m_UseFont
            End Get
            Set(ByVal value As Boolean)
                m_UseFont = value
                m_Owner.Apply()
            End Set
        End Property

        Public Property UseBorderColor() As Boolean
            Get
                Return m_UseBorderColor
            End Get
            Set(ByVal value As Boolean)
                m_UseBorderColor = value
                m_Owner.Apply()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Colours and font of a control or of a part of one. Setting a value also turns on its Use
    ''' option, as the designer code expects.
    ''' </summary>
    Public Class AppearanceObject
        Private ReadOnly m_Target As Control
        Private ReadOnly m_Options As AppearanceOptions
        Private m_BackColor As Color = Color.Empty
        Private m_ForeColor As Color = Color.Empty
        Private m_BorderColor As Color = Color.Empty
        Private m_Font As Font

        Public Event Changed As EventHandler

        Public Sub New()
            Me.New(Nothing)
        End Sub

        ''' <param name="target">The control whose BackColor, ForeColor and Font follow this
        ''' appearance, or Nothing.</param>
        Public Sub New(ByVal target As Control)
            m_Target = target
            m_Options = New AppearanceOptions(Me)
        End Sub

        Public ReadOnly Property Options() As AppearanceOptions
            Get
                Return m_Options
            End Get
        End Property

        Public Property BackColor() As Color
            Get
                Return m_BackColor
            End Get
            Set(ByVal value As Color)
                m_BackColor = value
                m_Options.UseBackColor = Not value.IsEmpty
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return m_ForeColor
            End Get
            Set(ByVal value As Color)
                m_ForeColor = value
                m_Options.UseForeColor = Not value.IsEmpty
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return m_BorderColor
            End Get
            Set(ByVal value As Color)
                m_BorderColor = value
                m_Options.UseBorderColor = Not value.IsEmpty
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return m_Font
            End Get
            Set(ByVal value As Font)
                m_Font = value
                m_Options.UseFont = value IsNot Nothing
            End Set
        End Property

        Friend Sub Apply()
            If m_Target IsNot Nothing Then
                If m_Options.UseBackColor AndAlso Not m_BackColor.IsEmpty Then m_Target.BackColor = m_BackColor
                If m_Options.UseForeColor AndAlso Not m_ForeColor.IsEmpty Then m_Target.ForeColor = m_ForeColor
                If m_Options.UseFont AndAlso m_Font IsNot Nothing Then m_Target.Font = m_Font
            End If
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Runs work on the thread that owns a control's window. The program touches controls from
    ''' worker threads (it turns CheckForIllegalCrossThreadCalls off); a window made or changed on
    ''' such a thread would never paint, so the controls here hand that work to the window's thread.
    ''' </summary>
    Friend Module UiThread

        ''' <summary>The nearest control, from ctl up through its parents, that has a window.</summary>
        Friend Function WindowOwner(ByVal ctl As Control) As Control
            Dim c As Control = ctl
            While c IsNot Nothing
                If c.IsHandleCreated Then Return c
                c = c.Parent
            End While
            Return Nothing
        End Function

        ''' <summary>True when the caller is not on the thread of the nearest window.</summary>
        Friend Function IsOffThread(ByVal ctl As Control) As Boolean
            Dim owner As Control = WindowOwner(ctl)
            Return owner IsNot Nothing AndAlso owner.InvokeRequired
        End Function

        ''' <summary>
        ''' Runs work at once when already on the right thread (or no window exists yet), else on
        ''' the window's thread: waiting for it when wait is True, posting it otherwise.
        ''' </summary>
        Friend Sub Run(ByVal ctl As Control, ByVal work As MethodInvoker, ByVal wait As Boolean)
            Dim owner As Control = WindowOwner(ctl)
            If owner Is Nothing OrElse Not owner.InvokeRequired Then
                work()
                Return
            End If
            Try
                If wait Then
                    owner.Invoke(work)
                Else
                    owner.BeginInvoke(work)
                End If
            Catch ex As InvalidOperationException
                ' The window went away meanwhile (disposed or closed): nothing is left to show.
            End Try
        End Sub
    End Module

End Namespace
