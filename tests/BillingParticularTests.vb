''' <summary>
''' The clinic service stand-in at the program's service URL, serving a copy of its data file that each
''' test lays anew.
''' </summary>
Friend Module TestService
    ''' <summary>
    ''' The tests edit this copy, never clinics.xml itself. ClinicService reads its data file again
    ''' on each request, so an edit takes effect on the next call.
    ''' </summary>
    Friend ReadOnly DataFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "service.xml")
    ''' <summary>
    ''' The service starts once, when the module is first used, and every test class that uses
    ''' TestService shares that one listener.
    ''' </summary>
    Private ReadOnly service As ClinicServices.ClinicService = Start()

    Private Function Start() As ClinicServices.ClinicService
        ' Listening at the proxy's own default Url lets the proxy and the form reach this service
        ' with no extra settings. ClinicService listens at that URL's folder.
        Dim started As New ClinicServices.ClinicService(New ClientServices.clientServices().Url, DataFile)
        ' Serve never returns. As a background thread it does not keep the test process alive
        ' after the tests end.
        Dim serving As New Threading.Thread(AddressOf started.Serve) With {.IsBackground = True}
        serving.Start()
        Return started
    End Function

    Friend Sub Reset()
        ' Overwriting restores the data even after an earlier test changed its copy.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clinics.xml"), DataFile, True)
    End Sub
End Module

''' <summary>
''' The Submit job through the form as the program makes it, against the service stand-in and a
''' scratch database made from the schema for each test (DBConnection's file, in the tests' folder).
''' </summary>
Public Class BillingParticularTests
    Friend Const Patient As String = "800101-14-5566"
    Private Const NoPatient As String = "920505-10-1234"

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts from fresh service data and a
    ''' new clinic.db.
    ''' </summary>
    Public Sub New()
        TestService.Reset()
        ' This is the relative path that DBConnection's Data Source names, so the form and Query
        ' open the same file in the current folder.
        File.Delete("clinic.db")
        Query(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
    End Sub

    ''' <summary>Runs the SQL on the scratch database, with the values bound to its ? in order.</summary>
    Private Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Using connection As New SqliteConnection("Data Source=clinic.db")
            connection.Open()
            Dim command As New SqliteCommand(sql, connection)
            For Each value As Object In values
                ' The parameters are unnamed and bind in order, the same way
                ' OleDbParameterCollection binds them for the program.
                command.Parameters.Add(New SqliteParameter() With {.Value = value})
            Next
            Dim table As New DataTable()
            ' Loading a reader also serves inserts, which return an empty table that callers
            ' ignore.
            table.Load(command.ExecuteReader())
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Types the IC and clicks Submit; returns the text of the message box that it shows, and closes
    ''' the box.
    ''' </summary>
    Private Shared Function Submit(ByVal form As BillingParticular, ByVal ic As String) As String
        Dim shown As String = Nothing
        ' A Forms timer ticks on this thread only while a message loop runs. The box supplies that
        ' loop while PerformClick waits, so the timer can find and close the box.
        Dim watch As New Timer() With {.Interval = 50}
        AddHandler watch.Tick,
            Sub()
                ' Any open form that is not a BillingParticular is taken to be the box. If there
                ' is none yet, the timer waits for the next tick.
                Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(open) TypeOf open IsNot BillingParticular)
                If box Is Nothing Then Exit Sub
                ' The box's text is read through reflection from its non-public msgbox_text field.
                shown = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                box.Close()
            End Sub
        watch.Start()
        form.Show()
        form.Controls("txtIC").Text = ic
        ' PerformClick returns only after the handler ends. If the handler shows more than one
        ' box, shown keeps the last one's text.
        CType(form.Controls("btnSubmit"), Button).PerformClick()
        ' Disposing the timer stops it, so it cannot close forms that later tests open.
        watch.Dispose()
        Return shown
    End Function

    <Fact>
    Public Sub EmptyIcIsRefused()
        Assert.Equal("New IC no cannot be empty", Submit(New BillingParticular(), "  "))
    End Sub

    <Fact>
    Public Sub RejectedLoginWritesNothing()
        ' The patient exists here, so only the failed login can stop the write.
        Query("insert into Patient_Particular (Patient_ID, [I/C No]) values (?, ?)", 7, Patient)
        Dim data As New DataSet()
        data.ReadXml(TestService.DataFile)
        ' With this password changed in the served data, the form's login no longer matches.
        data.Tables("Clinic").Rows(0)("Password") = "changed at the clinic"
        data.WriteXml(TestService.DataFile)

        Assert.Equal("Login Failed!", Submit(New BillingParticular(), Patient))
        Assert.Empty(Query("select * from BillingPart").Rows)
    End Sub

    <Fact>
    Public Sub IcThatTheServiceDoesNotKnowIsReported()
        ' This IC is not in the service's data, and the message repeats it.
        Assert.Equal("No record found for IC/ID no : 000000-00-0000", Submit(New BillingParticular(), "000000-00-0000"))
    End Sub

    <Fact>
    Public Sub IcThatIsNoPatientHereWritesNothing()
        ' The service returns records, but no Patient_Particular row holds this IC.
        Assert.Equal("Patient not found with IC: " & NoPatient, Submit(New BillingParticular(), NoPatient))
        Assert.Empty(Query("select * from BillingPart").Rows)
    End Sub

    ''' <summary>
    ''' The test runs once for each column that can hold the patient's IC.
    ''' </summary>
    <Theory>
    <InlineData("I/C No")>
    <InlineData("ID No")>
    Public Sub SubmitUpdatesTheEmployerThatIsThereAndInsertsTheOther(ByVal icColumn As String)
        Query("insert into Patient_Particular (Patient_ID, [" & icColumn & "]) values (?, ?)", 7, Patient)
        ' This is an existing employer row with old values: RemainCredit 999 and Valid False.
        Query("insert into BillingPart (Patient_ID, Billing_Company, EmployeeName, RemainCredit, Valid) values (?, ?, ?, ?, ?)", 7, "Sinar Holdings", "old name", 999, False)
        Dim form As New BillingParticular()

        Assert.Equal("Record updated for IC/ID no : " & Patient, Submit(form, Patient))

        ' The form closes itself after a successful submit.
        Assert.True(form.IsDisposed)
        Dim rows As DataRowCollection = Query("select * from BillingPart order by Company_ID").Rows
        ' The existing row is updated in place and keeps Company_ID 1. Maju Logistics is inserted
        ' as a second row.
        Assert.Equal(2, rows.Count)
        Assert.Equal({"1", "7", "Sinar Holdings", "Tan Ah Kow", "E1001", "Clerk", "320", "7", "True", "Tan Ah Kow"},
                     {rows(0)("Company_ID"), rows(0)("Patient_ID"), rows(0)("Billing_Company"), rows(0)("EmployeeName"), rows(0)("Employee_No"), rows(0)("Postion"), rows(0)("RemainCredit"), rows(0)("RemainVisit"), rows(0)("Valid"), rows(0)("PatientName")}.Select(Function(value) value.ToString()))
        ' The inserted row starts with RemainCredit 300 and RemainVisit 6, the same values as
        ' CreditLY and VisitY.
        Assert.Equal({"7", "Maju Logistics", "M-77", "Driver", "Transport", "300", "30", "6", "Part time", "300", "6", "True"},
                     {rows(1)("Patient_ID"), rows(1)("Billing_Company"), rows(1)("Employee_No"), rows(1)("Postion"), rows(1)("Department"), rows(1)("CreditLY"), rows(1)("CreditLV"), rows(1)("VisitY"), rows(1)("Remark"), rows(1)("RemainCredit"), rows(1)("RemainVisit"), rows(1)("Valid")}.Select(Function(value) value.ToString()))
    End Sub

End Class
