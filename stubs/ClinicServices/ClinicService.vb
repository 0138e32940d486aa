' Stand-in for the clinic's SOAP web service (clientservices.asmx), which cannot be reached from here.
' It answers clinicLogin and getBillingPart over HTTP on loopback, from the records in its data file
' (clinics.xml: Clinic and BillingPart rows), which it reads again for every request.

''' <summary>
''' Serves the two SOAP 1.1 operations at the service URL, told apart by the SOAPAction header.
''' </summary>
Public Class ClinicService
    Private Const ServiceNamespace As String = "http://tempuri.org/"
    Private ReadOnly listener As New HttpListener()
    Private ReadOnly dataFile As String

    ''' <summary>Starts listening at the folder of serviceUrl.</summary>
    Public Sub New(ByVal serviceUrl As String, ByVal dataFile As String)
        Me.dataFile = dataFile
        listener.Prefixes.Add(serviceUrl.Substring(0, serviceUrl.LastIndexOf("/"c) + 1))
        listener.Start()
    End Sub

    Public Sub Serve()
        Do
            Answer(listener.GetContext())
        Loop
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request As New XmlDocument()
        request.Load(context.Request.InputStream)
        Dim action As String = context.Request.Headers("SOAPAction").Trim(""""c)
        Dim operation As String = action.Substring(action.LastIndexOf("/"c) + 1)
        Dim data As New DataSet()
        data.ReadXml(dataFile)

        Dim result As Object
        If operation = "clinicLogin" Then
            result = Login(data, Parameter(request, "LoginName"), Parameter(request, "Password"))
        Else
            result = BillingPart(data, Parameter(request, "IC"), New Guid(Parameter(request, "ClinicID")))
        End If

        context.Response.ContentType = "text/xml; charset=utf-8"
        Using writer As XmlWriter = XmlWriter.Create(context.Response.OutputStream)
            writer.WriteStartElement("soap", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/")
            writer.WriteStartElement("soap", "Body", "http://schemas.xmlsoap.org/soap/envelope/")
            writer.WriteStartElement(operation & "Response", ServiceNamespace)
            Dim root As New XmlRootAttribute(operation & "Result") With {.Namespace = ServiceNamespace}
            Dim serializer As New XmlSerializer(result.GetType(), root)
            serializer.Serialize(writer, result)
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndElement()
        End Using
        context.Response.Close()
    End Sub

    Private Shared Function Parameter(ByVal request As XmlDocument, ByVal name As String) As String
        Return request.GetElementsByTagName(name, ServiceNamespace)(0).InnerText
    End Function

    ''' <summary>The ID of the clinic whose login name and password match, else Guid.Empty.</summary>
    Private Shared Function Login(ByVal data As DataSet, ByVal loginName As String, ByVal password As String) As Guid
        For Each clinic As DataRow In data.Tables("Clinic").Rows
            If clinic("LoginName").ToString() = loginName AndAlso clinic("Password").ToString() = password Then
                Return New Guid(clinic("ClinicID").ToString())
            End If
        Next
        Return Guid.Empty
    End Function

    ''' <summary>One table of the billing particulars of that IC at that clinic, one row per employer.</summary>
    Private Shared Function BillingPart(ByVal data As DataSet, ByVal ic As String, ByVal clinicID As Guid) As DataSet
        Dim records As DataTable = data.Tables("BillingPart")
        Dim result As New DataSet()
        result.Tables.Add(records.Clone())
        For Each record As DataRow In records.Rows
            If record("IC").ToString() = ic AndAlso New Guid(record("ClinicID").ToString()) = clinicID Then
                result.Tables(0).ImportRow(record)
            End If
        Next
        Return result
    End Function
End Class
