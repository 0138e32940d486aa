' A SOAP client proxy for a web service with two operations: one checks a login name and password
' and returns a Guid, and one returns a DataSet for an IC string and a clinic Guid. Each operation
' has a blocking call and an asynchronous form. The asynchronous form passes a cached callback to
' the base class. When the call completes, that callback wraps the outcome in a typed event-args
' object and raises the matching completed event. The shadowed Url and UseDefaultCredentials
' properties share one flag, so default credentials switched on for a localhost address are
' switched off again when the address later moves elsewhere.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ClientServices
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="clientServicesSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class clientServices
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Built on the first asynchronous call and reused for every later call, so it is Nothing
        ''' until then.
        ''' </summary>
        Private getBillingPartOperationCompleted As System.Threading.SendOrPostCallback
        
        Private clinicLoginOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Marks whether UseDefaultCredentials is the caller's choice, so the Url setter leaves it
        ''' alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The address comes from application settings and is assigned through the shadowed Url
            ' setter below, not straight to the base property.
            Me.Url = Global.UpdateBillingPart.My.MySettings.Default.UpdateBillingPart_ClientServices_clientServices
            ' On a local high port, credentials are switched on but not marked as explicit, so a
            ' later move to a remote address can switch them off again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other starting address the flag is set, so later Url changes never alter
                ' credentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any assignment counts as explicit, even one that repeats the current value, so
                ' the Url setter never overrides it afterwards.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event getBillingPartCompleted As getBillingPartCompletedEventHandler
        
        '''<remarks/>
        Public Event clinicLoginCompleted As clinicLoginCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getBillingPart", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getBillingPart(ByVal IC As String, ByVal ClinicID As System.Guid) As System.Data.DataSet
            ' Blocks until the reply arrives. The two arguments travel in this order, and element
            ' 0 of the reply is the DataSet; a SOAP fault surfaces as an exception from Invoke.
            Dim results() As Object = Me.Invoke("getBillingPart", New Object() {IC, ClinicID})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getBillingPartAsync(ByVal IC As String, ByVal ClinicID As System.Guid)
            Me.getBillingPartAsync(IC, ClinicID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getBillingPartAsync(ByVal IC As String, ByVal ClinicID As System.Guid, ByVal userState As Object)
            ' The delegate is created once and cached, so repeated calls do not allocate new
            ' callbacks.
            If (Me.getBillingPartOperationCompleted Is Nothing) Then
                Me.getBillingPartOperationCompleted = AddressOf Me.OngetBillingPartOperationCompleted
            End If
            ' Returns at once. The userState value identifies this call to CancelAsync and is
            ' handed back in the completed event.
            Me.InvokeAsync("getBillingPart", New Object() {IC, ClinicID}, Me.getBillingPartOperationCompleted, userState)
        End Sub
        
        Private Sub OngetBillingPartOperationCompleted(ByVal arg As Object)
            ' When no handler is subscribed, the outcome is dropped and no error is reported
            ' anywhere.
            If (Not (Me.getBillingPartCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors and cancellation are not thrown here. They travel inside the event args
                ' and surface only when the handler reads Result.
                RaiseEvent getBillingPartCompleted(Me, New getBillingPartCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/clinicLogin", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function clinicLogin(ByVal LoginName As String, ByVal Password As String) As System.Guid
            ' Element 0 of the reply is unboxed to a Guid, so the call returns a value type rather
            ' than Nothing.
            Dim results() As Object = Me.Invoke("clinicLogin", New Object() {LoginName, Password})
            Return CType(results(0),System.Guid)
        End Function
        
        '''<remarks/>
        Public Overloads Sub clinicLoginAsync(ByVal LoginName As String, ByVal Password As String)
            Me.clinicLoginAsync(LoginName, Password, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub clinicLoginAsync(ByVal LoginName As String, ByVal Password As String, ByVal userState As Object)
            If (Me.clinicLoginOperationCompleted Is Nothing) Then
                Me.clinicLoginOperationCompleted = AddressOf Me.OnclinicLoginOperationCompleted
            End If
            Me.InvokeAsync("clinicLogin", New Object() {LoginName, Password}, Me.clinicLoginOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Works like the getBillingPart callback: nothing happens without a subscriber, and errors
        ''' ride inside the args.
        ''' </summary>
        Private Sub OnclinicLoginOperationCompleted(ByVal arg As Object)
            If (Not (Me.clinicLoginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent clinicLoginCompleted(Me, New clinicLoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call whose userState matches; that call's completed event then
            ' reports Cancelled instead of a result.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal serviceUrl As String) As Boolean
            If ((serviceUrl Is Nothing)  _
                        OrElse (serviceUrl Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(serviceUrl)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getBillingPartCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the reply array as the base class delivered it; element 0 is the operation's
        ''' return value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' Throws before any cast if the call failed or was cancelled, so a handler cannot
                ' read a result that never arrived.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class clinicLoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Guid
            Get
                ' Guards like the getBillingPart result: it throws first when the call failed or
                ' was cancelled, otherwise it unboxes element 0 to a Guid.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Guid)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub getBillingPartCompletedEventHandler(ByVal sender As Object, ByVal e As getBillingPartCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub clinicLoginCompletedEventHandler(ByVal sender As Object, ByVal e As clinicLoginCompletedEventArgs)
    
End Namespace
