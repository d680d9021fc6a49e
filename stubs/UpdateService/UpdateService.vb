' Stand-in for the update web service (SOAP 1.1): serves the files under a folder of sample add-in files,
' each subfolder's name being the FileFolder of its files. Usage: UpdateService.exe <address> <files folder>
Imports System.Data
Imports System.IO
Imports System.Linq
Imports System.ServiceModel
Imports System.Threading.Tasks
Imports BelraNia.SoftProAddinInstall

Public Class UpdateService
    Implements SoftProAddinInstallSoap

    Public Shared FilesFolder As String

    Private Shared Function ServedFiles() As String()
        Return Directory.GetFiles(FilesFolder, "*", SearchOption.AllDirectories)
    End Function

    Public Function GetUpdate(PassKey As String) As DataTable Implements SoftProAddinInstallSoap.GetUpdate
        Dim Table As New DataTable("InstallFiles")
        Table.Columns.Add("FileName", GetType(String))
        Table.Columns.Add("FileFolder", GetType(String))
        Table.Columns.Add("FileBytes", GetType(Byte()))
        For Each FilePath As String In ServedFiles()
            Table.Rows.Add(Path.GetFileName(FilePath), Path.GetFileName(Path.GetDirectoryName(FilePath)), File.ReadAllBytes(FilePath))
        Next
        Return Table
    End Function

    Public Function GetFullInstall(request As GetFullInstallRequest) As GetFullInstallResponse Implements SoftProAddinInstallSoap.GetFullInstall
        Dim Names = ServedFiles().Select(Function(FilePath) Path.GetFileName(FilePath)).ToArray()
        Return New GetFullInstallResponse(Names.Length > 0, Names)
    End Function

    Public Function GetUpdateAsync(PassKey As String) As Task(Of DataTable) Implements SoftProAddinInstallSoap.GetUpdateAsync
        Return Task.FromResult(GetUpdate(PassKey))
    End Function

    Public Function GetFullInstallAsync(request As GetFullInstallRequest) As Task(Of GetFullInstallResponse) Implements SoftProAddinInstallSoap.GetFullInstallAsync
        Return Task.FromResult(GetFullInstall(request))
    End Function
End Class

Module Program
    Sub Main(args() As String)
        UpdateService.FilesFolder = args(1)
        Dim Binding As New BasicHttpBinding() With {.MaxReceivedMessageSize = 67108864, .MaxBufferSize = 67108864}
        Dim Host As New ServiceHost(GetType(UpdateService))
        Host.AddServiceEndpoint(GetType(SoftProAddinInstallSoap), Binding, args(0))
        Host.Open()
        Console.WriteLine("Update service stand-in listening at " & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
