Imports BelraNia
Imports BelraNia.SoftProAddinInstall

' The installer's jobs through Form1, against the update-service stand-in and the command-shell stand-ins of stubs/.
Public Class InstallerTests
    Private Shared ReadOnly ServedFiles As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/files"))
    ''' <summary>
    ''' Key of the settings property holding the service address; the indexer writes it at run time,
    ''' here and in the offline test.
    ''' </summary>
    Private Const AddressSetting As String = "BelraNia_com_mivenix_www_SoftProAddinInstall"
    ''' <summary>
    ''' Titles of the windows the timer answered, in order; xUnit makes a new instance for each
    ''' test, so each test starts with an empty list.
    ''' </summary>
    Private ReadOnly Captions As New List(Of String)

    ' Mono's settings provider does not read a test assembly's .config: take the address from its section there.
    ' Under Mono, repeated WCF calls in one process stall now and then on the Windows Forms SynchronizationContext
    ' until they time out; the tests call the service many times in one process, so they run without it.
    Shared Sub New()
        ' Must be set before any control is created, because creating one installs the Windows
        ' Forms context when AutoInstall is true.
        WindowsFormsSynchronizationContext.AutoInstall = False
        ' If the section is absent, Section is Nothing and the next line throws, so the type fails
        ' to initialize and every test in the class fails.
        Dim Section = CType(Configuration.ConfigurationManager.GetSection("applicationSettings/BelraNia.My.MySettings"), Configuration.ClientSettingsSection)
        ' ValueXml holds the value as an XML element, so InnerText yields the address; the indexer
        ' changes only the in-memory value, for the whole process.
        Global.BelraNia.My.MySettings.Default(AddressSetting) = Section.Settings.Get(AddressSetting).Value.ValueXml.InnerText
    End Sub

    ' Runs the work while a timer answers each dialog it opens with the dialog's default button, keeping the dialog's title.
    ' With closeAll, every open window is closed that way.
    Private Sub AnsweringDialogs(work As Action, Optional closeAll As Boolean = False)
        ' A Windows Forms timer ticks only while this thread pumps messages, for example inside a
        ' modal dialog's loop, which is how it reaches dialogs that block work every 100 ms.
        Dim Answer As New Timer With {.Interval = 100}
        AddHandler Answer.Tick,
            Sub()
                ' The snapshot is taken because closing a form removes it from OpenForms while the
                ' loop runs.
                For Each Dialog As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    ' Without closeAll only modal windows are answered, so the installer form
                    ' opened with Show stays open.
                    If Dialog.Modal OrElse closeAll Then
                        Captions.Add(Dialog.Text)
                        If Dialog.AcceptButton IsNot Nothing Then Dialog.AcceptButton.PerformClick() Else Dialog.Close()
                    End If
                Next
            End Sub
        Answer.Start()
        Try
            work()
        Finally
            ' Disposing stops the timer, so it cannot answer windows of later steps, and Finally
            ' does it even when work throws.
            Answer.Dispose()
        End Try
    End Sub

    Private Function OpenInstaller() As Form1
        Dim Installer As New Form1()
        ' Show raises the form's Load work, whose service call and any error dialog happen inside
        ' this call.
        AnsweringDialogs(AddressOf Installer.Show)
        Return Installer
    End Function

    Private Sub ClickInstall(installer As Form1, folder As String)
        installer.txt_SoftProSelectDirectory.Text = folder
        AnsweringDialogs(AddressOf installer.btnInstall.PerformClick)
    End Sub

    ' A new SoftPro Select folder holding the given files, in a folder of its own.
    Private Shared Function SelectFolder(ParamArray files() As String) As String
        ' A GUID parent per test keeps Select_Backup folders and the parent's folder count to this
        ' test; the content "old <name>" tells kept files from served ones.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Select")
        Directory.CreateDirectory(Folder)
        For Each Name As String In files
            File.WriteAllText(Path.Combine(Folder, Name), "old " & Name)
        Next
        Return Folder
    End Function

    Private Shared Function Served(folder As String, name As String) As Byte()
        ' Served files lie in a subfolder named after their FileFolder, for example
        ' MiveNix/MiveNixC.dll.
        Return File.ReadAllBytes(Path.Combine(ServedFiles, folder, name))
    End Function

    <Fact>
    Public Sub StartAsAdministratorOpensTheInstaller()
        ' closeAll lets the timer also close the non-modal installer window, so Main's run can
        ' end; exactly one caption means no other window opened.
        AnsweringDialogs(AddressOf Module1.Main, closeAll:=True)
        Assert.Equal({"MiveNix SoftPro Addin Installer"}, Captions)
    End Sub

    <Fact>
    Public Sub StartFetchesTheAddinFilesFromTheUpdateService()
        Using Installer As Form1 = OpenInstaller()
            ' InstallFilesDT is non-public, so it is read by reflection; renaming the field in
            ' Form1 breaks this line.
            Dim Files = CType(GetType(Form1).GetField("InstallFilesDT", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Installer), DataTable)
            Assert.Empty(Captions)
            Assert.True(Installer.Visible)
            Dim Row = Files.Select("FileName = 'MiveNixC.dll'").Single()
            Assert.Equal("MiveNix", Row("FileFolder"))
            Assert.Equal(Served("MiveNix", "MiveNixC.dll"), CType(Row("FileBytes"), Byte()))
            Assert.Equal(2, Files.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutTheUpdateServiceSaysSoAndCloses()
        Dim Settings = Global.BelraNia.My.MySettings.Default
        Dim Address As String = Settings.BelraNia_com_mivenix_www_SoftProAddinInstall
        ' Nothing is expected to listen on loopback port 9, so the connection fails; Finally
        ' restores the process-wide address for the other tests.
        Settings(AddressSetting) = "http://127.0.0.1:9/SoftProAddinInstall.asmx"
        Try
            Using Installer As Form1 = OpenInstaller()
                Assert.Equal({"Installation Error"}, Captions)
                Assert.False(Installer.Visible)
            End Using
        Finally
            Settings(AddressSetting) = Address
        End Try
    End Sub

    <Fact>
    Public Sub GetFullInstallReplacesTheListWithTheServedFileNames()
        Dim List() As String = {"Old.dll"}
        Using Client As New SoftProAddinInstallSoapClient("SoftProAddinInstallSoap", Global.BelraNia.My.MySettings.Default.BelraNia_com_mivenix_www_SoftProAddinInstall)
            Assert.True(Client.GetFullInstall("YOUR_UPDATE_SERVICE_KEY", List))
        End Using
        ' Sorted because Directory.GetFiles gives no fixed order.
        Assert.Equal({"MiveNixC.dll", "MiveNixHelp.txt"}, List.OrderBy(Function(Name) Name))
    End Sub

    <Fact>
    Public Sub CloseButtonClosesTheWindow()
        ' No Using is needed: closing a form shown with Show disposes it, which IsDisposed checks.
        Dim Installer As Form1 = OpenInstaller()
        Installer.btn_Close.PerformClick()
        Assert.True(Installer.IsDisposed)
    End Sub

    <Fact>
    Public Sub InstallBacksUpTheFolderCopiesTheFilesAndRegisters()
        ' The backup is expected to hold Existing.cfg only, so SoftProData.bin is left out of it.
        Dim Folder As String = SelectFolder("Existing.cfg", "SoftProData.bin")
        Using Installer As Form1 = OpenInstaller()
            ClickInstall(Installer, Folder)
            Assert.Equal({"Install Complete"}, Captions)
            ' The folder's path, with "/", lacks "\Select": the backup still goes beside it and the folder keeps its files.
            Dim Backup As String = Directory.GetDirectories(Path.GetDirectoryName(Folder), "Select_Backup *").Single()
            Assert.Equal({"Existing.cfg"}, Directory.GetFiles(Backup).Select(AddressOf Path.GetFileName))
            Assert.Equal("old Existing.cfg", File.ReadAllText(Path.Combine(Folder, "Existing.cfg")))
            Assert.Equal(Served("MiveNix", "MiveNixC.dll"), File.ReadAllBytes(Path.Combine(Folder, "MiveNixC.dll")))
            Assert.Equal(Served("Support", "MiveNixHelp.txt"), File.ReadAllBytes(Path.Combine(Folder, "MiveNixHelp.txt")))
            Assert.Contains("Package MiveNixC.dll registered in " & Folder, Installer.rtb_Log.Text)
            Assert.Contains("Select setup complete", Installer.rtb_Log.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateReplacesTheAddinAndKeepsOtherFiles()
        Dim Folder As String = SelectFolder("MiveNixC.dll", "MiveNixHelp.txt")
        Using Installer As Form1 = OpenInstaller()
            ' With backup off, Assert.Single below proves no backup folder was made beside Select.
            Installer.cb_BackupSoftPro.Checked = False
            ClickInstall(Installer, Folder)
            ' The folder already holds MiveNixC.dll, so the installer treats this as an update.
            Assert.Equal({"Update Complete"}, Captions)
            Assert.Equal(Served("MiveNix", "MiveNixC.dll"), File.ReadAllBytes(Path.Combine(Folder, "MiveNixC.dll")))
            ' MiveNixHelp.txt is served too, yet the update leaves the existing copy as it was.
            Assert.Equal("old MiveNixHelp.txt", File.ReadAllText(Path.Combine(Folder, "MiveNixHelp.txt")))
            Assert.Single(Directory.GetDirectories(Path.GetDirectoryName(Folder)))
        End Using
    End Sub

    <Fact>
    Public Sub InstallIntoAMissingFolderIsAborted()
        Using Installer As Form1 = OpenInstaller()
            ' A path under the temp folder that is never created.
            ClickInstall(Installer, Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")))
            Assert.Equal({"Installation Error"}, Captions)
            ' The button is enabled again afterwards, so the user can retry.
            Assert.True(Installer.btnInstall.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub InstallIsRefusedWhileSelectRuns()
        ' An empty folder: finding it still empty shows nothing was copied.
        Dim Folder As String = SelectFolder()
        ' A program whose path holds \select.exe, made and started by bash, as MONO_IOMAP would read the \ as a folder.
        Dim Program As String = Path.GetDirectoryName(Folder) & "/SoftPro\select.exe"
        ' bash copies sleep to Program and execs it as $0 for 60 seconds; Kill in Finally stops it
        ' even if an assertion fails.
        Using Running As Process = Process.Start("bash", "-c 'cp /bin/sleep ""$0"" && exec ""$0"" 60' '" & Program & "'"), Installer As Form1 = OpenInstaller()
            Try
                ClickInstall(Installer, Folder)
                Assert.Equal({"SoftPro Check"}, Captions)
                Assert.Contains("Close SoftPro before installing/updating", Installer.rtb_Log.Text)
                Assert.Empty(Directory.GetFiles(Folder))
            Finally
                Running.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAFolderWithTheAddinLetsItBeUninstalled()
        Dim Folder As String = SelectFolder("MiveNixC.dll")
        Using Installer As Form1 = OpenInstaller()
            ' The timer answers the folder dialog with its default button, so the dialog gives
            ' back this preset path.
            Installer.FolderBrowserDialog1.SelectedPath = Folder
            AnsweringDialogs(AddressOf Installer.btnSPSelect.PerformClick)
            Assert.Equal(Folder, Installer.txt_SoftProSelectDirectory.Text)
            ' The chosen folder already holds MiveNixC.dll, so the button offers an update and
            ' uninstall is enabled.
            Assert.Equal("Update MiveNix SoftPro Addin", Installer.btnInstall.Text)
            Assert.True(Installer.btn_Uninstall.Enabled)

            ' Clicked without the timer, so uninstall must open no modal dialog or the test would
            ' block; its result shows in the window title instead.
            Installer.btn_Uninstall.PerformClick()
            Assert.False(File.Exists(Path.Combine(Folder, "MiveNixC.dll")))
            Assert.Contains("Package MiveNixC.dll unregistered in " & Folder, Installer.rtb_Log.Text)
            Assert.Equal("Uninstall Complete", Installer.Text)
            Assert.False(Installer.btn_Uninstall.Enabled)
        End Using
    End Sub
End Class
