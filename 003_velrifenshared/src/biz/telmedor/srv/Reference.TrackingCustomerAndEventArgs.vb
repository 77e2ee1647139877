' Holds the types that XmlSerializer maps to and from the service replies for tracking, carrier
' lists and customer lookups. It also holds one completion event argument class for each
' asynchronous service operation. Each data class is a set of private fields behind plain
' properties with no logic. Because XML element names are taken from the property names, renaming
' a property changes what is read and written. The result classes pair an Integer resultCode with
' a comment and, where present, an array of item records. Each event argument class keeps the raw
' results array of a finished call and exposes its first element, cast to the operation's result
' type, through Result.
Namespace biz.telmedor.srv
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://trackrequest.webservice.wellanor.com/xsd")>  _
    Partial Public Class TrackdataBuffer
        
        ''' <summary>
        ''' One tracking record inside TrackRequestResult.xsiTrackdataBuffers. All thirteen members
        ''' are Strings, so dates, times, time zones and status values arrive as the raw text of the
        ''' reply, and any parsing or comparison happens in the caller.
        ''' </summary>
        Private carrierIdField As String
        
        Private deliverLocField As String
        
        Private deliverToField As String
        
        Private shipperAccountField As String
        
        ''' <summary>
        ''' Kept as plain text; nothing here checks that the value is a well-formed address.
        ''' </summary>
        Private signatureUrlField As String
        
        ''' <summary>
        ''' trackDate, trackTime and trackTimeZone are three separate strings. Combining them into
        ''' one point in time, if needed, happens outside this class.
        ''' </summary>
        Private trackDateField As String
        
        Private trackLocField As String
        
        Private trackStatusField As String
        
        Private trackStatusDetailField As String
        
        Private trackTextField As String
        
        Private trackTimeField As String
        
        Private trackTimeZoneField As String
        
        Private trackingNumberField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property carrierId() As String
            Get
                ' The accessors only store and return the backing field, with no trimming,
                ' validation or defaulting. An element missing from the reply therefore leaves the
                ' value Nothing.
                Return Me.carrierIdField
            End Get
            Set
                Me.carrierIdField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property deliverLoc() As String
            Get
                ' IsNullable:=true makes XmlSerializer write a Nothing value as an empty element
                ' marked xsi:nil instead of leaving it out. Such an element is read back as
                ' Nothing.
                Return Me.deliverLocField
            End Get
            Set
                Me.deliverLocField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property deliverTo() As String
            Get
                Return Me.deliverToField
            End Get
            Set
                Me.deliverToField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property shipperAccount() As String
            Get
                Return Me.shipperAccountField
            End Get
            Set
                Me.shipperAccountField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property signatureUrl() As String
            Get
                Return Me.signatureUrlField
            End Get
            Set
                Me.signatureUrlField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackDate() As String
            Get
                Return Me.trackDateField
            End Get
            Set
                Me.trackDateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackLoc() As String
            Get
                Return Me.trackLocField
            End Get
            Set
                Me.trackLocField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackStatus() As String
            Get
                Return Me.trackStatusField
            End Get
            Set
                Me.trackStatusField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackStatusDetail() As String
            Get
                Return Me.trackStatusDetailField
            End Get
            Set
                Me.trackStatusDetailField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackText() As String
            Get
                Return Me.trackTextField
            End Get
            Set
                Me.trackTextField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackTime() As String
            Get
                Return Me.trackTimeField
            End Get
            Set
                Me.trackTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackTimeZone() As String
            Get
                Return Me.trackTimeZoneField
            End Get
            Set
                Me.trackTimeZoneField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackingNumber() As String
            Get
                ' Element matching uses the property name exactly, and XML names are
                ' case-sensitive, so an element spelled TrackingNumber in a reply would not fill
                ' this property.
                Return Me.trackingNumberField
            End Get
            Set
                Me.trackingNumberField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://trackrequest.webservice.wellanor.com/xsd")>  _
    Partial Public Class TrackRequestResult
        
        ''' <summary>
        ''' Reply of the tracking request: a comment text, a numeric resultCode whose presence is
        ''' reported separately, and the list of tracking records.
        ''' </summary>
        Private commentField As String
        
        ''' <summary>
        ''' An Integer cannot hold Nothing, so this member has no IsNullable setting. When the
        ''' element is absent it stays at 0.
        ''' </summary>
        Private resultCodeField As Integer
        
        ''' <summary>
        ''' XmlSerializer treats a Boolean member named after another member plus Specified as that
        ''' member's presence flag. It sets the flag to True when resultCode is read, and it writes
        ''' resultCode only while the flag is True. A resultCode of 0 with this flag False therefore
        ''' means no code was sent, not a code of 0.
        ''' </summary>
        Private resultCodeFieldSpecified As Boolean
        
        Private xsiTrackdataBuffersField() As TrackdataBuffer
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property resultCode() As Integer
            Get
                Return Me.resultCodeField
            End Get
            Set
                Me.resultCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property resultCodeSpecified() As Boolean
            Get
                ' XmlIgnore keeps the presence flag from becoming an element of its own; it is
                ' only used by the serializer for resultCode.
                Return Me.resultCodeFieldSpecified
            End Get
            Set
                Me.resultCodeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("xsiTrackdataBuffers", IsNullable:=true)>  _
        Public Property xsiTrackdataBuffers() As TrackdataBuffer()
            Get
                ' Each TrackdataBuffer becomes its own sibling element named xsiTrackdataBuffers
                ' directly inside the result, with no wrapping list element. When a reply has
                ' none, the property stays Nothing rather than holding an empty array, so callers
                ' check for Nothing before iterating.
                Return Me.xsiTrackdataBuffersField
            End Get
            Set
                ' The array is stored by reference, so later changes to its items are seen through
                ' the property.
                Me.xsiTrackdataBuffersField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://prvdcarrierlist.webservice.wellanor.com/xsd")>  _
    Partial Public Class XsiIdent
        
        ''' <summary>
        ''' One entry of the carrier list reply, with nine String members. It sits in a different
        ''' XML namespace from the tracking types, so the serializer will not map a tracking element
        ''' onto this class or the reverse.
        ''' </summary>
        Private carrierIdField As String
        
        Private cityField As String
        
        Private countryIsoField As String
        
        Private infoUrlField As String
        
        Private nameField As String
        
        Private reloadListField As String
        
        Private setupXmlField As String
        
        Private streetField As String
        
        Private xmlFlagField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property carrierId() As String
            Get
                ' TrackdataBuffer also has a carrierId. Nothing here links the two, so any lookup
                ' between tracking records and carrier entries compares these strings in the
                ' calling code.
                Return Me.carrierIdField
            End Get
            Set
                Me.carrierIdField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property city() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property countryIso() As String
            Get
                ' No length or case check is applied; whatever text the reply holds is kept.
                Return Me.countryIsoField
            End Get
            Set
                Me.countryIsoField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property infoUrl() As String
            Get
                Return Me.infoUrlField
            End Get
            Set
                Me.infoUrlField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property name() As String
            Get
                ' The lower-case property name is also the element name, so the reply must use a
                ' name element in exactly this case.
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property reloadList() As String
            Get
                Return Me.reloadListField
            End Get
            Set
                Me.reloadListField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property setupXml() As String
            Get
                ' Despite its name this is an ordinary String. XmlSerializer escapes any markup in
                ' it on output and returns it as text on input, so its content has to be parsed
                ' separately if needed.
                Return Me.setupXmlField
            End Get
            Set
                Me.setupXmlField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property street() As String
            Get
                Return Me.streetField
            End Get
            Set
                Me.streetField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property xmlFlag() As String
            Get
                Return Me.xmlFlagField
            End Get
            Set
                Me.xmlFlagField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://prvdcarrierlist.webservice.wellanor.com/xsd")>  _
    Partial Public Class BapiPrvdCarrierListResult
        
        ''' <summary>
        ''' Reply of the carrier list request. It has the same comment, resultCode and
        ''' resultCodeSpecified arrangement as TrackRequestResult, but its items are XsiIdent
        ''' entries in their own namespace.
        ''' </summary>
        Private commentField As String
        
        Private resultCodeField As Integer
        
        Private resultCodeFieldSpecified As Boolean
        
        Private xsiIdentsField() As XsiIdent
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property resultCode() As Integer
            Get
                Return Me.resultCodeField
            End Get
            Set
                Me.resultCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property resultCodeSpecified() As Boolean
            Get
                Return Me.resultCodeFieldSpecified
            End Get
            Set
                Me.resultCodeFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("xsiIdents", IsNullable:=true)>  _
        Public Property xsiIdents() As XsiIdent()
            Get
                ' The entries are repeated xsiIdents elements with no wrapper. When the reply
                ' lists none, the array stays Nothing.
                Return Me.xsiIdentsField
            End Get
            Set
                Me.xsiIdentsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://customer.webservice.wellanor.com/xsd")>  _
    Partial Public Class SvcCustomerResult
        
        ''' <summary>
        ''' Reply of the customer request. It has no item list, only cidk next to the comment and
        ''' the resultCode pair.
        ''' </summary>
        Private cidkField As String
        
        Private commentField As String
        
        Private resultCodeField As Integer
        
        Private resultCodeFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property cidk() As String
            Get
                ' Held as a String, so leading zeros and letters in the returned value survive
                ' unchanged.
                Return Me.cidkField
            End Get
            Set
                Me.cidkField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property resultCode() As Integer
            Get
                Return Me.resultCodeField
            End Get
            Set
                Me.resultCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property resultCodeSpecified() As Boolean
            Get
                ' As in the other result classes, a 0 in resultCode counts as a returned code only
                ' while this flag is True.
                Return Me.resultCodeFieldSpecified
            End Get
            Set
                Me.resultCodeFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcBapiCarPrvdUrlCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Return values handed over by the finished asynchronous call. Each class here reads only
        ''' element 0 and never changes the array.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in the same assembly creates these objects. The exception,
        ''' cancelled and userState values go to AsyncCompletedEventArgs, which exposes them as
        ''' Error, Cancelled and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Me is needed because the parameter has the same name as the field; without it the
            ' parameter would be assigned to itself.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As BapiCarPrvdUrlResult()
            Get
                ' RaiseExceptionIfNecessary throws a TargetInvocationException wrapping Error when
                ' the call failed, and an InvalidOperationException when it was cancelled. Result
                ' should therefore be read only after checking Error and Cancelled, or inside a
                ' Try block.
                Me.RaiseExceptionIfNecessary
                ' The URL operation returns an array of results. A results array whose element 0
                ' has another type raises InvalidCastException here.
                Return CType(Me.results(0),BapiCarPrvdUrlResult())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcCustomerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As SvcCustomerResult
            Get
                Me.RaiseExceptionIfNecessary
                ' This operation returns a single SvcCustomerResult, not an array. Result runs the
                ' failure check and the cast on each read and hands back the same object every
                ' time.
                Return CType(Me.results(0),SvcCustomerResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcBapiCarrierListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As BapiPrvdCarrierListResult
            Get
                Me.RaiseExceptionIfNecessary
                ' The carrier entries themselves are in xsiIdents of the returned object and may
                ' be Nothing even after a successful call.
                Return CType(Me.results(0),BapiPrvdCarrierListResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcTrackRequestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As TrackRequestResult
            Get
                Me.RaiseExceptionIfNecessary
                ' The tracking records are in xsiTrackdataBuffers of the returned object, so a
                ' successful call can still yield no records.
                Return CType(Me.results(0),TrackRequestResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcIdocCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As SvcIdocResult
            Get
                Me.RaiseExceptionIfNecessary
                ' Same pattern as the other operations, typed to SvcIdocResult.
                Return CType(Me.results(0),SvcIdocResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class checkLicenseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As CheckLicenseResult
            Get
                Me.RaiseExceptionIfNecessary
                ' The license check goes through the same failure check, so a failed or cancelled
                ' call throws here instead of returning Nothing.
                Return CType(Me.results(0),CheckLicenseResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcBapiCarPrvdNumberRangeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As BapiCarPrvdNumberRangeResult
            Get
                Me.RaiseExceptionIfNecessary
                ' A single BapiCarPrvdNumberRangeResult comes back for this operation.
                Return CType(Me.results(0),BapiCarPrvdNumberRangeResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcBapiCarPrvdTrksCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As BapiCarPrvdTrksResult
            Get
                Me.RaiseExceptionIfNecessary
                ' A single BapiCarPrvdTrksResult comes back for this operation.
                Return CType(Me.results(0),BapiCarPrvdTrksResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcBapiCarPrvdMetaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As BapiCarPrvdMetaResult()
            Get
                Me.RaiseExceptionIfNecessary
                ' Like the URL operation, this one returns an array, here of
                ' BapiCarPrvdMetaResult. Callers index or loop over it rather than reading one
                ' object.
                Return CType(Me.results(0),BapiCarPrvdMetaResult())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class svcIdoc2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As SvcIdoc2Result
            Get
                Me.RaiseExceptionIfNecessary
                ' Typed to SvcIdoc2Result, which is separate from SvcIdocResult, so the results of
                ' the two operations cannot be used interchangeably.
                Return CType(Me.results(0),SvcIdoc2Result)
            End Get
        End Property
    End Class
    
End Namespace
