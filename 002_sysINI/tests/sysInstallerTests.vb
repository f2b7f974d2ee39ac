Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Runs sysInstaller through the install host in stubs/, as "InstallUtil.exe [/u] /targetDir=DIR/
''' sysINI.dll" does, on a temporary targetDir and a temporary Excel 12.0 folder.
''' </summary>
Public Class sysInstallerTests
    Implements IDisposable

    ''' <summary>
    ''' The other paths build on this folder, which must hold the xml files, the Excel config,
    ''' RegAsm.exe, InstallUtil.exe and sysINI.dll.
    ''' </summary>
    Private ReadOnly outputDir As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' The folder name is random per test-class instance, and xUnit creates one instance per test,
    ''' so no two tests share a folder.
    ''' </summary>
    Private ReadOnly rootDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Each directory path ends in "/" because the installer and the assertions append file names
    ''' to it directly, matching the host's /targetDir=DIR/ form.
    ''' </summary>
    Private ReadOnly targetDir As String = rootDir & "/program files/target/"
    Private ReadOnly excelDir As String = rootDir & "/excel12/"
    Private ReadOnly desktopDir As String = rootDir & "/desktop/"

    Public Sub New()
        Directory.CreateDirectory(targetDir)
        Directory.CreateDirectory(excelDir)
        Directory.CreateDirectory(desktopDir)
        For Each name As String In New String() {"Excel.exe.config", "formInfo.xml", "DesignInfo.xml", "WSolverInfo.xml", "RegAsm.exe"}
            File.Copy(Path.Combine(outputDir, name), targetDir & name)
        Next
        ' An empty file is enough, because the RegAsm program only checks that the assembly exists
        ' before writing hdMainExcel.tlb beside it; hdFunction.dll is never created, so no
        ' hdFunction.tlb appears.
        File.WriteAllText(targetDir & "hdMainExcel.dll", "")
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Office\12.0\Excel\InstallRoot").SetValue("Path", excelDir)
        ' This sets the desktop folder to desktopDir, which is where the shortcut assertions look.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", desktopDir)
        ' With no display a message box raises instead of waiting, so the Start-menu step, which
        ' Mono can't do, ends the install at once.
        Environment.SetEnvironmentVariable("DISPLAY", Nothing)
    End Sub

    ''' <summary>
    ''' Both Office versions are removed under both hives because the tests create 12.0 and 14.0
    ''' keys; False lets a key that was never created pass without an exception.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each version As String In New String() {"12.0", "14.0"}
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Office\" & version, False)
            Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft\Office\" & version, False)
        Next
        Directory.Delete(rootDir, True)
    End Sub

    ''' <summary>
    ''' The host runs in-process through its entry point, and its return value is the exit code: 0
    ''' on success, or 1 after any exception. The assembly path is passed last; it starts with "/"
    ''' on Linux but exists as a file, so the host takes it as the assembly rather than an option.
    ''' </summary>
    Private Function RunHost(ByVal ParamArray options() As String) As Integer
        Dim args As New List(Of String)(options)
        args.Add("/targetDir=" & targetDir)
        args.Add(Path.Combine(outputDir, "sysINI.dll"))
        Return Assembly.LoadFrom(Path.Combine(outputDir, "InstallUtil.exe")).EntryPoint.Invoke(Nothing, New Object() {args.ToArray()})
    End Function

    ''' <summary>
    ''' This returns the text of setForm/element; an element that is absent makes SelectSingleNode
    ''' return Nothing, so InnerText throws.
    ''' </summary>
    Private Function ReadSetting(ByVal fileName As String, ByVal element As String) As String
        Dim xdoc As New XmlDocument
        xdoc.Load(targetDir & fileName)
        Return xdoc.SelectSingleNode("setForm/" & element).InnerText
    End Function

    ''' <summary>
    ''' This returns Nothing both when the Options key is absent and when it has no OPEN value.
    ''' </summary>
    Private Function OpenValue(ByVal version As String) As Object
        Dim options As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\" & version & "\Excel\Options")
        Return If(options Is Nothing, Nothing, options.GetValue("OPEN"))
    End Function

    <Fact>
    Public Sub InstallSetsUpExcelSettingsComAndDesktopShortcuts()
        ' The add-in list holds old MainXla and xlstar entries from another folder plus one
        ' unrelated entry; only other.xla must survive the install.
        Dim addIns As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\12.0\Excel\Add-in Manager")
        For Each name As String In New String() {"C:\old\MainXla.xla", "C:\old\MainXla.xlam", "C:\old\xlstar.xla", "other.xla"}
            addIns.SetValue(name, "")
        Next
        RunHost()
        Assert.True(File.Exists(excelDir & "Excel.exe.config"))
        Assert.Equal(New String() {"other.xla"}, addIns.GetValueNames())
        ' The OPEN value is the add-in path wrapped in double quotes, and targetDir contains a
        ' space ("program files").
        Assert.Equal(Chr(34) & targetDir & "MainXla.xlam" & Chr(34), OpenValue("12.0"))
        ' The installer joins sub-paths with "\" onto the targetDir, which ends in "/", so the
        ' expected strings mix both separators.
        Assert.Equal(targetDir & "XLD", ReadSetting("formInfo.xml", "tempPath"))
        Assert.Equal(targetDir & "ExtReport\mcbReport.xls", ReadSetting("formInfo.xml", "mcbReport"))
        Assert.Equal(targetDir & "mdb\hdGYdata.mdb", ReadSetting("DesignInfo.xml", "gydbPath"))
        Assert.Equal("gs1", ReadSetting("DesignInfo.xml", "gsSheetName"))
        Assert.Equal(targetDir & "xc", ReadSetting("WSolverInfo.xml", "xcPath"))
        Assert.True(File.Exists(targetDir & "hdMainExcel.tlb"))
        Assert.False(File.Exists(targetDir & "hdFunction.tlb"))
        ' The shortcut's Save writes plain key=value lines, so the .lnk file can be read as text
        ' and searched for its TargetPath line.
        Assert.Contains("TargetPath=" & targetDir & "mcsj.exe", File.ReadAllLines(desktopDir & "门窗设计For Excel V9.lnk"))
        Assert.Contains("TargetPath=" & targetDir & "WindowsDesign.exe", File.ReadAllLines(desktopDir & "门窗设计WindowsDesign V9.lnk"))
    End Sub

    <Fact>
    Public Sub UninstallRemovesWhatInstallMade()
        ' The install runs first so that the uninstall has something to remove; the uninstall must
        ' then return exit code 0.
        RunHost()
        Assert.Equal(0, RunHost("/u"))
        Assert.False(File.Exists(excelDir & "Excel.exe.config"))
        Assert.Null(OpenValue("12.0"))
        Assert.False(File.Exists(targetDir & "hdMainExcel.tlb"))
        ' An empty desktop folder means both shortcuts were deleted.
        Assert.Empty(Directory.GetFiles(desktopDir))
    End Sub

    <Fact>
    Public Sub InstallSkipsExcelWhoseFolderIsMissing()
        ' The Excel 14.0 root points to a folder that is never created; the install must skip that
        ' version without creating the folder, while still setting up Excel 12.0.
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Office\14.0\Excel\InstallRoot").SetValue("Path", rootDir & "/excel14/")
        RunHost()
        Assert.Null(OpenValue("14.0"))
        Assert.False(Directory.Exists(rootDir & "/excel14/"))
        Assert.NotNull(OpenValue("12.0"))
    End Sub
End Class
