' Helpers for the import form that normalise incoming values before they are stored. One maps
' state names to a single spelling, one reads a recordset field and turns DBNull into an empty
' result, and one looks up a master name by numeric code through BusyConn. The last rewrites
' day-month-year text with a short month name. All except GetDateString use On Error Resume Next,
' so a failure gives an empty result instead of an exception.
Imports ADODB
Partial Public Class FrmImportMasters
    Inherits System.Windows.Forms.Form


    Private Function V_StateName(ByVal StateName) As Object
        On Error Resume Next

        ' Any name that no Case below matches returns this empty string, so callers must treat an
        ' empty result as an unknown state.
        V_StateName = ""



        Select Case StateName

            Case "Andaman and Nicobar Islands"
                V_StateName = "Andaman & Nicobar Islands"

            Case "Andhra Pradesh"
                V_StateName = "Andhra Pradesh"

            Case "Arunachal Pradesh"
                V_StateName = "Arunachal Pradesh"

            Case "Assam"
                V_StateName = "Assam"

            Case "Bihar"
                V_StateName = "Bihar"

            Case "Chandigarh"
                V_StateName = "Chandigarh"

            Case "Chhattisgarh"
                V_StateName = "Chhattisgarh"

            ' These three spellings all collapse into the one merged territory name.
            Case "Dadra and Nagar Haveli"
                V_StateName = "Dadra and Nagar Haveli And Daman and Diu"

            Case "Dadra & Nagar Haveli And Daman & Diu"
                V_StateName = "Dadra and Nagar Haveli And Daman and Diu"

            Case "Daman and Diu"
                V_StateName = "Dadra and Nagar Haveli And Daman and Diu"

            Case "Delhi"
                V_StateName = "Delhi"

            Case "Goa"
                V_StateName = "Goa"

            Case "Gujarat"
                V_StateName = "Gujarat"

            Case "Haryana"
                V_StateName = "Haryana"

            Case "Himachal Pradesh"
                V_StateName = "Himachal Pradesh"

            Case "Jammu and Kashmir"
                V_StateName = "Jammu & Kashmir"

            Case "Jharkhand"
                V_StateName = "Jharkhand"

            Case "Karnataka"
                V_StateName = "Karnataka"

            Case "Kerala"
                V_StateName = "Kerala"

            Case "Ladakh"
                V_StateName = "Ladakh"

            Case "Lakshadweep"
                V_StateName = "Lakshadweep"

            Case "Madhya Pradesh"
                V_StateName = "Madhya Pradesh"

            Case "Maharashtra"
                V_StateName = "Maharashtra"

            Case "Manipur"
                V_StateName = "Manipur"

            Case "Meghalaya"
                V_StateName = "Meghalaya"

            Case "Mizoram"
                V_StateName = "Mizoram"

            Case "Nagaland"
                V_StateName = "Nagaland"

            Case "Odisha"
                V_StateName = "Odisha"

            Case "Puducherry"
                V_StateName = "Puducherry"

            Case "Punjab"
                V_StateName = "Punjab"

            Case "Rajasthan"
                V_StateName = "Rajasthan"

            Case "Sikkim"
                V_StateName = "Sikkim"

            ' Only the one-word spelling "Tamilnadu" is matched here, so the input "Tamil Nadu"
            ' falls through and returns an empty string.
            Case "Tamilnadu"
                V_StateName = "Tamil Nadu"

            Case "Telangana"
                V_StateName = "Telangana"

            Case "Tripura"
                V_StateName = "Tripura"

            Case "Uttarakhand"
                V_StateName = "Uttarakhand"

            Case "Uttar Pradesh"
                V_StateName = "Uttar Pradesh"

            Case "West Bengal"
                V_StateName = "West Bengal"

        End Select
    End Function

    Private Function GetfldVal(ByVal rs, ByVal FldName) As Object
        On Error Resume Next
        ' Exiting here leaves the result as Nothing. A missing field gives the same result,
        ' because each failing line is skipped.
        If IsDBNull(rs.Fields(FldName).Value) Then Exit Function
        GetfldVal = rs.Fields(FldName).Value
    End Function
    Private Function GetMasterCode2Name(ByVal P_Code) As Object
        On Error Resume Next
        Dim rsMaster As ADODB.Recordset
        rsMaster = New ADODB.Recordset
        rsMaster.CursorLocation = CursorLocationEnum.adUseClient
        If rsMaster.State = ObjectStateEnum.adStateOpen Then rsMaster.Close()
        ' Val forces the code to a number before it is joined into the SQL, so "12abc" becomes 12
        ' and non-numeric text becomes 0.
        rsMaster.Open("Select Name From Master1  Where Code=" & Val(P_Code), BusyConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
        ' If no row matches, reading Name fails and is skipped, leaving the result as Nothing.
        GetMasterCode2Name = rsMaster.Fields("Name").Value
        rsMaster.Close()

    End Function
    ''' <summary>
    ''' Expects day, month number and year separated by "/" or "-". With no error handler, input
    ''' with fewer than three parts or a month outside 1 to 12 raises to the caller.
    ''' </summary>
    Public Function GetDateString(ByVal P_Date)

        Dim V_Day, V_Month, V_Year
        P_Date = Replace(P_Date, "/", "-")
        Dim V_Parts As Object = Split(P_Date, "-")
        V_Day = V_Parts(0)
        ' The month number becomes the first three letters of its month name, while the day and
        ' year pass through unchanged.
        V_Month = Strings.Left(MonthName(V_Parts(1)), 3)
        V_Year = V_Parts(2)
        GetDateString = V_Day & "-" & V_Month & "-" & V_Year

    End Function


End Class
