' Declares the controls and per-instance state for a Windows Forms window that gathers import
' settings. The settings cover server login, financial year, executable path, date ranges, and
' which account and inventory voucher kinds to include. The constructor builds the controls
' through InitializeComponent. Dispose releases the component container before handing teardown to
' the base Form. The helper objects and flags declared as plain fields are created once per form
' instance and keep their values for as long as that form lives.
Imports VB = Microsoft.VisualBasic
Imports DEN21
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls' events through Handles clauses.
    ''' Reassigning one of these fields moves those handlers to the new control object.
    ''' </summary>
    Friend WithEvents SkipItemOPBal As System.Windows.Forms.CheckBox
    Friend WithEvents SkipACOPBal As System.Windows.Forms.CheckBox
    Friend WithEvents AccVouBrows As System.Windows.Forms.Button
    Friend WithEvents txtDataACCVCH As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents VPayment As System.Windows.Forms.CheckBox
    Friend WithEvents CmdSaveAccVoucher As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdSelectFeature As System.Windows.Forms.CheckBox
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckPurchaseAccRtn As System.Windows.Forms.CheckBox
    Friend WithEvents CheckSaleAccRtn As System.Windows.Forms.CheckBox
    Friend WithEvents CheckPurcAcc As System.Windows.Forms.CheckBox
    Friend WithEvents CheckSaleAcc As System.Windows.Forms.CheckBox
    Friend WithEvents VACrNote As System.Windows.Forms.CheckBox
    Friend WithEvents VADrNote As System.Windows.Forms.CheckBox
    Friend WithEvents VContra As System.Windows.Forms.CheckBox
    Friend WithEvents VJournal As System.Windows.Forms.CheckBox
    Friend WithEvents VReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox22 As System.Windows.Forms.CheckBox
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents txtStartDate As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtEndDate As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox25 As System.Windows.Forms.CheckBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtDataInvVCH As System.Windows.Forms.TextBox
    Friend WithEvents InvVouBrows As System.Windows.Forms.Button
    Friend WithEvents CmdSaveInvVoucher As System.Windows.Forms.Button
    Friend WithEvents CheckSaleInv As System.Windows.Forms.CheckBox
    Friend WithEvents CheckPurcInv As System.Windows.Forms.CheckBox
    Friend WithEvents CheckSaleRtnInv As System.Windows.Forms.CheckBox
    Friend WithEvents CheckPurcRtnInv As System.Windows.Forms.CheckBox
    Friend WithEvents txtStartDateInv As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtEndDateInv As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents SkipDiscount As System.Windows.Forms.CheckBox
    Friend WithEvents VatEnable As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Instance field initializers run before the constructor body, so these helper objects already
    ''' exist when InitializeComponent runs. A fresh set is created for every form instance.
    ''' </summary>
    Dim C_MC As New MasterConfig
    Dim InValMSG As String
    Dim C_EQ As New ExecuteQuery
    Dim C_MS As New MasterService
    Dim C_NMS As New NewMasterService
    Dim C_Addon As New ExternalVoucherUDT
    Dim LastMasterCreated As Long
    ''' <summary>
    ''' Both flags start False for each new form, so nothing is carried over between openings of the
    ''' window.
    ''' </summary>
    Dim M_Quit As Boolean = False
    Dim M_DirectQuit As Boolean = False
    ''' <summary>
    ''' A Date field that has never been assigned holds Date.MinValue (1 January of year 1), not
    ''' Nothing.
    ''' </summary>
    Dim VchStartDate As Date
    Dim VchEndDate As Date
    ''' <summary>
    ''' With no As clause these fields are typed Object and hold Nothing until something is
    ''' assigned.
    ''' </summary>
    Dim TDATE
    Dim TDATE2
    ''' <summary>
    ''' FreeFile runs once, when the form is constructed. It only reports the lowest file number not
    ''' open at that moment; it neither opens nor reserves that number.
    ''' </summary>
    Dim fileNumber2 As Integer = FreeFile()
    Dim CTN_Name As String
    Dim CTN_Name2 As String
    Dim CTN_Name3 As String
    Dim CTN_Name4 As String
    Dim CTN_Series As String
    Dim CTN_Name99 As String
    ''' <summary>
    ''' Starts at 2 for every new form instance unless code changes it later.
    ''' </summary>
    Dim V_TXTDecimal As Long = 2

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtFinYr As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CmdDir As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblCompCode As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtExePath As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblFinYr As System.Windows.Forms.Label
    Friend WithEvents lblDataModel As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label

    ''' <summary>
    ''' Every control field above stays Nothing until InitializeComponent runs, so no control can be
    ''' used before this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even if disposing the component container
        ' throws.
        Try
            ' When disposing is False (finalizer path), the component container is left alone and
            ' only the base class cleans up. The Nothing check covers a form that never had
            ' components added.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
