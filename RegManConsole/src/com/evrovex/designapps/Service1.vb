' Wraps a remote SOAP service behind typed calls for fetching master and updated files, checksums,
' key and IV bytes, file locks and permissions, looking up values by IP address or site, testing
' the connection and uploading files. Each operation comes as a blocking method that goes through
' Invoke and casts the first result, plus two async overloads that go through InvokeAsync. Async
' results come back through a private completion handler, which raises the matching public
' Completed event. The endpoint is read from application settings at construction. A shared flag
' links the Url and UseDefaultCredentials properties, so credentials turned on automatically for a
' localhost endpoint are turned off again when the address moves to a non-local host.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.evrovex.designapps
    
    ''' <summary>
    ''' The binding attribute ties every SOAP operation below to one named binding and namespace,
    ''' and DebuggerStepThrough makes the debugger step over these members rather than into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://evrovex.com/webservices/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each OperationCompleted field holds the delegate handed to InvokeAsync for one
        ''' operation; it stays Nothing until the first async call of that operation creates it, and
        ''' the same delegate is reused for every later call.
        ''' </summary>
        Private GetMasterFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetChecksumOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetIVOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetKeyOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetFileLocksOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetLockedUserOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ClearLockedUserOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetRegManPermissionsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdatedFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUserPermissionsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetValueByIPAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetSiteByIPAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetValueBySiteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TestConnectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UploadFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while credentials were turned on by the constructor because the endpoint is a
        ''' localhost address; any assignment through the shadowing UseDefaultCredentials property,
        ''' or a non-local endpoint at construction, sets it True and freezes the credential choice
        ''' against later Url changes.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Construction is the only place the endpoint is read from settings; callers that need
        ''' another endpoint assign Url afterwards, which runs the credential check in the Url
        ''' setter.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigned through the shadowing Url property, so the setter's test runs; with the
            ' flag still at its default False, that test can only turn credentials off if the base
            ' URL already held a localhost address.
            Me.Url = Global.RegManConsole.My.MySettings.Default.RegManConsole_com_evrovex_designapps_Service1
            ' For a localhost endpoint the process identity's credentials are sent. That
            ' assignment goes through the shadowing setter, which sets the flag True, so the next
            ' line must run after it to mark the choice as automatic; swapping the two lines would
            ' leave credentials stuck on after a later move to a remote host.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local endpoint leaves credentials at the base default and marks the choice
                ' as fixed, so later Url changes never alter credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property, so the credential logic runs only when the proxy is
        ''' referenced as this class; code that sets Url through a SoapHttpClientProtocol or
        ''' WebClientProtocol reference bypasses it.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are dropped only when all three hold: the current endpoint is local,
                ' credentials were set automatically, and the new endpoint is not local. For
                ' example, built with a localhost address on port 8080 and then given a remote
                ' host, credentials go from True to False; given a localhost address on port 9000
                ' instead, they stay on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Written through MyBase so the flag stays False; a later move back to
                    ' localhost still leaves credentials off, because this setter only ever turns
                    ' them off.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored only after the test, because the test reads the old address from
                ' MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment here, even of the current value, counts as the caller's choice and stops
        ''' the Url setter from ever changing credentials again.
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
        ''' Raised once per finished async call of the matching operation, with args carrying Error,
        ''' Cancelled and UserState; SetLockedUserCompleted and ClearLockedUserCompleted carry no
        ''' result because those operations return nothing.
        ''' </summary>
        Public Event GetMasterFileCompleted As GetMasterFileCompletedEventHandler
        
        Public Event GetChecksumCompleted As GetChecksumCompletedEventHandler
        
        Public Event GetIVCompleted As GetIVCompletedEventHandler
        
        Public Event GetKeyCompleted As GetKeyCompletedEventHandler
        
        Public Event GetFileLocksCompleted As GetFileLocksCompletedEventHandler
        
        Public Event SetLockedUserCompleted As SetLockedUserCompletedEventHandler
        
        Public Event ClearLockedUserCompleted As ClearLockedUserCompletedEventHandler
        
        Public Event GetRegManPermissionsCompleted As GetRegManPermissionsCompletedEventHandler
        
        Public Event GetUpdatedFileCompleted As GetUpdatedFileCompletedEventHandler
        
        Public Event GetUserPermissionsCompleted As GetUserPermissionsCompletedEventHandler
        
        Public Event GetValueByIPAddressCompleted As GetValueByIPAddressCompletedEventHandler
        
        Public Event GetSiteByIPAddressCompleted As GetSiteByIPAddressCompletedEventHandler
        
        Public Event GetValueBySiteCompleted As GetValueBySiteCompletedEventHandler
        
        Public Event TestConnectionCompleted As TestConnectionCompletedEventHandler
        
        Public Event UploadFileCompleted As UploadFileCompletedEventHandler
        
        ''' <summary>
        ''' Blocks until the server replies. Invoke finds the SOAP metadata by the method name
        ''' string, so renaming this method without changing the string, or the reverse, breaks the
        ''' call. The reply's base64 element is decoded into the returned byte array; a SOAP fault
        ''' surfaces as a SoapException and a transport failure as a WebException, not as a return
        ''' value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetMasterFile", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMasterFile(ByVal strFilename As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Arguments are matched to the method's parameters by position, so the array order
            ' must follow the signature.
            Dim results() As Object = Me.Invoke("GetMasterFile", New Object() {strFilename})
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Passes Nothing as the user state; the base class tracks pending calls by user state, so
        ''' a second overlapping call with the same state, Nothing included, is rejected.
        ''' </summary>
        Public Overloads Sub GetMasterFileAsync(ByVal strFilename As String)
            Me.GetMasterFileAsync(strFilename, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns at once. The base class posts the completion to the synchronization context that
        ''' was current when this method was called, so a call started on a UI thread completes on
        ''' that thread.
        ''' </summary>
        Public Overloads Sub GetMasterFileAsync(ByVal strFilename As String, ByVal userState As Object)
            If (Me.GetMasterFileOperationCompleted Is Nothing) Then
                Me.GetMasterFileOperationCompleted = AddressOf Me.OnGetMasterFileOperationCompleted
            End If
            Me.InvokeAsync("GetMasterFile", New Object() {strFilename}, Me.GetMasterFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the async call ends and turns the base class's generic results into the typed
        ''' event args; when no handler is attached, the outcome, including any error, is dropped
        ''' without notice.
        ''' </summary>
        Private Sub OnGetMasterFileOperationCompleted(ByVal arg As Object)
            ' GetMasterFileCompletedEvent is the backing field Visual Basic creates for the event;
            ' it is Nothing while nobody is subscribed.
            If (Not (Me.GetMasterFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMasterFileCompleted(Me, New GetMasterFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one file name and returns the server's checksum string unchanged; no comparison
        ''' happens in the proxy.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetChecksum", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetChecksum(ByVal strFile As String) As String
            Dim results() As Object = Me.Invoke("GetChecksum", New Object() {strFile})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetChecksumAsync(ByVal strFile As String)
            Me.GetChecksumAsync(strFile, Nothing)
        End Sub
        
        Public Overloads Sub GetChecksumAsync(ByVal strFile As String, ByVal userState As Object)
            If (Me.GetChecksumOperationCompleted Is Nothing) Then
                Me.GetChecksumOperationCompleted = AddressOf Me.OnGetChecksumOperationCompleted
            End If
            Me.InvokeAsync("GetChecksum", New Object() {strFile}, Me.GetChecksumOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetChecksumOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetChecksumCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetChecksumCompleted(Me, New GetChecksumCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no arguments; the returned bytes are whatever the server sends, with no length
        ''' check here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetIV", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetIV() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' New Object(-1) {} is a zero-length array, the form used for an operation with no
            ' parameters.
            Dim results() As Object = Me.Invoke("GetIV", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetIVAsync()
            Me.GetIVAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' The user state identifies this call to CancelAsync and in the completed event; it should
        ''' not be shared with another call still pending on the same proxy.
        ''' </summary>
        Public Overloads Sub GetIVAsync(ByVal userState As Object)
            If (Me.GetIVOperationCompleted Is Nothing) Then
                Me.GetIVOperationCompleted = AddressOf Me.OnGetIVOperationCompleted
            End If
            Me.InvokeAsync("GetIV", New Object(-1) {}, Me.GetIVOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetIVOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetIVCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetIVCompleted(Me, New GetIVCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as GetIV: no arguments, base64 reply decoded to bytes. Nothing is cached
        ''' here, so each call is a full round trip.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetKey", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetKey() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetKey", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetKeyAsync()
            Me.GetKeyAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetKeyAsync(ByVal userState As Object)
            If (Me.GetKeyOperationCompleted Is Nothing) Then
                Me.GetKeyOperationCompleted = AddressOf Me.OnGetKeyOperationCompleted
            End If
            Me.InvokeAsync("GetKey", New Object(-1) {}, Me.GetKeyOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetKeyOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetKeyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetKeyCompleted(Me, New GetKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the server's list of locks as strings; CType of a missing result yields Nothing
        ''' rather than throwing, so callers should allow for Nothing as well as an empty array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetFileLocks", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFileLocks() As String()
            Dim results() As Object = Me.Invoke("GetFileLocks", New Object(-1) {})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub GetFileLocksAsync()
            Me.GetFileLocksAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetFileLocksAsync(ByVal userState As Object)
            If (Me.GetFileLocksOperationCompleted Is Nothing) Then
                Me.GetFileLocksOperationCompleted = AddressOf Me.OnGetFileLocksOperationCompleted
            End If
            Me.InvokeAsync("GetFileLocks", New Object(-1) {}, Me.GetFileLocksOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetFileLocksOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetFileLocksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetFileLocksCompleted(Me, New GetFileLocksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns nothing, so Invoke's result array is ignored and success is known only by the
        ''' absence of an exception. The date travels as a plain string in whatever format the
        ''' caller builds.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/SetLockedUser", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetLockedUser(ByVal strFile As String, ByVal strUser As String, ByVal strDate As String)
            Me.Invoke("SetLockedUser", New Object() {strFile, strUser, strDate})
        End Sub
        
        Public Overloads Sub SetLockedUserAsync(ByVal strFile As String, ByVal strUser As String, ByVal strDate As String)
            Me.SetLockedUserAsync(strFile, strUser, strDate, Nothing)
        End Sub
        
        Public Overloads Sub SetLockedUserAsync(ByVal strFile As String, ByVal strUser As String, ByVal strDate As String, ByVal userState As Object)
            If (Me.SetLockedUserOperationCompleted Is Nothing) Then
                Me.SetLockedUserOperationCompleted = AddressOf Me.OnSetLockedUserOperationCompleted
            End If
            Me.InvokeAsync("SetLockedUser", New Object() {strFile, strUser, strDate}, Me.SetLockedUserOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetLockedUserOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetLockedUserCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Plain AsyncCompletedEventArgs is used because there is no result to expose.
                RaiseEvent SetLockedUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes file and user strings in that order and, like SetLockedUser, reports failure only
        ''' by exception or through the Error property of the async event.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/ClearLockedUser", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ClearLockedUser(ByVal strFile As String, ByVal strUser As String)
            Me.Invoke("ClearLockedUser", New Object() {strFile, strUser})
        End Sub
        
        Public Overloads Sub ClearLockedUserAsync(ByVal strFile As String, ByVal strUser As String)
            Me.ClearLockedUserAsync(strFile, strUser, Nothing)
        End Sub
        
        Public Overloads Sub ClearLockedUserAsync(ByVal strFile As String, ByVal strUser As String, ByVal userState As Object)
            If (Me.ClearLockedUserOperationCompleted Is Nothing) Then
                Me.ClearLockedUserOperationCompleted = AddressOf Me.OnClearLockedUserOperationCompleted
            End If
            Me.InvokeAsync("ClearLockedUser", New Object() {strFile, strUser}, Me.ClearLockedUserOperationCompleted, userState)
        End Sub
        
        Private Sub OnClearLockedUserOperationCompleted(ByVal arg As Object)
            If (Not (Me.ClearLockedUserCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ClearLockedUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the reply deserialized as a DataSet, so its tables and columns follow whatever
        ''' schema the server sends.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetRegManPermissions", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRegManPermissions() As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetRegManPermissions", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetRegManPermissionsAsync()
            Me.GetRegManPermissionsAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetRegManPermissionsAsync(ByVal userState As Object)
            If (Me.GetRegManPermissionsOperationCompleted Is Nothing) Then
                Me.GetRegManPermissionsOperationCompleted = AddressOf Me.OnGetRegManPermissionsOperationCompleted
            End If
            Me.InvokeAsync("GetRegManPermissions", New Object(-1) {}, Me.GetRegManPermissionsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetRegManPermissionsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetRegManPermissionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetRegManPermissionsCompleted(Me, New GetRegManPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern as GetMasterFile for one file name; the whole file is held in memory, both
        ''' as the XML reply and as the decoded array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetUpdatedFile", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdatedFile(ByVal strFile As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetUpdatedFile", New Object() {strFile})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetUpdatedFileAsync(ByVal strFile As String)
            Me.GetUpdatedFileAsync(strFile, Nothing)
        End Sub
        
        Public Overloads Sub GetUpdatedFileAsync(ByVal strFile As String, ByVal userState As Object)
            If (Me.GetUpdatedFileOperationCompleted Is Nothing) Then
                Me.GetUpdatedFileOperationCompleted = AddressOf Me.OnGetUpdatedFileOperationCompleted
            End If
            Me.InvokeAsync("GetUpdatedFile", New Object() {strFile}, Me.GetUpdatedFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdatedFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdatedFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdatedFileCompleted(Me, New GetUpdatedFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' One user name in, an array of permission strings out; a missing result comes back as
        ''' Nothing, as in GetFileLocks.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetUserPermissions", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUserPermissions(ByVal strUser As String) As String()
            Dim results() As Object = Me.Invoke("GetUserPermissions", New Object() {strUser})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub GetUserPermissionsAsync(ByVal strUser As String)
            Me.GetUserPermissionsAsync(strUser, Nothing)
        End Sub
        
        Public Overloads Sub GetUserPermissionsAsync(ByVal strUser As String, ByVal userState As Object)
            If (Me.GetUserPermissionsOperationCompleted Is Nothing) Then
                Me.GetUserPermissionsOperationCompleted = AddressOf Me.OnGetUserPermissionsOperationCompleted
            End If
            Me.InvokeAsync("GetUserPermissions", New Object() {strUser}, Me.GetUserPermissionsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUserPermissionsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUserPermissionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUserPermissionsCompleted(Me, New GetUserPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' All four arguments are strings, so passing them in the wrong order compiles but sends
        ''' each value under the wrong element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetValueByIPAddress", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetValueByIPAddress(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String) As String
            Dim results() As Object = Me.Invoke("GetValueByIPAddress", New Object() {strIPAddress, strDomain, strKeyLoc, strKeyName})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetValueByIPAddressAsync(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String)
            Me.GetValueByIPAddressAsync(strIPAddress, strDomain, strKeyLoc, strKeyName, Nothing)
        End Sub
        
        Public Overloads Sub GetValueByIPAddressAsync(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String, ByVal userState As Object)
            If (Me.GetValueByIPAddressOperationCompleted Is Nothing) Then
                Me.GetValueByIPAddressOperationCompleted = AddressOf Me.OnGetValueByIPAddressOperationCompleted
            End If
            Me.InvokeAsync("GetValueByIPAddress", New Object() {strIPAddress, strDomain, strKeyLoc, strKeyName}, Me.GetValueByIPAddressOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetValueByIPAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetValueByIPAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetValueByIPAddressCompleted(Me, New GetValueByIPAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Two strings in, one string out; the address format is not checked in the proxy.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetSiteByIPAddress", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSiteByIPAddress(ByVal strIPAddress As String, ByVal strDomain As String) As String
            Dim results() As Object = Me.Invoke("GetSiteByIPAddress", New Object() {strIPAddress, strDomain})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetSiteByIPAddressAsync(ByVal strIPAddress As String, ByVal strDomain As String)
            Me.GetSiteByIPAddressAsync(strIPAddress, strDomain, Nothing)
        End Sub
        
        Public Overloads Sub GetSiteByIPAddressAsync(ByVal strIPAddress As String, ByVal strDomain As String, ByVal userState As Object)
            If (Me.GetSiteByIPAddressOperationCompleted Is Nothing) Then
                Me.GetSiteByIPAddressOperationCompleted = AddressOf Me.OnGetSiteByIPAddressOperationCompleted
            End If
            Me.InvokeAsync("GetSiteByIPAddress", New Object() {strIPAddress, strDomain}, Me.GetSiteByIPAddressOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetSiteByIPAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSiteByIPAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSiteByIPAddressCompleted(Me, New GetSiteByIPAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same four-string shape as GetValueByIPAddress, keyed by location and country instead of
        ''' address and domain.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetValueBySite", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetValueBySite(ByVal strLocation As String, ByVal strCountry As String, ByVal strKeyLoc As String, ByVal strKeyName As String) As String
            Dim results() As Object = Me.Invoke("GetValueBySite", New Object() {strLocation, strCountry, strKeyLoc, strKeyName})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetValueBySiteAsync(ByVal strLocation As String, ByVal strCountry As String, ByVal strKeyLoc As String, ByVal strKeyName As String)
            Me.GetValueBySiteAsync(strLocation, strCountry, strKeyLoc, strKeyName, Nothing)
        End Sub
        
        Public Overloads Sub GetValueBySiteAsync(ByVal strLocation As String, ByVal strCountry As String, ByVal strKeyLoc As String, ByVal strKeyName As String, ByVal userState As Object)
            If (Me.GetValueBySiteOperationCompleted Is Nothing) Then
                Me.GetValueBySiteOperationCompleted = AddressOf Me.OnGetValueBySiteOperationCompleted
            End If
            Me.InvokeAsync("GetValueBySite", New Object() {strLocation, strCountry, strKeyLoc, strKeyName}, Me.GetValueBySiteOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetValueBySiteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetValueBySiteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetValueBySiteCompleted(Me, New GetValueBySiteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A reachable server answers True or False; an unreachable one makes Invoke throw instead
        ''' of returning False, so callers must catch exceptions to detect a failed connection.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/TestConnection", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestConnection() As Boolean
            Dim results() As Object = Me.Invoke("TestConnection", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub TestConnectionAsync()
            Me.TestConnectionAsync(Nothing)
        End Sub
        
        Public Overloads Sub TestConnectionAsync(ByVal userState As Object)
            If (Me.TestConnectionOperationCompleted Is Nothing) Then
                Me.TestConnectionOperationCompleted = AddressOf Me.OnTestConnectionOperationCompleted
            End If
            Me.InvokeAsync("TestConnection", New Object(-1) {}, Me.TestConnectionOperationCompleted, userState)
        End Sub
        
        Private Sub OnTestConnectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestConnectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestConnectionCompleted(Me, New TestConnectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The byte array is base64-encoded into the request, which grows it by a third: 3000 bytes
        ''' become 4000 characters, plus the XML envelope, all built in memory before sending.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/UploadFile", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal bteFile() As Byte, ByVal strFile As String, ByVal strType As String) As Boolean
            Dim results() As Object = Me.Invoke("UploadFile", New Object() {bteFile, strFile, strType})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub UploadFileAsync(ByVal bteFile() As Byte, ByVal strFile As String, ByVal strType As String)
            Me.UploadFileAsync(bteFile, strFile, strType, Nothing)
        End Sub
        
        Public Overloads Sub UploadFileAsync(ByVal bteFile() As Byte, ByVal strFile As String, ByVal strType As String, ByVal userState As Object)
            If (Me.UploadFileOperationCompleted Is Nothing) Then
                Me.UploadFileOperationCompleted = AddressOf Me.OnUploadFileOperationCompleted
            End If
            Me.InvokeAsync("UploadFile", New Object() {bteFile, strFile, strType}, Me.UploadFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UploadFileCompleted(Me, New UploadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call whose user state matches; calls started through the
        ''' overloads without state are matched by Nothing.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Nothing or an empty string counts as not local, so the constructor and the Url
                ' setter treat an unset address like a remote one.
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw a
            ' UriFormatException, which propagates out of the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
