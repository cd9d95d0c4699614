' Declares the state of a DevExpress form that works with SQL Server through SqlClient. It holds
' the designer controls, SQL connection and command fields, background workers and threads for
' long-running work, and Boolean flags for separate migration steps. Field initializers run when
' an instance is created, before the constructor builds the designer controls. Dispose releases
' the component container, then hands off to the base form.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.SqlServer.Management.Smo
Imports DataTransfer.DBOpration
Imports System.Threading.Thread

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureEdit2 As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblFinish As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents logo As System.Windows.Forms.PictureBox
    Friend WithEvents TmtNext As System.Windows.Forms.Timer
    Friend WithEvents chkVal As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents txtNewDB As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TmtName As System.Windows.Forms.Timer
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents PartialMigraion As DevExpress.XtraWizard.WizardPage
    Friend WithEvents lblCaution As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCap As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DtTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents dtFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl

    Private SQLConn As SqlConnection
    Private SQLComm As SqlCommand

    ''' <summary>
    ''' These combo boxes are created with the instance, so they are never Nothing, even before the
    ''' designer controls exist.
    ''' </summary>
    Private m_cbServer As DevExpress.XtraEditors.ComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit
    Private m_cbDatabase As DevExpress.XtraEditors.ComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit
    Private m_DefaultServer As String = ""
    ''' <summary>
    ''' Screen size is read once, when the form instance is created, so later display changes do not
    ''' update these values.
    ''' </summary>
    Private m_Height As Integer = My.Computer.Screen.Bounds.Height
    Private m_Width As Integer = My.Computer.Screen.Bounds.Width
    ''' <summary>
    ''' WithEvents lets methods attach to each worker's events through Handles clauses.
    ''' </summary>
    Private WithEvents bgwFindServer As New System.ComponentModel.BackgroundWorker
    Private WithEvents bgwFindDatabase As New System.ComponentModel.BackgroundWorker
    Private WithEvents bgwGenrateList As New System.ComponentModel.BackgroundWorker
    Private WithEvents Timer1 As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Being Shared, these two connections are stored once for the type, so every frmTransfer
    ''' instance sees the same objects.
    ''' </summary>
    Private Shared FR5Conn As SqlConnection
    Private Shared FR6Conn As SqlConnection
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' VB array bounds are inclusive, so this gives ten slots, ds(0) through ds(9), each Nothing
    ''' until assigned.
    ''' </summary>
    Dim ds(9) As DataSet
    Dim dr1 As SqlDataReader
    Dim IsMultiLocation As Boolean = False
    Dim CompanyName As String = ""
    Dim HOLocation As String = "0001"

    Dim I As Long
    Public gblImageId As Integer = 0
    Public ProcCount As Integer = 0
    Public ProcRow As Integer = 1
    ''' <summary>
    ''' Code running on this thread, or on threadGenerateList below, must not touch form controls directly; the
    ''' controls belong to the UI thread.
    ''' </summary>
    Public threadTransfer As Threading.Thread

    Public threadGenerateList As Threading.Thread
    Dim SaleOrderSuccess As Boolean = False
    Dim SaleOrderRowAffected As Integer = 0
    Dim M1Migrate As Boolean = False
    Dim M2Migrate As Boolean = False
    Dim M3Migrate As Boolean = False

    Dim T1Migrate As Boolean = False
    Dim T2Migrate As Boolean = False
    Dim ShowNext As Boolean = False
    Dim isEroor As Boolean = False
    Dim StartTime As String = ""

    Dim m_FR5Server As String = ""
    Dim m_FR6Server As String = ""
    Dim m_FR5Data As String = ""
    Dim bFinish As Boolean = False
    ''' <summary>
    ''' This flag starts True, unlike the other progress flags, which start False.
    ''' </summary>
    Dim blnError As Boolean = True
    Dim AutoThread As Boolean = False
    Dim strAcc As String = ""

    Dim UserNumber As String = "00000"

    Private errType As Integer = 0

    Private ht As New Hashtable

    ''' <summary>
    ''' Field initializers above, including the combo boxes, background workers and Timer1, have
    ''' already run by the time InitializeComponent executes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False when the call comes from a finalizer, so the component container is
        ' released only on an explicit Dispose, and the Nothing check covers a container that was
        ' never created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs in both cases, so the form's own resources are released even when
        ' disposing is False.
        MyBase.Dispose(disposing)
    End Sub

End Class
