' Manages the import form's screen state: it fills in default dates and list choices on load,
' shows or hides each master type's list and button from its checkbox and list choice, and handles
' quitting. Quitting has two stages: while ProgressBar1 is visible, Escape or the Quit button only
' set M_Quit, and QuitProcess turns that flag into a confirmed stop, using M_DirectQuit so the
' question is asked once. Button1 hands its Tag to FrmSelectedMaster through the shared
' SelectedMasterCodes and keeps the returned codes. Two helpers append lines to text logs in the
' application folder.
Imports System.IO

Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    Private Sub FrmImportMasters_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        On Error Resume Next
        If e.KeyCode = Keys.Escape Then
            ' While the progress bar shows work in progress, Escape does not close the form; it
            ' only raises M_Quit, which QuitProcess reads later.
            If ProgressBar1.Visible = True Then
                M_Quit = True
                Exit Sub
            End If
            FrmAskYesNo.Caption = "Quit"
            FrmAskYesNo.MSG = "Do you want to quit ?"
            FrmAskYesNo.ShowDialog()
            ' YesNoID of 1 is the confirming answer from FrmAskYesNo; anything else leaves the
            ' form open.
            If YesNoID = 1 Then
                Me.Dispose()
            End If
        End If
        ' F7 presses are counted in CmdMismatch.Tag; once the count passes 10 the button is shown,
        ' and since the count is never reset here, later presses leave it visible.
        If e.KeyCode = Keys.F7 Then
            CmdMismatch.Tag = Val(CmdMismatch.Tag) + 1
            If Val(CmdMismatch.Tag) > 10 Then
                CmdMismatch.Visible = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False at once when no quit was requested, and True without asking once a quit was
    ''' already confirmed; otherwise it asks, and a No clears M_Quit so work continues and a later
    ''' Escape can ask again.
    ''' </summary>
    Private Function QuitProcess() As Boolean
        If M_Quit = False Then Return False
        If M_DirectQuit = True Then Return True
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

    End Function
    Private Sub FrmImportMasters_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Dates are written day first with two-digit day and month, separated by dashes.
        txtStartDate.Text = Format(Now, "dd-MM-yyyy")
        txtEndDate.Text = Format(Now, "dd-MM-yyyy")
        txtStartDateInv.Text = Format(Now, "dd-MM-yyyy")
        txtEndDateInv.Text = Format(Now, "dd-MM-yyyy")
        TopPicture.Width = Me.Width
        lblCompName.Width = Me.Width
        lblCompName.Text = "Busy Company :  " & BusyCompanyCode & "      ,      Dollar Company  : " & DollarCompanyCode
        ' The label names the source Busy company and the target Dollar company, each by code and
        ' name.
        lblCompName.Text = "Source Busy Company :  " & BusyCompanyCode & " (" & BusyCompanyName & ")" & Space(6) & _
             ",  Target Dollar Company  : " & DollarCompanyCode & " (" & DollarCompanyName & ") "
        ' Every list gets its text from ListAGrp's first item, so the lists rely on sharing that
        ' first entry; if ListAGrp is empty, On Error Resume Next skips each failing line.
        ListAGrp.Text = ListAGrp.Items(0).ToString
        ListACC.Text = ListAGrp.Items(0).ToString
        ListIGrp.Text = ListAGrp.Items(0).ToString
        ListItem.Text = ListAGrp.Items(0).ToString
        ListItemUnit.Text = ListAGrp.Items(0).ToString
        ListMCGroup.Text = ListAGrp.Items(0).ToString
        ListMC.Text = ListAGrp.Items(0).ToString
        ListTaxCat.Text = ListAGrp.Items(0).ToString
        ListST.Text = ListAGrp.Items(0).ToString
        ListPT.Text = ListAGrp.Items(0).ToString
        Exit Sub


    End Sub


    Private Sub CmdQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdQuit.Click
        ' Same two-stage quit as the Escape key: during a run the click only raises M_Quit.
        If ProgressBar1.Visible = True Then
            M_Quit = True
            Exit Sub
        End If

        FrmAskYesNo.Caption = "Quit"
        FrmAskYesNo.MSG = "Do you want to quit ?"
        FrmAskYesNo.ShowDialog()
        If YesNoID = 1 Then
            Me.Dispose()
        End If
    End Sub

    Private Sub ListAGrp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListAGrp.KeyDown
        If e.KeyCode = Keys.Enter Then
        End If
    End Sub

    Private Sub ListAGrp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListAGrp.SelectedIndexChanged
        On Error Resume Next
        ' Choosing "Selected Master" reveals Button1 and gives it focus so codes can be picked
        ' next; any other choice hides it.
        If ListAGrp.SelectedItem.ToString = "Selected Master" Then
            Button1.Visible = True
            Button1.Focus()
        Else
            Button1.Visible = False
        End If
    End Sub

    Private Sub ListACC_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListACC.SelectedIndexChanged
        On Error Resume Next
        ' Same pattern as ListAGrp, driving Button2.
        If ListACC.SelectedItem.ToString = "Selected Master" Then
            Button2.Visible = True
            Button2.Focus()
        Else
            Button2.Visible = False
        End If
    End Sub

    Private Sub ListIGrp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListIGrp.SelectedIndexChanged
        On Error Resume Next
        ' Same pattern as ListAGrp, driving Button3.
        If ListIGrp.SelectedItem.ToString = "Selected Master" Then
            Button3.Visible = True
            Button3.Focus()
        Else
            Button3.Visible = False
        End If
    End Sub

    Private Sub ListItem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListItem.SelectedIndexChanged
        On Error Resume Next
        ' Same pattern as ListAGrp, driving Button4.
        If ListItem.SelectedItem.ToString = "Selected Master" Then
            Button4.Visible = True
            Button4.Focus()
        Else
            Button4.Visible = False
        End If
    End Sub

    Private Sub ListItemUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListItemUnit.SelectedIndexChanged
        On Error Resume Next
        ' Same pattern as ListAGrp, driving Button5.
        If ListItemUnit.SelectedItem.ToString = "Selected Master" Then
            Button5.Visible = True
            Button5.Focus()
        Else
            Button5.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Unchecking or checking always hides the list and its button first; checking shows the list
    ''' again, and the button when the list still reads "Selected Master".
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        On Error Resume Next
        Button1.Visible = False
        ListAGrp.Visible = False
        If CheckBox1.Checked = True Then
            ListAGrp.Visible = True
            If ListAGrp.Text.ToString = "Selected Master" Then
                Button1.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors CheckBox1 for ListACC and Button2.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        On Error Resume Next
        Button2.Visible = False
        ListACC.Visible = False
        If CheckBox2.Checked = True Then
            ListACC.Visible = True
            If ListACC.Text.ToString = "Selected Master" Then
                Button2.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors CheckBox1 for ListIGrp and Button3.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        On Error Resume Next
        Button3.Visible = False
        ListIGrp.Visible = False
        If CheckBox3.Checked = True Then
            ListIGrp.Visible = True
            If ListIGrp.Text.ToString = "Selected Master" Then
                Button3.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors CheckBox1 for ListItem and Button4.
    ''' </summary>
    Private Sub CheckBox4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox4.CheckedChanged
        On Error Resume Next
        Button4.Visible = False
        ListItem.Visible = False
        If CheckBox4.Checked = True Then
            ListItem.Visible = True
            If ListItem.Text.ToString = "Selected Master" Then
                Button4.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors CheckBox1 for ListItemUnit and Button5.
    ''' </summary>
    Private Sub CheckBox5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox5.CheckedChanged
        On Error Resume Next
        Button5.Visible = False
        ListItemUnit.Visible = False
        ' The button comes back only if the list still reads "Selected Master".
        If CheckBox5.Checked = True Then
            ListItemUnit.Visible = True
            If ListItemUnit.Text.ToString = "Selected Master" Then
                Button5.Visible = True
            End If
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        ' SelectedMasterCodes is the handoff with FrmSelectedMaster: it is loaded from the Tag
        ' before the dialog opens and read back after it closes, so the chosen codes stay on the
        ' button between openings.
        SelectedMasterCodes = Button1.Tag
        FrmSelectedMaster.Mastername = "Account Group Master"
        ' Parent and master type are both account groups, so the dialog lists account group
        ' masters only.
        FrmSelectedMaster.ParentMasterType = BusyMasterTypeEnum.AccountGroups 'Account Group Master
        FrmSelectedMaster.MasterType = BusyMasterTypeEnum.AccountGroups 'Account Group Master
        FrmSelectedMaster.ShowDialog(Me)
        Button1.Tag = SelectedMasterCodes
    End Sub


    ''' <summary>
    ''' Each call appends one line, the master then the text separated by spaces; append mode
    ''' creates the file if it is absent, and errors are swallowed so a logging failure never stops
    ''' the caller.
    ''' </summary>
    Private Sub SaveCompareLogFile(ByVal P_Master, ByVal P_Text)
        On Error Resume Next
        Dim objWriter As StreamWriter
        objWriter = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\Compare_Master_Log.txt", True)
        objWriter.WriteLine(P_Master & "             " & P_Text)
        ' Closing after every line flushes it to disk, so the log holds each entry even if the run
        ' stops early.
        objWriter.Close()
    End Sub
    Private Sub SaveMasterLogFile(ByVal P_Text)
        On Error Resume Next
        Dim objWriter As StreamWriter
        objWriter = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\MasterSavingLog.txt", True)
        ' Each entry starts with the current date and time in the machine's regional format,
        ' followed by the text.
        objWriter.WriteLine(Now & "             " & P_Text)
        objWriter.Close()

    End Sub

End Class
