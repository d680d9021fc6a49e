Namespace SoftProAddinInstall

    'The update web service's contract, as the generated client in Reference.vb implements it.
    <System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.addinservice.example/", ConfigurationName:="SoftProAddinInstall.SoftProAddinInstallSoap")>
    Public Interface SoftProAddinInstallSoap

        ''' <summary>
        ''' GetFullInstall takes and returns wrapped request and response message types, while
        ''' GetUpdate takes a plain pass-key string and returns a DataTable.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.addinservice.example/GetFullInstall", ReplyAction:="*")>
        Function GetFullInstall(ByVal request As GetFullInstallRequest) As GetFullInstallResponse

        ''' <summary>
        ''' This has the same Action as GetFullInstall, so WCF treats it as the task-based form of
        ''' that one operation, not as a second SOAP operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.addinservice.example/GetFullInstall", ReplyAction:="*")>
        Function GetFullInstallAsync(ByVal request As GetFullInstallRequest) As System.Threading.Tasks.Task(Of GetFullInstallResponse)

        ''' <summary>
        ''' XmlSerializerFormat makes WCF serialize this operation's messages, including the
        ''' returned DataTable, with XmlSerializer instead of DataContractSerializer, and
        ''' SupportFaults lets declared faults be serialized that way too.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.addinservice.example/GetUpdate", ReplyAction:="*"),
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>
        Function GetUpdate(ByVal PassKey As String) As System.Data.DataTable

        ''' <summary>
        ''' It shares GetUpdate's Action, so it is the task-based variant of the same operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.addinservice.example/GetUpdate", ReplyAction:="*")>
        Function GetUpdateAsync(ByVal PassKey As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)
    End Interface
End Namespace
