' Sets up the voucher import options form and its keyboard handling. On load it shows the source
' and target company codes and names, fills the date range from the financial-year start to today,
' and wires shared Enter and focus handlers onto both date boxes. Enter completes a partly typed
' date through getDefDate and moves focus on. Escape either raises the shared M_Quit flag while
' ProgressBar1 is visible, for QuitProcess to act on, or asks whether to close the form.
Imports VB = Microsoft.VisualBasic

Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents CmdSave As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents CmdQuit As System.Windows.Forms.Button
    Friend WithEvents TopPicture As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblCompName As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents CheckBoxInv1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv5 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxAcc6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtEndDate As System.Windows.Forms.TextBox
    Friend WithEvents txtStartDate As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CmdSelectInv As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv7 As System.Windows.Forms.CheckBox
    Friend WithEvents CmdSelectAcc As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv8 As System.Windows.Forms.CheckBox
    Friend WithEvents lblVchDetails As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents CheckBoxInv2 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdSelectFeature As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOrd3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOrd2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOrd1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOrd4 As System.Windows.Forms.CheckBox
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lblVchDate As System.Windows.Forms.Label
    Friend WithEvents CheckBoxInv9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckReGen As System.Windows.Forms.CheckBox
    Friend WithEvents ChBoxFifoJob As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' While ProgressBar1 is visible, Escape only sets M_Quit, so running work stops when it next
    ''' calls QuitProcess. Otherwise the form is disposed only when the dialog leaves YesNoID at 1.
    ''' </summary>
    Private Sub FrmImportVouchers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If (e.KeyCode = Keys.Escape) Then
            If (ProgressBar1.Visible = True) Then
                M_Quit = True
            Else
                FrmAskYesNo.Caption = "Quit"
                FrmAskYesNo.MSG = "Do you want to quit ?"
                FrmAskYesNo.ShowDialog()
                If (YesNoID = 1) Then
                    Me.Dispose()
                End If
            End If
        ElseIf (e.KeyCode = Keys.A And e.Alt = True) Then
            CmdSelectAll.Checked = True
            ' Calling the handler directly runs its select-all work even when the box was already
            ' checked.
            CmdSelectAll_CheckedChanged(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Set once the user confirms quitting, so later QuitProcess calls return True without asking
    ''' again.
    ''' </summary>
    Dim M_DirectQuit As Boolean

    ''' <summary>
    ''' Returns False when no quit is pending, and True at once after an earlier confirmation.
    ''' Otherwise it asks; answering No clears M_Quit, so the work carries on and Escape must be
    ''' pressed again to raise the question.
    ''' </summary>
    Private Function QuitProcess() As Boolean
        If M_Quit = False Then
            QuitProcess = False
        ElseIf M_DirectQuit = True Then
            QuitProcess = True
        Else
            FrmAskYesNo.Caption = "Quit"
            FrmAskYesNo.MSG = "Do you want to quit ?"
            FrmAskYesNo.ShowDialog()
            If YesNoID = 1 Then
                QuitProcess = True
                M_DirectQuit = True
            Else
                M_Quit = False
                QuitProcess = False
            End If
        End If
    End Function

    Private Sub FrmImportVouchers_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failing step is skipped and the next one runs, so the form still opens if a company
        ' value is missing.
        On Error Resume Next
        TopPicture.Width = Me.Width
        lblCompName.Width = Me.Width

        lblCompName.Text = "Source Busy Company :  " & Publicvariables.BusyCompanyCode & " (" & Publicvariables.BusyCompanyName & ")" & _
        "      ,  Target Dollar Company  : " & Publicvariables.DollarCompanyCode & " (" & Publicvariables.DollarCompanyName & ") "

        ' Both boxes use the dd-MM-yyyy layout that getDefDate splits on "-".
        txtStartDate.Text = VB.Format(Publicvariables.Busy_Comp_Dets.FinYrStartDate, "dd-MM-yyyy")
        txtEndDate.Text = VB.Format(Now, "dd-MM-yyyy")


        ' Both date boxes share these handlers, and sender tells them which box raised the event.
        AddHandler txtStartDate.KeyDown, AddressOf txtKeyDown
        AddHandler txtEndDate.KeyDown, AddressOf txtKeyDown

        AddHandler txtStartDate.GotFocus, AddressOf txt_GotFocus
        AddHandler txtEndDate.GotFocus, AddressOf txt_GotFocus

        txtStartDate.Focus()
        txtStartDate.SelectionLength = 0

    End Sub

    ''' <summary>
    ''' Enter completes the typed date from the financial year's start date and moves to the next
    ''' control.
    ''' </summary>
    Private Sub txtKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' Blank or zero parts of the typed date are always filled from the financial-year
            ' start, not from the box's previous text.
            sender.Text = getDefDate(VB.Format(Publicvariables.Busy_Comp_Dets.FinYrStartDate, "dd-MM-yyyy"), sender.Text)
            ' Moves forward through tab-stop controls, including nested ones, and wraps after the
            ' last.
            Me.SelectNextControl(sender, True, True, True, True)
        End If
    End Sub

    Private Sub txt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender is late-bound, so any control with SelectAll works here.
        sender.SelectAll()
    End Sub

    ''' <summary>
    ''' With a default day of 1 and month 4, typing "5" gives day 05, month 04 and the default year.
    ''' Typing "15/13/7" gives day 15, month 12 and year 2007.
    ''' </summary>
    Private Function getDefDate(ByVal P_DefDate As String, ByVal P_NewDate As String) As String
        On Error Resume Next
        Dim strArr() As String
        Dim defDD As Integer
        Dim defMM As Integer
        Dim defYYYY As Integer
        Dim newDD As Integer
        Dim newMM As Integer
        Dim newYYYY As Integer
        Dim strTemp As String
        strTemp = ""
        ' Under On Error Resume Next, a missing or non-numeric part fails its assignment and
        ' leaves that variable at 0. For "5", strArr(1) is out of range, so newMM stays 0 and
        ' later takes the default month.
        strArr = Split(P_DefDate, "-")
        defDD = strArr(0)
        defMM = strArr(1)
        defYYYY = strArr(2)

        ' Dots, slashes and backslashes are all accepted as separators.
        P_NewDate = Replace(P_NewDate, ".", "-")
        P_NewDate = Replace(P_NewDate, "/", "-")
        P_NewDate = Replace(P_NewDate, "\", "-")
        strArr = Split(P_NewDate, "-")
        newDD = strArr(0)
        newMM = strArr(1)
        newYYYY = strArr(2)

        If newDD = 0 Then newDD = defDD
        If newMM = 0 Then newMM = defMM
        If newYYYY = 0 Then newYYYY = defYYYY
        ' Short years are treated as offsets from 2000, so 24 becomes 2024.
        If newYYYY < 2000 Then newYYYY = 2000 + newYYYY

        ' Only upper bounds are clamped: a day of 40 becomes 30 and a month of 14 becomes 12.
        If newDD > 31 Then newDD = 30
        If newMM > 12 Then newMM = 12
        ' Reached only if the year is still below 2000 after the offset, e.g. -5 becomes 1995,
        ' which is then replaced by the current year.
        If newYYYY < 2000 Then
            newYYYY = VB.DateAndTime.Year(Now)
        End If
        strTemp = VB.Format(newDD, "00") & "-" & VB.Format(newMM, "00") & "-" & VB.Format(newYYYY, "0000")
        getDefDate = strTemp
    End Function

    ''' <summary>
    ''' Returns the absolute value, so -12.5 gives 12.5. If the comparison or conversion fails, the
    ''' error is skipped and the result stays at its default of 0.
    ''' </summary>
    Private Function GetDoubleValue(ByVal P_Fval As Object) As Double
        On Error Resume Next
        If P_Fval < 0 Then P_Fval = P_Fval * -1
        GetDoubleValue = P_Fval
    End Function

End Class
