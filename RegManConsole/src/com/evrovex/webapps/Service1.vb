' Calls a remote SOAP web service on behalf of the console: each remote operation has a blocking
' function that sends its arguments through Invoke and casts the first returned value, plus a pair
' of Async overloads that hand the same arguments to InvokeAsync and later raise a matching
' Completed event. The constructor takes the endpoint from application settings and, for endpoints
' on localhost at a port of 1024 or above, switches on default credentials automatically. The
' shadowing Url and UseDefaultCredentials properties share one flag so that this automatic setting
' is undone when the client is pointed away from such an endpoint, but a value the caller chose is
' kept.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.evrovex.webapps
    
    ''' <summary>
    ''' The binding name and namespace tie every SOAP message from this class to one service
    ''' contract. DebuggerStepThrough makes the debugger step over these members, and
    ''' DesignerCategory "code" opens the file as code rather than in a component designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://evrovex.com/webservices/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these per-operation callbacks stays Nothing until the first Async call for its
        ''' operation, which creates it once; later calls reuse the same delegate instead of
        ''' allocating a new one.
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
        ''' False only when the constructor turned on default credentials by itself for a local
        ''' endpoint; True once the caller assigns UseDefaultCredentials or when the constructor
        ''' found a non-local endpoint. The Url setter reads it to decide whether it may turn
        ''' credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Sets the endpoint and decides the starting credential mode; it must run before any call
        ''' because the base class sends requests to whatever Url holds.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowing Url setter below, so any change to this
            ' setting redirects every call made by new instances.
            Me.Url = My.MySettings.Default.RegManConsole_com_evrovex_webapps_Service1
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Marking the mode as explicit here means a later move to a non-local Url never
                ' clears UseDefaultCredentials, whatever the caller set.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can also reset credentials that were
        ''' switched on automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes through MyBase on purpose: going through the shadowing property would
                    ' set the explicit flag to True and block later automatic resets.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base Url is updated only after the check, because the check has to see the
                ' old endpoint in MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only so that any assignment by the caller is recorded as
        ''' explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From here on the Url setter never changes credentials on its own, even if the
                ' endpoint moves away from localhost.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event is raised from the matching On...OperationCompleted callback that
        ''' InvokeAsync receives; in the event-based async pattern this normally runs on the
        ''' synchronization context that was current when the Async call started.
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
        ''' Document/literal, wrapped: the arguments are sent as child elements named after the
        ''' parameters inside an element named after the operation, and the returned bytes travel as
        ''' base64 text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetMasterFile", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMasterFile(ByVal strFilename As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Invoke serializes the array in parameter order, so the order of this array must
            ' match the declared parameters; it blocks until the reply arrives, and a SOAP fault
            ' comes back as an exception instead of a result. results(0) holds the return value.
            Dim results() As Object = Me.Invoke("GetMasterFile", New Object() {strFilename})
            ' CType passes a Nothing result through as Nothing, so callers must allow for a
            ' missing file body.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Passes Nothing as user state, so a handler cannot tell concurrent calls of this
        ''' operation apart by state.
        ''' </summary>
        Public Overloads Sub GetMasterFileAsync(ByVal strFilename As String)
            Me.GetMasterFileAsync(strFilename, Nothing)
        End Sub
        
        Public Overloads Sub GetMasterFileAsync(ByVal strFilename As String, ByVal userState As Object)
            ' Lazy creation of the callback on first use; the null check is what keeps a single
            ' delegate per operation.
            If (Me.GetMasterFileOperationCompleted Is Nothing) Then
                Me.GetMasterFileOperationCompleted = AddressOf Me.OnGetMasterFileOperationCompleted
            End If
            ' Returns at once; the reply, an error or a cancellation all arrive later through the
            ' callback given here, along with userState.
            Me.InvokeAsync("GetMasterFile", New Object() {strFilename}, Me.GetMasterFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the asynchronous call finishes, whether it succeeded, failed or was cancelled.
        ''' </summary>
        Private Sub OnGetMasterFileOperationCompleted(ByVal arg As Object)
            ' If nobody has subscribed, the completion is dropped silently, including any error,
            ' so callers of the Async overloads must subscribe before starting the call.
            If (Not (Me.GetMasterFileCompletedEvent) Is Nothing) Then
                ' The base class always hands its callback an InvokeCompletedEventArgs, so this
                ' cast is the expected way to reach the results.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the whole results array; the event-args object takes the return value
                ' from it, and a result read after an error or cancellation is not meaningful.
                RaiseEvent GetMasterFileCompleted(Me, New GetMasterFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The checksum comes back as a string exactly as the service formats it; this client does
        ''' no computing or checking of its own.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetChecksum", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetChecksum(ByVal strFile As String) As String
            ' One argument, so the array has a single element in parameter position 0.
            Dim results() As Object = Me.Invoke("GetChecksum", New Object() {strFile})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetChecksumAsync(ByVal strFile As String)
            ' Same pattern as GetMasterFileAsync: no user state, callback created lazily in the
            ' overload below.
            Me.GetChecksumAsync(strFile, Nothing)
        End Sub
        
        Public Overloads Sub GetChecksumAsync(ByVal strFile As String, ByVal userState As Object)
            If (Me.GetChecksumOperationCompleted Is Nothing) Then
                Me.GetChecksumOperationCompleted = AddressOf Me.OnGetChecksumOperationCompleted
            End If
            ' Like every Async overload here, the request is queued and the method returns without
            ' waiting for the service.
            Me.InvokeAsync("GetChecksum", New Object() {strFile}, Me.GetChecksumOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetChecksumOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to GetChecksumCompleted the returned checksum and any failure
            ' are discarded.
            If (Not (Me.GetChecksumCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetChecksumCompleted(Me, New GetChecksumCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no parameters; the request body is just the wrapper element for the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetIV", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetIV() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' New Object(-1) {} is a zero-length array, not Nothing, which is how Invoke is told
            ' that there are no arguments.
            Dim results() As Object = Me.Invoke("GetIV", New Object(-1) {})
            ' Returns the raw bytes exactly as decoded from the base64 reply, with no further
            ' processing.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetIVAsync()
            Me.GetIVAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetIVAsync(ByVal userState As Object)
            If (Me.GetIVOperationCompleted Is Nothing) Then
                Me.GetIVOperationCompleted = AddressOf Me.OnGetIVOperationCompleted
            End If
            ' The empty argument array is required here as well; InvokeAsync gets the same message
            ' shape as the blocking call.
            Me.InvokeAsync("GetIV", New Object(-1) {}, Me.GetIVOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetIVOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetIVCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Subscribers receive the decoded byte array through the event-args object built
                ' from Results.
                RaiseEvent GetIVCompleted(Me, New GetIVCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetKey", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetKey() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same shape as GetIV: no arguments, and the bytes come back decoded from base64.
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
            ' Each Async call starts a new request; the shared callback field means nothing else
            ' has to be set up per call.
            Me.InvokeAsync("GetKey", New Object(-1) {}, Me.GetKeyOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetKeyOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetKeyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetKeyCompleted(Me, New GetKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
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
            ' The completion later reaches GetFileLocksCompleted with the same array in its
            ' results.
            Me.InvokeAsync("GetFileLocks", New Object(-1) {}, Me.GetFileLocksOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetFileLocksOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetFileLocksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetFileLocksCompleted(Me, New GetFileLocksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This is a Sub, so the service returns no value; success is known only from the absence
        ''' of an exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/SetLockedUser", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetLockedUser(ByVal strFile As String, ByVal strUser As String, ByVal strDate As String)
            ' The results of Invoke are ignored because the operation defines no return value.
            ' strDate is sent as text without change, so its format is up to the caller and the
            ' service.
            Me.Invoke("SetLockedUser", New Object() {strFile, strUser, strDate})
        End Sub
        
        Public Overloads Sub SetLockedUserAsync(ByVal strFile As String, ByVal strUser As String, ByVal strDate As String)
            Me.SetLockedUserAsync(strFile, strUser, strDate, Nothing)
        End Sub
        
        Public Overloads Sub SetLockedUserAsync(ByVal strFile As String, ByVal strUser As String, ByVal strDate As String, ByVal userState As Object)
            If (Me.SetLockedUserOperationCompleted Is Nothing) Then
                Me.SetLockedUserOperationCompleted = AddressOf Me.OnSetLockedUserOperationCompleted
            End If
            ' Argument order file, user, date must match the parameter order of the operation.
            Me.InvokeAsync("SetLockedUser", New Object() {strFile, strUser, strDate}, Me.SetLockedUserOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetLockedUserOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetLockedUserCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' With no result to carry, completion uses the plain AsyncCompletedEventArgs
                ' holding only error, cancellation and user state.
                RaiseEvent SetLockedUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/ClearLockedUser", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ClearLockedUser(ByVal strFile As String, ByVal strUser As String)
            ' Sends only file and user; like SetLockedUser it returns nothing, and a failure
            ' surfaces as an exception.
            Me.Invoke("ClearLockedUser", New Object() {strFile, strUser})
        End Sub
        
        Public Overloads Sub ClearLockedUserAsync(ByVal strFile As String, ByVal strUser As String)
            Me.ClearLockedUserAsync(strFile, strUser, Nothing)
        End Sub
        
        Public Overloads Sub ClearLockedUserAsync(ByVal strFile As String, ByVal strUser As String, ByVal userState As Object)
            If (Me.ClearLockedUserOperationCompleted Is Nothing) Then
                Me.ClearLockedUserOperationCompleted = AddressOf Me.OnClearLockedUserOperationCompleted
            End If
            ' Argument order file then user must match the blocking ClearLockedUser.
            Me.InvokeAsync("ClearLockedUser", New Object() {strFile, strUser}, Me.ClearLockedUserOperationCompleted, userState)
        End Sub
        
        Private Sub OnClearLockedUserOperationCompleted(ByVal arg As Object)
            If (Not (Me.ClearLockedUserCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Plain AsyncCompletedEventArgs again, since there is no result; handlers should
                ' check Error to learn whether the clear succeeded.
                RaiseEvent ClearLockedUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetRegManPermissions", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRegManPermissions() As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetRegManPermissions", New Object(-1) {})
            ' The cast does no checking of the schema; code reading the DataSet must match the
            ' table and column names the service produces.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetRegManPermissionsAsync()
            Me.GetRegManPermissionsAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetRegManPermissionsAsync(ByVal userState As Object)
            If (Me.GetRegManPermissionsOperationCompleted Is Nothing) Then
                Me.GetRegManPermissionsOperationCompleted = AddressOf Me.OnGetRegManPermissionsOperationCompleted
            End If
            ' No arguments, so the empty array is passed just as in the blocking call.
            Me.InvokeAsync("GetRegManPermissions", New Object(-1) {}, Me.GetRegManPermissionsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetRegManPermissionsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetRegManPermissionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetRegManPermissionsCompleted(Me, New GetRegManPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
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
            ' Completion reaches GetUpdatedFileCompleted with the decoded bytes inside Results.
            Me.InvokeAsync("GetUpdatedFile", New Object() {strFile}, Me.GetUpdatedFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdatedFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdatedFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdatedFileCompleted(Me, New GetUpdatedFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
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
            ' The user name is the only argument and sits at index 0.
            Me.InvokeAsync("GetUserPermissions", New Object() {strUser}, Me.GetUserPermissionsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUserPermissionsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUserPermissionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUserPermissionsCompleted(Me, New GetUserPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetValueByIPAddress", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetValueByIPAddress(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String) As String
            Dim results() As Object = Me.Invoke("GetValueByIPAddress", New Object() {strIPAddress, strDomain, strKeyLoc, strKeyName})
            ' The value comes back as a single string; a missing value is Nothing after the cast
            ' rather than an exception.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetValueByIPAddressAsync(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String)
            Me.GetValueByIPAddressAsync(strIPAddress, strDomain, strKeyLoc, strKeyName, Nothing)
        End Sub
        
        Public Overloads Sub GetValueByIPAddressAsync(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String, ByVal userState As Object)
            If (Me.GetValueByIPAddressOperationCompleted Is Nothing) Then
                Me.GetValueByIPAddressOperationCompleted = AddressOf Me.OnGetValueByIPAddressOperationCompleted
            End If
            ' Must keep the same four-argument order as the blocking call, since both feed the
            ' same operation.
            Me.InvokeAsync("GetValueByIPAddress", New Object() {strIPAddress, strDomain, strKeyLoc, strKeyName}, Me.GetValueByIPAddressOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetValueByIPAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetValueByIPAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetValueByIPAddressCompleted(Me, New GetValueByIPAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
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
            ' Argument order IP address then domain, matching the blocking call.
            Me.InvokeAsync("GetSiteByIPAddress", New Object() {strIPAddress, strDomain}, Me.GetSiteByIPAddressOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetSiteByIPAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSiteByIPAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSiteByIPAddressCompleted(Me, New GetSiteByIPAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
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
            ' Four arguments in the order location, country, key location, key name.
            Me.InvokeAsync("GetValueBySite", New Object() {strLocation, strCountry, strKeyLoc, strKeyName}, Me.GetValueBySiteOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetValueBySiteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetValueBySiteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetValueBySiteCompleted(Me, New GetValueBySiteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/TestConnection", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestConnection() As Boolean
            Dim results() As Object = Me.Invoke("TestConnection", New Object(-1) {})
            ' CType of Nothing to Boolean gives False in Visual Basic, so a missing result reads
            ' as False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub TestConnectionAsync()
            Me.TestConnectionAsync(Nothing)
        End Sub
        
        Public Overloads Sub TestConnectionAsync(ByVal userState As Object)
            If (Me.TestConnectionOperationCompleted Is Nothing) Then
                Me.TestConnectionOperationCompleted = AddressOf Me.OnTestConnectionOperationCompleted
            End If
            ' When used asynchronously, an unreachable endpoint shows up as Error on
            ' TestConnectionCompletedEventArgs rather than as a thrown exception.
            Me.InvokeAsync("TestConnection", New Object(-1) {}, Me.TestConnectionOperationCompleted, userState)
        End Sub
        
        Private Sub OnTestConnectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestConnectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestConnectionCompleted(Me, New TestConnectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/UploadFile", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal bteFile() As Byte, ByVal strFile As String, ByVal strType As String) As Boolean
            ' Argument order bytes, file name, type must match the operation's parameters.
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
            ' The byte array is handed to InvokeAsync directly; changing it before the request has
            ' been serialized could change what is sent.
            Me.InvokeAsync("UploadFile", New Object() {bteFile, strFile, strType}, Me.UploadFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Subscribers get the service's Boolean reply through
                ' UploadFileCompletedEventArgs.
                RaiseEvent UploadFileCompleted(Me, New UploadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which finds the pending Async call by the userState it was
        ''' started with; calls started with the overloads that pass Nothing have no distinct state
        ''' to single them out.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as a local endpoint; both the constructor and the Url
        ''' setter depend on it to switch default credentials on or off.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or empty input is treated as not local, and the guard keeps it away from the
            ' Uri constructor below.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws for a relative or malformed string, so such a Url fails
            ' here, in the constructor or setter, instead of at call time.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
