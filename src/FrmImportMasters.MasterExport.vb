' Builds a master export file from the source company's masters when Save is clicked.
' CmdSave_Click opens the add-on through the MasterConfig object, checks that the configuration
' matches, and sets the shared flags and the log array. It then rewrites Master.xml in the data
' directory through XML_Master2 and lists the log in ListBox1. XML_Master writes the same envelope
' but holds only one MasterType 13 master, and CmdSave_Click calls only XML_Master2.
Imports ADODB
Imports DEN21
Imports System.IO
Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click

        ' With this in force, a failing step is skipped and the sub carries on. So a missing log
        ' file or a failed query does not stop the export.
        On Error Resume Next
        Me.Enabled = False
        Me.Enabled = True
        ' The click stops only when all thirteen boxes are clear. Note that XML_Master2 reads only
        ' the first four.
        If CheckBox1.Checked = False And CheckBox2.Checked = False And CheckBox3.Checked = False And CheckBox4.Checked = False And CheckBox5.Checked = False And CheckBox6.Checked = False And CheckBox7.Checked = False And CheckBox8.Checked = False And CheckBox9.Checked = False And CheckBox10.Checked = False And CheckBox11.Checked = False And CheckBox12.Checked = False And CheckBox13.Checked = False Then
            MsgBox("Please Select Any Master To Import !", vbCritical, "")
            Exit Sub
        End If

        ' Deletes the previous saving log. If there is no log yet, the error is ignored.
        Kill(My.Application.Info.DirectoryPath + "\MasterSavingLog.txt")
        M_Quit = False
        M_DirectQuit = False

        CmdSave.Enabled = False
        lblStatus.Visible = True
        lblStatus.Text = "Please Wait While Checking Masters"
        Application.DoEvents()

        Dim ErrRecOpt As Recordset
        Dim ConfigInfo As ConfigurationInfo
        Dim Provider As String
        Dim IsProperComp As Boolean
        Dim XmlMasterFile As StreamWriter

        ErrRecOpt = New Recordset
        C_MC = New MasterConfig
        If Dollar_Comp_Dets.DbType = 1 Then
            Provider = "Acc_Model"
        Else : Provider = "SQL_Model"
        End If

        g_Provider = Busy_Comp_Dets.DbType
        ' ActivateAddOn returns the literal "Sucess" on success. Any other text is shown as the
        ' reason the company could not be opened.
        InValMSG = C_MC.ActivateAddOn(DollarConn_ConnectionString, DollarDBConn_ConnectionString, Provider)
        If InValMSG <> "Sucess" Then
            CmdSave.Enabled = True
            lblStatus.Visible = False
            MsgBox(InValMSG, vbCritical, "Can't Open Dollar Company")
            Exit Sub
        End If

        ConfigInfo = New DEN21.ConfigurationInfo
        UdtActConfig = ConfigInfo.LoadConfigAccount()
        UdtInvConfig = ConfigInfo.LoadConfigInventory()
        IsProperComp = True
        ' When DierectTranssfer is set and the C drive's serial number, in hex, equals this fixed
        ' value, the configuration mismatch dialog below is skipped.
        If DierectTranssfer And Hex(CreateObject("scripting.filesystemobject").GetDrive("c").SerialNumber) = "E28F0A05" Then
            IsProperComp = False
        End If
        ' The count is reset before CheckConfig, so it reflects only this check. A count above 1
        ' shows the mismatch dialog and closes the form without exporting.
        C_MC.UDT_COunt = 0
        C_MC.CheckConfig(Path.GetDirectoryName(Application.ExecutablePath) + "\Comfig XML\BusyConfig.xml")
        If C_MC.UDT_COunt > 1 And IsProperComp = True Then
            FrmConfigNotMatch.P_UDTCount = C_MC.UDT_COunt
            FrmConfigNotMatch.Udt_Mismatch = C_MC.UDT_MismatchConfig
            FrmConfigNotMatch.ShowDialog()
            Me.Dispose()
            Exit Sub
        End If
        ProgressBar1.Visible = True
        Application.DoEvents()
        ModifyExistingMaster = CheckBoxModify.Checked
        ' ImportNewMasterOnly is always the opposite of the Modify box.
        If ModifyExistingMaster = True Then
            ImportNewMasterOnly = False
        Else : ImportNewMasterOnly = True
        End If

        ReDim UDT_LogArray(9999)
        UDT_Row = 1
        ' Openings are imported when both companies start their financial year on the same date.
        If Dollar_Comp_Dets.FinYrStartDate = Busy_Comp_Dets.FinYrStartDate Then
            ImportMasterOpening = True

        Else
            ImportMasterOpening = False
        End If

        ' Openings are also forced on when the start date lies more than 10000 days before today.
        ' For example, a start date 10001 days back gives True even if the two dates differ.
        If DateDiff("d", Dollar_Comp_Dets.FinYrStartDate, Now) > 10000 Then
            ImportMasterOpening = True

        End If

        ListBox1.Items.Clear()
        SaveLog("Master", "Name", "Status")
        SaveStrInArray("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
        SaveMasterLogFile("Start Import Masters")

        Dim StrMasterIST As String 'Master File Pointer
        Dim SourceMasterIST As String 'Master File Pointer

        ' Both paths are the data directory text with Master.xml appended directly, so the text
        ' must already end with a separator.
        StrMasterIST = txtDataDirectory.Text + "Master.xml"
        SourceMasterIST = txtDataDirectory.Text + "Master.xml"

        ' The old file is deleted before XML_Master2 rewrites it.
        Kill(SourceMasterIST)
        XML_Master2(SourceMasterIST)

        ' If XML_Master2 left no file, one holding a single blank line is created. Otherwise the
        ' existing file is opened for append and closed without writing.
        If File.Exists(StrMasterIST) = False Then
            XmlMasterFile = File.CreateText(StrMasterIST)
            XmlMasterFile.WriteLine("")
        Else
            XmlMasterFile = System.IO.File.AppendText(StrMasterIST)
        End If

        XmlMasterFile.Close()
        CompactDataBase(C_MC)

        SaveStrInArray("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")

        Dim Ri As Long
        ' Shows log rows 1 through UDT_Row. Row 0 of the 10000-slot array is never listed.
        For Ri = 1 To UDT_Row
            ListBox1.Items.Add(UDT_LogArray(Ri))
        Next

        ' Closes both connections and deactivates the add-on before the form disposes itself.
        BusyConn.Close()
        DollarConn.Close()
        C_MC.DeActivateAddOn()
        FrmErrorList.P_Type = 1
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Writes the envelope with at most one ledger: the first MasterType 13 master by name. Each
    ''' ledger carries an audit id of -1.
    ''' </summary>
    Private Function XML_Master(ByVal V_Path As String)
        On Error Resume Next
        Dim XMLItemWriter As New System.Xml.XmlTextWriter(V_Path, System.Text.Encoding.UTF8)
        XMLItemWriter.WriteStartDocument(True)        'Write Start document tag (<?xml version="1.0" encoding="utf-8" standalone="yes"?>)
        XMLItemWriter.Formatting = System.Xml.Formatting.Indented     'Define formatting style (Indentation used here)
        XMLItemWriter.Indentation = 2        'Set indentation level
        XMLItemWriter.WriteStartElement("ENVELOPE")     'Write start element <ENVELOPE>

        XMLItemWriter.WriteStartElement("HEADER")     'Write start element <HEADER>
        XMLItemWriter.WriteStartElement("TALLYREQUEST")      'Write start element <TALLYREQUEST>
        XMLItemWriter.WriteString("Import Data")      'Write contents of the element (<TALLYREQUEST>Import Data</TALLYREQUEST>)
        XMLItemWriter.WriteEndElement()      'Write end element </TALLYREQUEST>
        XMLItemWriter.WriteEndElement()      'Write end element </HEADER>

        XMLItemWriter.WriteStartElement("BODY")      'Write start element <BODY>
        XMLItemWriter.WriteStartElement("IMPORTDATA")      'Write start element <IMPORTDATA>
        XMLItemWriter.WriteStartElement("REQUESTDESC")      'Write start element <REQUESTDESC>
        XMLItemWriter.WriteStartElement("REPORTNAME")      'Write start element <REPORTNAME>
        XMLItemWriter.WriteString("All Masters")      'Write contents of the element (<REPORTNAME>All Masters</REPORTNAME>)
        XMLItemWriter.WriteEndElement()      'Write end element </REPORTNAME>

        XMLItemWriter.WriteStartElement("STATICVARIABLES")      'Write start element <STATICVARIABLES>
        XMLItemWriter.WriteStartElement("SVCURRENTCOMPANY")      'Write start element <SVCURRENTCOMPANY>
        XMLItemWriter.WriteString("Demo Test")      'Write contents of the element (<SVCURRENTCOMPANY>Demo Test</SVCURRENTCOMPANY>)
        XMLItemWriter.WriteEndElement()      'Write end element </SVCURRENTCOMPANY>
        XMLItemWriter.WriteEndElement()      'Write end element </STATICVARIABLES>
        XMLItemWriter.WriteEndElement()      'Write end element </REQUESTDESC>

        XMLItemWriter.WriteStartElement("REQUESTDATA")      'Write start element <REQUESTDATA>

        Dim Iterator As Integer

        Dim ErrRecOpt As Recordset
        ErrRecOpt = New Recordset

        Iterator = 1
        Dim strMasterName As String
        strMasterName = ""

        ErrRecOpt.CursorLocation = CursorLocationEnum.adUseClient
        ' A client-side cursor makes RecordCount report the real row count, which the check below
        ' relies on.
        ErrRecOpt.Open("Select Top 1 * From Master1  Where   MasterType = 13  Order By Name ", BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

        If ErrRecOpt.RecordCount > 0 Then
            Do While ErrRecOpt.EOF = False
                LastMasterStatus = ""
                LastMasterCreated = 0
                Application.DoEvents()

                SaveErrorToErrorLogFile(ErrRecOpt.Fields("Name").Value, LastMasterStatus, "", "", "")

                XMLItemWriter.WriteStartElement("TALLYMESSAGE")
                XMLItemWriter.WriteAttributeString("xmlns", "UDF", Nothing, "TallyUDF")
                XMLItemWriter.WriteStartElement("LEDGER")
                ' Ampersands in the name become spaces before it is written as the NAME attribute.
                XMLItemWriter.WriteAttributeString("NAME", Replace(ErrRecOpt.Fields("Name").Value, "&", " "))
                XMLItemWriter.WriteStartElement("OLDAUDITENTRYIDS.LIST")
                XMLItemWriter.WriteAttributeString("TYPE", "Number")
                XMLItemWriter.WriteStartElement("OLDAUDITENTRYIDS")
                XMLItemWriter.WriteString("-1")
                XMLItemWriter.WriteEndElement()
                XMLItemWriter.WriteEndElement()
                XMLItemWriter.WriteEndElement()
                XMLItemWriter.WriteEndElement()

                Iterator = Iterator + 1
                ErrRecOpt.MoveNext()
            Loop
        End If


        XMLItemWriter.WriteEndElement()      'Write end element </REQUESTDATA>

        XMLItemWriter.WriteEndElement()      'Write end element </IMPORTDATA>
        XMLItemWriter.WriteEndElement()      'Write end element </BODY>
        XMLItemWriter.WriteEndElement()      'Write end element </ENVELOPE>

        ErrRecOpt.Close()
        XMLItemWriter.Close()
    End Function

    ''' <summary>
    ''' Writes Master.xml in the envelope of XML_Master: one entry for each source master of each
    ''' ticked type (account groups, accounts, item groups, items after the units they use), only the
    ''' codes picked on the type's button when there are any, each with its parent, its alias unless
    ''' the type's Skip Alias box is ticked and its opening balance unless the Skip Opening box is.
    ''' </summary>
    Private Function XML_Master2(ByVal V_Path As String)
        ' With errors resumed, a failing write or lookup is skipped and the envelope is still
        ' closed and saved.
        On Error Resume Next
        Dim XMLItemWriter As New System.Xml.XmlTextWriter(V_Path, System.Text.Encoding.UTF8)
        XMLItemWriter.WriteStartDocument(True)
        XMLItemWriter.Formatting = System.Xml.Formatting.Indented
        XMLItemWriter.Indentation = 2
        XMLItemWriter.WriteStartElement("ENVELOPE")
        XMLItemWriter.WriteStartElement("HEADER")
        XMLItemWriter.WriteElementString("TALLYREQUEST", "Import Data")
        XMLItemWriter.WriteEndElement()
        XMLItemWriter.WriteStartElement("BODY")
        XMLItemWriter.WriteStartElement("IMPORTDATA")
        XMLItemWriter.WriteStartElement("REQUESTDESC")
        XMLItemWriter.WriteElementString("REPORTNAME", "All Masters")
        XMLItemWriter.WriteStartElement("STATICVARIABLES")
        XMLItemWriter.WriteElementString("SVCURRENTCOMPANY", "Demo Test")
        XMLItemWriter.WriteEndElement()
        XMLItemWriter.WriteEndElement()
        XMLItemWriter.WriteStartElement("REQUESTDATA")

        ' These four arrays run in parallel by index i. For example, i = 2 pairs CheckBox3 and
        ' Button3 with MasterType 5 and the STOCKGROUP element.
        Dim V_Boxes = {CheckBox1, CheckBox2, CheckBox3, CheckBox4}
        Dim V_Picks = {Button1, Button2, Button3, Button4}
        Dim V_Types = {1, 2, 5, 6}
        Dim V_Tags = {"GROUP", "LEDGER", "STOCKGROUP", "STOCKITEM"}
        Dim V_Units As New List(Of String)
        Dim V_Params As List(Of Object)
        Dim Rs, RsOpening As ADODB.Recordset
        Dim V_Sql, V_Name, V_Unit As String
        Dim i As Integer
        For i = 0 To 3
            If V_Boxes(i).Checked = True Then
                V_Params = New List(Of Object) From {V_Types(i)}
                V_Sql = "Select * From Master1 Where MasterType = ?"
                ' An empty Tag, or -1, means every master of the type. Otherwise the comma list
                ' becomes one placeholder per code; Tag "12,40" for items gives "and Code In
                ' (?,?)" with parameters 6, 12 and 40.
                If V_Picks(i).Tag & "" <> "" And V_Picks(i).Tag & "" <> "-1" Then
                    V_Sql = V_Sql & " and Code In (" & String.Join(",", Split(V_Picks(i).Tag, ",").Select(Function(s) "?")) & ")"
                    V_Params.AddRange(Split(V_Picks(i).Tag, ",").Select(Function(s) CObj(Val(s))))
                End If
                Rs = V_Query(V_Sql & " Order By Code", V_Params.ToArray)
                Do Until Rs.EOF
                    V_Name = V_CleanName(Rs("Name").Value)
                    ' The unit is looked up from CM1 for every type but written only for items.
                    V_Unit = V_CleanName(V_MSCode_Name(Rs("CM1").Value))
                    XMLItemWriter.WriteStartElement("TALLYMESSAGE")
                    XMLItemWriter.WriteAttributeString("xmlns", "UDF", Nothing, "TallyUDF")
                    ' Each distinct unit is emitted once, inside the message of the first item
                    ' that uses it and ahead of that item. This lets the item's BASEUNITS name an
                    ' existing unit.
                    If i = 3 And V_Units.Contains(V_Unit) = False Then
                        V_Units.Add(V_Unit)
                        XMLItemWriter.WriteStartElement("UNIT")
                        XMLItemWriter.WriteAttributeString("NAME", V_Unit)
                        XMLItemWriter.WriteElementString("NAME", V_Unit)
                        XMLItemWriter.WriteElementString("ISSIMPLEUNIT", "Yes")
                        XMLItemWriter.WriteEndElement()
                    End If
                    XMLItemWriter.WriteStartElement(V_Tags(i))
                    XMLItemWriter.WriteAttributeString("NAME", V_Name)
                    XMLItemWriter.WriteAttributeString("ACTION", "Create")
                    XMLItemWriter.WriteStartElement("NAME.LIST")
                    XMLItemWriter.WriteElementString("NAME", V_Name)
                    ' Groups and accounts (i below 2) follow the account alias box. Stock groups
                    ' and items follow the item alias box.
                    If If(i < 2, SkipACAlias, SkipItemAlias).Checked = False And V_MSCode_Alias(Rs("Code").Value, V_Types(i)) <> "" Then
                        XMLItemWriter.WriteElementString("NAME", V_CleanName(V_MSCode_Alias(Rs("Code").Value, V_Types(i))))
                    End If
                    XMLItemWriter.WriteEndElement()
                    ' The parent is the name of the master whose code V_MSCode_parentgrp returns
                    ' for this code.
                    XMLItemWriter.WriteElementString("PARENT", V_CleanName(V_MSCode_Name(V_MSCode_parentgrp(Rs("Code").Value))))
                    If i = 3 Then XMLItemWriter.WriteElementString("BASEUNITS", V_Unit)
                    ' Folio1 holds the opening: D1 the balance of an account (debit negative), or the
                    ' value of an item's stock with D3 its quantity.
                    RsOpening = V_Query("Select * From Folio1 Where MasterCode = ?", Rs("Code").Value)
                    ' Only accounts take an account opening, so groups and stock groups never get
                    ' one. Only the first Folio1 row is read.
                    If RsOpening.RecordCount > 0 And i = 1 And SkipACOPBal.Checked = False Then
                        XMLItemWriter.WriteElementString("OPENINGBALANCE", RsOpening("D1").Value)
                    End If
                    If RsOpening.RecordCount > 0 And i = 3 And SkipItemOPBal.Checked = False Then
                        XMLItemWriter.WriteElementString("OPENINGBALANCE", RsOpening("D3").Value & " " & V_Unit)
                        ' The value is negated: a D1 of -500 is written as 500.
                        XMLItemWriter.WriteElementString("OPENINGVALUE", RsOpening("D1").Value * -1)
                    End If
                    ' Closes the type element and then its TALLYMESSAGE.
                    XMLItemWriter.WriteEndElement()
                    XMLItemWriter.WriteEndElement()
                    Rs.MoveNext()
                Loop
            End If
        Next

        ' These closing tags pair with REQUESTDATA, IMPORTDATA, BODY and ENVELOPE. Closing the
        ' writer then flushes the file.
        XMLItemWriter.WriteEndElement()      'Write end element </REQUESTDATA>
        XMLItemWriter.WriteEndElement()      'Write end element </IMPORTDATA>
        XMLItemWriter.WriteEndElement()      'Write end element </BODY>
        XMLItemWriter.WriteEndElement()      'Write end element </ENVELOPE>
        XMLItemWriter.Close()
    End Function

End Class
