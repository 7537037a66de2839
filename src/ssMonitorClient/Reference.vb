Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ssMonitorClient
    
    ''' <summary>
    ''' Client of the monitor client web service. GETDATA returns the department monitoring
    ''' configuration of the user whose session cookies go with the request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DominoSoapBinding", [Namespace]:="urn:DefaultNamespace")>  _
    Public Class MonitorDataService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' No CookieContainer is set here. SoapHttpClientProtocol sends cookies only from one, so a
        ''' caller must assign one holding the login cookies before GETDATA for the session to reach
        ''' the server.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default._2nd_Signal_Monitor_ssMonitorClient_MonitorDataService
        End Sub
        
        ''' <summary>
        ''' The method is RPC/encoded with an empty SOAPAction. The request element is GETDATA in
        ''' urn:DefaultNamespace, and the return value is read from GETDATAReturn inside
        ''' GETDATAResponse.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="urn:DefaultNamespace", ResponseNamespace:="urn:DefaultNamespace")>  _
        Public Function GETDATA() As <System.Xml.Serialization.SoapElementAttribute("GETDATAReturn")> DEPTMONITORINFOSET
            ' GETDATA takes no arguments, hence the empty array. Invoke throws a SoapException
            ' when the server answers with a SOAP fault, and a WebException on an HTTP error.
            Dim results() As Object = Me.Invoke("GETDATA", New Object(-1) {})
            ' The first result is the return value. A nil GETDATAReturn gives Nothing, which the
            ' manager's completion handler treats as no data.
            Return CType(results(0),DEPTMONITORINFOSET)
        End Function
    End Class
    
    ''' <summary>
    ''' A STATUS above 0 means the service refused the request, and ERRORTXT says why; the
    ''' arrays are then Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:DefaultNamespace")>  _
    Public Class DEPTMONITORINFOSET
        
        Private sTATUSField As Integer
        
        Private eRRORTXTField As String
        
        Private dEPARTMENTSField() As DEPTINFO
        
        Private sUBSCRIPTIONSField() As SUBSCRIPTIONINFO
        
        Public Property STATUS() As Integer
            Get
                Return Me.sTATUSField
            End Get
            Set
                Me.sTATUSField = value
            End Set
        End Property
        
        Public Property ERRORTXT() As String
            Get
                Return Me.eRRORTXTField
            End Get
            Set
                Me.eRRORTXTField = value
            End Set
        End Property
        
        ''' <summary>
        ''' IsNullable lets an element marked xsi:nil="true" deserialize to Nothing. That is how a
        ''' refused request arrives, and why the manager checks this array before use.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(IsNullable:=true)>  _
        Public Property DEPARTMENTS() As DEPTINFO()
            Get
                Return Me.dEPARTMENTSField
            End Get
            Set
                Me.dEPARTMENTSField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This array is nil on a refused request, like DEPARTMENTS. When it is present, it holds
        ''' only the calling user's subscriptions.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(IsNullable:=true)>  _
        Public Property SUBSCRIPTIONS() As SUBSCRIPTIONINFO()
            Get
                Return Me.sUBSCRIPTIONSField
            End Get
            Set
                Me.sUBSCRIPTIONSField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:DefaultNamespace")>  _
    Public Class DEPTINFO
        
        ''' <summary>
        ''' DEPTID is what a SUBSCRIPTIONINFO refers to; it is copied into outboundservice.deptid
        ''' but is not the service's key.
        ''' </summary>
        Private dEPTIDField As String
        
        Private dEPTNAMEField As String
        
        Private hOSTADDRESSField As String
        
        Private uSERNAMEField As String
        
        Private pASSWORDField As String
        
        Private eXTENSIONField As String
        
        Private rECONNECTEXTENSIONField As String
        
        Private aUTORECONNECTField As Boolean
        
        Private cONNECTONSTARTUPField As Boolean
        
        Public Property DEPTID() As String
            Get
                Return Me.dEPTIDField
            End Get
            Set
                Me.dEPTIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The manager keys iaxManager.outboundservices on this name, and a subscription reaches
        ''' its service only through it.
        ''' </summary>
        Public Property DEPTNAME() As String
            Get
                Return Me.dEPTNAMEField
            End Get
            Set
                Me.dEPTNAMEField = value
            End Set
        End Property
        
        Public Property HOSTADDRESS() As String
            Get
                Return Me.hOSTADDRESSField
            End Get
            Set
                Me.hOSTADDRESSField = value
            End Set
        End Property
        
        Public Property USERNAME() As String
            Get
                Return Me.uSERNAMEField
            End Get
            Set
                Me.uSERNAMEField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is copied as is into the outbound service built for the department.
        ''' </summary>
        Public Property PASSWORD() As String
            Get
                Return Me.pASSWORDField
            End Get
            Set
                Me.pASSWORDField = value
            End Set
        End Property
        
        Public Property EXTENSION() As String
            Get
                Return Me.eXTENSIONField
            End Get
            Set
                Me.eXTENSIONField = value
            End Set
        End Property
        
        Public Property RECONNECTEXTENSION() As String
            Get
                Return Me.rECONNECTEXTENSIONField
            End Get
            Set
                Me.rECONNECTEXTENSIONField = value
            End Set
        End Property
        
        Public Property AUTORECONNECT() As Boolean
            Get
                Return Me.aUTORECONNECTField
            End Get
            Set
                Me.aUTORECONNECTField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This sets both connectonstartup and the first value of desireconnection on a new
        ''' outbound service.
        ''' </summary>
        Public Property CONNECTONSTARTUP() As Boolean
            Get
                Return Me.cONNECTONSTARTUPField
            End Get
            Set
                Me.cONNECTONSTARTUPField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One tone that the user subscribes to: a new tone under TONETAG dials the department
    ''' DEPTID at EXTENSION.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:DefaultNamespace")>  _
    Public Class SUBSCRIPTIONINFO
        
        Private dEPTIDField As String
        
        Private tONETAGField As String
        
        Private tONELABELField As String
        
        Private eXTENSIONField As String
        
        ''' <summary>
        ''' This must match the DEPTID of a DEPTINFO in the same response, or the subscription's
        ''' deptname stays "" and its tones dial nothing.
        ''' </summary>
        Public Property DEPTID() As String
            Get
                Return Me.dEPTIDField
            End Get
            Set
                Me.dEPTIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The manager checks this tag's latest tone time, and forms the subscription key from
        ''' DEPTID, "::" and this tag.
        ''' </summary>
        Public Property TONETAG() As String
            Get
                Return Me.tONETAGField
            End Get
            Set
                Me.tONETAGField = value
            End Set
        End Property
        
        Public Property TONELABEL() As String
            Get
                Return Me.tONELABELField
            End Get
            Set
                Me.tONELABELField = value
            End Set
        End Property
        
        ''' <summary>
        ''' On a new tone, this becomes the service's useonceextension for the next connection.
        ''' </summary>
        Public Property EXTENSION() As String
            Get
                Return Me.eXTENSIONField
            End Get
            Set
                Me.eXTENSIONField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' This class carries only the error, cancellation flag and user state of
    ''' AsyncCompletedEventArgs; it exposes no result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GETDATACompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Friend Sub New(ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SUBSCRIBECompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Friend Sub New(ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class
End Namespace
