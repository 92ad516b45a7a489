' Wraps a remote SOAP web service so the console can call each of its thirteen operations either
' synchronously or asynchronously. Every synchronous function packs its arguments into an object
' array in the declared order, hands it to the base class's Invoke under the operation name, and
' casts element 0 of the reply to the declared return type. Every asynchronous pair funnels into
' one InvokeAsync call whose completion delegate is created once, kept in a per-operation field
' and reused, and that delegate raises a matching Completed event only when a handler is attached.
' The endpoint address comes from application settings in the constructor. The shadowed Url and
' UseDefaultCredentials properties share one flag that decides whether moving away from a
' localhost endpoint may switch default credentials back off.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.evrovex.webappsdev
    
    ''' <summary>
    ''' The binding name here is what each SOAP method attribute below is matched against.
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them.
    ''' DesignerCategory "code" makes the IDE open the file as code rather than in a designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://evrovex.com/webservices/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegates, one per operation, stay Nothing until that operation's first
        ''' asynchronous call. After that the same delegate is reused, so repeated asynchronous
        ''' calls allocate no new delegate.
        ''' </summary>
        Private TestConnectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetChecksumOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdatedFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetKeyOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetIVOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetRegSettingsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UploadFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetValueBySiteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetValueByIPAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUserPermissionsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetRegManPermissionsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMsgAlertsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetPWRegSettingsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on automatically for a localhost
        ''' endpoint. Any explicit set of UseDefaultCredentials, or a non-local URL at construction,
        ''' makes it True, and the Url setter then leaves credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through Me goes through the shadowed Url setter below, not straight to the
            ' base property, so the credential rule there also applies to this first assignment. A
            ' relative or malformed setting value makes the Uri parse inside
            ' IsLocalFileSystemWebService throw, so construction fails.
            Me.Url = Global.RegManConsole.My.MySettings.Default.RegManConsole_com_evrovex_webappsdev_Service1
            ' A localhost URL on a port of 1024 or above turns default credentials on. The flag is
            ' then left False, so a later Url change to a non-local address can turn them off
            ' again automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Any other endpoint counts as explicitly configured, so the Url setter will never
                ' change credentials for this instance, even if it is later pointed at localhost.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base Url only for references typed as this class. Code that holds the
        ''' object as SoapHttpClientProtocol or WebClientProtocol sets the base property directly
        ''' and skips the credential rule.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly, so the explicit flag stays False.
                    ' That way a move back to localhost followed by a move away again still
                    ' behaves the same way.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new URL is stored after the check, because the check has to compare the old
                ' base URL with the incoming value.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows means only calls through this class's type mark credentials as explicit. A set
        ''' through a base-typed reference changes the value but leaves the flag untouched.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once True, the flag is never reset anywhere in this class. From then on the
                ' caller's choice survives every later Url change.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event TestConnectionCompleted As TestConnectionCompletedEventHandler
        
        '''<remarks/>
        Public Event GetChecksumCompleted As GetChecksumCompletedEventHandler
        
        '''<remarks/>
        Public Event GetUpdatedFileCompleted As GetUpdatedFileCompletedEventHandler
        
        '''<remarks/>
        Public Event GetKeyCompleted As GetKeyCompletedEventHandler
        
        '''<remarks/>
        Public Event GetIVCompleted As GetIVCompletedEventHandler
        
        '''<remarks/>
        Public Event GetRegSettingsCompleted As GetRegSettingsCompletedEventHandler
        
        '''<remarks/>
        Public Event UploadFileCompleted As UploadFileCompletedEventHandler
        
        '''<remarks/>
        Public Event GetValueBySiteCompleted As GetValueBySiteCompletedEventHandler
        
        '''<remarks/>
        Public Event GetValueByIPAddressCompleted As GetValueByIPAddressCompletedEventHandler
        
        '''<remarks/>
        Public Event GetUserPermissionsCompleted As GetUserPermissionsCompletedEventHandler
        
        '''<remarks/>
        Public Event GetRegManPermissionsCompleted As GetRegManPermissionsCompletedEventHandler
        
        '''<remarks/>
        Public Event GetMsgAlertsCompleted As GetMsgAlertsCompletedEventHandler
        
        '''<remarks/>
        Public Event GetPWRegSettingsCompleted As GetPWRegSettingsCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/TestConnection", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestConnection() As Boolean
            ' Invoke finds the method carrying the matching SoapDocumentMethod attribute by this
            ' name, so the string must equal the method's own name. New Object(-1) {} is a
            ' zero-length array for an operation with no parameters. A SOAP fault or transport
            ' error comes back as an exception from Invoke, not as False.
            Dim results() As Object = Me.Invoke("TestConnection", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub TestConnectionAsync()
            ' This overload passes Nothing as the user state. Such a call cannot be told apart
            ' from other Nothing-state calls in the event or in CancelAsync.
            Me.TestConnectionAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub TestConnectionAsync(ByVal userState As Object)
            ' The delegate is created lazily on first use and kept in the field. Every later
            ' TestConnection asynchronous call reuses it.
            If (Me.TestConnectionOperationCompleted Is Nothing) Then
                Me.TestConnectionOperationCompleted = AddressOf Me.OnTestConnectionOperationCompleted
            End If
            ' InvokeAsync returns at once. The outcome arrives later through the delegate, and
            ' userState is carried back unchanged in the event arguments and also serves as the
            ' key for CancelAsync.
            Me.InvokeAsync("TestConnection", New Object(-1) {}, Me.TestConnectionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The completion callback receives an InvokeCompletedEventArgs typed as Object. It
        ''' converts that into the operation's own event arguments.
        ''' </summary>
        Private Sub OnTestConnectionOperationCompleted(ByVal arg As Object)
            ' TestConnectionCompletedEvent is the hidden field Visual Basic creates behind the
            ' event. When no handler is attached, the result, including any error, is silently
            ' dropped.
            If (Not (Me.TestConnectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw results array, the error, the cancellation flag and the user state are
                ' passed on as they are. Reading the typed result is left to the event arguments
                ' class.
                RaiseEvent TestConnectionCompleted(Me, New TestConnectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetChecksum", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetChecksum(ByVal strFile As String) As String
            ' The single strFile argument is sent as the operation's only parameter. The reply's
            ' first element is cast to String.
            Dim results() As Object = Me.Invoke("GetChecksum", New Object() {strFile})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetChecksumAsync(ByVal strFile As String)
            Me.GetChecksumAsync(strFile, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetChecksumAsync(ByVal strFile As String, ByVal userState As Object)
            If (Me.GetChecksumOperationCompleted Is Nothing) Then
                Me.GetChecksumOperationCompleted = AddressOf Me.OnGetChecksumOperationCompleted
            End If
            ' The argument array must match the order in the GetChecksum signature, because the
            ' asynchronous path has no method signature of its own to take the order from.
            Me.InvokeAsync("GetChecksum", New Object() {strFile}, Me.GetChecksumOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetChecksumOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetChecksumCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetChecksumCompleted(Me, New GetChecksumCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetUpdatedFile", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdatedFile(ByVal strFile As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The base64Binary attribute on the return type makes the XML serializer decode the
            ' base64 text in the response into raw bytes before the cast.
            Dim results() As Object = Me.Invoke("GetUpdatedFile", New Object() {strFile})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetUpdatedFileAsync(ByVal strFile As String)
            Me.GetUpdatedFileAsync(strFile, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetUpdatedFileAsync(ByVal strFile As String, ByVal userState As Object)
            If (Me.GetUpdatedFileOperationCompleted Is Nothing) Then
                Me.GetUpdatedFileOperationCompleted = AddressOf Me.OnGetUpdatedFileOperationCompleted
            End If
            ' The call goes out with the same one-element argument array as the synchronous
            ' GetUpdatedFile. The event arguments expose the decoded bytes.
            Me.InvokeAsync("GetUpdatedFile", New Object() {strFile}, Me.GetUpdatedFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdatedFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdatedFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdatedFileCompleted(Me, New GetUpdatedFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetKey", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetKey() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Takes no arguments and returns the decoded bytes of the base64Binary response
            ' element as they are.
            Dim results() As Object = Me.Invoke("GetKey", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetKeyAsync()
            Me.GetKeyAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetKeyAsync(ByVal userState As Object)
            If (Me.GetKeyOperationCompleted Is Nothing) Then
                Me.GetKeyOperationCompleted = AddressOf Me.OnGetKeyOperationCompleted
            End If
            ' Uses its own completion field, so callbacks for GetKey never mix with those of other
            ' operations running on this instance.
            Me.InvokeAsync("GetKey", New Object(-1) {}, Me.GetKeyOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetKeyOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetKeyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetKeyCompleted(Me, New GetKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetIV", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetIV() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same shape as GetKey: an empty argument array and a base64-decoded byte array taken
            ' from element 0.
            Dim results() As Object = Me.Invoke("GetIV", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetIVAsync()
            Me.GetIVAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetIVAsync(ByVal userState As Object)
            If (Me.GetIVOperationCompleted Is Nothing) Then
                Me.GetIVOperationCompleted = AddressOf Me.OnGetIVOperationCompleted
            End If
            ' The asynchronous form of GetIV. Its result is delivered through the GetIVCompleted
            ' event.
            Me.InvokeAsync("GetIV", New Object(-1) {}, Me.GetIVOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetIVOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetIVCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetIVCompleted(Me, New GetIVCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetRegSettings", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRegSettings() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Returns the response element decoded from base64 into raw bytes.
            Dim results() As Object = Me.Invoke("GetRegSettings", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetRegSettingsAsync()
            Me.GetRegSettingsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetRegSettingsAsync(ByVal userState As Object)
            If (Me.GetRegSettingsOperationCompleted Is Nothing) Then
                Me.GetRegSettingsOperationCompleted = AddressOf Me.OnGetRegSettingsOperationCompleted
            End If
            ' The asynchronous GetRegSettings call. Completion is delivered through the
            ' GetRegSettingsCompleted event.
            Me.InvokeAsync("GetRegSettings", New Object(-1) {}, Me.GetRegSettingsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetRegSettingsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetRegSettingsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetRegSettingsCompleted(Me, New GetRegSettingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/UploadFile", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal bteFile() As Byte, ByVal strFile As String, ByVal strType As String) As Boolean
            ' The array order bteFile, strFile, strType must match the parameter order in the
            ' signature. bteFile goes out base64-encoded because of its XmlElement attribute, and
            ' the Boolean reply is taken from element 0.
            Dim results() As Object = Me.Invoke("UploadFile", New Object() {bteFile, strFile, strType})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub UploadFileAsync(ByVal bteFile() As Byte, ByVal strFile As String, ByVal strType As String)
            Me.UploadFileAsync(bteFile, strFile, strType, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UploadFileAsync(ByVal bteFile() As Byte, ByVal strFile As String, ByVal strType As String, ByVal userState As Object)
            If (Me.UploadFileOperationCompleted Is Nothing) Then
                Me.UploadFileOperationCompleted = AddressOf Me.OnUploadFileOperationCompleted
            End If
            ' Builds the same three-element argument array as the synchronous UploadFile, in the
            ' same order.
            Me.InvokeAsync("UploadFile", New Object() {bteFile, strFile, strType}, Me.UploadFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UploadFileCompleted(Me, New UploadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetValueBySite", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetValueBySite(ByVal strLocation As String, ByVal strCountry As String, ByVal strKeyLoc As String, ByVal strKeyName As String) As String
            ' The four strings are sent in signature order: strLocation, strCountry, strKeyLoc,
            ' strKeyName. Swapping two of them sends them under the wrong element names.
            Dim results() As Object = Me.Invoke("GetValueBySite", New Object() {strLocation, strCountry, strKeyLoc, strKeyName})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetValueBySiteAsync(ByVal strLocation As String, ByVal strCountry As String, ByVal strKeyLoc As String, ByVal strKeyName As String)
            Me.GetValueBySiteAsync(strLocation, strCountry, strKeyLoc, strKeyName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetValueBySiteAsync(ByVal strLocation As String, ByVal strCountry As String, ByVal strKeyLoc As String, ByVal strKeyName As String, ByVal userState As Object)
            If (Me.GetValueBySiteOperationCompleted Is Nothing) Then
                Me.GetValueBySiteOperationCompleted = AddressOf Me.OnGetValueBySiteOperationCompleted
            End If
            ' Uses the same four-argument order as the synchronous call, with userState kept apart
            ' from the argument array.
            Me.InvokeAsync("GetValueBySite", New Object() {strLocation, strCountry, strKeyLoc, strKeyName}, Me.GetValueBySiteOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetValueBySiteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetValueBySiteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetValueBySiteCompleted(Me, New GetValueBySiteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetValueByIPAddress", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetValueByIPAddress(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String) As String
            ' The four strings are sent in signature order: strIPAddress, strDomain, strKeyLoc,
            ' strKeyName. The String reply comes from element 0.
            Dim results() As Object = Me.Invoke("GetValueByIPAddress", New Object() {strIPAddress, strDomain, strKeyLoc, strKeyName})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetValueByIPAddressAsync(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String)
            Me.GetValueByIPAddressAsync(strIPAddress, strDomain, strKeyLoc, strKeyName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetValueByIPAddressAsync(ByVal strIPAddress As String, ByVal strDomain As String, ByVal strKeyLoc As String, ByVal strKeyName As String, ByVal userState As Object)
            If (Me.GetValueByIPAddressOperationCompleted Is Nothing) Then
                Me.GetValueByIPAddressOperationCompleted = AddressOf Me.OnGetValueByIPAddressOperationCompleted
            End If
            ' Mirrors the synchronous argument array. The result arrives through
            ' GetValueByIPAddressCompleted.
            Me.InvokeAsync("GetValueByIPAddress", New Object() {strIPAddress, strDomain, strKeyLoc, strKeyName}, Me.GetValueByIPAddressOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetValueByIPAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetValueByIPAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetValueByIPAddressCompleted(Me, New GetValueByIPAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetUserPermissions", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUserPermissions(ByVal strUser As String) As String()
            ' The response is deserialized into a String array, which is then cast from element 0.
            Dim results() As Object = Me.Invoke("GetUserPermissions", New Object() {strUser})
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetUserPermissionsAsync(ByVal strUser As String)
            Me.GetUserPermissionsAsync(strUser, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetUserPermissionsAsync(ByVal strUser As String, ByVal userState As Object)
            If (Me.GetUserPermissionsOperationCompleted Is Nothing) Then
                Me.GetUserPermissionsOperationCompleted = AddressOf Me.OnGetUserPermissionsOperationCompleted
            End If
            ' Sends strUser as the sole argument. The string array reply arrives through the
            ' completion event.
            Me.InvokeAsync("GetUserPermissions", New Object() {strUser}, Me.GetUserPermissionsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUserPermissionsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUserPermissionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUserPermissionsCompleted(Me, New GetUserPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetRegManPermissions", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRegManPermissions() As System.Data.DataSet
            ' The response is deserialized into a System.Data.DataSet and cast from element 0.
            Dim results() As Object = Me.Invoke("GetRegManPermissions", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetRegManPermissionsAsync()
            Me.GetRegManPermissionsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetRegManPermissionsAsync(ByVal userState As Object)
            If (Me.GetRegManPermissionsOperationCompleted Is Nothing) Then
                Me.GetRegManPermissionsOperationCompleted = AddressOf Me.OnGetRegManPermissionsOperationCompleted
            End If
            ' No arguments are sent. The DataSet result reaches subscribers of
            ' GetRegManPermissionsCompleted.
            Me.InvokeAsync("GetRegManPermissions", New Object(-1) {}, Me.GetRegManPermissionsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetRegManPermissionsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetRegManPermissionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetRegManPermissionsCompleted(Me, New GetRegManPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetMsgAlerts", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMsgAlerts() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Returns the base64-decoded response bytes without further processing.
            Dim results() As Object = Me.Invoke("GetMsgAlerts", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetMsgAlertsAsync()
            Me.GetMsgAlertsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetMsgAlertsAsync(ByVal userState As Object)
            If (Me.GetMsgAlertsOperationCompleted Is Nothing) Then
                Me.GetMsgAlertsOperationCompleted = AddressOf Me.OnGetMsgAlertsOperationCompleted
            End If
            ' Like the other calls, this queues the request and returns immediately. The bytes
            ' come back through GetMsgAlertsCompleted.
            Me.InvokeAsync("GetMsgAlerts", New Object(-1) {}, Me.GetMsgAlertsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetMsgAlertsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMsgAlertsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMsgAlertsCompleted(Me, New GetMsgAlertsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://evrovex.com/webservices/GetPWRegSettings", RequestNamespace:="http://evrovex.com/webservices/", ResponseNamespace:="http://evrovex.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPWRegSettings() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same pattern as GetRegSettings: no arguments, and a byte array decoded from base64.
            Dim results() As Object = Me.Invoke("GetPWRegSettings", New Object(-1) {})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetPWRegSettingsAsync()
            Me.GetPWRegSettingsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetPWRegSettingsAsync(ByVal userState As Object)
            If (Me.GetPWRegSettingsOperationCompleted Is Nothing) Then
                Me.GetPWRegSettingsOperationCompleted = AddressOf Me.OnGetPWRegSettingsOperationCompleted
            End If
            ' This is the last operation. Its completion goes through its own field and the
            ' GetPWRegSettingsCompleted event.
            Me.InvokeAsync("GetPWRegSettings", New Object(-1) {}, Me.GetPWRegSettingsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetPWRegSettingsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetPWRegSettingsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPWRegSettingsCompleted(Me, New GetPWRegSettingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Only forwards to the base class. userState must be the same object that was passed
            ' to the asynchronous call; a cancelled call then reports Cancelled in its Completed
            ' event, if a handler is attached.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL points at localhost on a port of 1024 or above. The constructor
        ''' and the Url setter use this to choose default credentials.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing URL, or one that is the String.Empty instance, returns False before any
            ' parsing happens.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws on relative or malformed strings. That exception reaches
            ' whoever set Url or constructed the object.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
