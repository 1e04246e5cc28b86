' Wraps five SOAP operations of a remote web service, and each can be called either as a blocking
' method or as an async start method paired with a completion event. The blocking calls pass their
' arguments to Invoke and unpack the object array it returns. Element 0 is the string result, and
' element 1, when present, is the DataSet written back to the ByRef parameter. The async calls
' create their callback delegate on first use and start InvokeAsync. On completion the outcome is
' wrapped in a typed event-args class whose getters rethrow any failure. Url and
' UseDefaultCredentials share a flag that decides whether default credentials are dropped when the
' address changes.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WsDorrevio
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WsDorrevioSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WsDorrevio
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' These callback fields start as Nothing and are filled the first time the matching async
        ''' method runs. After that the same delegate is reused for every later call of that
        ''' operation.
        ''' </summary>
        Private LeerPedidoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LeerCabTraspasosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LeeDetTraspasosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ProcesaVentasOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ControlCierreOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were turned on by the constructor for a localhost
        ''' address. Once True, the Url setter never changes the credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Me.Url goes through the shadowed setter below, not the base property, so the
            ' credential check runs even for this first assignment.
            Me.Url = My.MySettings.Default.Herramientas_WsDorrevio_WsDorrevio
            ' A localhost address on port 1024 or above gets default credentials. The flag stays
            ' False, so a later move to a non-local Url can turn them off again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other address the flag is set to True. From then on, changing Url leaves
                ' UseDefaultCredentials as it is.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property only when the object is used through this type. A
        ''' reference typed as the base class sets Url directly and skips the credential check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when all three conditions hold: the old Url
                ' is local, the credentials were not set by the caller, and the new Url is not
                ' local.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment by a caller, even False, marks the credentials as explicit, so
                ' later Url changes leave them alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event LeerPedidoCompleted As LeerPedidoCompletedEventHandler
        
        '''<remarks/>
        Public Event LeerCabTraspasosCompleted As LeerCabTraspasosCompletedEventHandler
        
        '''<remarks/>
        Public Event LeeDetTraspasosCompleted As LeeDetTraspasosCompletedEventHandler
        
        '''<remarks/>
        Public Event ProcesaVentasCompleted As ProcesaVentasCompletedEventHandler
        
        '''<remarks/>
        Public Event ControlCierreCompleted As ControlCierreCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LeerPedido", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LeerPedido(ByVal intSucursal As Integer, ByVal strTipoSuc As String, ByVal strPedido As String, ByRef dsPedidoR As System.Data.DataSet) As String
            ' The array order must match the parameter order of the SOAP message. dsPedidoR is
            ' sent in the request as well as read back from the response.
            Dim results() As Object = Me.Invoke("LeerPedido", New Object() {intSucursal, strTipoSuc, strPedido, dsPedidoR})
            ' The returned DataSet replaces the caller's variable. If the response holds no
            ' DataSet, the caller's variable becomes Nothing.
            dsPedidoR = CType(results(1),System.Data.DataSet)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub LeerPedidoAsync(ByVal intSucursal As Integer, ByVal strTipoSuc As String, ByVal strPedido As String, ByVal dsPedidoR As System.Data.DataSet)
            ' This overload passes Nothing as userState. Since the DataSet parameter is ByVal
            ' here, the returned DataSet is read only from the event args.
            Me.LeerPedidoAsync(intSucursal, strTipoSuc, strPedido, dsPedidoR, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub LeerPedidoAsync(ByVal intSucursal As Integer, ByVal strTipoSuc As String, ByVal strPedido As String, ByVal dsPedidoR As System.Data.DataSet, ByVal userState As Object)
            If (Me.LeerPedidoOperationCompleted Is Nothing) Then
                ' Created once and kept in the field, so calls after the first skip this step.
                Me.LeerPedidoOperationCompleted = AddressOf Me.OnLeerPedidoOperationCompleted
            End If
            ' userState is handed back in the completion event and is the key CancelAsync uses to
            ' find this call.
            Me.InvokeAsync("LeerPedido", New Object() {intSucursal, strTipoSuc, strPedido, dsPedidoR}, Me.LeerPedidoOperationCompleted, userState)
        End Sub
        
        Private Sub OnLeerPedidoOperationCompleted(ByVal arg As Object)
            ' LeerPedidoCompletedEvent is the hidden backing field Visual Basic creates for the
            ' event. It is Nothing when no handler is attached, and then the result is discarded
            ' without any notice.
            If (Not (Me.LeerPedidoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied as they are. The check for a
                ' failure waits until a handler reads the Result or dsPedidoR property.
                RaiseEvent LeerPedidoCompleted(Me, New LeerPedidoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LeerCabTraspasos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LeerCabTraspasos(ByVal intSucursal As Integer, ByRef dsTraspasos As System.Data.DataSet) As String
            ' The result array for this call has two elements: element 0 is the status string and
            ' element 1 is the DataSet sent back for dsTraspasos.
            Dim results() As Object = Me.Invoke("LeerCabTraspasos", New Object() {intSucursal, dsTraspasos})
            dsTraspasos = CType(results(1),System.Data.DataSet)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub LeerCabTraspasosAsync(ByVal intSucursal As Integer, ByVal dsTraspasos As System.Data.DataSet)
            ' This overload passes Nothing as userState, so calls started through it can be told
            ' apart only by the order in which they finish.
            Me.LeerCabTraspasosAsync(intSucursal, dsTraspasos, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub LeerCabTraspasosAsync(ByVal intSucursal As Integer, ByVal dsTraspasos As System.Data.DataSet, ByVal userState As Object)
            If (Me.LeerCabTraspasosOperationCompleted Is Nothing) Then
                Me.LeerCabTraspasosOperationCompleted = AddressOf Me.OnLeerCabTraspasosOperationCompleted
            End If
            ' As with the other operations, the DataSet passed here is only sent in the request.
            ' The DataSet from the response arrives through LeerCabTraspasosCompletedEventArgs.
            Me.InvokeAsync("LeerCabTraspasos", New Object() {intSucursal, dsTraspasos}, Me.LeerCabTraspasosOperationCompleted, userState)
        End Sub
        
        Private Sub OnLeerCabTraspasosOperationCompleted(ByVal arg As Object)
            ' Nothing is raised unless a handler is attached. Errors from calls with no handler
            ' are never seen.
            If (Not (Me.LeerCabTraspasosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LeerCabTraspasosCompleted(Me, New LeerCabTraspasosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LeeDetTraspasos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LeeDetTraspasos(ByVal intSucursal As Integer, ByVal intOrigen As Integer, ByVal intFolio As Integer, ByRef dsDetTraspaso As System.Data.DataSet) As String
            ' The three integers come before the DataSet in the array, matching the order of the
            ' parameters in the SOAP request.
            Dim results() As Object = Me.Invoke("LeeDetTraspasos", New Object() {intSucursal, intOrigen, intFolio, dsDetTraspaso})
            dsDetTraspaso = CType(results(1),System.Data.DataSet)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub LeeDetTraspasosAsync(ByVal intSucursal As Integer, ByVal intOrigen As Integer, ByVal intFolio As Integer, ByVal dsDetTraspaso As System.Data.DataSet)
            ' This overload passes Nothing as userState.
            Me.LeeDetTraspasosAsync(intSucursal, intOrigen, intFolio, dsDetTraspaso, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub LeeDetTraspasosAsync(ByVal intSucursal As Integer, ByVal intOrigen As Integer, ByVal intFolio As Integer, ByVal dsDetTraspaso As System.Data.DataSet, ByVal userState As Object)
            If (Me.LeeDetTraspasosOperationCompleted Is Nothing) Then
                Me.LeeDetTraspasosOperationCompleted = AddressOf Me.OnLeeDetTraspasosOperationCompleted
            End If
            ' The callback is the delegate cached in the field above, created on the first call if
            ' needed.
            Me.InvokeAsync("LeeDetTraspasos", New Object() {intSucursal, intOrigen, intFolio, dsDetTraspaso}, Me.LeeDetTraspasosOperationCompleted, userState)
        End Sub
        
        Private Sub OnLeeDetTraspasosOperationCompleted(ByVal arg As Object)
            If (Not (Me.LeeDetTraspasosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes on the same four values that InvokeAsync delivered, wrapped in the
                ' LeeDetTraspasos event-args type.
                RaiseEvent LeeDetTraspasosCompleted(Me, New LeeDetTraspasosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ProcesaVentas", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ProcesaVentas(ByVal dsStruc As System.Data.DataSet) As String
            ' This operation has no ByRef parameter, so only element 0, the string result, is read
            ' from the array.
            Dim results() As Object = Me.Invoke("ProcesaVentas", New Object() {dsStruc})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ProcesaVentasAsync(ByVal dsStruc As System.Data.DataSet)
            ' This overload passes Nothing as userState.
            Me.ProcesaVentasAsync(dsStruc, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ProcesaVentasAsync(ByVal dsStruc As System.Data.DataSet, ByVal userState As Object)
            If (Me.ProcesaVentasOperationCompleted Is Nothing) Then
                Me.ProcesaVentasOperationCompleted = AddressOf Me.OnProcesaVentasOperationCompleted
            End If
            ' Only the DataSet is sent. The completion event carries only the string result.
            Me.InvokeAsync("ProcesaVentas", New Object() {dsStruc}, Me.ProcesaVentasOperationCompleted, userState)
        End Sub
        
        Private Sub OnProcesaVentasOperationCompleted(ByVal arg As Object)
            ' Skipped when no handler is attached, as with the other completion callbacks.
            If (Not (Me.ProcesaVentasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ProcesaVentasCompleted(Me, New ProcesaVentasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ControlCierre", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ControlCierre(ByVal dsCtrlCierre As System.Data.DataSet) As String
            ' Like ProcesaVentas, the response holds only the string result at element 0.
            Dim results() As Object = Me.Invoke("ControlCierre", New Object() {dsCtrlCierre})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ControlCierreAsync(ByVal dsCtrlCierre As System.Data.DataSet)
            ' This overload passes Nothing as userState.
            Me.ControlCierreAsync(dsCtrlCierre, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ControlCierreAsync(ByVal dsCtrlCierre As System.Data.DataSet, ByVal userState As Object)
            If (Me.ControlCierreOperationCompleted Is Nothing) Then
                Me.ControlCierreOperationCompleted = AddressOf Me.OnControlCierreOperationCompleted
            End If
            ' userState can later be passed to CancelAsync to stop this call if it has not
            ' finished.
            Me.InvokeAsync("ControlCierre", New Object() {dsCtrlCierre}, Me.ControlCierreOperationCompleted, userState)
        End Sub
        
        Private Sub OnControlCierreOperationCompleted(ByVal arg As Object)
            If (Not (Me.ControlCierreCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A cancelled call still raises this event. Reading Result then throws instead of
                ' returning a value.
                RaiseEvent ControlCierreCompleted(Me, New ControlCierreCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class. A call that has already finished, or an unknown
            ' userState, goes to the base behavior unchanged.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' A URL counts as local only if its host is written as localhost and its port is 1024 or
        ''' above.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A Nothing URL returns False before any parsing happens.
                Return false
            End If
            ' A relative or badly formed string makes the Uri constructor throw
            ' UriFormatException, which reaches the constructor or the Url setter that called it.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class LeerPedidoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the response values in message order: element 0 is the string result and element 1
        ''' is the returned DataSet.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is stored as received, and nothing is read from it until a property getter
            ' is called.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' RaiseExceptionIfNecessary throws InvalidOperationException if the call was
                ' cancelled. If the call failed, it throws TargetInvocationException with the
                ' original error inside. Only after that check is the array read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property dsPedidoR() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' The check runs again here, so reading either property of a failed call throws.
                Return CType(Me.results(1),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class LeerCabTraspasosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as the LeerPedido args: the status string at index 0 and the DataSet at
        ''' index 1.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' On success this is the string from element 0 of the service's response.
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property dsTraspasos() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Gives the DataSet the service sent back, which stands in for the ByRef parameter
                ' of the blocking call.
                Return CType(Me.results(1),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class LeeDetTraspasosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Element 1 holds the DataSet returned for dsDetTraspaso.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Throws instead of returning when the call failed or was cancelled.
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property dsDetTraspaso() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' The same failure check applies before the DataSet is returned.
                Return CType(Me.results(1),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ProcesaVentasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds one element only, because ProcesaVentas has no ByRef parameter.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Reads element 0 only after RaiseExceptionIfNecessary finds no error and no
                ' cancellation.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ControlCierreCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds one element only, because ControlCierre returns nothing but its string.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Gives the status string from ControlCierre once the failure check passes.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub LeerPedidoCompletedEventHandler(ByVal sender As Object, ByVal e As LeerPedidoCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub LeerCabTraspasosCompletedEventHandler(ByVal sender As Object, ByVal e As LeerCabTraspasosCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub LeeDetTraspasosCompletedEventHandler(ByVal sender As Object, ByVal e As LeeDetTraspasosCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub ProcesaVentasCompletedEventHandler(ByVal sender As Object, ByVal e As ProcesaVentasCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub ControlCierreCompletedEventHandler(ByVal sender As Object, ByVal e As ControlCierreCompletedEventArgs)
End Namespace
