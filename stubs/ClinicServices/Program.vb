' Starts the clinic service stand-in at the URL given as its argument, with clinics.xml beside it.
Module Program
    Sub Main(ByVal args() As String)
        Dim service As New ClinicService(args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "clinics.xml"))
        Console.WriteLine("Clinic service stand-in listening at " & args(0))
        service.Serve()
    End Sub
End Module
