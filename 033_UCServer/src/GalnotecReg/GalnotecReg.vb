' Client-side SOAP proxy for a remote registration and licensing web service. Each operation
' offers a blocking call that passes its arguments positionally to the base class Invoke and casts
' the first element of the reply, plus two asynchronous overloads that start InvokeAsync and later
' report the reply through a typed Completed event. Each operation's asynchronous path reuses one
' lazily created callback field, and that callback only builds event arguments when a handler is
' attached. The endpoint comes from an application setting, and the Url and UseDefaultCredentials
' properties share a private flag so that default credentials are switched on automatically for a
' localhost endpoint on a high port and switched off again when the address moves away, unless a
' caller set them deliberately.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GalnotecReg
    
    ''' <summary>
    ''' Proxy class bound to the named SOAP binding. The inherited SoapHttpClientProtocol does the
    ''' XML serialization and HTTP transport. The attributes on each method below decide the SOAP
    ''' action, the wrapper element names and the namespace sent on the wire. DebuggerStepThrough
    ''' makes the debugger step over these members rather than into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1586.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="GalnotecRegSoap", [Namespace]:="http://www.galnotec.com/GalnotecRegistrationService")>  _
    Public Class GalnotecReg
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks, one per asynchronous operation, passed to InvokeAsync. Each one
        ''' stays Nothing until that operation's first asynchronous call stores a delegate to the
        ''' matching On...OperationCompleted method. Later calls reuse the stored delegate instead
        ''' of allocating a new one.
        ''' </summary>
        Private CreateSerialOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DeleteLicensesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateSerial1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterUCOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterUC1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterUC2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterUC3OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterUC4OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterXmlOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegisterOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once default credentials have been decided by something other than the localhost
        ''' rule. That happens through the public UseDefaultCredentials setter, or in the
        ''' constructor when the configured endpoint is not local. While it is False, the Url setter
        ''' may clear default credentials on its own.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Builds the proxy against the configured endpoint and applies the localhost credential
        ''' rule once. Callers can still replace Url or UseDefaultCredentials afterwards, and both
        ''' go through the shadowing properties below.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowing Url setter, not the base property. The
            ' flag is still False at this point, so the setter clears default credentials only if
            ' the base URL already held a local address.
            Me.Url = My.MySettings.Default.UCServer_GalnotecReg_GalnotecReg
            ' A local endpoint gets the process's default credentials. The flag is then left False
            ' so that a later move to a non-local Url undoes this automatic choice.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the flag is set True, so later Url changes never touch
                ' UseDefaultCredentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the address can also reverse the automatic
        ''' credential choice made for a local endpoint. Code that reaches the object through a
        ''' base-class reference sets the base property directly and skips this logic.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current address is local, credentials were
                ' not set explicitly, and the new address is not local. For example, a proxy built
                ' against localhost on port 8080 and then pointed at a remote host loses default
                ' credentials. A move from localhost:8080 to localhost:9000 keeps them, because
                ' the new address is still local.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly so the explicit flag stays False.
                    ' Going through Me.UseDefaultCredentials would mark the credentials as
                    ' deliberately chosen.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The old address is read through MyBase.Url in the check above, so the new value
                ' must be stored only after that check. Swapping the order would compare the new
                ' address with itself.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment by a caller is remembered as
        ''' deliberate. After that, the Url setter leaves credentials alone.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Set even when the value does not change. A single explicit assignment, including
                ' one to False, permanently stops the automatic clearing in the Url setter for
                ' this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Completion events, one per asynchronous operation. Each is raised from the matching
        ''' On...OperationCompleted method after InvokeAsync finishes. Its arguments carry the
        ''' result array, any error, the cancelled flag and the caller's user state.
        ''' </summary>
        Public Event CreateSerialCompleted As CreateSerialCompletedEventHandler
        
        Public Event DeleteLicensesCompleted As DeleteLicensesCompletedEventHandler
        
        Public Event CreateSerial1Completed As CreateSerial1CompletedEventHandler
        
        Public Event RegisterUCCompleted As RegisterUCCompletedEventHandler
        
        Public Event RegisterUC1Completed As RegisterUC1CompletedEventHandler
        
        Public Event RegisterUC2Completed As RegisterUC2CompletedEventHandler
        
        Public Event RegisterUC3Completed As RegisterUC3CompletedEventHandler
        
        Public Event RegisterUC4Completed As RegisterUC4CompletedEventHandler
        
        Public Event RegisterXmlCompleted As RegisterXmlCompletedEventHandler
        
        Public Event RegisterCompleted As RegisterCompletedEventHandler
        
        ''' <summary>
        ''' Blocking call that sends account credentials, a product list and a note, and returns the
        ''' single string element of the reply. The SOAP action and namespaces in the attribute must
        ''' match the service description, or the server will not recognise the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/CreateSerial", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateSerial(ByVal username As String, ByVal password As String, ByVal products() As String, ByVal note As String) As String
            ' The string passed to Invoke must equal this method's message name. The base class
            ' uses that name to find the attributes that drive serialization. The argument array
            ' must follow the parameter order exactly, because elements are matched by position.
            Dim results() As Object = Me.Invoke("CreateSerial", New Object() {username, password, products, note})
            ' The reply's first element holds the return value. A fault from the server surfaces
            ' as an exception from Invoke before this cast runs.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as user state. Without a distinct user state,
        ''' such a call cannot be singled out by CancelAsync while several calls are pending.
        ''' </summary>
        Public Overloads Sub CreateSerialAsync(ByVal username As String, ByVal password As String, ByVal products() As String, ByVal note As String)
            Me.CreateSerialAsync(username, password, products, note, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the call without blocking. The result is delivered later through
        ''' CreateSerialCompleted rather than returned.
        ''' </summary>
        Public Overloads Sub CreateSerialAsync(ByVal username As String, ByVal password As String, ByVal products() As String, ByVal note As String, ByVal userState As Object)
            ' Lazy creation means the delegate is built once per proxy instance, on the first
            ' asynchronous call.
            If (Me.CreateSerialOperationCompleted Is Nothing) Then
                Me.CreateSerialOperationCompleted = AddressOf Me.OnCreateSerialOperationCompleted
            End If
            ' InvokeAsync returns immediately. When the reply or an error arrives, it invokes the
            ' stored callback with an InvokeCompletedEventArgs, posted through the synchronization
            ' context captured at the start of the call.
            Me.InvokeAsync("CreateSerial", New Object() {username, password, products, note}, Me.CreateSerialOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the raw completion object from InvokeAsync and re-raises it as the typed public
        ''' event.
        ''' </summary>
        Private Sub OnCreateSerialOperationCompleted(ByVal arg As Object)
            ' CreateSerialCompletedEvent is the hidden backing field that Visual Basic generates
            ' for the event. When it is Nothing, no handler is attached, and both the cast and the
            ' allocation are skipped.
            If (Not (Me.CreateSerialCompletedEvent) Is Nothing) Then
                ' The base class always passes an InvokeCompletedEventArgs here, so this narrowing
                ' cast is expected to succeed.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState are forwarded unchanged. Handlers must check them
                ' before using Results, which is the reply array from the call.
                RaiseEvent CreateSerialCompleted(Me, New CreateSerialCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends credentials, a serial and a note, and returns an integer from the service. The
        ''' shape mirrors CreateSerial, but the third argument is one serial string instead of a
        ''' product array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/DeleteLicenses", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DeleteLicenses(ByVal username As String, ByVal password As String, ByVal serial As String, ByVal note As String) As Integer
            ' Argument order is positional and must match the parameters exactly.
            Dim results() As Object = Me.Invoke("DeleteLicenses", New Object() {username, password, serial, note})
            ' Option Strict Off allows this conversion from the Object in the reply array to
            ' Integer.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as user state, so the call cannot be distinguished for CancelAsync.
        ''' </summary>
        Public Overloads Sub DeleteLicensesAsync(ByVal username As String, ByVal password As String, ByVal serial As String, ByVal note As String)
            Me.DeleteLicensesAsync(username, password, serial, note, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback pattern as CreateSerialAsync, using this operation's own field and
        ''' event.
        ''' </summary>
        Public Overloads Sub DeleteLicensesAsync(ByVal username As String, ByVal password As String, ByVal serial As String, ByVal note As String, ByVal userState As Object)
            If (Me.DeleteLicensesOperationCompleted Is Nothing) Then
                Me.DeleteLicensesOperationCompleted = AddressOf Me.OnDeleteLicensesOperationCompleted
            End If
            Me.InvokeAsync("DeleteLicenses", New Object() {username, password, serial, note}, Me.DeleteLicensesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' This runs only through InvokeAsync. It checks for handlers first, so an unobserved
        ''' completion costs no allocation.
        ''' </summary>
        Private Sub OnDeleteLicensesOperationCompleted(ByVal arg As Object)
            If (Not (Me.DeleteLicensesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DeleteLicensesCompleted(Me, New DeleteLicensesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload of CreateSerial that adds a partner argument. Two methods cannot share a SOAP
        ''' message name, so MessageName gives it the distinct name CreateSerial1. The wire element
        ''' names come from RequestElementName and ResponseElementName instead, so renaming either
        ''' side breaks the mapping.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/CreateSerial_Partner", RequestElementName:="CreateSerial_Partner", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseElementName:="CreateSerial_PartnerResponse", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="CreateSerial1")>  _
        Public Function CreateSerial(ByVal username As String, ByVal password As String, ByVal products() As String, ByVal note As String, ByVal partner As String) As <System.Xml.Serialization.XmlElementAttribute("CreateSerial_PartnerResult")> String
            ' Invoke receives the message name CreateSerial1, not the method name. Passing
            ' CreateSerial here would pick the overload without a partner.
            Dim results() As Object = Me.Invoke("CreateSerial1", New Object() {username, password, products, note, partner})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The asynchronous methods use the message name as their prefix, because overloading
        ''' cannot tell these two operations apart by name.
        ''' </summary>
        Public Overloads Sub CreateSerial1Async(ByVal username As String, ByVal password As String, ByVal products() As String, ByVal note As String, ByVal partner As String)
            Me.CreateSerial1Async(username, password, products, note, partner, Nothing)
        End Sub
        
        ''' <summary>
        ''' Stores its own callback in CreateSerial1OperationCompleted, so completions of the two
        ''' CreateSerial operations never share a handler.
        ''' </summary>
        Public Overloads Sub CreateSerial1Async(ByVal username As String, ByVal password As String, ByVal products() As String, ByVal note As String, ByVal partner As String, ByVal userState As Object)
            If (Me.CreateSerial1OperationCompleted Is Nothing) Then
                Me.CreateSerial1OperationCompleted = AddressOf Me.OnCreateSerial1OperationCompleted
            End If
            Me.InvokeAsync("CreateSerial1", New Object() {username, password, products, note, partner}, Me.CreateSerial1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CreateSerial1Completed only when a handler is attached to that event.
        ''' </summary>
        Private Sub OnCreateSerial1OperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateSerial1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateSerial1Completed(Me, New CreateSerial1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Registers a serial together with customer and engineer details, and returns a string
        ''' array. Parameter order matters: telephone comes before email here, unlike in Register
        ''' below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/RegisterUC", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegisterUC(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String) As String()
            ' The eleven arguments are sent in declaration order. Adding or reordering parameters
            ' requires the same change in the asynchronous overload's array.
            Dim results() As Object = Me.Invoke("RegisterUC", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer})
            ' The reply element is cast to a string array. Its length and meaning are decided by
            ' the service.
            Return CType(results(0),String())
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RegisterUCAsync(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String)
            Me.RegisterUCAsync(serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback pattern, tied to RegisterUCCompleted.
        ''' </summary>
        Public Overloads Sub RegisterUCAsync(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal userState As Object)
            If (Me.RegisterUCOperationCompleted Is Nothing) Then
                Me.RegisterUCOperationCompleted = AddressOf Me.OnRegisterUCOperationCompleted
            End If
            Me.InvokeAsync("RegisterUC", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer}, Me.RegisterUCOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Re-raises the completion as RegisterUCCompleted when a handler is attached.
        ''' </summary>
        Private Sub OnRegisterUCOperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterUCCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterUCCompleted(Me, New RegisterUCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Extends RegisterUC with site and partner identifiers. Its message name is RegisterUC1,
        ''' while the wire elements are named RegisterUC_Site. The XmlArray attribute names the
        ''' array returned in the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/RegisterUC_Site", RequestElementName:="RegisterUC_Site", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseElementName:="RegisterUC_SiteResponse", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="RegisterUC1")>  _
        Public Function RegisterUC(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String) As <System.Xml.Serialization.XmlArrayAttribute("RegisterUC_SiteResult")> String()
            ' The thirteen arguments keep the RegisterUC order, with siteid and partnerid appended
            ' at the end.
            Dim results() As Object = Me.Invoke("RegisterUC1", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid})
            Return CType(results(0),String())
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RegisterUC1Async(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String)
            Me.RegisterUC1Async(serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Stores its callback in RegisterUC1OperationCompleted, separate from the other RegisterUC
        ''' variants.
        ''' </summary>
        Public Overloads Sub RegisterUC1Async(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal userState As Object)
            If (Me.RegisterUC1OperationCompleted Is Nothing) Then
                Me.RegisterUC1OperationCompleted = AddressOf Me.OnRegisterUC1OperationCompleted
            End If
            Me.InvokeAsync("RegisterUC1", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid}, Me.RegisterUC1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RegisterUC1Completed only when a handler is attached.
        ''' </summary>
        Private Sub OnRegisterUC1OperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterUC1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterUC1Completed(Me, New RegisterUC1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Adds a version argument after partnerid. Its message name is RegisterUC2, and it maps to
        ''' the RegisterUC_Version elements on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/RegisterUC_Version", RequestElementName:="RegisterUC_Version", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseElementName:="RegisterUC_VersionResponse", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="RegisterUC2")>  _
        Public Function RegisterUC(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String) As <System.Xml.Serialization.XmlArrayAttribute("RegisterUC_VersionResult")> String()
            ' The fourteen positional arguments end with version. The order must match the
            ' parameter list.
            Dim results() As Object = Me.Invoke("RegisterUC2", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version})
            Return CType(results(0),String())
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RegisterUC2Async(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String)
            Me.RegisterUC2Async(serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, Nothing)
        End Sub
        
        ''' <summary>
        ''' Stores its callback in RegisterUC2OperationCompleted.
        ''' </summary>
        Public Overloads Sub RegisterUC2Async(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal userState As Object)
            If (Me.RegisterUC2OperationCompleted Is Nothing) Then
                Me.RegisterUC2OperationCompleted = AddressOf Me.OnRegisterUC2OperationCompleted
            End If
            Me.InvokeAsync("RegisterUC2", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version}, Me.RegisterUC2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RegisterUC2Completed only when a handler is attached.
        ''' </summary>
        Private Sub OnRegisterUC2OperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterUC2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterUC2Completed(Me, New RegisterUC2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Adds province and pbxmac after version. Its message name is RegisterUC3, and it maps to
        ''' the RegisterUC_4 elements. The numbers in the message name and the element name differ,
        ''' so neither can be inferred from the other.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/RegisterUC_4", RequestElementName:="RegisterUC_4", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseElementName:="RegisterUC_4Response", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="RegisterUC3")>  _
        Public Function RegisterUC(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String) As <System.Xml.Serialization.XmlArrayAttribute("RegisterUC_4Result")> String()
            ' The sixteen positional arguments end with province and then pbxmac.
            Dim results() As Object = Me.Invoke("RegisterUC3", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac})
            Return CType(results(0),String())
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RegisterUC3Async(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String)
            Me.RegisterUC3Async(serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac, Nothing)
        End Sub
        
        ''' <summary>
        ''' Stores its callback in RegisterUC3OperationCompleted.
        ''' </summary>
        Public Overloads Sub RegisterUC3Async(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String, ByVal userState As Object)
            If (Me.RegisterUC3OperationCompleted Is Nothing) Then
                Me.RegisterUC3OperationCompleted = AddressOf Me.OnRegisterUC3OperationCompleted
            End If
            Me.InvokeAsync("RegisterUC3", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac}, Me.RegisterUC3OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RegisterUC3Completed only when a handler is attached.
        ''' </summary>
        Private Sub OnRegisterUC3OperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterUC3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterUC3Completed(Me, New RegisterUC3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Adds a Boolean silent flag as the last parameter. Its message name is RegisterUC4, and
        ''' it maps to the RegisterUC_5 elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/RegisterUC_5", RequestElementName:="RegisterUC_5", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseElementName:="RegisterUC_5Response", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="RegisterUC4")>  _
        Public Function RegisterUC(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String, ByVal silent As Boolean) As <System.Xml.Serialization.XmlArrayAttribute("RegisterUC_5Result")> String()
            ' The seventeen arguments are sent in order. The Boolean is boxed into the Object
            ' array and serialized as an XML boolean.
            Dim results() As Object = Me.Invoke("RegisterUC4", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac, silent})
            Return CType(results(0),String())
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RegisterUC4Async(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String, ByVal silent As Boolean)
            Me.RegisterUC4Async(serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac, silent, Nothing)
        End Sub
        
        ''' <summary>
        ''' Stores its callback in RegisterUC4OperationCompleted.
        ''' </summary>
        Public Overloads Sub RegisterUC4Async(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String, ByVal silent As Boolean, ByVal userState As Object)
            If (Me.RegisterUC4OperationCompleted Is Nothing) Then
                Me.RegisterUC4OperationCompleted = AddressOf Me.OnRegisterUC4OperationCompleted
            End If
            Me.InvokeAsync("RegisterUC4", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac, silent}, Me.RegisterUC4OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RegisterUC4Completed only when a handler is attached.
        ''' </summary>
        Private Sub OnRegisterUC4OperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterUC4CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterUC4Completed(Me, New RegisterUC4CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same seventeen arguments as the RegisterUC4 message but returns the reply as a
        ''' raw XmlElement, so the caller parses its structure instead of receiving a string array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/RegisterXml", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegisterXml(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String, ByVal silent As Boolean) As System.Xml.XmlElement
            ' The argument order is identical to RegisterUC4, so both can be fed from the same
            ' values.
            Dim results() As Object = Me.Invoke("RegisterXml", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac, silent})
            ' The result is an XML fragment, not a typed object. Any change to the reply's shape
            ' on the server reaches callers unchecked.
            Return CType(results(0),System.Xml.XmlElement)
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RegisterXmlAsync(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String, ByVal silent As Boolean)
            Me.RegisterXmlAsync(serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac, silent, Nothing)
        End Sub
        
        ''' <summary>
        ''' Stores its callback in RegisterXmlOperationCompleted.
        ''' </summary>
        Public Overloads Sub RegisterXmlAsync(ByVal serial As String, ByVal company As String, ByVal name As String, ByVal addr1 As String, ByVal addr2 As String, ByVal town As String, ByVal zip As String, ByVal country As String, ByVal tel As String, ByVal email As String, ByVal engineer As String, ByVal siteid As String, ByVal partnerid As String, ByVal version As String, ByVal province As String, ByVal pbxmac As String, ByVal silent As Boolean, ByVal userState As Object)
            If (Me.RegisterXmlOperationCompleted Is Nothing) Then
                Me.RegisterXmlOperationCompleted = AddressOf Me.OnRegisterXmlOperationCompleted
            End If
            Me.InvokeAsync("RegisterXml", New Object() {serial, company, name, addr1, addr2, town, zip, country, tel, email, engineer, siteid, partnerid, version, province, pbxmac, silent}, Me.RegisterXmlOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RegisterXmlCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnRegisterXmlOperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterXmlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterXmlCompleted(Me, New RegisterXmlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Older-shaped registration call that takes customer fields and a fax number and returns
        ''' one string. Email comes before telephone here, the reverse of the RegisterUC family.
        ''' Swapping these values when moving between the two would send them to the wrong fields.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.galnotec.com/GalnotecRegistrationService/Register", RequestNamespace:="http://www.galnotec.com/GalnotecRegistrationService", ResponseNamespace:="http://www.galnotec.com/GalnotecRegistrationService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Register(ByVal serial As String, ByVal custName As String, ByVal custAddr1 As String, ByVal custAddr2 As String, ByVal custTown As String, ByVal custZip As String, ByVal custCountry As String, ByVal custEmail As String, ByVal custTel As String, ByVal custFax As String) As String
            ' The ten arguments are passed positionally in exactly the parameter order, including
            ' the email-then-telephone sequence.
            Dim results() As Object = Me.Invoke("Register", New Object() {serial, custName, custAddr1, custAddr2, custTown, custZip, custCountry, custEmail, custTel, custFax})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with Nothing as user state.
        ''' </summary>
        Public Overloads Sub RegisterAsync(ByVal serial As String, ByVal custName As String, ByVal custAddr1 As String, ByVal custAddr2 As String, ByVal custTown As String, ByVal custZip As String, ByVal custCountry As String, ByVal custEmail As String, ByVal custTel As String, ByVal custFax As String)
            Me.RegisterAsync(serial, custName, custAddr1, custAddr2, custTown, custZip, custCountry, custEmail, custTel, custFax, Nothing)
        End Sub
        
        ''' <summary>
        ''' Stores its callback in RegisterOperationCompleted.
        ''' </summary>
        Public Overloads Sub RegisterAsync(ByVal serial As String, ByVal custName As String, ByVal custAddr1 As String, ByVal custAddr2 As String, ByVal custTown As String, ByVal custZip As String, ByVal custCountry As String, ByVal custEmail As String, ByVal custTel As String, ByVal custFax As String, ByVal userState As Object)
            If (Me.RegisterOperationCompleted Is Nothing) Then
                Me.RegisterOperationCompleted = AddressOf Me.OnRegisterOperationCompleted
            End If
            Me.InvokeAsync("Register", New Object() {serial, custName, custAddr1, custAddr2, custTown, custZip, custCountry, custEmail, custTel, custFax}, Me.RegisterOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises RegisterCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnRegisterOperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterCompleted(Me, New RegisterCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending asynchronous call that was started with the same userState object.
        ''' When that call completes, its Completed event reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local for the credential rule. It requires both a
        ''' host equal to localhost, compared case-insensitively, and a port of 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing yields False, so an unset address never enables default credentials.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The URL must be absolute. A relative or malformed string makes the Uri constructor
            ' throw, which propagates out of the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Uri fills in the scheme's default port when none is written. An http localhost
            ' address with no port therefore gets 80 and counts as not local, while localhost on
            ' port 8080 passes both tests. Only the literal host name matches, so a numeric
            ' loopback address returns False.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
