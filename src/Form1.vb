Imports System.ServiceModel
Imports System.Security.Principal
Imports System.Data.SqlClient

Public Class Form1
    ''' <summary>
    ''' Becomes True once MiveNixC.dll is found in the chosen directory, by InitSoftPro,
    ''' btnSPSelect_Click or InstallAddin; it decides which completion message InstallAddin shows.
    ''' </summary>
    Dim isUpdate As Boolean = False
    ''' <summary>
    ''' Kept in step with txt_SoftProSelectDirectory at load, browse and install time; every target
    ''' file path is built from it.
    ''' </summary>
    Dim SoftProSelectDirectory As String = ""
    ''' <summary>
    ''' Rows read by InstallAddin through the FileFolder, FileName and FileBytes columns; stays
    ''' Nothing when the service call throws.
    ''' </summary>
    Dim InstallFilesDT As DataTable
    ''' <summary>
    ''' New messages are prepended, so the newest line is on top; DoEvents lets the box repaint
    ''' while the synchronous install keeps the UI thread busy.
    ''' </summary>
    Private Sub AddLog(ByVal MSG As String)
        rtb_Log.Text = MSG & vbCrLf & rtb_Log.Text
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The files are fetched before anything else; a Nothing table and an empty table both end in
    ''' the same message and close the form, and only a non-empty table leads to directory detection
    ''' and the running-process check.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GetInstallFileUpdates()

        If InstallFilesDT Is Nothing Then
            MsgBox("Unable to recieve installation files from MiveNix - Please call 800-555-0100 ext 52 for assistance", vbOKCancel, "Installation Error")
            Me.Close()
        Else
            If InstallFilesDT.Rows.Count = 0 Then
                MsgBox("Unable to recieve installation files from MiveNix - Please call 800-555-0100 ext 52 for assistance", vbOKCancel, "Installation Error")
                Me.Close()
            Else
                InitSoftPro()
                CheckForSoftProRunning()
            End If
        End If
    End Sub

    Public Sub GetInstallFileUpdates()
        ' Any exception is swallowed here, which leaves InstallFilesDT as Nothing; Form1_Load
        ' reports that as a failure.
        Try
            Dim SoftProAddinUpdates As New SoftProAddinInstall.SoftProAddinInstallSoapClient("SoftProAddinInstallSoap", My.MySettings.Default.BelraNia_com_mivenix_www_SoftProAddinInstall)
            InstallFilesDT = SoftProAddinUpdates.GetUpdate("YOUR_UPDATE_SERVICE_KEY")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns True on the first process whose main module path contains "\select.exe", lowered so
    ''' case is ignored, and then replaces the whole log text with a warning.
    ''' </summary>
    Public Function CheckForSoftProRunning() As Boolean
        Dim SoftProIsRunning As Boolean = False

        Dim myprocess As Process
        For Each myprocess In Process.GetProcesses()
            ' Reading MainModule throws for processes whose modules the caller cannot inspect;
            ' those processes are skipped, not counted as running.
            Try
                ' Contains matches the name anywhere in the path, such as "...\Select\select.exe".
                If myprocess.MainModule.FileName.ToLower.Contains("\select.exe") Then
                    SoftProIsRunning = True
                    Exit For
                End If
            Catch ex As Exception

            End Try
        Next
        If SoftProIsRunning Then
            rtb_Log.Text = "SoftPro Select is running, please close before installing or updating addin."
        End If
        Return SoftProIsRunning
    End Function

    ''' <summary>
    ''' The x86 Program Files path is tried first; if neither folder exists, the textbox keeps
    ''' whatever text it already had, and that text becomes the working directory.
    ''' </summary>
    Public Sub InitSoftPro()
        If System.IO.Directory.Exists("C:\Program Files (x86)\SoftPro\Select") Then
            txt_SoftProSelectDirectory.Text = "C:\Program Files (x86)\SoftPro\Select"
        Else
            If System.IO.Directory.Exists("C:\Program Files\SoftPro\Select") Then
                txt_SoftProSelectDirectory.Text = "C:\Program Files\SoftPro\Select"
            End If
        End If
        SoftProSelectDirectory = txt_SoftProSelectDirectory.Text
        ' An existing MiveNixC.dll switches the form into update mode and enables uninstall.
        If System.IO.File.Exists(SoftProSelectDirectory & "\MiveNixC.dll") Then
            btnInstall.Text = "Update MiveNix SoftPro Addin"
            isUpdate = True
            btn_Uninstall.Enabled = True
        End If
    End Sub

    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click
        ' The directory is validated before the log is cleared, so an aborted click leaves the
        ' previous log visible.
        If Not System.IO.Directory.Exists(txt_SoftProSelectDirectory.Text) Then
            MsgBox("Selected SoftPro Directory Not Found. Install Aborted", vbOKCancel, "Installation Error")
            Exit Sub
        End If

        rtb_Log.Text = ""
        btnInstall.Enabled = False

        ' InstallAddin runs synchronously, so Timer1 is enabled only while that call is on the
        ' stack.
        Timer1.Enabled = True
        InstallAddin()

        Timer1.Enabled = False
        btnInstall.Enabled = False
        AddLog("************************************************************************************************************")
        AddLog("Complete")
    End Sub

    ''' <summary>
    ''' Stages run in order: refuse while select.exe runs, optional backup, write the service files,
    ''' register through cmd, report; each failing stage logs, shows a box and returns without
    ''' running later stages.
    ''' </summary>
    Public Sub InstallAddin()
        If Not CheckForSoftProRunning() Then
            SoftProSelectDirectory = txt_SoftProSelectDirectory.Text

            If cb_BackupSoftPro.Checked Then
                ' Every "\Select" in the path is replaced case-sensitively, so
                ' "...\SoftPro\Select" becomes "...\SoftPro\Select_Backup " plus the stamp; "hh"
                ' is the 12-hour clock, so a morning and an evening run can give the same stamp.
                Dim SoftProBackupDir As String = Replace(SoftProSelectDirectory, "\Select", "\Select_Backup " & Format(Now, "yyyyMMdd hhmmss"))
                ' When the path has no "\Select", Replace returns it unchanged, and the stamp is
                ' instead appended to the path with trailing slashes trimmed, giving a sibling
                ' folder such as "D:\Apps_Backup " plus the stamp.
                If SoftProBackupDir = SoftProSelectDirectory Then SoftProBackupDir = SoftProSelectDirectory.TrimEnd("\"c, "/"c) & "_Backup " & Format(Now, "yyyyMMdd hhmmss")
                Try
                    If cb_BackupSoftPro.Checked Then
                        AddLog("************************************************************************************************************")
                        AddLog("Create Backup to " & SoftProBackupDir)
                        'Backup Folder
                        If Not System.IO.Directory.Exists(SoftProBackupDir) Then
                            System.IO.Directory.CreateDirectory(SoftProBackupDir)
                        Else
                            DeleteDirectory(SoftProBackupDir)
                            System.IO.Directory.CreateDirectory(SoftProBackupDir)
                        End If

                        ' Only top-level files are backed up, and names containing "softpro" are
                        ' skipped, because of how CopyFiles filters.
                        CopyFiles(txt_SoftProSelectDirectory.Text, SoftProBackupDir, True)
                        AddLog("Backup Complete")
                    End If

                Catch ex As Exception
                    AddLog("An error occured backing up SoftPro Select directory. Install Aborted")
                    MsgBox("An error occured backing up SoftPro Select directory. Install Aborted", vbOKCancel, "Installation Error")
                    Timer1.Enabled = False
                    Exit Sub
                End Try

            End If

            ' Checked again because the directory may have changed since load; this rechecks the
            ' earlier value but never clears it.
            If System.IO.File.Exists(SoftProSelectDirectory & "\MiveNixC.dll") Then
                isUpdate = True
            End If

            Try
                AddLog("************************************************************************************************************")
                AddLog("Copying MiveNix Addin Files")
                ' Rows with FileFolder "MiveNix" are always written, deleting any existing file
                ' first; all other rows are written only when the file is absent, so existing
                ' copies are kept.
                If InstallFilesDT.Rows.Count > 0 Then
                    For Each row As DataRow In InstallFilesDT.Rows
                        Dim FilePath As String = SoftProSelectDirectory
                        Dim FileFolderName As String = row("FileFolder").ToString
                        Dim LogUpdateMessage As String = "Adding File: " & row("FileName").ToString
                        If FileFolderName = "MiveNix" Then
                            ' GetInstallFilePath throws for a name resolving outside the
                            ' directory, which lands in the Catch below and aborts; files written
                            ' earlier in the loop stay on disk.
                            FilePath = GetInstallFilePath(FilePath, row("FileName").ToString)
                            If System.IO.File.Exists(FilePath) Then
                                System.IO.File.Delete(FilePath)
                                LogUpdateMessage = "Updating File: " & FilePath
                            End If

                            ' FileBytes must hold a Byte array; DBNull or any other type makes
                            ' this cast throw and aborts the copy.
                            Dim FileBytes() As Byte = CType(row("FileBytes"), Byte())
                            System.IO.File.WriteAllBytes(FilePath, FileBytes)
                            AddLog(LogUpdateMessage)
                        Else
                            FilePath = GetInstallFilePath(FilePath, row("FileName").ToString)
                            If Not System.IO.File.Exists(FilePath) Then
                                Dim FileBytes() As Byte = CType(row("FileBytes"), Byte())
                                System.IO.File.WriteAllBytes(FilePath, FileBytes)
                                AddLog(LogUpdateMessage)
                            End If
                        End If
                    Next
                End If
                AddLog("MiveNix Addin Files Complete")
            Catch ex As Exception
                AddLog("An error occured Copying MiveNix Addin Files. Install Aborted")
                MsgBox("An error occured Copying MiveNix Addin Files. Install Aborted", vbOKCancel, "Installation Error")
                Timer1.Enabled = False
                Exit Sub
            End Try


            ' Registration is attempted only when MiveNixC.dll exists after copying.
            Dim RegisterFailed As Boolean = False
            If System.IO.File.Exists(SoftProSelectDirectory & "\MiveNixC.dll") Then

                Try
                    AddLog("************************************************************************************************************")
                    AddLog("Register SoftPro")
                    Dim CMD As Process
                    Dim cmdStartInfo As System.Diagnostics.ProcessStartInfo
                    ' Commands are fed to cmd.exe through redirected standard input with no
                    ' window.
                    cmdStartInfo = New System.Diagnostics.ProcessStartInfo("cmd.exe")
                    cmdStartInfo.CreateNoWindow = True
                    cmdStartInfo.UseShellExecute = False
                    cmdStartInfo.RedirectStandardInput = True
                    cmdStartInfo.RedirectStandardOutput = True
                    CMD = Process.Start(cmdStartInfo)
                    Dim cmdStreamWriter As System.IO.StreamWriter
                    cmdStreamWriter = CMD.StandardInput

                    ' "cd \" then "cd /d" moves to the directory even on another drive; the
                    ' package is registered before select.exe /setup is run.
                    cmdStreamWriter.WriteLine("cd \")
                    cmdStreamWriter.WriteLine("cd /d """ & SoftProSelectDirectory & """")
                    cmdStreamWriter.WriteLine("spregpkg.exe /m:register  /p:MiveNixC.dll")
                    cmdStreamWriter.WriteLine("select.exe /setup")
                    ' Closing stdin ends cmd's input so it exits, which lets ReadToEnd below
                    ' return instead of waiting forever.
                    cmdStreamWriter.Close()

                    Dim result As String
                    Dim output As System.IO.StreamReader
                    output = CMD.StandardOutput()
                    result = output.ReadToEnd()
                    ' Success is judged only from text in the combined output, not from an exit
                    ' code; the registry-denied text means elevation is needed.
                    If result.Contains("Access to the registry key") And result.Contains("is denied") Then
                        AddLog("Could not Register MiveNix Add with SoftPro Installer must be RUN AS Administrator")
                        MessageBox.Show("Could not Register MiveNix Add with SoftPro Installer must be RUN AS Administrator", "RUN AS Administrator")
                        RegisterFailed = True
                    End If
                    If result.Contains("Could not load file or assembly") Then
                        AddLog("Could not Register MiveNix Add with SoftPro Installer")
                        MessageBox.Show("Could not Register MiveNix Add with SoftPro Installer, Contact MiveNix Support.", "Unable to register")
                        RegisterFailed = True
                    End If
                    AddLog(result)
                    output.Close()
                    CMD.Dispose()
                    AddLog("Register SoftPro Complete")
                Catch ex As Exception
                    AddLog("Could not Register MiveNix Add with SoftPro")
                    MessageBox.Show("Could not Register MiveNix Add with SoftPro ", "Error")
                    Timer1.Enabled = False
                    Exit Sub
                End Try
            Else
                AddLog("Files Missing: Could not Register MiveNix Add with SoftPro Installer")
                MessageBox.Show("Files Missing: Could not Register MiveNix Add with SoftPro Installer, Contact MiveNix Support.", "Unable to register")
                Exit Sub
            End If
            ' A detected registration failure keeps the copied files but skips the completion
            ' message.
            If RegisterFailed Then Exit Sub

            If isUpdate Then
                MsgBox("Update Complete - You can open SoftPro.", vbOKCancel, "Update Complete")
            Else
                MsgBox("Install Complete - Open SoftPro to complete setup.", vbOKCancel, "Install Complete")
            End If


        Else

            AddLog("Close SoftPro before installing/updating")
            MsgBox("Close SoftPro before installing/updating", vbOKCancel, "SoftPro Check")
            Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Returns the full path of FileName under BaseDir, throwing IOException when normalization
    ''' takes it outside.
    ''' </summary>
    Private Function GetInstallFilePath(ByVal BaseDir As String, ByVal FileName As String) As String
        ' The base gets exactly one trailing separator, so "C:\X\Select" cannot prefix-match
        ' "C:\X\SelectOther\a.dll".
        Dim BaseFull As String = System.IO.Path.GetFullPath(BaseDir).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
        ' GetFullPath collapses ".." segments; "..\a.dll" resolves into the parent folder, fails
        ' the StartsWith test and throws.
        Dim FullPath As String = System.IO.Path.GetFullPath(BaseDir & "\" & FileName)
        If Not FullPath.StartsWith(BaseFull, StringComparison.OrdinalIgnoreCase) Then
            Throw New System.IO.IOException("File name is outside the SoftPro directory: " & FileName)
        End If
        Return FullPath
    End Function

    ''' <summary>
    ''' Copies only the top-level files of SourceDir into DestDir, skipping names that contain
    ''' "softpro" in any case; ReplaceFile decides whether existing targets are overwritten or
    ''' logged as skipped. It always returns True, and copy errors propagate to the caller.
    ''' </summary>
    Public Function CopyFiles(ByVal SourceDir As String, ByVal DestDir As String, ByVal ReplaceFile As Boolean) As Boolean
        Dim MyFolder As System.IO.DirectoryInfo
        MyFolder = New System.IO.DirectoryInfo(SourceDir)

        Dim MyFiles() As System.IO.FileInfo = MyFolder.GetFiles
        Dim MyFile As System.IO.FileInfo
        For Each MyFile In MyFiles
            Dim DestFile As String = DestDir & "\" & MyFile.Name
            Dim SourceFile As String = MyFile.FullName
            If Not MyFile.Name.ToLower.Contains("softpro") Then
                If System.IO.File.Exists(DestDir & "\" & MyFile.Name) Then
                    If ReplaceFile Then
                        System.IO.File.Copy(SourceFile, DestFile, True)
                        AddLog("   Replacing " & MyFile.Name)
                    Else
                        AddLog("   Skip (exists) " & MyFile.Name)
                    End If
                Else
                    System.IO.File.Copy(SourceFile, DestFile, True)
                    AddLog("   Adding " & MyFile.Name)
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Deletes every file under path, descending depth-first into subdirectories; folders
    ''' themselves remain, and the CreateDirectory call that follows succeeds on an existing folder.
    ''' A read-only or locked file makes File.Delete throw to the caller.
    ''' </summary>
    Private Sub DeleteDirectory(ByVal path As String)
        If System.IO.Directory.Exists(path) Then
            Dim filePaths As String() = System.IO.Directory.GetFiles(path)
            For Each filePath As String In filePaths
                System.IO.File.Delete(filePath)
            Next
            Dim directoryPaths As String() = System.IO.Directory.GetDirectories(path)
            For Each directoryPath As String In directoryPaths
                DeleteDirectory(directoryPath)
            Next
        End If
    End Sub


    Private Sub btnSPSelect_Click(sender As Object, e As EventArgs) Handles btnSPSelect.Click
        ' On cancel the previous path stays, but the update/install mode is still re-evaluated
        ' against it.
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txt_SoftProSelectDirectory.Text = FolderBrowserDialog1.SelectedPath
            SoftProSelectDirectory = txt_SoftProSelectDirectory.Text
        End If
        If System.IO.File.Exists(SoftProSelectDirectory & "\MiveNixC.dll") Then
            btnInstall.Text = "Update MiveNix SoftPro Addin"
            isUpdate = True
            btn_Uninstall.Enabled = True
        Else
            ' Returning to install mode does not disable btn_Uninstall if it was enabled earlier.
            btnInstall.Text = "Install MiveNix SoftPro Addin"
            isUpdate = False
        End If

    End Sub

    ''' <summary>
    ''' Uses the same cmd pattern as InstallAddin, but unregisters the package; on the
    ''' registry-denied text nothing is deleted. Otherwise MiveNixC.dll is removed if present, and
    ''' the button is disabled after any attempt.
    ''' </summary>
    Private Sub btn_Uninstall_Click(sender As Object, e As EventArgs) Handles btn_Uninstall.Click
        Dim CMD As Process
        Dim cmdStartInfo As System.Diagnostics.ProcessStartInfo

        cmdStartInfo = New System.Diagnostics.ProcessStartInfo("cmd.exe")
        cmdStartInfo.CreateNoWindow = True
        cmdStartInfo.UseShellExecute = False
        cmdStartInfo.RedirectStandardInput = True
        cmdStartInfo.RedirectStandardOutput = True
        CMD = Process.Start(cmdStartInfo)
        Dim cmdStreamWriter As System.IO.StreamWriter
        cmdStreamWriter = CMD.StandardInput
        cmdStreamWriter.WriteLine("cd \")
        cmdStreamWriter.WriteLine("cd /d """ & txt_SoftProSelectDirectory.Text & """")
        cmdStreamWriter.WriteLine("spregpkg.exe /m:unregister  /p:MiveNixC.dll")
        cmdStreamWriter.WriteLine("select.exe /setup")
        ' Closing the writer lets cmd exit so ReadToEnd returns.
        cmdStreamWriter.Close()


        Dim result As String
        Dim output As System.IO.StreamReader
        output = CMD.StandardOutput()
        result = output.ReadToEnd()

        If result.Contains("Access to the registry key") And result.Contains("is denied") Then
            AddLog("Could not Un-Register MiveNix Add with SoftPro Installer must be RUN AS Administrator")
            MessageBox.Show("Could not Un-Register MiveNix Add with SoftPro Installer must be RUN AS Administrator", "RUN AS Administrator")
        Else
            Dim SelectDir As String = txt_SoftProSelectDirectory.Text
            Dim FilePathandName As String = SelectDir & "\MiveNixC.dll"
            ' Avoids a doubled separator: "D:\Select\" yields "D:\Select\MiveNixC.dll".
            If SelectDir.EndsWith("\") Then
                FilePathandName = SelectDir & "MiveNixC.dll"
            End If
            If System.IO.File.Exists(FilePathandName) Then
                System.IO.File.Delete(FilePathandName)
                AddLog("Removed MiveNixC.dll")
                Me.Text = "Uninstall Complete"
                AddLog("Uninstall MiveNix SoftPro Addin Complete")
            Else
            End If
        End If


        output.Close()
        CMD.Dispose()

        AddLog(result)
        AddLog("************************************************************************************************************")
        btn_Uninstall.Enabled = False


    End Sub

    Private Sub btn_Close_Click(sender As Object, e As EventArgs) Handles btn_Close.Click
        Me.Close()
    End Sub
End Class
