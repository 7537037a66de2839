' Client proxy for a SOAP RPC web service with three operations, each sending the same three
' strings and returning a typed record: UPDATES, which bundles a NEWS and a VERSIONUPDATE,
' VERSIONUPDATE alone, or NEWS alone. Every operation can run synchronously and return the
' deserialized record. It can also run asynchronously: the base class posts completion to a cached
' callback, which raises a Completed event with typed args whose Result throws if the call failed
' or was cancelled. Url and UseDefaultCredentials share a flag, so default credentials switched on
' automatically for a local endpoint are switched off when the URL moves elsewhere.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ssUpdates
    
    ''' <summary>
    ''' Every operation goes through the base class's Invoke or InvokeAsync, so transport settings
    ''' such as Url, Timeout and credentials apply to all three calls alike.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DominoSoapBinding", [Namespace]:="urn:DefaultNamespace")>  _
    Public Class UpdatesService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks for the three async operations are created on first use and then
        ''' reused for every later call of the same operation.
        ''' </summary>
        Private GETUPDATESOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GETVERSIONINFOOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GETNEWSOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This flag becomes true once a caller assigns UseDefaultCredentials, or when the
        ''' constructor finds a non-local URL. While it is false, the Url setter may turn default
        ''' credentials back off on its own.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url rather than MyBase.Url makes the credential check in the
            ' shadowing setter run here too.
            Me.Url = My.MySettings.Default._2nd_Signal_Monitor_ssUpdates_UpdatesService
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' For an endpoint on localhost at port 1024 or above, default credentials are
                ' turned on automatically. The shadowing setter marks the flag as explicit, so the
                ' flag is reset to false right after. Without that reset, the Url setter would
                ' never undo the automatic choice.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local endpoint is treated as if the credential choice were already made,
                ' so later URL changes leave UseDefaultCredentials alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' This property shadows the base property rather than overriding it, so the credential
        ''' check runs only when the URL is set through a reference typed as UpdatesService.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are dropped only when all three conditions hold: the current
                ' URL is local, the credentials were switched on automatically rather than by a
                ' caller, and the new URL is not local. For example, moving from localhost port
                ' 8080 to another host turns them off, while moving between two local ports keeps
                ' them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This is written through MyBase so the automatic change is not recorded as an
                    ' explicit choice.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment here, even of the current value, marks the choice as explicit and stops
        ''' the Url setter from changing it later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' The completion callbacks raise these events on the context captured when InvokeAsync was
        ''' called.
        ''' </summary>
        Public Event GETUPDATESCompleted As GETUPDATESCompletedEventHandler
        
        Public Event GETVERSIONINFOCompleted As GETVERSIONINFOCompletedEventHandler
        
        Public Event GETNEWSCompleted As GETNEWSCompletedEventHandler
        
        ''' <summary>
        ''' Synchronous RPC-style call with an empty SOAPAction. The three arguments are sent in
        ''' order, and Invoke returns the response values as an array whose first element is the
        ''' GETUPDATESReturn part, cast here to UPDATES. A SOAP fault or transport failure surfaces
        ''' as an exception from Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="urn:DefaultNamespace", ResponseNamespace:="urn:DefaultNamespace")>  _
        Public Function GETUPDATES(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String) As <System.Xml.Serialization.SoapElementAttribute("GETUPDATESReturn")> UPDATES
            Dim results() As Object = Me.Invoke("GETUPDATES", New Object() {TOOL, VERSION, LIC})
            Return CType(results(0),UPDATES)
        End Function
        
        Public Overloads Sub GETUPDATESAsync(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String)
            Me.GETUPDATESAsync(TOOL, VERSION, LIC, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the request without blocking. The userState is handed back in the event args and
        ''' is also the key CancelAsync uses to find this call.
        ''' </summary>
        Public Overloads Sub GETUPDATESAsync(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String, ByVal userState As Object)
            If (Me.GETUPDATESOperationCompleted Is Nothing) Then
                Me.GETUPDATESOperationCompleted = AddressOf Me.OnGETUPDATESOperationCompleted
            End If
            Me.InvokeAsync("GETUPDATES", New Object() {TOOL, VERSION, LIC}, Me.GETUPDATESOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the base class finishes the request and repackages the generic completion data
        ''' into the typed args. If no handler is attached, the result, including any error, is
        ''' dropped.
        ''' </summary>
        Private Sub OnGETUPDATESOperationCompleted(ByVal arg As Object)
            If (Not (Me.GETUPDATESCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GETUPDATESCompleted(Me, New GETUPDATESCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern as GETUPDATES, but the first response value is cast to VERSIONUPDATE.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="urn:DefaultNamespace", ResponseNamespace:="urn:DefaultNamespace")>  _
        Public Function GETVERSIONINFO(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String) As <System.Xml.Serialization.SoapElementAttribute("GETVERSIONINFOReturn")> VERSIONUPDATE
            Dim results() As Object = Me.Invoke("GETVERSIONINFO", New Object() {TOOL, VERSION, LIC})
            Return CType(results(0),VERSIONUPDATE)
        End Function
        
        Public Overloads Sub GETVERSIONINFOAsync(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String)
            Me.GETVERSIONINFOAsync(TOOL, VERSION, LIC, Nothing)
        End Sub
        
        ''' <summary>
        ''' Both async overloads funnel into this four-argument form, so this is the only place the
        ''' request is queued.
        ''' </summary>
        Public Overloads Sub GETVERSIONINFOAsync(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String, ByVal userState As Object)
            If (Me.GETVERSIONINFOOperationCompleted Is Nothing) Then
                Me.GETVERSIONINFOOperationCompleted = AddressOf Me.OnGETVERSIONINFOOperationCompleted
            End If
            Me.InvokeAsync("GETVERSIONINFO", New Object() {TOOL, VERSION, LIC}, Me.GETVERSIONINFOOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Its args class casts results(0) to VERSIONUPDATE only when Result is read.
        ''' </summary>
        Private Sub OnGETVERSIONINFOOperationCompleted(ByVal arg As Object)
            If (Not (Me.GETVERSIONINFOCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GETVERSIONINFOCompleted(Me, New GETVERSIONINFOCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Fetches only the news record; the same NEWS shape also arrives inside UPDATES from
        ''' GETUPDATES.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="urn:DefaultNamespace", ResponseNamespace:="urn:DefaultNamespace")>  _
        Public Function GETNEWS(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String) As <System.Xml.Serialization.SoapElementAttribute("GETNEWSReturn")> NEWS
            Dim results() As Object = Me.Invoke("GETNEWS", New Object() {TOOL, VERSION, LIC})
            Return CType(results(0),NEWS)
        End Function
        
        Public Overloads Sub GETNEWSAsync(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String)
            Me.GETNEWSAsync(TOOL, VERSION, LIC, Nothing)
        End Sub
        
        Public Overloads Sub GETNEWSAsync(ByVal TOOL As String, ByVal VERSION As String, ByVal LIC As String, ByVal userState As Object)
            If (Me.GETNEWSOperationCompleted Is Nothing) Then
                Me.GETNEWSOperationCompleted = AddressOf Me.OnGETNEWSOperationCompleted
            End If
            Me.InvokeAsync("GETNEWS", New Object() {TOOL, VERSION, LIC}, Me.GETNEWSOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Error and Cancelled are passed through untouched, so the handler can test them before
        ''' reading Result.
        ''' </summary>
        Private Sub OnGETNEWSOperationCompleted(ByVal arg As Object)
            If (Not (Me.GETNEWSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GETNEWSCompleted(Me, New GETNEWSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call that was started with this userState. Reading Result from
        ''' args marked Cancelled throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns true only for a localhost URL with port 1024 or higher. For example,
        ''' localhost:8080 gives true, localhost on the default HTTP port 80 gives false, and any
        ''' other host gives false. A null or empty argument returns false before reaching the Uri
        ''' constructor, which throws on text it cannot parse.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Response of GETUPDATES, combining the news and the version record. Either member may be
    ''' null, and IsNullable makes the serializer write a null member as a nil element rather than
    ''' omit it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:DefaultNamespace")>  _
    Public Class UPDATES
        
        Private nEWNEWSField As NEWS
        
        Private nEWVERSIONField As VERSIONUPDATE
        
        <System.Xml.Serialization.SoapElementAttribute(IsNullable:=true)>  _
        Public Property NEWNEWS() As NEWS
            Get
                Return Me.nEWNEWSField
            End Get
            Set
                Me.nEWNEWSField = value
            End Set
        End Property
        
        <System.Xml.Serialization.SoapElementAttribute(IsNullable:=true)>  _
        Public Property NEWVERSION() As VERSIONUPDATE
            Get
                Return Me.nEWVERSIONField
            End Get
            Set
                Me.nEWVERSIONField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' News record returned by GETNEWS and carried inside UPDATES. Each member maps onto a SOAP
    ''' element of the same name, and LASTUPDATE is kept as the raw response string with no date
    ''' parsing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:DefaultNamespace")>  _
    Public Class NEWS
        
        Private tITLEField As String
        
        Private tEXTField As String
        
        Private uRLField As String
        
        Private lASTUPDATEField As String
        
        ''' <summary>
        ''' ISRTF and ISHTML are independent booleans read straight from the response; this class
        ''' does not check them against each other.
        ''' </summary>
        Private iSRTFField As Boolean
        
        Private iSHTMLField As Boolean
        
        Public Property TITLE() As String
            Get
                Return Me.tITLEField
            End Get
            Set
                Me.tITLEField = value
            End Set
        End Property
        
        Public Property TEXT() As String
            Get
                Return Me.tEXTField
            End Get
            Set
                Me.tEXTField = value
            End Set
        End Property
        
        Public Property URL() As String
            Get
                Return Me.uRLField
            End Get
            Set
                Me.uRLField = value
            End Set
        End Property
        
        Public Property LASTUPDATE() As String
            Get
                Return Me.lASTUPDATEField
            End Get
            Set
                Me.lASTUPDATEField = value
            End Set
        End Property
        
        Public Property ISRTF() As Boolean
            Get
                Return Me.iSRTFField
            End Get
            Set
                Me.iSRTFField = value
            End Set
        End Property
        
        Public Property ISHTML() As Boolean
            Get
                Return Me.iSHTMLField
            End Get
            Set
                Me.iSHTMLField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Version record returned by GETVERSIONINFO and carried inside UPDATES. It repeats the text
    ''' fields of NEWS and adds five more booleans, each deserialized independently of the others.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:DefaultNamespace")>  _
    Public Class VERSIONUPDATE
        
        Private lASTUPDATEField As String
        
        Private tITLEField As String
        
        Private tEXTField As String
        
        Private uRLField As String
        
        Private iSRTFField As Boolean
        
        Private iSHTMLField As Boolean
        
        Private sTOPOLDVERSIONField As Boolean
        
        Private cRITICALField As Boolean
        
        Private oPTIONALField As Boolean
        
        Private rECOMMENDEDField As Boolean
        
        Private iSNEWField As Boolean
        
        Public Property LASTUPDATE() As String
            Get
                Return Me.lASTUPDATEField
            End Get
            Set
                Me.lASTUPDATEField = value
            End Set
        End Property
        
        Public Property TITLE() As String
            Get
                Return Me.tITLEField
            End Get
            Set
                Me.tITLEField = value
            End Set
        End Property
        
        Public Property TEXT() As String
            Get
                Return Me.tEXTField
            End Get
            Set
                Me.tEXTField = value
            End Set
        End Property
        
        Public Property URL() As String
            Get
                Return Me.uRLField
            End Get
            Set
                Me.uRLField = value
            End Set
        End Property
        
        Public Property ISRTF() As Boolean
            Get
                Return Me.iSRTFField
            End Get
            Set
                Me.iSRTFField = value
            End Set
        End Property
        
        Public Property ISHTML() As Boolean
            Get
                Return Me.iSHTMLField
            End Get
            Set
                Me.iSHTMLField = value
            End Set
        End Property
        
        Public Property STOPOLDVERSION() As Boolean
            Get
                Return Me.sTOPOLDVERSIONField
            End Get
            Set
                Me.sTOPOLDVERSIONField = value
            End Set
        End Property
        
        Public Property CRITICAL() As Boolean
            Get
                Return Me.cRITICALField
            End Get
            Set
                Me.cRITICALField = value
            End Set
        End Property
        
        ''' <summary>
        ''' OPTIONAL is a Visual Basic keyword, so the property name is bracketed; the serialized
        ''' element is still named OPTIONAL.
        ''' </summary>
        Public Property [OPTIONAL]() As Boolean
            Get
                Return Me.oPTIONALField
            End Get
            Set
                Me.oPTIONALField = value
            End Set
        End Property
        
        Public Property RECOMMENDED() As Boolean
            Get
                Return Me.rECOMMENDEDField
            End Get
            Set
                Me.rECOMMENDEDField = value
            End Set
        End Property
        
        Public Property ISNEW() As Boolean
            Get
                Return Me.iSNEWField
            End Get
            Set
                Me.iSNEWField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Completion args for GETUPDATESAsync. The results array from the base class is held as
    ''' received and cast only when Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GETUPDATESCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As UPDATES
            Get
                ' RaiseExceptionIfNecessary throws first when the call failed or was cancelled, so
                ' results(0) is reached only after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UPDATES)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GETVERSIONINFOCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The Friend constructor means only code in this assembly creates these args; the
        ''' callbacks above do so once per completed call.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As VERSIONUPDATE
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),VERSIONUPDATE)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GETNEWSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result after a failed call throws, so handlers should check Error or Cancelled
        ''' first.
        ''' </summary>
        Public ReadOnly Property Result() As NEWS
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),NEWS)
            End Get
        End Property
    End Class
End Namespace
