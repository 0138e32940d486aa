''' <summary>
''' Checks the generated clientServices proxy against the same service that TestService runs. The
''' first test calls the two async operations in turn. One AutoResetEvent is signalled by each
''' Completed handler, so the test waits for each result before it makes the next call. The second
''' test checks that UseDefaultCredentials follows a change of Url only when it was never set by
''' hand.
''' </summary>
Public Class ClientServicesTests

    <Fact>
    Public Sub AsyncFormsRaiseCompletedWithTheServiceResults()
        TestService.Reset()
        Dim ws As New ClientServices.clientServices()
        ' An AutoResetEvent resets after each WaitOne, so one event serves both calls in order.
        Dim done As New Threading.AutoResetEvent(False)
        Dim clinicID As Guid, records As DataSet = Nothing
        AddHandler ws.clinicLoginCompleted, Sub(sender, e)
                                                clinicID = e.Result
                                                done.Set()
                                            End Sub
        AddHandler ws.getBillingPartCompleted, Sub(sender, e)
                                                   records = e.Result
                                                   done.Set()
                                               End Sub

        ws.clinicLoginAsync("clinic1", "clinic1-pass")
        ' The ten-second bound makes a service that never answers fail the test instead of hanging
        ' it.
        Assert.True(done.WaitOne(10000))
        Assert.Equal(New Guid("3f2b8c1e-5d4a-4e6b-9a7c-1d2e3f4a5b6c"), clinicID)
        ' The call passes the ID returned by the login, as the form does.
        ws.getBillingPartAsync(BillingParticularTests.Patient, clinicID)
        Assert.True(done.WaitOne(10000))
        Assert.Equal({"Sinar Holdings", "Maju Logistics"}, records.Tables(0).Rows.Cast(Of DataRow)().Select(Function(row) row("EmployerName")))
    End Sub

    <Fact>
    Public Sub DefaultCredentialsFollowALocalUrlUnlessSetExplicitly()
        Dim ws As New ClientServices.clientServices()
        ' The setting is true for the default local Url, and false after the proxy points
        ' elsewhere.
        Assert.True(ws.UseDefaultCredentials)
        ws.Url = "http://clinic.example/Clinic/clientservices.asmx"
        Assert.False(ws.UseDefaultCredentials)

        ' Setting it explicitly keeps it true through the later Url change.
        Dim chosen As New ClientServices.clientServices() With {.UseDefaultCredentials = True}
        chosen.Url = "http://clinic.example/Clinic/clientservices.asmx"
        Assert.True(chosen.UseDefaultCredentials)
    End Sub

End Class
