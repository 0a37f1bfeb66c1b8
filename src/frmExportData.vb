' Part of a Windows Forms form that holds shared state for data export: query and reader fields,
' account and branch settings, endpoint URLs and one error flag per export target. Dispose
' releases the designer container, and the constructor builds the controls.
Imports System.Data.OleDb

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form's dispose run even if disposing the components
        ' throws.
        Try
            ' Components are released only on an explicit Dispose call, not during finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    Dim mStrsql As String
    Dim mdr As OleDbDataReader
    Dim mResError, mError As Boolean
    ''' <summary>
    ''' Day, abbreviated month name and four-digit year, joined by hyphens.
    ''' </summary>
    Dim DateFormat As String = "dd-MMM-yyyy"
    Public Const BufferSize As Integer = 16384
    Public mDeveloperID As String
    Public mPassword As String
    Public mLaptopSettings As Object = ""
    Public mScmFromItMst As Object = ""
    Public mStkID As String
    Public mAuth As String
    Public mBranchName As String
    Public mSaleScmByPer As String
    Public mTradename As String = "" ' mTradename or admin branch db
    Public mAdminDbName As String = ""
    Public mCentralSaleUnit As String = ""
    Public mStockLessPer As Integer = 0
    Public murl As String = ""
    ''' <summary>
    ''' The trailing backslash lets a file name be appended directly.
    ''' </summary>
    Public MedSmartDir As String = Application.StartupPath & "\ErrLog\MedSmartJson\"

    Dim mWNAccessToken As String = ""
    Dim mUrlAiocd As String
    Dim mUrlZomedsItem As String
    Dim mUrlZomedsCust As String
    Dim mUrlZomedsDueList As String
    Dim mUrlRetailio As String
    Dim mUrlPHR As String

    Dim mUrlMEDIB As String
    Dim mUrlWantedNote As String
    Dim mUrlPROMPT As String

    ''' <summary>
    ''' Each flag starts False, so a target counts as error-free until code sets it.
    ''' </summary>
    Dim isErrAIOCD As Boolean = False
    Dim isErrZomed As Boolean = False

    Dim isErrOG As Boolean = False
    Dim isErrRetailio As Boolean = False

    Dim isErrMedib As Boolean = False
    Dim isErrWN As Boolean = False
    Dim isErrPHR As Boolean = False
    Dim isErrMedSmart As Boolean = False
    Dim isErrPrompt As Boolean = False
    Dim isErrMedley As Boolean = False
    Dim isErrKEI As Boolean = False

    Dim mOutStandingNo As Integer
    Dim mInstitutionRate As Integer = 0
    Dim mTradeRate As Integer = 0
    Dim mDistributorRate As Integer = 0
    Dim mPartnerCode As Integer = 0

    ''' <summary>
    ''' InitializeComponent creates the controls, so it must run before code touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
