Imports System.Reflection
Imports System.Threading

''' <summary>
''' Starts the program as its own start does (My.MyApplication with the given arguments) on the UI
''' thread the tests share, and lets a test act on its windows as a user does: run code on that
''' thread, wait for a state, find controls by name and answer message boxes.
''' </summary>
Public Class Ui
    Implements IDisposable

    ''' <summary>
    ''' Every program runs on this one thread, one after another: Mono's
    ''' WindowsFormsSynchronizationContext posts (BackgroundWorker completions) to a control made by
    ''' the first thread that uses it, so that thread must outlive every program.
    ''' </summary>
    Private Shared ReadOnly s_Programs As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private Shared ReadOnly s_Thread As Thread = StartThread()

    Private ReadOnly m_Ended As New ManualResetEvent(False)
    Private m_MainForm As Form

    Private Shared Function StartThread() As Thread
        Dim t As New Thread(Sub()
                                For Each program As Action In s_Programs.GetConsumingEnumerable()
                                    program()
                                Next
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Return t
    End Function

    Public Sub New(ByVal ParamArray args As String())
        s_Programs.Add(Sub()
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
    End Sub

    Public ReadOnly Property MainForm() As Form
        Get
            Return m_MainForm
        End Get
    End Property

    Public ReadOnly Property Ended() As Boolean
        Get
            Return m_Ended.WaitOne(0)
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
    ''' showed. The click goes through BeginInvoke, as the box's own loop runs on the UI thread.
    ''' </summary>
    Public Function Answer(ByVal buttonText As String, Optional ByVal seconds As Integer = 60) As String
        Dim message As String = Nothing
        Dim found As Boolean = WaitFor(Function()
                                           For Each f As Form In Application.OpenForms
                                               If f.GetType().Name = "MessageBoxForm" Then
                                                   message = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                                   Dim button As Button = f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = buttonText)
                                                   f.BeginInvoke(New Action(AddressOf button.PerformClick))
                                                   Return True
                                               End If
                                           Next
                                           Return False
                                       End Function, seconds)
        If Not found Then Throw New TimeoutException("no message box to answer " & buttonText)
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
        m_Ended.WaitOne(10000)
    End Sub

End Class
