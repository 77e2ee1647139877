Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace biz.telmedor.srv
    
    ''' <summary>
    ''' Client for the SOAP 1.1 binding named above. Each operation has one blocking method, two
    ''' Async overloads, a lazily created completion delegate, a private completion handler and a
    ''' public event. The blocking and async forms send the same message.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WellaNorWebServiceSoap11Binding", [Namespace]:="http://webservice.wellanor.com")>  _
    Public Class WellaNorWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each delegate is created on the first async call of its operation and then reused by
        ''' later calls.
        ''' </summary>
        Private svcBapiCarPrvdUrlOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Each operation has its own delegate, so InvokeAsync routes a completion to that
        ''' operation's handler, and through it to that operation's event alone.
        ''' </summary>
        Private svcCustomerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private svcBapiCarrierListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private svcTrackRequestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private svcIdocOperationCompleted As System.Threading.SendOrPostCallback
        
        Private checkLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private svcBapiCarPrvdNumberRangeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private svcBapiCarPrvdTrksOperationCompleted As System.Threading.SendOrPostCallback
        
        Private svcBapiCarPrvdMetaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private svcIdoc2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True when the Url setter must leave credentials alone: either a caller assigned them, or
        ''' the URL was remote at construction.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint is read from the settings only here. An instance keeps that address until
        ''' Url is assigned again, whatever the configuration says later.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs before any line below, so
            ' useDefaultCredentialsSetExplicitly is still False when the next line runs the Url
            ' setter.
            MyBase.New
            ' The endpoint comes from application settings, so it can be changed in configuration.
            ' Assigning through Me runs the shadowing setter below.
            Me.Url = Global.velrifen.MySettings.Default.velrifen_biz_telmedor_srv_WellaNorWebService
            ' The test examines the address just assigned. Example: a configured localhost address
            ' on port 8080 takes the first branch, and a later Url change to a remote host turns
            ' credentials off. A configured remote host takes the Else branch, and a later move to
            ' localhost on 8080 leaves credentials off, because the setter only ever turns them
            ' off and never on.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Against a local endpoint, the default credentials of the running process are
                ' sent.
                Me.UseDefaultCredentials = true
                ' This must come after the assignment above. The shadowing UseDefaultCredentials
                ' setter marks the flag true, and resetting it here records that the value only
                ' followed from a local URL. A later move to a remote URL can then switch it back
                ' off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' With a remote starting URL the flag is set, so the Url setter never changes
                ' credentials for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property. Only code that holds a reference typed as this class
        ''' runs the credential bookkeeping below; through a SoapHttpClientProtocol reference the
        ''' base property is used directly.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads straight from the base, so both reference types report the same address.
                ' Only assignment behaves differently between them.
                Return MyBase.Url
            End Get
            Set
                ' Credentials are turned off only when all three hold: the old URL is local, no
                ' caller has set UseDefaultCredentials, and the new URL is not local. Moving from
                ' localhost on port 8080 to a remote host turns them off. Moving between two
                ' localhost ports leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' MyBase is used so the explicit-set flag stays false. The shadowing property
                    ' would mark it true and freeze the setting.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The old URL is tested above before this assignment. Moving the assignment
                ' earlier would compare the new URL with itself, so the switch-off would never
                ' happen.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows applies here as well: assigning through a base-typed reference does not set the
        ''' explicit flag.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Whether credentials are sent depends on this base value alone. The flag governs
                ' only how later Url changes treat it.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any direct assignment pins the setting, even one that repeats the current value.
                ' After that, Url changes never alter it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event is raised only from its operation's private completion handler,
        ''' after an Async call. The blocking methods never raise it.
        ''' </summary>
        Public Event svcBapiCarPrvdUrlCompleted As svcBapiCarPrvdUrlCompletedEventHandler
        
        Public Event svcCustomerCompleted As svcCustomerCompletedEventHandler
        
        Public Event svcBapiCarrierListCompleted As svcBapiCarrierListCompletedEventHandler
        
        Public Event svcTrackRequestCompleted As svcTrackRequestCompletedEventHandler
        
        Public Event svcIdocCompleted As svcIdocCompletedEventHandler
        
        ''' <summary>
        ''' The handler checks the event's backing field only when the completion arrives, so a
        ''' handler attached after a call has finished never sees that call's result.
        ''' </summary>
        Public Event checkLicenseCompleted As checkLicenseCompletedEventHandler
        
        Public Event svcBapiCarPrvdNumberRangeCompleted As svcBapiCarPrvdNumberRangeCompletedEventHandler
        
        Public Event svcBapiCarPrvdTrksCompleted As svcBapiCarPrvdTrksCompletedEventHandler
        
        Public Event svcBapiCarPrvdMetaCompleted As svcBapiCarPrvdMetaCompletedEventHandler
        
        Public Event svcIdoc2Completed As svcIdoc2CompletedEventHandler
        
        ''' <summary>
        ''' The SOAP action and both namespaces must match what the service expects. In literal,
        ''' wrapped style each parameter becomes a child element named after it, inside an element
        ''' named after the operation. IsNullable sends Nothing as an explicit nil element rather
        ''' than leaving the element out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcBapiCarPrvdUrl", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcBapiCarPrvdUrl(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierId As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierIdExt As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aShipperAccount As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> BapiCarPrvdUrlResult()
            ' The operation name must equal this method's name, and the array must list arguments
            ' in signature order, because values are matched to parameters by position. The call
            ' blocks. A SOAP fault raises SoapException, and a transport failure raises
            ' WebException.
            Dim results() As Object = Me.Invoke("svcBapiCarPrvdUrl", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount})
            ' The single return element of the response is the first entry. A nil return comes
            ' back as Nothing, so callers must test for it before indexing.
            Return CType(results(0),BapiCarPrvdUrlResult())
        End Function
        
        ''' <summary>
        ''' Passes Nothing as state. The completion event then cannot tell concurrent calls of this
        ''' operation apart, and CancelAsync has no key to target them.
        ''' </summary>
        Public Overloads Sub svcBapiCarPrvdUrlAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String)
            ' Forwards with Nothing as state, so the delegate set-up lives only in the
            ' six-argument overload.
            Me.svcBapiCarPrvdUrlAsync(aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns at once, and the result arrives through svcBapiCarPrvdUrlCompleted. userState
        ''' travels unchanged to the event and is the key CancelAsync uses.
        ''' </summary>
        Public Overloads Sub svcBapiCarPrvdUrlAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String, ByVal userState As Object)
            ' The check and the assignment are not locked. If two threads start the first call
            ' together, each may create a delegate, but both point to the same handler on this
            ' instance, so the outcome is the same.
            If (Me.svcBapiCarPrvdUrlOperationCompleted Is Nothing) Then
                ' AddressOf binds the delegate to this instance, so a completion reaches this
                ' instance's event and no other.
                Me.svcBapiCarPrvdUrlOperationCompleted = AddressOf Me.OnsvcBapiCarPrvdUrlOperationCompleted
            End If
            ' Each call sends its own request. Several can be pending at once, and their
            ' completions can arrive in any order.
            Me.InvokeAsync("svcBapiCarPrvdUrl", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount}, Me.svcBapiCarPrvdUrlOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs on the synchronization context captured when the call started, for example the UI
        ''' thread of a Windows Forms caller. With no handler attached, the result and any error are
        ''' dropped without notice.
        ''' </summary>
        Private Sub OnsvcBapiCarPrvdUrlOperationCompleted(ByVal arg As Object)
            ' This is the hidden backing field of the event. It is Nothing while no handler is
            ' attached.
            If (Not (Me.svcBapiCarPrvdUrlCompletedEvent) Is Nothing) Then
                ' The cast holds because the base class passes this callback an
                ' InvokeCompletedEventArgs for every finished call, whether it succeeded, failed
                ' or was cancelled.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState travel next to Results, so a handler must test
                ' Error and Cancelled before using the result. A failed call is reported here
                ' rather than thrown on the caller's thread.
                RaiseEvent svcBapiCarPrvdUrlCompleted(Me, New svcBapiCarPrvdUrlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The attribute sits on the blocking method, but InvokeAsync finds the same metadata
        ''' through the operation name. Editing the attribute therefore changes the message that
        ''' svcCustomerAsync sends as well.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcCustomer", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcCustomer(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aFirma As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal anAdresse As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal anOrt As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPostleitzahl As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aLand As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aKontaktnachname As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal anEmail1 As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aBundesland As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aKontaktvorname As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aTelefonnummer As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aFaxnummer As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aReference As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> SvcCustomerResult
            ' Argument order must mirror the signature exactly. Two swapped strings still compile,
            ' but reach the service under each other's element names.
            Dim results() As Object = Me.Invoke("svcCustomer", New Object() {aFirma, anAdresse, anOrt, aPostleitzahl, aLand, aKontaktnachname, anEmail1, aBundesland, aKontaktvorname, aTelefonnummer, aFaxnummer, aReference})
            ' A nil return gives Nothing, so callers must check before reading any member of the
            ' single SvcCustomerResult.
            Return CType(results(0),SvcCustomerResult)
        End Function
        
        Public Overloads Sub svcCustomerAsync(ByVal aFirma As String, ByVal anAdresse As String, ByVal anOrt As String, ByVal aPostleitzahl As String, ByVal aLand As String, ByVal aKontaktnachname As String, ByVal anEmail1 As String, ByVal aBundesland As String, ByVal aKontaktvorname As String, ByVal aTelefonnummer As String, ByVal aFaxnummer As String, ByVal aReference As String)
            Me.svcCustomerAsync(aFirma, anAdresse, anOrt, aPostleitzahl, aLand, aKontaktnachname, anEmail1, aBundesland, aKontaktvorname, aTelefonnummer, aFaxnummer, aReference, Nothing)
        End Sub
        
        ''' <summary>
        ''' The state argument is not sent to the service. It stays with the client and comes back
        ''' in the completion event.
        ''' </summary>
        Public Overloads Sub svcCustomerAsync(ByVal aFirma As String, ByVal anAdresse As String, ByVal anOrt As String, ByVal aPostleitzahl As String, ByVal aLand As String, ByVal aKontaktnachname As String, ByVal anEmail1 As String, ByVal aBundesland As String, ByVal aKontaktvorname As String, ByVal aTelefonnummer As String, ByVal aFaxnummer As String, ByVal aReference As String, ByVal userState As Object)
            If (Me.svcCustomerOperationCompleted Is Nothing) Then
                Me.svcCustomerOperationCompleted = AddressOf Me.OnsvcCustomerOperationCompleted
            End If
            ' The array holds the twelve strings in the blocking method's order, because
            ' InvokeAsync matches them to that method's parameters by position.
            Me.InvokeAsync("svcCustomer", New Object() {aFirma, anAdresse, anOrt, aPostleitzahl, aLand, aKontaktnachname, anEmail1, aBundesland, aKontaktvorname, aTelefonnummer, aFaxnummer, aReference}, Me.svcCustomerOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each finished svcCustomerAsync call. If no handler is attached to
        ''' svcCustomerCompleted, the request still goes out and its result is discarded.
        ''' </summary>
        Private Sub OnsvcCustomerOperationCompleted(ByVal arg As Object)
            If (Not (Me.svcCustomerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A new args object is built for each completion. Its UserState is the same object
                ' that was given to svcCustomerAsync, so a handler can match calls by reference.
                RaiseEvent svcCustomerCompleted(Me, New svcCustomerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same first five identifiers as the provider operations and adds
        ''' aSearchCriteria as the sixth element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcBapiCarrierList", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcBapiCarrierList(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierId As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierIdExt As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aShipperAccount As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aSearchCriteria As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> BapiPrvdCarrierListResult
            ' aSearchCriteria passes through as an unchecked string. Its syntax is whatever the
            ' service accepts.
            Dim results() As Object = Me.Invoke("svcBapiCarrierList", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount, aSearchCriteria})
            Return CType(results(0),BapiPrvdCarrierListResult)
        End Function
        
        Public Overloads Sub svcBapiCarrierListAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String, ByVal aSearchCriteria As String)
            Me.svcBapiCarrierListAsync(aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount, aSearchCriteria, Nothing)
        End Sub
        
        Public Overloads Sub svcBapiCarrierListAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String, ByVal aSearchCriteria As String, ByVal userState As Object)
            If (Me.svcBapiCarrierListOperationCompleted Is Nothing) Then
                Me.svcBapiCarrierListOperationCompleted = AddressOf Me.OnsvcBapiCarrierListOperationCompleted
            End If
            Me.InvokeAsync("svcBapiCarrierList", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount, aSearchCriteria}, Me.svcBapiCarrierListOperationCompleted, userState)
        End Sub
        
        Private Sub OnsvcBapiCarrierListOperationCompleted(ByVal arg As Object)
            ' The backing field is read at completion time. If the last handler is removed before
            ' the result arrives, that result is dropped.
            If (Not (Me.svcBapiCarrierListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent svcBapiCarrierListCompleted(Me, New svcBapiCarrierListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Date and time are sent as plain strings. No format is checked here, so the caller must
        ''' produce whatever format the service expects.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcTrackRequest", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcTrackRequest(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal anAppId As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aLicenseKey As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierId As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aTrackingNumber As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aSdDoc As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aShipperAccount As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aRequestDateUTC As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aRequestTimeUTC As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> TrackRequestResult
            ' Besides the provider identifiers, this operation carries anAppId and aLicenseKey.
            ' The ten values fill the request elements in signature order.
            Dim results() As Object = Me.Invoke("svcTrackRequest", New Object() {aCidk, anAppId, aLicenseKey, aPassword, aCarrierId, aTrackingNumber, aSdDoc, aShipperAccount, aRequestDateUTC, aRequestTimeUTC})
            Return CType(results(0),TrackRequestResult)
        End Function
        
        ''' <summary>
        ''' None of the ten strings is checked. An empty string goes out as an empty element, and
        ''' Nothing goes out as a nil element.
        ''' </summary>
        Public Overloads Sub svcTrackRequestAsync(ByVal aCidk As String, ByVal anAppId As String, ByVal aLicenseKey As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aTrackingNumber As String, ByVal aSdDoc As String, ByVal aShipperAccount As String, ByVal aRequestDateUTC As String, ByVal aRequestTimeUTC As String)
            Me.svcTrackRequestAsync(aCidk, anAppId, aLicenseKey, aPassword, aCarrierId, aTrackingNumber, aSdDoc, aShipperAccount, aRequestDateUTC, aRequestTimeUTC, Nothing)
        End Sub
        
        Public Overloads Sub svcTrackRequestAsync(ByVal aCidk As String, ByVal anAppId As String, ByVal aLicenseKey As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aTrackingNumber As String, ByVal aSdDoc As String, ByVal aShipperAccount As String, ByVal aRequestDateUTC As String, ByVal aRequestTimeUTC As String, ByVal userState As Object)
            If (Me.svcTrackRequestOperationCompleted Is Nothing) Then
                Me.svcTrackRequestOperationCompleted = AddressOf Me.OnsvcTrackRequestOperationCompleted
            End If
            Me.InvokeAsync("svcTrackRequest", New Object() {aCidk, anAppId, aLicenseKey, aPassword, aCarrierId, aTrackingNumber, aSdDoc, aShipperAccount, aRequestDateUTC, aRequestTimeUTC}, Me.svcTrackRequestOperationCompleted, userState)
        End Sub
        
        Private Sub OnsvcTrackRequestOperationCompleted(ByVal arg As Object)
            If (Not (Me.svcTrackRequestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent svcTrackRequestCompleted(Me, New svcTrackRequestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Each entry of someIdocItems is written as its own someIdocItems element directly inside
        ''' the request, with no enclosing list element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcIdoc", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcIdoc(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal anIdocHeader As FlatIdocHeader, <System.Xml.Serialization.XmlElementAttribute("someIdocItems", IsNullable:=true)> ByVal someIdocItems() As FlatIdocItem) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> SvcIdocResult
            ' The header and the items are objects whose members the XmlSerializer writes from
            ' their own type definitions. Changing those types changes the request sent here.
            Dim results() As Object = Me.Invoke("svcIdoc", New Object() {aCidk, aPassword, anIdocHeader, someIdocItems})
            Return CType(results(0),SvcIdocResult)
        End Function
        
        Public Overloads Sub svcIdocAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal anIdocHeader As FlatIdocHeader, ByVal someIdocItems() As FlatIdocItem)
            Me.svcIdocAsync(aCidk, aPassword, anIdocHeader, someIdocItems, Nothing)
        End Sub
        
        Public Overloads Sub svcIdocAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal anIdocHeader As FlatIdocHeader, ByVal someIdocItems() As FlatIdocItem, ByVal userState As Object)
            If (Me.svcIdocOperationCompleted Is Nothing) Then
                Me.svcIdocOperationCompleted = AddressOf Me.OnsvcIdocOperationCompleted
            End If
            ' The item array goes in as a single argument, so the object array always has four
            ' entries, however many items there are.
            Me.InvokeAsync("svcIdoc", New Object() {aCidk, aPassword, anIdocHeader, someIdocItems}, Me.svcIdocOperationCompleted, userState)
        End Sub
        
        Private Sub OnsvcIdocOperationCompleted(ByVal arg As Object)
            If (Not (Me.svcIdocCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent svcIdocCompleted(Me, New svcIdocCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends identifiers only and returns a CheckLicenseResult. Nothing in this class stores
        ''' that result or touches the licence settings.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:checkLicense", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function checkLicense(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal anAppId As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCoid As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aComputername As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> CheckLicenseResult
            ' aComputername goes out exactly as the caller passes it. This method does not read
            ' the machine name itself.
            Dim results() As Object = Me.Invoke("checkLicense", New Object() {aCidk, aPassword, anAppId, aCoid, aComputername})
            ' A nil return gives Nothing, so callers must check before reading any member of the
            ' result.
            Return CType(results(0),CheckLicenseResult)
        End Function
        
        ''' <summary>
        ''' Five values end with aComputername. As in every Async form, the state stays on the
        ''' client.
        ''' </summary>
        Public Overloads Sub checkLicenseAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal anAppId As String, ByVal aCoid As String, ByVal aComputername As String)
            Me.checkLicenseAsync(aCidk, aPassword, anAppId, aCoid, aComputername, Nothing)
        End Sub
        
        Public Overloads Sub checkLicenseAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal anAppId As String, ByVal aCoid As String, ByVal aComputername As String, ByVal userState As Object)
            If (Me.checkLicenseOperationCompleted Is Nothing) Then
                Me.checkLicenseOperationCompleted = AddressOf Me.OncheckLicenseOperationCompleted
            End If
            Me.InvokeAsync("checkLicense", New Object() {aCidk, aPassword, anAppId, aCoid, aComputername}, Me.checkLicenseOperationCompleted, userState)
        End Sub
        
        Private Sub OncheckLicenseOperationCompleted(ByVal arg As Object)
            If (Not (Me.checkLicenseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent checkLicenseCompleted(Me, New checkLicenseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' svcBapiCarPrvdNumberRange, svcBapiCarPrvdTrks and svcBapiCarPrvdMeta take the same five
        ''' parameters as svcBapiCarPrvdUrl, in the same order. Only the operation name and the
        ''' result type differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcBapiCarPrvdNumberRange", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcBapiCarPrvdNumberRange(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierId As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierIdExt As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aShipperAccount As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> BapiCarPrvdNumberRangeResult
            Dim results() As Object = Me.Invoke("svcBapiCarPrvdNumberRange", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount})
            ' The single result is cast directly. A nil return gives Nothing.
            Return CType(results(0),BapiCarPrvdNumberRangeResult)
        End Function
        
        Public Overloads Sub svcBapiCarPrvdNumberRangeAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String)
            Me.svcBapiCarPrvdNumberRangeAsync(aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount, Nothing)
        End Sub
        
        Public Overloads Sub svcBapiCarPrvdNumberRangeAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String, ByVal userState As Object)
            If (Me.svcBapiCarPrvdNumberRangeOperationCompleted Is Nothing) Then
                Me.svcBapiCarPrvdNumberRangeOperationCompleted = AddressOf Me.OnsvcBapiCarPrvdNumberRangeOperationCompleted
            End If
            Me.InvokeAsync("svcBapiCarPrvdNumberRange", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount}, Me.svcBapiCarPrvdNumberRangeOperationCompleted, userState)
        End Sub
        
        Private Sub OnsvcBapiCarPrvdNumberRangeOperationCompleted(ByVal arg As Object)
            If (Not (Me.svcBapiCarPrvdNumberRangeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent svcBapiCarPrvdNumberRangeCompleted(Me, New svcBapiCarPrvdNumberRangeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the same five identifiers as the other provider operations, under its own SOAP
        ''' action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcBapiCarPrvdTrks", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcBapiCarPrvdTrks(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierId As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierIdExt As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aShipperAccount As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> BapiCarPrvdTrksResult
            Dim results() As Object = Me.Invoke("svcBapiCarPrvdTrks", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount})
            Return CType(results(0),BapiCarPrvdTrksResult)
        End Function
        
        Public Overloads Sub svcBapiCarPrvdTrksAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String)
            Me.svcBapiCarPrvdTrksAsync(aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount, Nothing)
        End Sub
        
        Public Overloads Sub svcBapiCarPrvdTrksAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String, ByVal userState As Object)
            If (Me.svcBapiCarPrvdTrksOperationCompleted Is Nothing) Then
                Me.svcBapiCarPrvdTrksOperationCompleted = AddressOf Me.OnsvcBapiCarPrvdTrksOperationCompleted
            End If
            Me.InvokeAsync("svcBapiCarPrvdTrks", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount}, Me.svcBapiCarPrvdTrksOperationCompleted, userState)
        End Sub
        
        Private Sub OnsvcBapiCarPrvdTrksOperationCompleted(ByVal arg As Object)
            If (Not (Me.svcBapiCarPrvdTrksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent svcBapiCarPrvdTrksCompleted(Me, New svcBapiCarPrvdTrksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Like svcBapiCarPrvdUrl this returns an array; the other operations return a single
        ''' result object.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcBapiCarPrvdMeta", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcBapiCarPrvdMeta(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierId As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCarrierIdExt As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aShipperAccount As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> BapiCarPrvdMetaResult()
            ' Sends the same five-value request as svcBapiCarPrvdUrl, under another operation
            ' name.
            Dim results() As Object = Me.Invoke("svcBapiCarPrvdMeta", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount})
            Return CType(results(0),BapiCarPrvdMetaResult())
        End Function
        
        Public Overloads Sub svcBapiCarPrvdMetaAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String)
            Me.svcBapiCarPrvdMetaAsync(aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount, Nothing)
        End Sub
        
        Public Overloads Sub svcBapiCarPrvdMetaAsync(ByVal aCidk As String, ByVal aPassword As String, ByVal aCarrierId As String, ByVal aCarrierIdExt As String, ByVal aShipperAccount As String, ByVal userState As Object)
            If (Me.svcBapiCarPrvdMetaOperationCompleted Is Nothing) Then
                Me.svcBapiCarPrvdMetaOperationCompleted = AddressOf Me.OnsvcBapiCarPrvdMetaOperationCompleted
            End If
            Me.InvokeAsync("svcBapiCarPrvdMeta", New Object() {aCidk, aPassword, aCarrierId, aCarrierIdExt, aShipperAccount}, Me.svcBapiCarPrvdMetaOperationCompleted, userState)
        End Sub
        
        Private Sub OnsvcBapiCarPrvdMetaOperationCompleted(ByVal arg As Object)
            If (Not (Me.svcBapiCarPrvdMetaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent svcBapiCarPrvdMetaCompleted(Me, New svcBapiCarPrvdMetaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The parameter name aLicensKey is also the element name in the request. It must keep this
        ''' exact spelling for the service to find the value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:svcIdoc2", RequestNamespace:="http://webservice.wellanor.com", ResponseNamespace:="http://webservice.wellanor.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function svcIdoc2(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aCidk As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal aLicensKey As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> SvcIdoc2Result
            ' Three values only, in signature order.
            Dim results() As Object = Me.Invoke("svcIdoc2", New Object() {aCidk, aPassword, aLicensKey})
            Return CType(results(0),SvcIdoc2Result)
        End Function
        
        Public Overloads Sub svcIdoc2Async(ByVal aCidk As String, ByVal aPassword As String, ByVal aLicensKey As String)
            Me.svcIdoc2Async(aCidk, aPassword, aLicensKey, Nothing)
        End Sub
        
        Public Overloads Sub svcIdoc2Async(ByVal aCidk As String, ByVal aPassword As String, ByVal aLicensKey As String, ByVal userState As Object)
            If (Me.svcIdoc2OperationCompleted Is Nothing) Then
                Me.svcIdoc2OperationCompleted = AddressOf Me.OnsvcIdoc2OperationCompleted
            End If
            Me.InvokeAsync("svcIdoc2", New Object() {aCidk, aPassword, aLicensKey}, Me.svcIdoc2OperationCompleted, userState)
        End Sub
        
        Private Sub OnsvcIdoc2OperationCompleted(ByVal arg As Object)
            If (Not (Me.svcIdoc2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent svcIdoc2Completed(Me, New svcIdoc2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Aborts the pending call that was started with this same userState object. Its completion
        ''' event is still raised, with Cancelled set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' This body only forwards to the base, so calling CancelAsync through a base-typed
            ' reference has the same effect.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides what counts as local for the constructor and the Url setter, by host name and
        ''' port alone. The scheme and the path play no part.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing returns false here instead of reaching the Uri constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' When the old address is Nothing, this returns False, so the Url setter's first
                ' test fails and credentials stay as they are.
                Return false
            End If
            ' A string that is not an absolute URI makes this constructor throw
            ' UriFormatException. That exception then comes out of the constructor or the Url
            ' setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Ports below 1024 fail first. A URL with no port takes its scheme's default, so
            ' localhost over HTTP on 80 or HTTPS on 443 counts as remote, while localhost on 8080
            ' counts as local. The host is compared by name, so a numeric loopback address counts
            ' as remote.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Any other host name returns False, even one that names this computer.
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Each handler type names its own event args class. A handler written for one operation
    ''' therefore cannot be attached to another operation's event.
    ''' </summary>
    Public Delegate Sub svcBapiCarPrvdUrlCompletedEventHandler(ByVal sender As Object, ByVal e As svcBapiCarPrvdUrlCompletedEventArgs)
    
    Public Delegate Sub svcCustomerCompletedEventHandler(ByVal sender As Object, ByVal e As svcCustomerCompletedEventArgs)
    
    Public Delegate Sub svcBapiCarrierListCompletedEventHandler(ByVal sender As Object, ByVal e As svcBapiCarrierListCompletedEventArgs)
    
    Public Delegate Sub svcTrackRequestCompletedEventHandler(ByVal sender As Object, ByVal e As svcTrackRequestCompletedEventArgs)
    
    Public Delegate Sub svcIdocCompletedEventHandler(ByVal sender As Object, ByVal e As svcIdocCompletedEventArgs)
    
    ''' <summary>
    ''' The sender the handler receives is the client instance that raised the event, so one handler
    ''' can serve several client instances.
    ''' </summary>
    Public Delegate Sub checkLicenseCompletedEventHandler(ByVal sender As Object, ByVal e As checkLicenseCompletedEventArgs)
    
    Public Delegate Sub svcBapiCarPrvdNumberRangeCompletedEventHandler(ByVal sender As Object, ByVal e As svcBapiCarPrvdNumberRangeCompletedEventArgs)
    
    Public Delegate Sub svcBapiCarPrvdTrksCompletedEventHandler(ByVal sender As Object, ByVal e As svcBapiCarPrvdTrksCompletedEventArgs)
    
    Public Delegate Sub svcBapiCarPrvdMetaCompletedEventHandler(ByVal sender As Object, ByVal e As svcBapiCarPrvdMetaCompletedEventArgs)
    
    Public Delegate Sub svcIdoc2CompletedEventHandler(ByVal sender As Object, ByVal e As svcIdoc2CompletedEventArgs)
    
End Namespace
