' Client for a remote SOAP service that exposes nine RPC-style operations, each returning a single
' string. Every operation comes in two forms: a blocking method that calls Invoke and converts
' element 0 of the returned array, and a pair of Async overloads that start InvokeAsync with a
' lazily created callback. When an async call finishes, the private completion handler wraps the
' base class's InvokeCompletedEventArgs in a typed event-args class and raises the matching event,
' whose Result property throws instead of returning when the call failed or was cancelled. The
' shadowed Url and UseDefaultCredentials properties share one flag, which lets default credentials
' follow the endpoint only until a caller sets them directly.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MainWebService
    
    ''' <summary>
    ''' Proxy class whose SOAP serialization and HTTP transport come from SoapHttpClientProtocol.
    ''' The binding attribute ties it to one binding of the service. Each operation shares the
    ''' instance's Url, credentials and pending-call bookkeeping, so one instance can have several
    ''' async calls in flight that are told apart by their userState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="AAUP_MainWebServiceBinding", [Namespace]:="http://services.gamedata.example/AAUP_MainWebService")>  _
    Public Class AAUP_MainWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback passed to InvokeAsync for GetAmericasArmyNews; it stays Nothing until the first
        ''' async call, then is created once and reused by every later call.
        ''' </summary>
        Private GetAmericasArmyNewsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for GetLatestGameVersion, created on first async use and then kept.
        ''' </summary>
        Private GetLatestGameVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for GetNetworkStatus, lazily created in the same way as the others.
        ''' </summary>
        Private GetNetworkStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for GetPunkBusterKicks, created on first async call.
        ''' </summary>
        Private GetPunkBusterKicksOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for GetSupportedGameVersions, created on first async call.
        ''' </summary>
        Private GetSupportedGameVersionsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for GetPlayerStats, created on first async call.
        ''' </summary>
        Private GetPlayerStatsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for GetBasicServerList, created on first async call.
        ''' </summary>
        Private GetBasicServerListOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for QueryServerPlayerData, created on first async call.
        ''' </summary>
        Private QueryServerPlayerDataOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion callback for QueryServerServerData, created on first async call.
        ''' </summary>
        Private QueryServerServerDataOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the credential choice counts as deliberate, either set through the shadowed
        ''' UseDefaultCredentials or fixed by the constructor for a non-local endpoint. While it is
        ''' False, the Url setter may switch default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from the application settings and decides the starting credential
        ''' mode from that endpoint.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter below. Because the flag is
            ' still False here, that setter can only act if the base URL already counted as local.
            Me.Url = Global.AAUP_DataAccess.My.MySettings.Default.AAUP_DataAccess_eu_k2_solutions_beta_AAUP_WebService
            ' A localhost endpoint on port 1024 or above gets default credentials, but they are
            ' marked as not chosen by the caller. A later move to a remote URL will then turn them
            ' off again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Writing through Me runs the shadowed setter, which sets the flag to True. The
                ' next line must come after this one to put the flag back to False, or the Url
                ' setter would never revert the credentials.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint, the current credential setting is treated as final, so
                ' later Url changes leave UseDefaultCredentials alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows rather than Overrides, so this logic runs only when the instance is used through
        ''' this class's type. A reference typed as the base class reaches the base Url directly and
        ''' skips the credential check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the old URL is local, credentials were not set
                ' deliberately, and the new URL is not local. For example, a client built for
                ' localhost on port 8080 and then pointed at a remote host loses its default
                ' credentials. If UseDefaultCredentials had been assigned in between, the flag is
                ' True and they are kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False; going through the
                    ' shadowed property would mark the choice as explicit.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The URL is stored only after the check, because the check needs the old value
                ' from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed like Url, so only assignments made through this class's type count as an
        ''' explicit choice.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From here on, no Url change will override the caller's credential setting.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised once per finished GetAmericasArmyNewsAsync call, whether the call succeeded,
        ''' failed or was cancelled. Handlers must check Error and Cancelled, or read Result and
        ''' handle the exception it throws.
        ''' </summary>
        Public Event GetAmericasArmyNewsCompleted As GetAmericasArmyNewsCompletedEventHandler
        
        ''' <summary>
        ''' Raised when a GetLatestGameVersionAsync call completes in any way.
        ''' </summary>
        Public Event GetLatestGameVersionCompleted As GetLatestGameVersionCompletedEventHandler
        
        ''' <summary>
        ''' Raised when a GetNetworkStatusAsync call completes in any way.
        ''' </summary>
        Public Event GetNetworkStatusCompleted As GetNetworkStatusCompletedEventHandler
        
        ''' <summary>
        ''' Raised when a GetPunkBusterKicksAsync call completes in any way.
        ''' </summary>
        Public Event GetPunkBusterKicksCompleted As GetPunkBusterKicksCompletedEventHandler
        
        ''' <summary>
        ''' Raised when a GetSupportedGameVersionsAsync call completes in any way.
        ''' </summary>
        Public Event GetSupportedGameVersionsCompleted As GetSupportedGameVersionsCompletedEventHandler
        
        ''' <summary>
        ''' Raised when a GetPlayerStatsAsync call completes in any way.
        ''' </summary>
        Public Event GetPlayerStatsCompleted As GetPlayerStatsCompletedEventHandler
        
        ''' <summary>
        ''' Raised when a GetBasicServerListAsync call completes in any way.
        ''' </summary>
        Public Event GetBasicServerListCompleted As GetBasicServerListCompletedEventHandler
        
        ''' <summary>
        ''' Raised when a QueryServerPlayerDataAsync call completes in any way.
        ''' </summary>
        Public Event QueryServerPlayerDataCompleted As QueryServerPlayerDataCompletedEventHandler
        
        ''' <summary>
        ''' Raised when a QueryServerServerDataAsync call completes in any way.
        ''' </summary>
        Public Event QueryServerServerDataCompleted As QueryServerServerDataCompletedEventHandler
        
        ''' <summary>
        ''' The attribute supplies the SOAP action and the request and response namespaces, and
        ''' marks the call as RPC style. The return value is read from an element named return.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/GetAmericasArmyNews", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function GetAmericasArmyNews() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Blocks the calling thread until the response arrives or the call fails; a SOAP fault
            ' or transport error surfaces as an exception from Invoke. New Object(-1) {} is a
            ' zero-length argument array, because the operation takes no parameters.
            Dim results() As Object = Me.Invoke("GetAmericasArmyNews", New Object(-1) {})
            ' Only the first element of the results array is used, as the single return value.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, so CancelAsync cannot single out this call by a state
        ''' object of its own.
        ''' </summary>
        Public Overloads Sub GetAmericasArmyNewsAsync()
            Me.GetAmericasArmyNewsAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback is created on first use and cached in its field, so repeated calls do not
        ''' allocate new delegates.
        ''' </summary>
        Public Overloads Sub GetAmericasArmyNewsAsync(ByVal userState As Object)
            If (Me.GetAmericasArmyNewsOperationCompleted Is Nothing) Then
                Me.GetAmericasArmyNewsOperationCompleted = AddressOf Me.OnGetAmericasArmyNewsOperationCompleted
            End If
            ' Returns at once. When the call ends, the base class invokes the cached callback with
            ' an InvokeCompletedEventArgs carrying results, error, cancel flag and the same
            ' userState.
            Me.InvokeAsync("GetAmericasArmyNews", New Object(-1) {}, Me.GetAmericasArmyNewsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Bridges the untyped base-class callback to the typed public event. When no handler is
        ''' attached, the completion is dropped without building event args.
        ''' </summary>
        Private Sub OnGetAmericasArmyNewsOperationCompleted(ByVal arg As Object)
            ' GetAmericasArmyNewsCompletedEvent is the hidden delegate field that Visual Basic
            ' declares for the event; it is Nothing while no handler is attached.
            If (Not (Me.GetAmericasArmyNewsCompletedEvent) Is Nothing) Then
                ' The cast relies on InvokeAsync always passing InvokeCompletedEventArgs to its
                ' callback.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results, error, cancel flag and userState pass through unchanged. Error
                ' checking is deferred to the Result property of the new args object.
                RaiseEvent GetAmericasArmyNewsCompleted(Me, New GetAmericasArmyNewsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The action string is split over two lines and joined with &amp;; the parts form one
        ''' continuous action name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/GetLatestGameVersi"& _ 
            "on", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function GetLatestGameVersion() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends an empty argument array, since the operation has no parameters, and blocks
            ' until the reply arrives.
            Dim results() As Object = Me.Invoke("GetLatestGameVersion", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts GetLatestGameVersion without a state object.
        ''' </summary>
        Public Overloads Sub GetLatestGameVersionAsync()
            Me.GetLatestGameVersionAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates the callback on first use, then starts the call without blocking.
        ''' </summary>
        Public Overloads Sub GetLatestGameVersionAsync(ByVal userState As Object)
            If (Me.GetLatestGameVersionOperationCompleted Is Nothing) Then
                Me.GetLatestGameVersionOperationCompleted = AddressOf Me.OnGetLatestGameVersionOperationCompleted
            End If
            Me.InvokeAsync("GetLatestGameVersion", New Object(-1) {}, Me.GetLatestGameVersionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetLatestGameVersionCompleted only when a handler is attached, wrapping the
        ''' base-class results in the typed args.
        ''' </summary>
        Private Sub OnGetLatestGameVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLatestGameVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLatestGameVersionCompleted(Me, New GetLatestGameVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Parameterless RPC operation whose reply is read as a single string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/GetNetworkStatus", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function GetNetworkStatus() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Blocking call; the reply's first element becomes the return value.
            Dim results() As Object = Me.Invoke("GetNetworkStatus", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload that supplies Nothing as userState.
        ''' </summary>
        Public Overloads Sub GetNetworkStatusAsync()
            Me.GetNetworkStatusAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily creates the callback, then queues the call through InvokeAsync.
        ''' </summary>
        Public Overloads Sub GetNetworkStatusAsync(ByVal userState As Object)
            If (Me.GetNetworkStatusOperationCompleted Is Nothing) Then
                Me.GetNetworkStatusOperationCompleted = AddressOf Me.OnGetNetworkStatusOperationCompleted
            End If
            Me.InvokeAsync("GetNetworkStatus", New Object(-1) {}, Me.GetNetworkStatusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the completion into a GetNetworkStatusCompleted event, or does nothing when no
        ''' handler is attached.
        ''' </summary>
        Private Sub OnGetNetworkStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNetworkStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNetworkStatusCompleted(Me, New GetNetworkStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Parameterless RPC operation returning one string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/GetPunkBusterKicks", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function GetPunkBusterKicks() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Blocking call with an empty argument array.
            Dim results() As Object = Me.Invoke("GetPunkBusterKicks", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts GetPunkBusterKicks with no state object.
        ''' </summary>
        Public Overloads Sub GetPunkBusterKicksAsync()
            Me.GetPunkBusterKicksAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback pattern as the other async starters.
        ''' </summary>
        Public Overloads Sub GetPunkBusterKicksAsync(ByVal userState As Object)
            If (Me.GetPunkBusterKicksOperationCompleted Is Nothing) Then
                Me.GetPunkBusterKicksOperationCompleted = AddressOf Me.OnGetPunkBusterKicksOperationCompleted
            End If
            Me.InvokeAsync("GetPunkBusterKicks", New Object(-1) {}, Me.GetPunkBusterKicksOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetPunkBusterKicksCompleted with the wrapped results, but only when a handler is
        ''' attached.
        ''' </summary>
        Private Sub OnGetPunkBusterKicksOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetPunkBusterKicksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPunkBusterKicksCompleted(Me, New GetPunkBusterKicksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Parameterless RPC operation returning one string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/GetSupportedGameVersions", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function GetSupportedGameVersions() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Blocks until the reply arrives and returns its first element.
            Dim results() As Object = Me.Invoke("GetSupportedGameVersions", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts GetSupportedGameVersions with no state object.
        ''' </summary>
        Public Overloads Sub GetSupportedGameVersionsAsync()
            Me.GetSupportedGameVersionsAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates the callback on first use and queues the call.
        ''' </summary>
        Public Overloads Sub GetSupportedGameVersionsAsync(ByVal userState As Object)
            If (Me.GetSupportedGameVersionsOperationCompleted Is Nothing) Then
                Me.GetSupportedGameVersionsOperationCompleted = AddressOf Me.OnGetSupportedGameVersionsOperationCompleted
            End If
            Me.InvokeAsync("GetSupportedGameVersions", New Object(-1) {}, Me.GetSupportedGameVersionsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetSupportedGameVersionsCompleted when a handler is attached.
        ''' </summary>
        Private Sub OnGetSupportedGameVersionsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSupportedGameVersionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSupportedGameVersionsCompleted(Me, New GetSupportedGameVersionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' First operation with a parameter: username is sent as the only RPC argument.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/GetPlayerStats", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function GetPlayerStats(ByVal username As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The argument array's order must match the operation's parameter order; here it has
            ' just the one value, username.
            Dim results() As Object = Me.Invoke("GetPlayerStats", New Object() {username})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards username with a Nothing state.
        ''' </summary>
        Public Overloads Sub GetPlayerStatsAsync(ByVal username As String)
            Me.GetPlayerStatsAsync(username, Nothing)
        End Sub
        
        ''' <summary>
        ''' The username is packed into the argument array in the same way as the blocking form.
        ''' </summary>
        Public Overloads Sub GetPlayerStatsAsync(ByVal username As String, ByVal userState As Object)
            If (Me.GetPlayerStatsOperationCompleted Is Nothing) Then
                Me.GetPlayerStatsOperationCompleted = AddressOf Me.OnGetPlayerStatsOperationCompleted
            End If
            Me.InvokeAsync("GetPlayerStats", New Object() {username}, Me.GetPlayerStatsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetPlayerStatsCompleted with the wrapped results when a handler is attached.
        ''' </summary>
        Private Sub OnGetPlayerStatsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetPlayerStatsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPlayerStatsCompleted(Me, New GetPlayerStatsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes a version string as its single RPC argument.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/GetBasicServerList", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function GetBasicServerList(ByVal version As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends version as the one argument and blocks for the reply.
            Dim results() As Object = Me.Invoke("GetBasicServerList", New Object() {version})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards version with a Nothing state.
        ''' </summary>
        Public Overloads Sub GetBasicServerListAsync(ByVal version As String)
            Me.GetBasicServerListAsync(version, Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily creates the callback and queues the call with version as its only argument.
        ''' </summary>
        Public Overloads Sub GetBasicServerListAsync(ByVal version As String, ByVal userState As Object)
            If (Me.GetBasicServerListOperationCompleted Is Nothing) Then
                Me.GetBasicServerListOperationCompleted = AddressOf Me.OnGetBasicServerListOperationCompleted
            End If
            Me.InvokeAsync("GetBasicServerList", New Object() {version}, Me.GetBasicServerListOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetBasicServerListCompleted when a handler is attached.
        ''' </summary>
        Private Sub OnGetBasicServerListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBasicServerListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBasicServerListCompleted(Me, New GetBasicServerListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes a host string as its single argument; the action name is split across two lines.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/QueryServerPlayerD"& _ 
            "ata", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function QueryServerPlayerData(ByVal host As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends host as the only argument and blocks until the reply arrives.
            Dim results() As Object = Me.Invoke("QueryServerPlayerData", New Object() {host})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards host with a Nothing state.
        ''' </summary>
        Public Overloads Sub QueryServerPlayerDataAsync(ByVal host As String)
            Me.QueryServerPlayerDataAsync(host, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback pattern, with host as the only argument.
        ''' </summary>
        Public Overloads Sub QueryServerPlayerDataAsync(ByVal host As String, ByVal userState As Object)
            If (Me.QueryServerPlayerDataOperationCompleted Is Nothing) Then
                Me.QueryServerPlayerDataOperationCompleted = AddressOf Me.OnQueryServerPlayerDataOperationCompleted
            End If
            Me.InvokeAsync("QueryServerPlayerData", New Object() {host}, Me.QueryServerPlayerDataOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises QueryServerPlayerDataCompleted with the wrapped results when a handler is
        ''' attached.
        ''' </summary>
        Private Sub OnQueryServerPlayerDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.QueryServerPlayerDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent QueryServerPlayerDataCompleted(Me, New QueryServerPlayerDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes a host string as its single argument; the action name is split across two lines.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://services.gamedata.example/AAUP_MainWebService_v2/index.php/QueryServerServerD"& _ 
            "ata", RequestNamespace:="http://services.gamedata.example/AAUP_MainWebService", ResponseNamespace:="http://services.gamedata.example/AAUP_MainWebService")>  _
        Public Function QueryServerServerData(ByVal host As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends host and blocks until the reply arrives.
            Dim results() As Object = Me.Invoke("QueryServerServerData", New Object() {host})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards host with a Nothing state.
        ''' </summary>
        Public Overloads Sub QueryServerServerDataAsync(ByVal host As String)
            Me.QueryServerServerDataAsync(host, Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily creates the callback and queues the call with host as its argument.
        ''' </summary>
        Public Overloads Sub QueryServerServerDataAsync(ByVal host As String, ByVal userState As Object)
            If (Me.QueryServerServerDataOperationCompleted Is Nothing) Then
                Me.QueryServerServerDataOperationCompleted = AddressOf Me.OnQueryServerServerDataOperationCompleted
            End If
            Me.InvokeAsync("QueryServerServerData", New Object() {host}, Me.QueryServerServerDataOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises QueryServerServerDataCompleted when a handler is attached.
        ''' </summary>
        Private Sub OnQueryServerServerDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.QueryServerServerDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent QueryServerServerDataCompleted(Me, New QueryServerServerDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Delegates to the base class, which cancels the pending call started with this userState.
        ''' That call's completion event then reports Cancelled, and reading its Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or the empty string count as not local, so the Uri constructor is never
            ' reached for them.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A string that is not an absolute URI makes this constructor throw
            ' UriFormatException, which propagates to the caller of Url or of the class
            ' constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Port gives the scheme's default when the URL names none, so a localhost URL without
            ' a port fails the 1024 test.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Typed completion data for GetAmericasArmyNews. It inherits Error, Cancelled and UserState
    ''' and adds a Result that is read only after those have been checked.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAmericasArmyNewsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw results array from the base class; element 0 holds the return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only this assembly creates these args, in the completion handler.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result after a failure or cancellation throws rather than returning a value.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' Throws InvalidOperationException when the call was cancelled, or
                ' TargetInvocationException wrapping Error when it failed. This check must come
                ' before the array is read.
                Me.RaiseExceptionIfNecessary
                ' Reached only for a successful call; the first result element is converted to
                ' String.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion data for GetLatestGameVersion, built the same way as the other args
    ''' classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetLatestGameVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The results array from the base class; Result reads element 0.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend constructor, called from the matching completion handler.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws for cancelled or failed calls and otherwise returns the first result as a string.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' Guard that turns a stored error or a cancellation into an exception.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion data for GetNetworkStatus.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetNetworkStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the base-class results; only element 0 is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Guarded accessor: throws on error or cancellation, otherwise returns element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion data for GetPunkBusterKicks.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPunkBusterKicksCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the base-class results; only element 0 is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Guarded accessor: throws on error or cancellation, otherwise returns element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion data for GetSupportedGameVersions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetSupportedGameVersionsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the base-class results; only element 0 is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Guarded accessor: throws on error or cancellation, otherwise returns element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion data for GetPlayerStats; it carries the userState passed to
    ''' GetPlayerStatsAsync.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPlayerStatsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the base-class results; only element 0 is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Guarded accessor: throws on error or cancellation, otherwise returns element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion data for GetBasicServerList.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBasicServerListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the base-class results; only element 0 is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Guarded accessor: throws on error or cancellation, otherwise returns element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for GetAmericasArmyNewsCompleted; sender is the client instance that
    ''' raised it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetAmericasArmyNewsCompletedEventHandler(ByVal sender As Object, ByVal e As GetAmericasArmyNewsCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for GetLatestGameVersionCompleted; sender is the raising client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetLatestGameVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetLatestGameVersionCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for GetNetworkStatusCompleted; sender is the raising client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetNetworkStatusCompletedEventHandler(ByVal sender As Object, ByVal e As GetNetworkStatusCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for GetPunkBusterKicksCompleted; sender is the raising client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetPunkBusterKicksCompletedEventHandler(ByVal sender As Object, ByVal e As GetPunkBusterKicksCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for GetSupportedGameVersionsCompleted; sender is the raising client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetSupportedGameVersionsCompletedEventHandler(ByVal sender As Object, ByVal e As GetSupportedGameVersionsCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for GetPlayerStatsCompleted; sender is the raising client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetPlayerStatsCompletedEventHandler(ByVal sender As Object, ByVal e As GetPlayerStatsCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for GetBasicServerListCompleted; sender is the raising client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub GetBasicServerListCompletedEventHandler(ByVal sender As Object, ByVal e As GetBasicServerListCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for QueryServerPlayerDataCompleted; sender is the raising client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub QueryServerPlayerDataCompletedEventHandler(ByVal sender As Object, ByVal e As QueryServerPlayerDataCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for QueryServerServerDataCompleted; sender is the raising client.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub QueryServerServerDataCompletedEventHandler(ByVal sender As Object, ByVal e As QueryServerServerDataCompletedEventArgs)
    
    ''' <summary>
    ''' Typed completion data for QueryServerPlayerData, carrying the same error, cancel and state
    ''' fields as the others.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class QueryServerPlayerDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the base-class results; only element 0 is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Guarded accessor: throws on error or cancellation, otherwise returns element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion data for QueryServerServerData.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class QueryServerServerDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the base-class results; only element 0 is used.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Guarded accessor: throws on error or cancellation, otherwise returns element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
