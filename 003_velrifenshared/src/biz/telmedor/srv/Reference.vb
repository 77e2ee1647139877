' Holds the response data of several SOAP web-service calls as plain classes that XmlSerializer
' fills from incoming XML and can write back out. Each class is a set of private fields behind
' pass-through properties, with no logic, validation or cross-checks between members. The root
' results (SvcIdoc2Result, BapiCarPrvdTrksResult) hold arrays of the flat row classes, so one
' response becomes one object with its nested rows filled in. Each value-type member has an
' XmlIgnore'd ...Specified flag that decides whether its element is written and records whether it
' was read. The property names and XmlType namespaces are the wire contract, so renaming a member
' or changing a namespace changes which XML elements map to it.
Option Strict On
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace biz.telmedor.srv
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://prvdurl.webservice.wellanor.com/xsd")>  _
    Partial Public Class BapiCarPrvdUrlResult
        
        ''' <summary>
        ''' All three members are strings, so this class needs no Specified flags: a missing element
        ''' just leaves the field Nothing after deserialization. Serializable also lets the object
        ''' go through runtime serialization, which copies these private fields directly.
        ''' </summary>
        Private carrierIdField As String
        
        Private urlField As String
        
        Private urlTypeField As String
        
        ''' <summary>
        ''' IsNullable:=True makes a Nothing value serialize as an element carrying xsi:nil="true"
        ''' instead of being left out, and an incoming nil element reads back as Nothing. An empty
        ''' string still produces an ordinary empty element, so Nothing and "" stay distinct on the
        ''' wire.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property carrierId() As String
            Get
                Return Me.carrierIdField
            End Get
            Set
                ' The setter stores the value as given, with no trimming or validation, so a
                ' carrierId of "  7 " keeps its spaces and will not equal "7" in later
                ' comparisons.
                Me.carrierIdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlSerializer uses the property name as the element name here, so the lowercase spelling
        ''' must match the incoming element exactly; renaming the property to Url would stop the
        ''' element from being read.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property url() As String
            Get
                Return Me.urlField
            End Get
            Set
                ' No URL parsing or format check happens on assignment; whatever text the message
                ' held reaches callers verbatim, including relative or malformed values.
                Me.urlField = value
            End Set
        End Property
        
        ''' <summary>
        ''' urlType is an independent string; nothing in this class ties its value to url, so
        ''' setting one never fills, clears or checks the other.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property urlType() As String
            Get
                Return Me.urlTypeField
            End Get
            Set
                Me.urlTypeField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://delegates.wellanor.com/xsd")>  _
    Partial Public Class FlatIdocItem2
        
        ''' <summary>
        ''' docnumField is a Long value type, so it can never be Nothing and defaults to 0; the
        ''' companion flag below is what tells a real 0 from an absent element.
        ''' </summary>
        Private docnumField As Long
        
        ''' <summary>
        ''' Starts False, so a newly built item serializes with no docnum element until a caller
        ''' sets docnumSpecified to True, even if docnum itself was assigned.
        ''' </summary>
        Private docnumFieldSpecified As Boolean
        
        Private fnameField As String
        
        Private fvalueField As String
        
        ''' <summary>
        ''' hlevel is both nullable and flagged, giving three write outcomes instead of two; see the
        ''' property below for the cases.
        ''' </summary>
        Private hlevelField As Global.System.Nullable(Of Integer)
        
        Private hlevelFieldSpecified As Boolean
        
        Private psgnumField As String
        
        Private segnamField As String
        
        ''' <summary>
        ''' segnumField is a plain Integer: it has no nil form, so on the wire it is either a number
        ''' or absent, depending on segnumFieldSpecified.
        ''' </summary>
        Private segnumField As Integer
        
        Private segnumFieldSpecified As Boolean
        
        ''' <summary>
        ''' No XmlElement attribute, so the element takes the property name and is not nillable; a
        ''' value is always written as a number when docnumSpecified is True.
        ''' </summary>
        Public Property docnum() As Long
            Get
                Return Me.docnumField
            End Get
            Set
                Me.docnumField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag from becoming an element of its own. XmlSerializer instead
        ''' pairs any public Boolean named member+Specified with that member: on write, False omits
        ''' docnum entirely; on read, the flag is set True when a docnum element was present.
        ''' Example: docnum = 4711 with docnumSpecified False produces no docnum element at all.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property docnumSpecified() As Boolean
            Get
                Return Me.docnumFieldSpecified
            End Get
            Set
                Me.docnumFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' fname and fvalue are both strings, so any numeric content in fvalue stays text here and
        ''' must be converted by the caller; a nil fvalue reads back as Nothing, not as an empty
        ''' string.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property fname() As String
            Get
                Return Me.fnameField
            End Get
            Set
                Me.fnameField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property fvalue() As String
            Get
                Return Me.fvalueField
            End Get
            Set
                Me.fvalueField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Writing follows three cases: hlevelSpecified False omits the element; True with Nothing
        ''' writes an xsi:nil element; True with a value such as 2 writes an hlevel element holding
        ''' 2.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property hlevel() As Global.System.Nullable(Of Integer)
            Get
                Return Me.hlevelField
            End Get
            Set
                Me.hlevelField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Assigning hlevel alone is not enough to send it: a caller that sets hlevel = 3 but
        ''' leaves this flag False gets no hlevel element in the output.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property hlevelSpecified() As Boolean
            Get
                Return Me.hlevelFieldSpecified
            End Get
            Set
                Me.hlevelFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' psgnum is a string while segnum is an Integer, so the two cannot be compared directly;
        ''' "05" as psgnum and 5 as segnum only match after converting one side.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property psgnum() As String
            Get
                Return Me.psgnumField
            End Get
            Set
                Me.psgnumField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property segnam() As String
            Get
                Return Me.segnamField
            End Get
            Set
                Me.segnamField = value
            End Set
        End Property
        
        ''' <summary>
        ''' On read, an absent segnum leaves 0 here, which is also a usable number; check
        ''' segnumSpecified before relying on the value.
        ''' </summary>
        Public Property segnum() As Integer
            Get
                Return Me.segnumField
            End Get
            Set
                Me.segnumField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same pairing as docnumSpecified: False on write drops the segnum element, so a caller
        ''' who sets segnum = 0 and wants it sent must set this to True as well.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property segnumSpecified() As Boolean
            Get
                Return Me.segnumFieldSpecified
            End Get
            Set
                Me.segnumFieldSpecified = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://idoc.webservice.wellanor.com/xsd")>  _
    Partial Public Class SvcIdoc2Result
        
        ''' <summary>
        ''' Carries the data itself as two independent flat arrays next to comment and resultCode;
        ''' SvcIdocResult has the same comment and resultCode but no arrays.
        ''' </summary>
        Private commentField As String
        
        ''' <summary>
        ''' The array fields are never initialized in this class, so Nothing is a normal state for
        ''' both and callers must test for it before iterating or reading Length.
        ''' </summary>
        Private idocHeadersField() As FlatIdocHeader
        
        Private idocItemsField() As FlatIdocItem2
        
        Private resultCodeField As Integer
        
        Private resultCodeFieldSpecified As Boolean
        
        ''' <summary>
        ''' comment is nillable text; a response that sends it as nil reads back as Nothing, so
        ''' string operations on it need a Nothing check first.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A named XmlElement on an array makes each entry an individual sibling element named
        ''' idocHeaders, with no wrapping parent; two headers appear as two consecutive idocHeaders
        ''' elements. IsNullable here applies to each entry, so a Nothing slot in the array is
        ''' written as a nil element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("idocHeaders", IsNullable:=true)>  _
        Public Property idocHeaders() As FlatIdocHeader()
            Get
                ' The getter returns the stored array reference itself, so changing an element of
                ' the returned array changes this result object as well.
                Return Me.idocHeadersField
            End Get
            Set
                Me.idocHeadersField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Items hold no reference to a header. docnum is the only member that FlatIdocItem2 and
        ''' FlatIdocHeader have in common, and the two arrays are filled independently, so their
        ''' lengths and orders carry no pairing of their own.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("idocItems", IsNullable:=true)>  _
        Public Property idocItems() As FlatIdocItem2()
            Get
                Return Me.idocItemsField
            End Get
            Set
                Me.idocItemsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' resultCode is a plain Integer with no IsNullable, defaulting to 0; a response without
        ''' the element also reads as 0, so resultCodeSpecified is the only way to tell a missing
        ''' code from a code of 0.
        ''' </summary>
        Public Property resultCode() As Integer
            Get
                Return Me.resultCodeField
            End Get
            Set
                Me.resultCodeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' When writing this object out, leaving the flag False drops resultCode from the XML even
        ''' if it holds a nonzero value such as 4.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property resultCodeSpecified() As Boolean
            Get
                Return Me.resultCodeFieldSpecified
            End Get
            Set
                Me.resultCodeFieldSpecified = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://delegates.wellanor.com/xsd")>  _
    Partial Public Class FlatIdocHeader
        
        ''' <summary>
        ''' All 24 string members arrive as raw text with no conversion, so values in credat or
        ''' cretim are not dates or times here and must be parsed by the caller; only docnum and
        ''' trxStatus are typed as numbers.
        ''' </summary>
        Private cimtypField As String
        
        Private credatField As String
        
        Private cretimField As String
        
        Private directField As String
        
        ''' <summary>
        ''' Same Long plus Specified pairing as FlatIdocItem2.docnum; both are Long, so values
        ''' compare directly without conversion.
        ''' </summary>
        Private docnumField As Long
        
        Private docnumFieldSpecified As Boolean
        
        Private docrelField As String
        
        Private doctypField As String
        
        Private idoctpField As String
        
        Private mandtField As String
        
        Private mescodField As String
        
        Private mesfctField As String
        
        Private mestypField As String
        
        ''' <summary>
        ''' The rcv* and snd* members form two parallel groups of four with matching suffixes; each
        ''' is an independent string, and nothing here keeps the groups consistent or rejects equal
        ''' values.
        ''' </summary>
        Private rcvpfcField As String
        
        Private rcvporField As String
        
        Private rcvprnField As String
        
        Private rcvprtField As String
        
        Private serialField As String
        
        Private sndpfcField As String
        
        Private sndporField As String
        
        Private sndprnField As String
        
        Private sndprtField As String
        
        ''' <summary>
        ''' status is text while trxStatus is a nullable Integer; they are separate elements and the
        ''' class keeps no relationship between them.
        ''' </summary>
        Private statusField As String
        
        Private stdmesField As String
        
        Private stdvrsField As String
        
        Private testField As String
        
        ''' <summary>
        ''' Nullable plus a Specified flag, so trxStatus can be absent, nil or a number; see the
        ''' property for the write cases.
        ''' </summary>
        Private trxStatusField As Global.System.Nullable(Of Integer)
        
        Private trxStatusFieldSpecified As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property cimtyp() As String
            Get
                Return Me.cimtypField
            End Get
            Set
                Me.cimtypField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property credat() As String
            Get
                Return Me.credatField
            End Get
            Set
                Me.credatField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property cretim() As String
            Get
                Return Me.cretimField
            End Get
            Set
                Me.cretimField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property direct() As String
            Get
                Return Me.directField
            End Get
            Set
                Me.directField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Not nillable and named by the property itself; with docnumSpecified True a header always
        ''' writes a number, 0 included.
        ''' </summary>
        Public Property docnum() As Long
            Get
                Return Me.docnumField
            End Get
            Set
                Me.docnumField = value
            End Set
        End Property
        
        ''' <summary>
        ''' On read, True means a docnum element was present, so docnum = 0 with this flag True is a
        ''' real header number of 0.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property docnumSpecified() As Boolean
            Get
                Return Me.docnumFieldSpecified
            End Get
            Set
                Me.docnumFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property docrel() As String
            Get
                Return Me.docrelField
            End Get
            Set
                Me.docrelField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property doctyp() As String
            Get
                Return Me.doctypField
            End Get
            Set
                Me.doctypField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property idoctp() As String
            Get
                Return Me.idoctpField
            End Get
            Set
                Me.idoctpField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property mandt() As String
            Get
                Return Me.mandtField
            End Get
            Set
                Me.mandtField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property mescod() As String
            Get
                Return Me.mescodField
            End Get
            Set
                Me.mescodField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property mesfct() As String
            Get
                Return Me.mesfctField
            End Get
            Set
                Me.mesfctField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property mestyp() As String
            Get
                Return Me.mestypField
            End Get
            Set
                Me.mestypField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property rcvpfc() As String
            Get
                Return Me.rcvpfcField
            End Get
            Set
                Me.rcvpfcField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property rcvpor() As String
            Get
                Return Me.rcvporField
            End Get
            Set
                Me.rcvporField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property rcvprn() As String
            Get
                Return Me.rcvprnField
            End Get
            Set
                Me.rcvprnField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like every string member of this class, rcvprt accepts Nothing, which serializes as a
        ''' nil element because of IsNullable.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property rcvprt() As String
            Get
                Return Me.rcvprtField
            End Get
            Set
                Me.rcvprtField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property serial() As String
            Get
                Return Me.serialField
            End Get
            Set
                Me.serialField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sndpfc() As String
            Get
                Return Me.sndpfcField
            End Get
            Set
                Me.sndpfcField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sndpor() As String
            Get
                Return Me.sndporField
            End Get
            Set
                Me.sndporField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sndprn() As String
            Get
                Return Me.sndprnField
            End Get
            Set
                Me.sndprnField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sndprt() As String
            Get
                Return Me.sndprtField
            End Get
            Set
                Me.sndprtField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property stdmes() As String
            Get
                Return Me.stdmesField
            End Get
            Set
                Me.stdmesField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property stdvrs() As String
            Get
                Return Me.stdvrsField
            End Get
            Set
                Me.stdvrsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' test is held as a string, not a Boolean, so any text the message carries is passed
        ''' through unchanged and callers decide how to read it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property test() As String
            Get
                Return Me.testField
            End Get
            Set
                Me.testField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Three write cases: trxStatusSpecified False omits the element; True with Nothing writes
        ''' xsi:nil; True with 12 writes an element holding 12. In VB, comparing a Nothing trxStatus
        ''' with a number yields Nothing, which an If treats as False.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trxStatus() As Global.System.Nullable(Of Integer)
            Get
                Return Me.trxStatusField
            End Get
            Set
                Me.trxStatusField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Flag for trxStatus; when reading, a False here means the response had no trxStatus
        ''' element, regardless of what trxStatus holds.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property trxStatusSpecified() As Boolean
            Get
                Return Me.trxStatusFieldSpecified
            End Get
            Set
                Me.trxStatusFieldSpecified = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://prvdmeta.webservice.wellanor.com/xsd")>  _
    Partial Public Class BapiCarPrvdMetaResult
        
        ''' <summary>
        ''' Flag-like members such as active, mandatory, requeryAlways and saveRecord are strings,
        ''' not Booleans, so no true/false encoding is imposed; each may also be Nothing after a nil
        ''' element. Members are declared in alphabetical order, and XmlSerializer writes elements
        ''' following member order, so moving a property changes where its element appears in
        ''' outgoing XML.
        ''' </summary>
        Private activeField As String
        
        Private bapiCallField As String
        
        Private carrierIdField As String
        
        Private cutLeftField As String
        
        ''' <summary>
        ''' dataLength, sequence, trkReqMax and trkReqTimeout are the only numeric members; each is
        ''' a Nullable(Of Integer) paired with its own Specified flag.
        ''' </summary>
        Private dataLengthField As Global.System.Nullable(Of Integer)
        
        Private dataLengthFieldSpecified As Boolean
        
        Private dataTypeField As String
        
        Private defaultFallbackField As String
        
        Private dependsOnShipPointField As String
        
        Private dependsOnShipToField As String
        
        Private editprogField As String
        
        Private editscreenField As String
        
        Private functionModulField As String
        
        Private functionModul2Field As String
        
        Private labelDataField As String
        
        Private mandatoryField As String
        
        Private numberObjectField As String
        
        Private numberRangeNrField As String
        
        Private qualifierField As String
        
        Private requeryAlwaysField As String
        
        Private saveRecordField As String
        
        Private sdDocCatField As String
        
        Private sdDocCatTopField As String
        
        Private sequenceField As Global.System.Nullable(Of Integer)
        
        Private sequenceFieldSpecified As Boolean
        
        Private trkReqMaxField As Global.System.Nullable(Of Integer)
        
        Private trkReqMaxFieldSpecified As Boolean
        
        Private trkReqTimeoutField As Global.System.Nullable(Of Integer)
        
        Private trkReqTimeoutFieldSpecified As Boolean
        
        Private xsiPrtFldField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property active() As String
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property bapiCall() As String
            Get
                Return Me.bapiCallField
            End Get
            Set
                Me.bapiCallField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property carrierId() As String
            Get
                Return Me.carrierIdField
            End Get
            Set
                Me.carrierIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property cutLeft() As String
            Get
                Return Me.cutLeftField
            End Get
            Set
                Me.cutLeftField = value
            End Set
        End Property
        
        ''' <summary>
        ''' dataLength can be absent, nil or a number; with dataLengthSpecified True and no value
        ''' assigned, the output carries an explicit nil element rather than dropping it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dataLength() As Global.System.Nullable(Of Integer)
            Get
                Return Me.dataLengthField
            End Get
            Set
                Me.dataLengthField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Must be set True by any caller that builds this object and wants dataLength written; the
        ''' property setter does not set it.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dataLengthSpecified() As Boolean
            Get
                Return Me.dataLengthFieldSpecified
            End Get
            Set
                Me.dataLengthFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dataType() As String
            Get
                Return Me.dataTypeField
            End Get
            Set
                Me.dataTypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' defaultFallback is free text stored unchanged; the class does not apply it anywhere or
        ''' substitute it for other empty members.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property defaultFallback() As String
            Get
                Return Me.defaultFallbackField
            End Get
            Set
                Me.defaultFallbackField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dependsOnShipPoint() As String
            Get
                Return Me.dependsOnShipPointField
            End Get
            Set
                Me.dependsOnShipPointField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dependsOnShipTo() As String
            Get
                Return Me.dependsOnShipToField
            End Get
            Set
                Me.dependsOnShipToField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property editprog() As String
            Get
                Return Me.editprogField
            End Get
            Set
                Me.editprogField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property editscreen() As String
            Get
                Return Me.editscreenField
            End Get
            Set
                Me.editscreenField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property functionModul() As String
            Get
                Return Me.functionModulField
            End Get
            Set
                Me.functionModulField = value
            End Set
        End Property
        
        ''' <summary>
        ''' functionModul and functionModul2 are independent elements; setting one does not fill,
        ''' clear or check the other.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property functionModul2() As String
            Get
                Return Me.functionModul2Field
            End Get
            Set
                Me.functionModul2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property labelData() As String
            Get
                Return Me.labelDataField
            End Get
            Set
                Me.labelDataField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property mandatory() As String
            Get
                Return Me.mandatoryField
            End Get
            Set
                Me.mandatoryField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property numberObject() As String
            Get
                Return Me.numberObjectField
            End Get
            Set
                Me.numberObjectField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property numberRangeNr() As String
            Get
                Return Me.numberRangeNrField
            End Get
            Set
                Me.numberRangeNrField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property qualifier() As String
            Get
                Return Me.qualifierField
            End Get
            Set
                Me.qualifierField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property requeryAlways() As String
            Get
                Return Me.requeryAlwaysField
            End Get
            Set
                Me.requeryAlwaysField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property saveRecord() As String
            Get
                Return Me.saveRecordField
            End Get
            Set
                Me.saveRecordField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sdDocCat() As String
            Get
                Return Me.sdDocCatField
            End Get
            Set
                Me.sdDocCatField = value
            End Set
        End Property
        
        ''' <summary>
        ''' sdDocCat and sdDocCatTop are separate strings with no link enforced between them; either
        ''' may be Nothing while the other has a value.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sdDocCatTop() As String
            Get
                Return Me.sdDocCatTopField
            End Get
            Set
                Me.sdDocCatTopField = value
            End Set
        End Property
        
        ''' <summary>
        ''' sequence is nullable, so sorting a list of these results by it must place Nothing
        ''' entries explicitly; a VB comparison involving a Nothing Nullable(Of Integer) yields
        ''' Nothing rather than True or False, which makes naive sort comparisons unreliable.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sequence() As Global.System.Nullable(Of Integer)
            Get
                Return Me.sequenceField
            End Get
            Set
                Me.sequenceField = value
            End Set
        End Property
        
        ''' <summary>
        ''' False on read means the response had no sequence element, which is different from a
        ''' present nil sequence even though both leave sequence as Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property sequenceSpecified() As Boolean
            Get
                Return Me.sequenceFieldSpecified
            End Get
            Set
                Me.sequenceFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' trkReqMax is stored exactly as received; no range check applies, so 0 or a negative
        ''' number passes through unchanged.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trkReqMax() As Global.System.Nullable(Of Integer)
            Get
                Return Me.trkReqMaxField
            End Get
            Set
                Me.trkReqMaxField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property trkReqMaxSpecified() As Boolean
            Get
                Return Me.trkReqMaxFieldSpecified
            End Get
            Set
                Me.trkReqMaxFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' No unit is attached to trkReqTimeout; the integer is stored as received and callers must
        ''' apply their own interpretation and limits.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trkReqTimeout() As Global.System.Nullable(Of Integer)
            Get
                Return Me.trkReqTimeoutField
            End Get
            Set
                Me.trkReqTimeoutField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property trkReqTimeoutSpecified() As Boolean
            Get
                Return Me.trkReqTimeoutFieldSpecified
            End Get
            Set
                Me.trkReqTimeoutFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' xsiPrtFld is an ordinary element named by its property; despite its prefix it is not an
        ''' xsi: attribute, and XmlSerializer handles it like any other nillable string.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property xsiPrtFld() As String
            Get
                Return Me.xsiPrtFldField
            End Get
            Set
                Me.xsiPrtFldField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://prvdtrks.webservice.wellanor.com/xsd")>  _
    Partial Public Class StatusDetail
        
        ''' <summary>
        ''' StatusDetail and StatusDetailDesc share three members with the same names and types but
        ''' are separate classes with no inheritance, so one cannot be cast to the other; copying
        ''' between them goes member by member.
        ''' </summary>
        Private carrierIdField As String
        
        Private trackStatusField As String
        
        Private trackStatusDetailField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property carrierId() As String
            Get
                Return Me.carrierIdField
            End Get
            Set
                Me.carrierIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackStatus() As String
            Get
                Return Me.trackStatusField
            End Get
            Set
                Me.trackStatusField = value
            End Set
        End Property
        
        ''' <summary>
        ''' trackStatusDetail is held as text; two entries with the same trackStatus may carry
        ''' different detail strings, and nothing here enforces uniqueness.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackStatusDetail() As String
            Get
                Return Me.trackStatusDetailField
            End Get
            Set
                Me.trackStatusDetailField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://prvdtrks.webservice.wellanor.com/xsd")>  _
    Partial Public Class StatusDetailDesc
        
        Private carrierIdField As String
        
        Private trackStatusField As String
        
        Private trackStatusDetailField As String
        
        ''' <summary>
        ''' trackStatusDetailDesc is the one member that StatusDetail lacks; copying a
        ''' StatusDetailDesc into a StatusDetail loses this value.
        ''' </summary>
        Private trackStatusDetailDescField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property carrierId() As String
            Get
                Return Me.carrierIdField
            End Get
            Set
                Me.carrierIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackStatus() As String
            Get
                Return Me.trackStatusField
            End Get
            Set
                Me.trackStatusField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackStatusDetail() As String
            Get
                Return Me.trackStatusDetailField
            End Get
            Set
                Me.trackStatusDetailField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackStatusDetailDesc() As String
            Get
                Return Me.trackStatusDetailDescField
            End Get
            Set
                Me.trackStatusDetailDescField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://prvdtrks.webservice.wellanor.com/xsd")>  _
    Partial Public Class BapiCarPrvdTrksResult
        
        ''' <summary>
        ''' carrierId appears both here and on each StatusDetail and StatusDetailDesc entry; the
        ''' class does not check that they agree.
        ''' </summary>
        Private carrierIdField As String
        
        Private statusDetailDescsField() As StatusDetailDesc
        
        Private statusDetailsField() As StatusDetail
        
        ''' <summary>
        ''' A single trackStatusDetail also sits at the top level, separate from the per-entry
        ''' values in the two arrays; it is not derived from them.
        ''' </summary>
        Private trackStatusDetailField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property carrierId() As String
            Get
                Return Me.carrierIdField
            End Get
            Set
                Me.carrierIdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each entry becomes its own statusDetailDescs element with no wrapper. The field is never
        ''' given a default, so callers should test for Nothing before iterating, because this class
        ''' never substitutes an empty array.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("statusDetailDescs", IsNullable:=true)>  _
        Public Property statusDetailDescs() As StatusDetailDesc()
            Get
                Return Me.statusDetailDescsField
            End Get
            Set
                Me.statusDetailDescsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' statusDetails and statusDetailDescs are filled independently; entry i in one has no
        ''' guaranteed relation to entry i in the other, and their lengths may differ.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("statusDetails", IsNullable:=true)>  _
        Public Property statusDetails() As StatusDetail()
            Get
                Return Me.statusDetailsField
            End Get
            Set
                Me.statusDetailsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property trackStatusDetail() As String
            Get
                Return Me.trackStatusDetailField
            End Get
            Set
                Me.trackStatusDetailField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://prvdnumberrange.webservice.wellanor.com/xsd")>  _
    Partial Public Class BapiCarPrvdNumberRangeResult
        
        ''' <summary>
        ''' All members except resultCode are strings, so the range bounds carry no numeric type
        ''' here.
        ''' </summary>
        Private carrierIdField As String
        
        Private commentField As String
        
        ''' <summary>
        ''' numberFrom and numberTo compare as text: "900" sorts after "1000" as strings even though
        ''' it is smaller as a number, and leading zeros such as "0042" are kept. Convert both
        ''' before any range check.
        ''' </summary>
        Private numberFromField As String
        
        Private numberToField As String
        
        ''' <summary>
        ''' Plain Integer defaulting to 0, paired with resultCodeFieldSpecified so an absent code is
        ''' not mistaken for 0.
        ''' </summary>
        Private resultCodeField As Integer
        
        Private resultCodeFieldSpecified As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property carrierId() As String
            Get
                Return Me.carrierIdField
            End Get
            Set
                Me.carrierIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property numberFrom() As String
            Get
                Return Me.numberFromField
            End Get
            Set
                Me.numberFromField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property numberTo() As String
            Get
                Return Me.numberToField
            End Get
            Set
                Me.numberToField = value
            End Set
        End Property
        
        ''' <summary>
        ''' When reading, check resultCodeSpecified first; resultCode = 0 with the flag False means
        ''' the element was missing.
        ''' </summary>
        Public Property resultCode() As Integer
            Get
                Return Me.resultCodeField
            End Get
            Set
                Me.resultCodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property resultCodeSpecified() As Boolean
            Get
                Return Me.resultCodeFieldSpecified
            End Get
            Set
                Me.resultCodeFieldSpecified = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://checklicense.webservice.wellanor.com/xsd")>  _
    Partial Public Class CheckLicenseResult
        
        ''' <summary>
        ''' active is a non-nullable Boolean defaulting to False, so an absent element and an
        ''' explicit false both read as False; activeFieldSpecified separates the two.
        ''' </summary>
        Private activeField As Boolean
        
        Private activeFieldSpecified As Boolean
        
        Private commentField As String
        
        Private customerNameField As String
        
        Private licenseKeyField As String
        
        Private resultCodeField As Integer
        
        Private resultCodeFieldSpecified As Boolean
        
        Private urlField As String
        
        ''' <summary>
        ''' version uses Decimal, so a value such as 0.1 is held exactly rather than approximated as
        ''' a binary Double would be; it is nullable and flagged like the integer members elsewhere.
        ''' </summary>
        Private versionField As Global.System.Nullable(Of Decimal)
        
        Private versionFieldSpecified As Boolean
        
        ''' <summary>
        ''' No IsNullable, so active has no nil form: on write it is either true/false or omitted,
        ''' depending on activeSpecified.
        ''' </summary>
        Public Property active() As Boolean
            Get
                Return Me.activeField
            End Get
            Set
                Me.activeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property activeSpecified() As Boolean
            Get
                Return Me.activeFieldSpecified
            End Get
            Set
                Me.activeFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property customerName() As String
            Get
                Return Me.customerNameField
            End Get
            Set
                Me.customerNameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' licenseKey is stored exactly as received, with no trimming or format check; like the
        ''' other strings, a nil element leaves it Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property licenseKey() As String
            Get
                Return Me.licenseKeyField
            End Get
            Set
                Me.licenseKeyField = value
            End Set
        End Property
        
        Public Property resultCode() As Integer
            Get
                Return Me.resultCodeField
            End Get
            Set
                Me.resultCodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property resultCodeSpecified() As Boolean
            Get
                Return Me.resultCodeFieldSpecified
            End Get
            Set
                Me.resultCodeFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property url() As String
            Get
                Return Me.urlField
            End Get
            Set
                Me.urlField = value
            End Set
        End Property
        
        ''' <summary>
        ''' version can be absent, nil or a number; with versionSpecified True and a value of 1.5,
        ''' the element is written holding 1.5.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property version() As Global.System.Nullable(Of Decimal)
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Starts False, so a version assigned on a new object is not written until this flag is
        ''' also set True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property versionSpecified() As Boolean
            Get
                Return Me.versionFieldSpecified
            End Get
            Set
                Me.versionFieldSpecified = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://idoc.webservice.wellanor.com/xsd")>  _
    Partial Public Class SvcIdocResult
        
        ''' <summary>
        ''' Holds only a comment and a code; unlike SvcIdoc2Result it carries no header or item
        ''' arrays.
        ''' </summary>
        Private commentField As String
        
        Private resultCodeField As Integer
        
        Private resultCodeFieldSpecified As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Defaults to 0 like the other resultCode members, so use resultCodeSpecified to tell a
        ''' missing code from 0.
        ''' </summary>
        Public Property resultCode() As Integer
            Get
                Return Me.resultCodeField
            End Get
            Set
                Me.resultCodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property resultCodeSpecified() As Boolean
            Get
                Return Me.resultCodeFieldSpecified
            End Get
            Set
                Me.resultCodeFieldSpecified = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://delegates.wellanor.com/xsd")>  _
    Partial Public Class FlatIdocItem
        
        ''' <summary>
        ''' Same members as FlatIdocItem2 minus docnum and docnumSpecified, but an unrelated class,
        ''' so an instance of one cannot be passed where the other is expected; converting needs a
        ''' member-by-member copy, with docnum set by hand.
        ''' </summary>
        Private fnameField As String
        
        Private fvalueField As String
        
        ''' <summary>
        ''' Nullable plus a Specified flag, so hlevel can be absent, nil or a number, exactly as in
        ''' FlatIdocItem2.
        ''' </summary>
        Private hlevelField As Global.System.Nullable(Of Integer)
        
        Private hlevelFieldSpecified As Boolean
        
        Private psgnumField As String
        
        Private segnamField As String
        
        ''' <summary>
        ''' Plain Integer with no nil form; it is either written as a number or omitted, according
        ''' to segnumFieldSpecified.
        ''' </summary>
        Private segnumField As Integer
        
        Private segnumFieldSpecified As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property fname() As String
            Get
                Return Me.fnameField
            End Get
            Set
                Me.fnameField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property fvalue() As String
            Get
                Return Me.fvalueField
            End Get
            Set
                Me.fvalueField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property hlevel() As Global.System.Nullable(Of Integer)
            Get
                Return Me.hlevelField
            End Get
            Set
                Me.hlevelField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property hlevelSpecified() As Boolean
            Get
                Return Me.hlevelFieldSpecified
            End Get
            Set
                Me.hlevelFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property psgnum() As String
            Get
                Return Me.psgnumField
            End Get
            Set
                Me.psgnumField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property segnam() As String
            Get
                Return Me.segnamField
            End Get
            Set
                Me.segnamField = value
            End Set
        End Property
        
        ''' <summary>
        ''' An absent segnum reads as 0, so check segnumSpecified before treating 0 as a real
        ''' segment number.
        ''' </summary>
        Public Property segnum() As Integer
            Get
                Return Me.segnumField
            End Get
            Set
                Me.segnumField = value
            End Set
        End Property
        
        ''' <summary>
        ''' False on write drops segnum from the output even when segnum holds a nonzero value such
        ''' as 3.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property segnumSpecified() As Boolean
            Get
                Return Me.segnumFieldSpecified
            End Get
            Set
                Me.segnumFieldSpecified = value
            End Set
        End Property
    End Class
    
End Namespace
