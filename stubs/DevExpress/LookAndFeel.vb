' Stand-in for DevExpress.LookAndFeel and DevExpress.Skins, written for this project's use: only the
' members src/ uses. Skins are not drawn; the skin name and the switches are kept, and a forced
' look-and-feel change repaints the open forms.
Imports System.Windows.Forms

Namespace DevExpress.LookAndFeel

    ''' <summary>The look-and-feel settings of one control.</summary>
    Public Class UserLookAndFeel
        Private ReadOnly m_Owner As Control
        Private m_SkinName As String = ""
        Private m_UseDefaultLookAndFeel As Boolean = True

        Public Sub New(ByVal owner As Control)
            m_Owner = owner
        End Sub

        Public Property SkinName() As String
            Get
                Return m_SkinName
            End Get
            Set(ByVal value As String)
                m_SkinName = If(value, "")
                If m_Owner IsNot Nothing Then m_Owner.Invalidate()
            End Set
        End Property

        Public Property UseDefaultLookAndFeel() As Boolean
            Get
                Return m_UseDefaultLookAndFeel
            End Get
            Set(ByVal value As Boolean)
                m_UseDefaultLookAndFeel = value
                If m_Owner IsNot Nothing Then m_Owner.Invalidate()
            End Set
        End Property
    End Class

    Public NotInheritable Class LookAndFeelHelper
        Private Sub New()
        End Sub

        ''' <summary>Makes every open form repaint with the current look and feel.</summary>
        Public Shared Sub ForceDefaultLookAndFeelChanged()
            For Each f As Form In Application.OpenForms
                f.Invalidate(True)
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.Skins

    Public NotInheritable Class SkinManager
        Private Shared s_AllowFormSkins As Boolean

        Private Sub New()
        End Sub

        ''' <summary>Turns on skinned form frames for forms shown from now on.</summary>
        Public Shared Sub EnableFormSkins()
            s_AllowFormSkins = True
        End Sub

        Public Shared ReadOnly Property AllowFormSkins() As Boolean
            Get
                Return s_AllowFormSkins
            End Get
        End Property
    End Class

End Namespace
