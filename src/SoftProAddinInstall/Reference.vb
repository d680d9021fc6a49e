' Calls a SOAP install service through WCF. Two wrapped message contracts carry the data. The
' request holds a pass key and a file list, and the response holds a Boolean result and a file
' list. The client class forwards each operation to the channel that ClientBase opens. Its
' two-argument GetFullInstall overload builds a request, sends it through the interface method,
' and writes the returned file list back into the caller's array.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.ServiceModel
Imports System.Threading.Tasks


Namespace SoftProAddinInstall
    
    ''' <summary>
    ''' The wrapped contract places PassKey and then InstallFileList inside a GetFullInstall
    ''' element, following the Order values of the body members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetFullInstall", WrapperNamespace:="http://www.addinservice.example/", IsWrapped:=true)>  _
    Public Class GetFullInstallRequest
        
        ''' <summary>
        ''' Order and Namespace set the element order and names on the wire, so changing either
        ''' changes the message the service receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.addinservice.example/", Order:=0)>  _
        Public PassKey As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.addinservice.example/", Order:=1)>  _
        Public InstallFileList() As String
        
        ''' <summary>
        ''' Leaves both members Nothing. The convenience GetFullInstall overload uses this
        ''' constructor and then sets the fields one at a time.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal PassKey As String, ByVal InstallFileList() As String)
            MyBase.New
            Me.PassKey = PassKey
            Me.InstallFileList = InstallFileList
        End Sub
    End Class
    
    ''' <summary>
    ''' Returns the file list alongside the result flag, so a call yields both an outcome and an
    ''' updated list.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetFullInstallResponse", WrapperNamespace:="http://www.addinservice.example/", IsWrapped:=true)>  _
    Public Class GetFullInstallResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.addinservice.example/", Order:=0)>  _
        Public GetFullInstallResult As Boolean
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.addinservice.example/", Order:=1)>  _
        Public InstallFileList() As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetFullInstallResult As Boolean, ByVal InstallFileList() As String)
            MyBase.New
            Me.GetFullInstallResult = GetFullInstallResult
            Me.InstallFileList = InstallFileList
        End Sub
    End Class
    
    ''' <summary>
    ''' Every operation goes through MyBase.Channel. The constructors only choose how the endpoint
    ''' is found: from default configuration, a named configuration entry, or an explicit binding
    ''' and address.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class SoftProAddinInstallSoapClient
        Inherits System.ServiceModel.ClientBase(Of BelraNia.SoftProAddinInstall.SoftProAddinInstallSoap)
        Implements BelraNia.SoftProAddinInstall.SoftProAddinInstallSoap
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The name must match an endpoint entry in the application configuration, or ClientBase
        ''' cannot build the channel.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetFullInstall(ByVal request As GetFullInstallRequest) As GetFullInstallResponse Implements SoftProAddinInstallSoap.GetFullInstall
            Return MyBase.Channel.GetFullInstall(request)
        End Function
        
        ''' <summary>
        ''' InstallFileList is ByRef. The caller's array is sent to the service and then replaced by
        ''' the list the service returns.
        ''' </summary>
        Public Function GetFullInstall(ByVal PassKey As String, ByRef InstallFileList() As String) As Boolean
            Dim inValue As GetFullInstallRequest = New GetFullInstallRequest()
            inValue.PassKey = PassKey
            inValue.InstallFileList = InstallFileList
            ' The cast to the interface sends the call to the request-object GetFullInstall,
            ' because this two-argument overload has no Implements clause.
            Dim retVal As GetFullInstallResponse = CType(Me,SoftProAddinInstallSoap).GetFullInstall(inValue)
            ' The caller's variable is overwritten even if the service returned an empty list or
            ' none at all.
            InstallFileList = retVal.InstallFileList
            Return retVal.GetFullInstallResult
        End Function
        
        ''' <summary>
        ''' The task is returned without waiting for the call. Callers read the file list from the
        ''' response's InstallFileList, since no ByRef form exists here.
        ''' </summary>
        Public Function GetFullInstallAsync(ByVal request As GetFullInstallRequest) As System.Threading.Tasks.Task(Of GetFullInstallResponse) Implements SoftProAddinInstallSoap.GetFullInstallAsync
            Return MyBase.Channel.GetFullInstallAsync(request)
        End Function
        
        ''' <summary>
        ''' Sends only the pass key and passes the deserialized DataTable straight back, with no
        ''' request or response wrapper.
        ''' </summary>
        Public Function GetUpdate(ByVal PassKey As String) As System.Data.DataTable Implements SoftProAddinInstallSoap.GetUpdate
            Return MyBase.Channel.GetUpdate(PassKey)
        End Function
        
        Public Function GetUpdateAsync(ByVal PassKey As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements SoftProAddinInstallSoap.GetUpdateAsync
            Return MyBase.Channel.GetUpdateAsync(PassKey)
        End Function
    End Class
End Namespace
