' Stand-in for DevExpress.XtraWizard (the wizard control and its pages), written for this project's
' use: only the members src/ uses. Pages are child panels and one is shown at a time under a
' header with its Text and description. The command buttons are child buttons named btnBack,
' btnNext, btnFinish and btnCancel. Pages and flags may be changed from worker threads: the view
' then catches up on the wizard's own thread.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils

Namespace DevExpress.XtraWizard

    Public Enum WizardStyle
        WizardStandard
        WizardAero
    End Enum

    Public Class WizardCommandButtonClickEventArgs
        Inherits EventArgs

        Private ReadOnly m_Page As BaseWizardPage
        Private m_Handled As Boolean

        Public Sub New(ByVal page As BaseWizardPage)
            m_Page = page
        End Sub

        ''' <summary>The page that was showing when the button was clicked.</summary>
        Public ReadOnly Property Page() As BaseWizardPage
            Get
                Return m_Page
            End Get
        End Property

        ''' <summary>Set True to stay on the page.</summary>
        Public Property Handled() As Boolean
            Get
                Return m_Handled
            End Get
            Set(ByVal value As Boolean)
                m_Handled = value
            End Set
        End Property
    End Class

    Public Delegate Sub WizardCommandButtonClickEventHandler(ByVal sender As Object, ByVal e As WizardCommandButtonClickEventArgs)

    ''' <summary>
    ''' A page of the wizard. Visible says whether Next and Back stop at the page; whether it is on
    ''' screen is up to the wizard.
    ''' </summary>
    Public Class BaseWizardPage
        Inherits Panel

        Private m_AllowNext As Boolean = True
        Private m_AllowBack As Boolean = True
        Private m_Visible As Boolean = True
        Friend Owner As WizardControl

        Public Property AllowNext() As Boolean
            Get
                Return m_AllowNext
            End Get
            Set(ByVal value As Boolean)
                If m_AllowNext = value Then Return
                m_AllowNext = value
                NotifyOwner()
            End Set
        End Property

        Public Property AllowBack() As Boolean
            Get
                Return m_AllowBack
            End Get
            Set(ByVal value As Boolean)
                If m_AllowBack = value Then Return
                m_AllowBack = value
                NotifyOwner()
            End Set
        End Property

        ''' <summary>False takes the page out of the Next/Back order.</summary>
        Public Shadows Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                If m_Visible = value Then Return
                m_Visible = value
                NotifyOwner()
            End Set
        End Property

        ''' <summary>The second header line.</summary>
        Friend Overridable ReadOnly Property HeaderDescription() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>Puts the page on or off the screen (wizard's thread only).</summary>
        Friend Sub SetShown(ByVal value As Boolean)
            MyBase.Visible = value
        End Sub

        Friend Sub NotifyOwner()
            If Owner IsNot Nothing Then Owner.RequestSync()
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            NotifyOwner()
        End Sub
    End Class

    Public Class WizardPage
        Inherits BaseWizardPage

        Private m_DescriptionText As String = ""

        Public Property DescriptionText() As String
            Get
                Return m_DescriptionText
            End Get
            Set(ByVal value As String)
                m_DescriptionText = If(value, "")
                NotifyOwner()
            End Set
        End Property

        Friend Overrides ReadOnly Property HeaderDescription() As String
            Get
                Return m_DescriptionText
            End Get
        End Property
    End Class

    Public Class WelcomeWizardPage
        Inherits BaseWizardPage

        Private m_IntroductionText As String = ""

        Public Property IntroductionText() As String
            Get
                Return m_IntroductionText
            End Get
            Set(ByVal value As String)
                m_IntroductionText = If(value, "")
                NotifyOwner()
            End Set
        End Property

        Friend Overrides ReadOnly Property HeaderDescription() As String
            Get
                Return m_IntroductionText
            End Get
        End Property
    End Class

    ''' <summary>The last page: Next becomes Finish on it.</summary>
    Public Class CompletionWizardPage
        Inherits BaseWizardPage
    End Class

    Public Class WizardAppearanceCollection
        Private ReadOnly m_AeroWizardTitle As New AppearanceObject
        Private ReadOnly m_ExteriorPage As New AppearanceObject

        ''' <summary>The title strip at the top (Aero style).</summary>
        Public ReadOnly Property AeroWizardTitle() As AppearanceObject
            Get
                Return m_AeroWizardTitle
            End Get
        End Property

        ''' <summary>The welcome and completion pages.</summary>
        Public ReadOnly Property ExteriorPage() As AppearanceObject
            Get
                Return m_ExteriorPage
            End Get
        End Property
    End Class

    Public Class WizardPageCollection
        Private ReadOnly m_Owner As WizardControl
        Private ReadOnly m_List As New List(Of BaseWizardPage)

        Friend Sub New(ByVal owner As WizardControl)
            m_Owner = owner
        End Sub

        Public Sub Add(ByVal page As BaseWizardPage)
            SyncLock m_List
                m_List.Add(page)
            End SyncLock
            m_Owner.PageAdded(page)
        End Sub

        Public Sub AddRange(ByVal pages As BaseWizardPage())
            For Each page As BaseWizardPage In pages
                Add(page)
            Next
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                SyncLock m_List
                    Return m_List.Count
                End SyncLock
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As BaseWizardPage
            Get
                SyncLock m_List
                    Return m_List(index)
                End SyncLock
            End Get
        End Property

        Public Function IndexOf(ByVal page As BaseWizardPage) As Integer
            SyncLock m_List
                Return m_List.IndexOf(page)
            End SyncLock
        End Function
    End Class

    ''' <summary>
    ''' The wizard: a title strip, a header with the page's Text and description, the page area and
    ''' a command strip with Next (Finish on the completion page) and Cancel. Back is the arrow at
    ''' the top left in Aero style and a button beside Next otherwise.
    ''' </summary>
    Public Class WizardControl
        Inherits Control
        Implements ISupportInitialize

        Private Const TitleHeight As Integer = 40
        Private Const HeaderHeight As Integer = 57
        Private Const CommandHeight As Integer = 66
        Private Const SideMargin As Integer = 30
        Private Const ButtonWidth As Integer = 75
        Private Const ButtonHeight As Integer = 24
        Private Const ButtonGap As Integer = 8

        Private ReadOnly m_Pages As WizardPageCollection
        Private ReadOnly m_Appearance As New WizardAppearanceCollection
        Private ReadOnly m_LookAndFeel As UserLookAndFeel
        Private ReadOnly m_Back As New Button
        Private ReadOnly m_Next As New Button
        Private ReadOnly m_Finish As New Button
        Private ReadOnly m_Cancel As New Button
        Private ReadOnly m_TitleFont As Font
        Private m_WizardStyle As WizardStyle = WizardStyle.WizardStandard
        Private m_SelectedIndex As Integer = -1
        Private m_InInit As Boolean
        Private m_SyncPending As Integer

        Public Event NextClick As WizardCommandButtonClickEventHandler
        Public Event CancelClick As CancelEventHandler
        Public Event FinishClick As CancelEventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            m_Pages = New WizardPageCollection(Me)
            m_LookAndFeel = New UserLookAndFeel(Me)
            m_TitleFont = New Font("Tahoma", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
            BackColor = Color.White
            AddHandler m_Appearance.AeroWizardTitle.Changed, AddressOf OnAppearanceChanged
            AddHandler m_Appearance.ExteriorPage.Changed, AddressOf OnAppearanceChanged

            SetUpButton(m_Back, "btnBack", "< Back")
            SetUpButton(m_Next, "btnNext", "Next >")
            SetUpButton(m_Finish, "btnFinish", "Finish")
            SetUpButton(m_Cancel, "btnCancel", "Cancel")
            m_Finish.Visible = False
            AddHandler m_Back.Click, AddressOf OnBackButtonClick
            AddHandler m_Next.Click, AddressOf OnNextButtonClick
            AddHandler m_Finish.Click, AddressOf OnFinishButtonClick
            AddHandler m_Cancel.Click, AddressOf OnCancelButtonClick
        End Sub

        Private Sub SetUpButton(ByVal b As Button, ByVal name As String, ByVal text As String)
            b.Name = name
            b.Text = text
            b.Size = New Size(ButtonWidth, ButtonHeight)
            b.BackColor = SystemColors.Control
            b.UseVisualStyleBackColor = True
            Me.Controls.Add(b)
        End Sub

#Region " Properties "

        Public ReadOnly Property Appearance() As WizardAppearanceCollection
            Get
                Return m_Appearance
            End Get
        End Property

        Public ReadOnly Property LookAndFeel() As UserLookAndFeel
            Get
                Return m_LookAndFeel
            End Get
        End Property

        Public ReadOnly Property Pages() As WizardPageCollection
            Get
                Return m_Pages
            End Get
        End Property

        Public Property WizardStyle() As WizardStyle
            Get
                Return m_WizardStyle
            End Get
            Set(ByVal value As WizardStyle)
                m_WizardStyle = value
                PerformLayout()
                Invalidate()
            End Set
        End Property

        ''' <summary>The page on screen. Setting it shows that page, even one taken out of the
        ''' Next/Back order.</summary>
        Public Property SelectedPage() As BaseWizardPage
            Get
                Dim index As Integer = m_SelectedIndex
                If index < 0 OrElse index >= m_Pages.Count Then Return Nothing
                Return m_Pages(index)
            End Get
            Set(ByVal value As BaseWizardPage)
                Dim index As Integer = m_Pages.IndexOf(value)
                If index < 0 Then Throw New ArgumentException("The page is not in this wizard's Pages.")
                m_SelectedIndex = index
                RequestSync()
            End Set
        End Property

        ''' <summary>The index in Pages of the page on screen.</summary>
        Public Property SelectedPageIndex() As Integer
            Get
                Return m_SelectedIndex
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= m_Pages.Count Then Return
                m_SelectedIndex = value
                RequestSync()
            End Set
        End Property

#End Region

#Region " Pages and the view "

        Friend Sub PageAdded(ByVal page As BaseWizardPage)
            page.Owner = Me
            If Not Me.Controls.Contains(page) Then Me.Controls.Add(page)
            If m_SelectedIndex < 0 Then m_SelectedIndex = 0
            RequestSync()
        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim page As BaseWizardPage = TryCast(e.Control, BaseWizardPage)
            If page Is Nothing Then Return
            ' Pages go to the back so that the wizard's own controls and those added to it
            ' directly (a logo, a caption) stay on top.
            page.Owner = Me
            page.SendToBack()
            page.Bounds = PageBounds()
            page.SetShown(page Is SelectedPage)
        End Sub

        ''' <summary>Brings the view up to date, at once on the wizard's thread, else posted there.</summary>
        Friend Sub RequestSync()
            If m_InInit Then Return
            If UiThread.IsOffThread(Me) Then
                If Interlocked.Exchange(m_SyncPending, 1) = 0 Then UiThread.Run(Me, AddressOf PendingSync, False)
            Else
                SyncView()
            End If
        End Sub

        Private Sub PendingSync()
            Interlocked.Exchange(m_SyncPending, 0)
            SyncView()
        End Sub

        Private Sub SyncView()
            Dim current As BaseWizardPage = SelectedPage
            For i As Integer = 0 To m_Pages.Count - 1
                Dim page As BaseWizardPage = m_Pages(i)
                If page Is current AndAlso IsExterior(page) AndAlso m_Appearance.ExteriorPage.Options.UseBackColor Then
                    page.BackColor = m_Appearance.ExteriorPage.BackColor
                End If
                page.SetShown(page Is current)
            Next
            UpdateButtons()
            Invalidate()
        End Sub

        Private Shared Function IsExterior(ByVal page As BaseWizardPage) As Boolean
            Return TypeOf page Is WelcomeWizardPage OrElse TypeOf page Is CompletionWizardPage
        End Function

        Private Sub UpdateButtons()
            Dim current As BaseWizardPage = SelectedPage
            If current Is Nothing Then
                m_Back.Enabled = False
                m_Next.Enabled = False
                m_Finish.Enabled = False
                Return
            End If
            Dim last As Boolean = TypeOf current Is CompletionWizardPage
            m_Next.Visible = Not last
            m_Finish.Visible = last
            m_Next.Enabled = current.AllowNext AndAlso NextIndex(m_SelectedIndex) >= 0
            m_Finish.Enabled = current.AllowNext
            m_Back.Enabled = current.AllowBack AndAlso PreviousIndex(m_SelectedIndex) >= 0
        End Sub

        ''' <summary>The next page after index that takes part in Next/Back, or -1.</summary>
        Private Function NextIndex(ByVal index As Integer) As Integer
            For i As Integer = index + 1 To m_Pages.Count - 1
                If m_Pages(i).Visible Then Return i
            Next
            Return -1
        End Function

        Private Function PreviousIndex(ByVal index As Integer) As Integer
            For i As Integer = Math.Min(index, m_Pages.Count) - 1 To 0 Step -1
                If m_Pages(i).Visible Then Return i
            Next
            Return -1
        End Function

        Private Function PageBounds() As Rectangle
            Dim top As Integer = TitleHeight + HeaderHeight
            Return New Rectangle(SideMargin, top, Math.Max(0, Width - 2 * SideMargin), Math.Max(0, Height - top - CommandHeight))
        End Function

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Dim area As Rectangle = PageBounds()
            For i As Integer = 0 To m_Pages.Count - 1
                m_Pages(i).Bounds = area
            Next
            Dim top As Integer = area.Bottom + 30
            m_Cancel.Location = New Point(Width - SideMargin - ButtonWidth, top)
            m_Next.Location = New Point(m_Cancel.Left - ButtonGap - ButtonWidth, top)
            m_Finish.Location = m_Next.Location
            If m_WizardStyle = WizardStyle.WizardAero Then
                m_Back.Text = "<"
                m_Back.Bounds = New Rectangle(4, 6, 30, 28)
            Else
                m_Back.Text = "< Back"
                m_Back.Bounds = New Rectangle(m_Next.Left - ButtonGap - ButtonWidth, top, ButtonWidth, ButtonHeight)
            End If
        End Sub

        Private Sub OnAppearanceChanged(ByVal sender As Object, ByVal e As EventArgs)
            RequestSync()
        End Sub

#End Region

#Region " Painting "

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim area As Rectangle = PageBounds()
            Dim current As BaseWizardPage = SelectedPage

            g.Clear(BackColor)
            Dim titleColor As Color = BackColor
            If m_Appearance.AeroWizardTitle.Options.UseBackColor Then titleColor = m_Appearance.AeroWizardTitle.BackColor
            Using b As New SolidBrush(titleColor)
                g.FillRectangle(b, 0, 0, Width, TitleHeight)
            End Using
            If current IsNot Nothing AndAlso IsExterior(current) AndAlso m_Appearance.ExteriorPage.Options.UseBackColor Then
                Using b As New SolidBrush(m_Appearance.ExteriorPage.BackColor)
                    g.FillRectangle(b, 0, TitleHeight, Width, area.Bottom - TitleHeight)
                End Using
            End If
            If Text <> "" Then
                TextRenderer.DrawText(g, Text, Font, New Point(40, 12), ForeColor, TextFormatFlags.NoPrefix)
            End If

            If current IsNot Nothing Then
                TextRenderer.DrawText(g, current.Text, m_TitleFont, New Rectangle(SideMargin, TitleHeight + 2, Math.Max(0, Width - 2 * SideMargin), 24), Color.FromArgb(0, 51, 153), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
                TextRenderer.DrawText(g, current.HeaderDescription, Font, New Rectangle(SideMargin + 10, TitleHeight + 28, Math.Max(0, Width - 2 * SideMargin - 10), HeaderHeight - 28), ForeColor, TextFormatFlags.Left Or TextFormatFlags.Top Or TextFormatFlags.WordBreak Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
            End If

            Using b As New SolidBrush(Color.FromArgb(240, 240, 240))
                g.FillRectangle(b, 0, area.Bottom, Width, Height - area.Bottom)
            End Using
            Using p As New Pen(Color.FromArgb(223, 223, 223))
                g.DrawLine(p, 0, area.Bottom, Width, area.Bottom)
            End Using
            MyBase.OnPaint(e)
        End Sub

#End Region

#Region " Buttons "

        Private Sub OnNextButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim page As BaseWizardPage = SelectedPage
            If page Is Nothing Then Return
            Dim args As New WizardCommandButtonClickEventArgs(page)
            RaiseEvent NextClick(Me, args)
            If args.Handled Then Return
            ' A handler that moved the wizard itself has had its way.
            If SelectedPage IsNot page Then Return
            Dim index As Integer = NextIndex(m_SelectedIndex)
            If index < 0 Then Return
            m_SelectedIndex = index
            RequestSync()
        End Sub

        Private Sub OnBackButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim index As Integer = PreviousIndex(m_SelectedIndex)
            If index < 0 Then Return
            m_SelectedIndex = index
            RequestSync()
        End Sub

        Private Sub OnFinishButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent FinishClick(Me, New CancelEventArgs)
        End Sub

        Private Sub OnCancelButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CancelClick(Me, New CancelEventArgs)
        End Sub

#End Region

#Region " ISupportInitialize "

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_InInit = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_InInit = False
            RequestSync()
        End Sub

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_TitleFont.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
