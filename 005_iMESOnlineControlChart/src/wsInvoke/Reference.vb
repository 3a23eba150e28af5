' 005's own copy of the wsInvoke client generated in 015 (015_obraNix/src/wsInvoke/Reference.vb); its address is 005's setting.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsInvoke
    
    ''' <summary>
    ''' SOAP client for the wsInvoke service. Each server operation has a blocking call, plus two
    ''' async overloads that report through a matching Completed event. When the service address is
    ''' on localhost, the client sends the current Windows credentials unless the caller has set
    ''' UseDefaultCredentials itself.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsInvokeSoap", [Namespace]:="http://www.vendor.example/wsInvoke"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object()))>  _
    Public Class wsInvoke
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Private invokeSrvOperationCompleted As System.Threading.SendOrPostCallback
        
        Private invokeSrv_DataTableParameterOperationCompleted As System.Threading.SendOrPostCallback
        
        Private invokeSrv_DataTableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private invokeSrv_DataSetOperationCompleted As System.Threading.SendOrPostCallback
        
        Private invokeSrv_SessionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TestOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' When true, the Url setter leaves UseDefaultCredentials alone. It is set by any
        ''' assignment to UseDefaultCredentials, and by the constructor when the starting address is
        ''' not local.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The address comes from application settings and goes through the shadowed Url
            ' setter. The credential rules below therefore apply from the first assignment.
            Me.Url = My.MySettings.Default.iMESOnlineControlChart_wsInvoke_wsInvoke
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Kept false so that a later move to a non-local address can undo the default
                ' credentials chosen here.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' With a non-local starting address, later Url changes never touch
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows is not an override. An assignment made through a reference typed as
        ''' SoapHttpClientProtocol skips this setter and leaves the explicit flag unset.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even of the current value, counts as explicit. After it, Url
                ' changes keep whatever value was set here.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event invokeSrvCompleted As invokeSrvCompletedEventHandler
        
        '''<remarks/>
        Public Event invokeSrv_DataTableParameterCompleted As invokeSrv_DataTableParameterCompletedEventHandler
        
        '''<remarks/>
        Public Event invokeSrv_DataTableCompleted As invokeSrv_DataTableCompletedEventHandler
        
        '''<remarks/>
        Public Event invokeSrv_DataSetCompleted As invokeSrv_DataSetCompletedEventHandler
        
        '''<remarks/>
        Public Event invokeSrv_SessionCompleted As invokeSrv_SessionCompletedEventHandler
        
        '''<remarks/>
        Public Event TestCompleted As TestCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv", RequestNamespace:="http://www.vendor.example/wsInvoke", ResponseNamespace:="http://www.vendor.example/wsInvoke", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function invokeSrv(ByVal method As String, ByVal parameters() As Object) As Object
            ' The response array holds the operation's return value at index 0, followed by any
            ' ByRef values in parameter order.
            Dim results() As Object = Me.Invoke("invokeSrv", New Object() {method, parameters})
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Overloads Sub invokeSrvAsync(ByVal method As String, ByVal parameters() As Object)
            ' A Nothing userState means the call cannot be picked out later by CancelAsync or by
            ' the handler.
            Me.invokeSrvAsync(method, parameters, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub invokeSrvAsync(ByVal method As String, ByVal parameters() As Object, ByVal userState As Object)
            ' The callback delegate is created once and shared by every async call of this
            ' operation. Calls are told apart only by userState.
            If (Me.invokeSrvOperationCompleted Is Nothing) Then
                Me.invokeSrvOperationCompleted = AddressOf Me.OninvokeSrvOperationCompleted
            End If
            Me.InvokeAsync("invokeSrv", New Object() {method, parameters}, Me.invokeSrvOperationCompleted, userState)
        End Sub
        
        Private Sub OninvokeSrvOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the outcome is dropped, including any error from the
            ' server or transport.
            If (Not (Me.invokeSrvCompletedEvent) Is Nothing) Then
                ' InvokeAsync passes an InvokeCompletedEventArgs as the callback state. The cast
                ' depends on this method being used only as that callback.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent invokeSrvCompleted(Me, New invokeSrvCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv_DataTableParameter", RequestNamespace:="http://www.vendor.example/wsInvoke", ResponseNamespace:="http://www.vendor.example/wsInvoke", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function invokeSrv_DataTableParameter(ByVal method As String, ByVal parameters() As Object, ByRef pDataTable As System.Data.DataTable) As Object
            Dim results() As Object = Me.Invoke("invokeSrv_DataTableParameter", New Object() {method, parameters, pDataTable})
            ' The table sent to the server is replaced by the one in the response. After the call,
            ' the caller's variable refers to results(1), which is Nothing if the response carried
            ' no table.
            pDataTable = CType(results(1),System.Data.DataTable)
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Overloads Sub invokeSrv_DataTableParameterAsync(ByVal method As String, ByVal parameters() As Object, ByVal pDataTable As System.Data.DataTable)
            Me.invokeSrv_DataTableParameterAsync(method, parameters, pDataTable, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub invokeSrv_DataTableParameterAsync(ByVal method As String, ByVal parameters() As Object, ByVal pDataTable As System.Data.DataTable, ByVal userState As Object)
            If (Me.invokeSrv_DataTableParameterOperationCompleted Is Nothing) Then
                Me.invokeSrv_DataTableParameterOperationCompleted = AddressOf Me.OninvokeSrv_DataTableParameterOperationCompleted
            End If
            ' In the async form the table is passed ByVal, so the caller's variable is not
            ' updated. The server's table comes back only through the event's pDataTable.
            Me.InvokeAsync("invokeSrv_DataTableParameter", New Object() {method, parameters, pDataTable}, Me.invokeSrv_DataTableParameterOperationCompleted, userState)
        End Sub
        
        Private Sub OninvokeSrv_DataTableParameterOperationCompleted(ByVal arg As Object)
            If (Not (Me.invokeSrv_DataTableParameterCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent invokeSrv_DataTableParameterCompleted(Me, New invokeSrv_DataTableParameterCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv_DataTable", RequestNamespace:="http://www.vendor.example/wsInvoke", ResponseNamespace:="http://www.vendor.example/wsInvoke", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function invokeSrv_DataTable(ByVal method As String, ByVal InXml As String, ByRef pDataTable As System.Data.DataTable) As Object
            Dim results() As Object = Me.Invoke("invokeSrv_DataTable", New Object() {method, InXml, pDataTable})
            ' The caller's table variable is replaced by results(1), the table from the response.
            pDataTable = CType(results(1),System.Data.DataTable)
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Overloads Sub invokeSrv_DataTableAsync(ByVal method As String, ByVal InXml As String, ByVal pDataTable As System.Data.DataTable)
            Me.invokeSrv_DataTableAsync(method, InXml, pDataTable, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub invokeSrv_DataTableAsync(ByVal method As String, ByVal InXml As String, ByVal pDataTable As System.Data.DataTable, ByVal userState As Object)
            If (Me.invokeSrv_DataTableOperationCompleted Is Nothing) Then
                Me.invokeSrv_DataTableOperationCompleted = AddressOf Me.OninvokeSrv_DataTableOperationCompleted
            End If
            ' The returned table is delivered only through the Completed event's pDataTable, as in
            ' the DataTableParameter variant.
            Me.InvokeAsync("invokeSrv_DataTable", New Object() {method, InXml, pDataTable}, Me.invokeSrv_DataTableOperationCompleted, userState)
        End Sub
        
        Private Sub OninvokeSrv_DataTableOperationCompleted(ByVal arg As Object)
            If (Not (Me.invokeSrv_DataTableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent invokeSrv_DataTableCompleted(Me, New invokeSrv_DataTableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv_DataSet", RequestNamespace:="http://www.vendor.example/wsInvoke", ResponseNamespace:="http://www.vendor.example/wsInvoke", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function invokeSrv_DataSet(ByVal method As String, ByVal InXml As String, ByRef pDataSet As System.Data.DataSet) As Object
            Dim results() As Object = Me.Invoke("invokeSrv_DataSet", New Object() {method, InXml, pDataSet})
            ' The caller's data set variable is replaced by results(1), the data set from the
            ' response.
            pDataSet = CType(results(1),System.Data.DataSet)
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Overloads Sub invokeSrv_DataSetAsync(ByVal method As String, ByVal InXml As String, ByVal pDataSet As System.Data.DataSet)
            Me.invokeSrv_DataSetAsync(method, InXml, pDataSet, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub invokeSrv_DataSetAsync(ByVal method As String, ByVal InXml As String, ByVal pDataSet As System.Data.DataSet, ByVal userState As Object)
            If (Me.invokeSrv_DataSetOperationCompleted Is Nothing) Then
                Me.invokeSrv_DataSetOperationCompleted = AddressOf Me.OninvokeSrv_DataSetOperationCompleted
            End If
            ' The returned data set is delivered only through the Completed event's pDataSet. The
            ' caller's variable is not updated.
            Me.InvokeAsync("invokeSrv_DataSet", New Object() {method, InXml, pDataSet}, Me.invokeSrv_DataSetOperationCompleted, userState)
        End Sub
        
        Private Sub OninvokeSrv_DataSetOperationCompleted(ByVal arg As Object)
            If (Not (Me.invokeSrv_DataSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent invokeSrv_DataSetCompleted(Me, New invokeSrv_DataSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv_Session", RequestNamespace:="http://www.vendor.example/wsInvoke", ResponseNamespace:="http://www.vendor.example/wsInvoke", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function invokeSrv_Session(ByVal method As String, ByVal parameters() As Object) As Object
            ' Same argument and result layout as invokeSrv, but sent under the invokeSrv_Session
            ' operation name.
            Dim results() As Object = Me.Invoke("invokeSrv_Session", New Object() {method, parameters})
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Overloads Sub invokeSrv_SessionAsync(ByVal method As String, ByVal parameters() As Object)
            Me.invokeSrv_SessionAsync(method, parameters, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub invokeSrv_SessionAsync(ByVal method As String, ByVal parameters() As Object, ByVal userState As Object)
            If (Me.invokeSrv_SessionOperationCompleted Is Nothing) Then
                Me.invokeSrv_SessionOperationCompleted = AddressOf Me.OninvokeSrv_SessionOperationCompleted
            End If
            Me.InvokeAsync("invokeSrv_Session", New Object() {method, parameters}, Me.invokeSrv_SessionOperationCompleted, userState)
        End Sub
        
        Private Sub OninvokeSrv_SessionOperationCompleted(ByVal arg As Object)
            If (Not (Me.invokeSrv_SessionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent invokeSrv_SessionCompleted(Me, New invokeSrv_SessionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/Test", RequestNamespace:="http://www.vendor.example/wsInvoke", ResponseNamespace:="http://www.vendor.example/wsInvoke", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Test(ByVal UserNo As String) As String
            ' The single argument is sent as UserNo, and the reply is read back as a string.
            Dim results() As Object = Me.Invoke("Test", New Object() {UserNo})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub TestAsync(ByVal UserNo As String)
            Me.TestAsync(UserNo, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub TestAsync(ByVal UserNo As String, ByVal userState As Object)
            If (Me.TestOperationCompleted Is Nothing) Then
                Me.TestOperationCompleted = AddressOf Me.OnTestOperationCompleted
            End If
            Me.InvokeAsync("Test", New Object() {UserNo}, Me.TestOperationCompleted, userState)
        End Sub
        
        Private Sub OnTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestCompleted(Me, New TestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call started with this userState. To cancel one call among
            ' several, give each call a distinct userState.
            MyBase.CancelAsync(userState)
        End Sub
        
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
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class invokeSrvCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Index 0 is the return value. For the table and data set operations, index 1 is the
        ''' returned object.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Throws if the call failed or was cancelled. Handlers must check e.Error and
                ' e.Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return Me.results(0)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class invokeSrv_DataTableParameterCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return Me.results(0)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property pDataTable() As System.Data.DataTable
            Get
                ' Same rule as Result. The returned table is only reachable after a successful
                ' call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),System.Data.DataTable)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class invokeSrv_DataTableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return Me.results(0)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property pDataTable() As System.Data.DataTable
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),System.Data.DataTable)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class invokeSrv_DataSetCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return Me.results(0)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property pDataSet() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' Cast from results(1). The result is Nothing if the response carried no data set.
                Return CType(Me.results(1),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class invokeSrv_SessionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return Me.results(0)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' The return value is cast to String. The cast fails at read time if the server
                ' sent a value that does not convert.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub TestCompletedEventHandler(ByVal sender As Object, ByVal e As TestCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrvCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrvCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrv_DataSetCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrv_DataSetCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrv_DataTableCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrv_DataTableCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrv_DataTableParameterCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrv_DataTableParameterCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrv_SessionCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrv_SessionCompletedEventArgs)
    
End Namespace
