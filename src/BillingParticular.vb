' A form that fetches billing particulars for one IC/ID number from a remote client service and
' copies each returned row into the local BillingPart table through OLE DB. The submit handler
' logs in with the configured credentials and fetches a DataSet. For each row it resolves the
' local patient with getPatientID and any existing billing row with CheckExists, then chooses an
' update or an insert. All three methods share one connection, opening it just before their
' command and closing it in Finally.
Imports System
Imports System.Data.OleDb

Public Class BillingParticular
    ''' <summary>
    ''' Each method expects this closed on entry, because Open throws on a connection that is
    ''' already open.
    ''' </summary>
    Private oleConnection As New OleDbConnection(AppSettings.DBConnection)

    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        ' Blank or whitespace-only input stops before any service call.
        If txtIC.Text.Trim() = "" Then
            MsgBox("New IC no cannot be empty")
            Exit Sub
        End If

        Dim clinicID As Guid, patientID As Integer, companyID As Integer
        Dim ws As New ClientServices.clientServices
        clinicID = ws.clinicLogin(AppSettings.UserName, AppSettings.Password)


        ' An empty Guid from the login call is treated as a failed login.
        If clinicID = Guid.Empty Then
            MsgBox("Login Failed!")
            Exit Sub
        End If

        Dim dSet As DataSet
        dSet = ws.getBillingPart(txtIC.Text.Trim(), clinicID)


        ' Only the first table is read, and a DataSet with zero rows falls through to the "No
        ' record found" message.
        If Not dSet Is Nothing AndAlso dSet.Tables(0).Rows.Count > 0 Then
            Dim sqlCmd As OleDbCommand, sqlStr As String
            For Each dRow As DataRow In dSet.Tables(0).Rows
                ' The IC is the same on every pass, so a missing patient is caught on the first
                ' row, before anything is written.
                patientID = getPatientID(txtIC.Text.Trim())

                If patientID = 0 Then
                    MsgBox("Patient not found with IC: " & txtIC.Text.Trim())
                    Exit Sub
                End If

                ' Matching is by patient IC and exact employer name. A positive ID means an
                ' existing row to update in place, and 0 means insert. For example, an IC returned
                ' with two employers is checked once per employer, so one row may update while the
                ' other inserts.
                companyID = CheckExists(txtIC.Text.Trim(), dRow("EmployerName").ToString())

                ' OLE DB binds "?" markers by position, so values must be added in exactly the
                ' order their placeholders appear in sqlStr.
                Dim sqlParams As New List(Of String)

                If companyID > 0 Then
                    'construct update statement
                    sqlStr = "update BillingPart set Patient_ID = '" & patientID & "', "
                    sqlStr &= "Billing_Company = ?, "
                    sqlParams.Add(dRow("EmployerName").ToString())
                    sqlStr &= "EmployeeName = ?, "
                    sqlParams.Add(dRow("EmployeeName").ToString())
                    sqlStr &= "Employee_No = ?, "
                    sqlParams.Add(dRow("EmployeeNo").ToString())
                    sqlStr &= "Relation = ?, "
                    sqlParams.Add(dRow("Relation").ToString())
                    sqlStr &= "Postion = ?, "
                    sqlParams.Add(dRow("Position").ToString())
                    sqlStr &= "Department = ?, "
                    sqlParams.Add(dRow("Department").ToString())
                    sqlStr &= "CreditLY = ?, "
                    sqlParams.Add(dRow("CreditLY").ToString())
                    sqlStr &= "VisitY = ?, "
                    sqlParams.Add(dRow("VisitY").ToString())
                    sqlStr &= "Remark = ?, "
                    sqlParams.Add(dRow("Remark").ToString())
                    sqlStr &= "RemainCredit = ?, "
                    ' The service fields BLY and BVY feed RemainCredit and RemainVisit.
                    sqlParams.Add(dRow("BLY").ToString())
                    sqlStr &= "RemainVisit = ?, "
                    sqlParams.Add(dRow("BVY").ToString())
                    sqlStr &= "Valid = true, "
                    sqlStr &= "PatientName = ? "
                    sqlParams.Add(dRow("Name").ToString())
                    sqlStr &= "WHERE Company_ID = " & companyID
                Else
                    'construct insert statement
                    sqlStr = "insert into BillingPart(Patient_ID, Billing_Company, EmployeeName, Employee_No, "
                    sqlStr &= "Relation, Postion, Department, CreditLY, CreditLV, VisitY, Remark, RemainCredit, RemainVisit, Valid, PatientName)"
                    sqlStr &= "values('" & patientID & "', ?, ?, "
                    sqlParams.AddRange({dRow("EmployerName").ToString(), dRow("EmployeeName").ToString()})
                    sqlStr &= "?, ?, ?, ?, "
                    sqlParams.AddRange({dRow("EmployeeNo").ToString(), dRow("Relation").ToString(), dRow("Position").ToString(), dRow("Department").ToString()})
                    sqlStr &= "?, ?, ?, ?, "
                    sqlParams.AddRange({dRow("CreditLY").ToString(), dRow("CreditLV").ToString(), dRow("VisitY").ToString(), dRow("Remark").ToString()})
                    sqlStr &= "?, ?, true, ?)"
                    sqlParams.AddRange({dRow("BLY").ToString(), dRow("BVY").ToString(), dRow("Name").ToString()})
                End If

                sqlCmd = New OleDbCommand(sqlStr, oleConnection)
                sqlCmd.CommandType = CommandType.Text

                For Each paramValue As String In sqlParams
                    sqlCmd.Parameters.AddWithValue("?", paramValue)
                Next

                oleConnection.Open()
                Try
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception
                    ' The caller receives a plain Exception carrying only the original message,
                    ' and Finally still closes the connection.
                    Throw New Exception(ex.Message)
                Finally
                    If oleConnection.State = ConnectionState.Open Then oleConnection.Close()

                    sqlCmd = Nothing
                End Try
            Next
            MsgBox("Record updated for IC/ID no : " & txtIC.Text.Trim())
        Else
            MsgBox("No record found for IC/ID no : " & txtIC.Text.Trim())
        End If

        ' The form closes after both the updated and the not-found messages, but stays open on the
        ' early exits above.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the Patient_ID of the first row whose I/C No or ID No equals the given value, or 0
    ''' when none matches. The same value is bound twice, once for each column.
    ''' </summary>
    Private Function getPatientID(ByVal IC As String) As Integer
        Dim sqlStr As String, sqlCmd As OleDbCommand
        Dim sqlReader As OleDbDataReader

        sqlStr = "select Patient_ID FROM Patient_Particular WHERE Patient_Particular.[I/C No] = ? or Patient_Particular.[ID No] = ?"
        sqlCmd = New OleDbCommand(sqlStr, oleConnection)
        sqlCmd.CommandType = CommandType.Text
        sqlCmd.Parameters.AddWithValue("?", IC)
        sqlCmd.Parameters.AddWithValue("?", IC)

        oleConnection.Open()

        Dim pID As Integer = 0

        Try
            sqlReader = sqlCmd.ExecuteReader()

            If Not sqlReader Is Nothing AndAlso sqlReader.Read() Then
                ' The field goes through ToString and is then implicitly converted back to Integer
                ' on assignment.
                pID = sqlReader("Patient_ID").ToString
            End If

            sqlReader.Close()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If oleConnection.State = ConnectionState.Open Then oleConnection.Close()

            sqlCmd = Nothing
            sqlReader = Nothing
        End Try

        Return pID
    End Function

    ''' <summary>
    ''' Returns the Company_ID of the first BillingPart row linked to a patient matching the IC on
    ''' either ID column, with Billing_Company equal to CompanyName, or 0 when none exists. The
    ''' result is the key the update's WHERE clause uses.
    ''' </summary>
    Private Function CheckExists(ByVal IC As String, ByVal CompanyName As String) As Integer
        Dim sqlStr As String, sqlCmd As OleDbCommand
        Dim sqlReader As OleDbDataReader

        sqlStr = "select Company_ID FROM (Patient_Particular INNER JOIN BillingPart ON Patient_Particular.Patient_ID = BillingPart.Patient_ID) "
        sqlStr &= " WHERE (Patient_Particular.[I/C No] = ? or Patient_Particular.[ID No] = ?) "
        sqlStr &= " and Billing_Company = ?"
        sqlCmd = New OleDbCommand(sqlStr, oleConnection)
        sqlCmd.CommandType = CommandType.Text
        sqlCmd.Parameters.AddWithValue("?", IC)
        sqlCmd.Parameters.AddWithValue("?", IC)
        sqlCmd.Parameters.AddWithValue("?", CompanyName)

        oleConnection.Open()

        Dim returnID As Integer = 0

        Try
            sqlReader = sqlCmd.ExecuteReader()

            If Not sqlReader Is Nothing AndAlso sqlReader.Read() Then
                returnID = sqlReader("Company_ID").ToString
            End If

            sqlReader.Close()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' This runs even when ExecuteReader throws, leaving the shared connection closed for
            ' the next call.
            If oleConnection.State = ConnectionState.Open Then oleConnection.Close()

            sqlCmd = Nothing
            sqlReader = Nothing
        End Try

        Return returnID
    End Function

End Class
