Imports System.Reflection
Imports System.Threading

''' <summary>
''' Starts the program as its own start does (My.MyApplication with the given arguments) on the
''' tests' UI thread, and lets a test act on its windows as a user does: run code on that thread,
''' wait for a state, find controls by name and answer message boxes.
''' </summary>
Public Class Ui
    Implements IDisposable

    ' Mono's WindowsFormsSynchronizationContext posts to one control made on the first thread that
    ' made a window, so a BackgroundWorker completes only on that thread: every program runs, one
    ' after another, on one UI thread that lives as long as the tests.
    Private Shared ReadOnly Starts As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private ReadOnly m_Ended As New ManualResetEventSlim
    Private m_MainForm As Form

    Shared Sub New()
        Dim uiThread As New Thread(Sub()
                                       For Each start As Action In Starts.GetConsumingEnumerable()
                                           start()
                                       Next
                                   End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
    End Sub

    Public Sub New(ByVal ParamArray args As String())
        Starts.Add(Sub()
                       Try
                           Call New DataTransfer.My.MyApplication().Run(args)
                       Catch ex As Exception
                           Console.WriteLine("program ended with " & ex.ToString())
                       Finally
                           m_Ended.Set()
                       End Try
                   End Sub)
        Dim deadline As Date = Now.AddSeconds(60)
        While m_MainForm Is Nothing AndAlso Now < deadline
            Thread.Sleep(100)
            Try
                If Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).IsHandleCreated Then m_MainForm = Application.OpenForms(0)
            Catch ex As InvalidOperationException
            End Try
        End While
        If m_MainForm Is Nothing Then Throw New TimeoutException("the program showed no window")
        ' The handle comes before Load; a call through the message loop returns once Load has run.
        Run(Function() m_MainForm.Visible)
    End Sub

    Public ReadOnly Property MainForm() As Form
        Get
            Return m_MainForm
        End Get
    End Property

    Public ReadOnly Property Ended() As Boolean
        Get
            Return m_Ended.IsSet
        End Get
    End Property

    Public Function Run(Of T)(ByVal work As Func(Of T)) As T
        Return CType(m_MainForm.Invoke(work), T)
    End Function

    Public Sub Run(ByVal work As Action)
        m_MainForm.Invoke(work)
    End Sub

    ''' <summary>Polls the condition on the UI thread until it holds; False when time runs out.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        While Now < deadline
            If Ended Then Return False
            If Run(condition) Then Return True
            Thread.Sleep(200)
        End While
        Return False
    End Function

    Public Function Find(Of T As Control)(ByVal name As String) As T
        Return Run(Function() CType(m_MainForm.Controls.Find(name, True).FirstOrDefault(), T))
    End Function

    ''' <summary>Clicks a button of the wizard (btnBack, btnNext, btnCancel, btnFinish).</summary>
    Public Sub Click(ByVal buttonName As String)
        Dim button As Button = Find(Of Button)(buttonName)
        Run(Sub() button.PerformClick())
    End Sub

    ''' <summary>
    ''' Waits for a message box, presses its button with the given text, and returns the message it
    ''' showed once the box has closed. The click goes through BeginInvoke, as the box's own loop
    ''' runs on the UI thread; waiting for the close keeps the next action out of that loop.
    ''' </summary>
    Public Function Answer(ByVal buttonText As String, Optional ByVal seconds As Integer = 60) As String
        Dim message As String = Nothing
        Dim box As Form = Nothing
        Dim found As Boolean = WaitFor(Function()
                                           For Each f As Form In Application.OpenForms
                                               If f.GetType().Name = "MessageBoxForm" Then
                                                   message = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                                   Dim button As Button = f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = buttonText)
                                                   f.BeginInvoke(New Action(AddressOf button.PerformClick))
                                                   box = f
                                                   Return True
                                               End If
                                           Next
                                           Return False
                                       End Function, seconds)
        If Not found Then Throw New TimeoutException("no message box to answer " & buttonText)
        Dim deadline As Date = Now.AddSeconds(seconds)
        While Not box.IsDisposed AndAlso box.Visible AndAlso Now < deadline
            Thread.Sleep(50)
        End While
        Return message
    End Function

    ''' <summary>Closes the main window as a user does, answering Yes if it asks.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Ended Then Return
        Try
            m_MainForm.BeginInvoke(New Action(AddressOf m_MainForm.Close))
            Answer("Yes", 5)
        Catch ex As Exception
        End Try
        m_Ended.Wait(10000)
    End Sub

End Class
