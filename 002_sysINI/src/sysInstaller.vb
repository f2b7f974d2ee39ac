' Runs as an installer component: before install it warns when no Excel install root is found in
' the machine registry, after install it connects the program to each Excel version it finds, and
' before uninstall it undoes that connection. For each of the registry versions 11.0, 12.0 and
' 14.0, the getExcel...Path helpers supply the install folder. A version's steps run only when
' that folder string is non-empty and the folder exists. After install, the handler copies
' Excel.exe.config beside each Excel, clears old Add-in Manager entries, points the Options OPEN
' value at the add-in, rewrites folder paths in three XML settings files, registers five COM
' assemblies with RegAsm and creates desktop and Start-menu shortcuts. Uninstall reverses the
' config, registry, COM and shortcut steps but leaves the XML files alone.
Imports System.Configuration.Install
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime
Imports Microsoft.Win32

''' <summary>
''' RunInstaller(True) lets install tools such as InstallUtil find and run this class; all real work
''' is in the BeforeInstall, AfterInstall and BeforeUninstall handlers that the base Installer
''' raises.
''' </summary>
<System.ComponentModel.RunInstaller(True)> Public Class sysInstaller
    Inherits System.Configuration.Install.Installer

    'Installer 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component container is released only on an explicit Dispose (disposing True); the
        ' base call always runs so Installer can release its own state.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Installer1 的必需
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Installer1 的必需部分
    '可以使用安装程序设计工具修改它。 不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Only the designer container is set up here; the event handlers are attached by their Handles
    ''' clauses, so nothing else must happen before the install tool raises events.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub
    '在安装之前检查
    Private Sub sysInstaller_BeforeInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.BeforeInstall
        ' hasExcel only checks whether one of the three InstallRoot keys exists; a False result
        ' just shows a warning, and the install continues because nothing is thrown or cancelled.
        If hasExcel() = False Then
            MsgBox("本机未安装Excel2003、2007或2010!安装后将不能正常运行本软件!", MsgBoxStyle.Exclamation, "安装提示")
        End If

    End Sub

    Private Sub sysInstaller_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.AfterInstall
        ' targetDir is joined directly to file names with no separator added, so it must already
        ' end in one; e.g. "C:\App\" gives "C:\App\Excel.exe.config".
        Dim targetDir As String = Me.Context.Parameters("targetDir")
        ' Each path is that version's InstallRoot Path value, or "" when the key is missing; the
        ' empty string makes the Length > 0 tests below skip that version, and the folder is also
        ' concatenated directly with "Excel.exe.config".
        Dim targetExcel2003Path As String = getExcel2003Path()
        Dim targetExcel2007Path As String = getExcel2007Path()
        Dim targetExcel2010Path As String = getExcel2010Path()
        ' Any exception in this block skips every later step (settings files, COM registration,
        ' shortcuts); it is shown in a message box and rethrown, so the install fails.
        Try
            '配置文件
            If targetExcel2003Path.Length > 0 AndAlso Directory.Exists(targetExcel2003Path) Then
                ' The old config is deleted first because File.Copy without overwrite throws when
                ' the destination exists; every detected version receives the same config from
                ' targetDir.
                If File.Exists(targetExcel2003Path & "Excel.exe.config") Then
                    File.Delete(targetExcel2003Path & "Excel.exe.config")
                End If
                File.Copy(targetDir & "Excel.exe.config", targetExcel2003Path & "Excel.exe.config")
            End If
            If targetExcel2007Path.Length > 0 AndAlso Directory.Exists(targetExcel2007Path) Then
                If File.Exists(targetExcel2007Path & "Excel.exe.config") Then
                    File.Delete(targetExcel2007Path & "Excel.exe.config")
                End If
                File.Copy(targetDir & "Excel.exe.config", targetExcel2007Path & "Excel.exe.config")
            End If
            If targetExcel2010Path.Length > 0 AndAlso Directory.Exists(targetExcel2010Path) Then
                If File.Exists(targetExcel2010Path & "Excel.exe.config") Then
                    File.Delete(targetExcel2010Path & "Excel.exe.config")
                End If
                File.Copy(targetDir & "Excel.exe.config", targetExcel2010Path & "Excel.exe.config")
            End If
            'EXCEL 11.0
            If targetExcel2003Path.Length > 0 AndAlso Directory.Exists(targetExcel2003Path) Then
                ' The key is opened writable so matching values can be deleted; when the Add-in
                ' Manager key is missing, OpenSubKey returns Nothing and the cleanup is skipped.
                Dim regKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\11.0\Excel\Add-in Manager", True)
                If regKey IsNot Nothing Then
                    Dim xlaNames As String() = regKey.GetValueNames()
                    For Each xlaName As String In xlaNames
                        ' Contains matches any value name that includes the file name, such as a
                        ' full path, so entries pointing at any earlier install folder are removed
                        ' too.
                        If xlaName.Contains("MainXla.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("xlstar.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                    Next
                End If
                ' CreateSubKey opens the Options key for writing and creates it when absent, which
                ' is why no Nothing check is made here, unlike the uninstall handler.
                Dim regKey2 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\11.0\Excel\Options")
                If regKey2.GetValue("OPEN") IsNot Nothing Then
                    regKey2.DeleteValue("OPEN")
                End If
                ' OPEN is the value Excel reads at startup to open an add-in; the quotes keep a
                ' path with spaces intact, and version 11.0 loads the .xla form while 12.0 and
                ' 14.0 below use MainXla.xlam.
                regKey2.SetValue("OPEN", Chr(34) & targetDir & "MainXla.xla" & Chr(34))
            End If
            'EXCEL 12.0
            If targetExcel2007Path.Length > 0 AndAlso Directory.Exists(targetExcel2007Path) Then
                Dim regKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\12.0\Excel\Add-in Manager", True)
                If regKey IsNot Nothing Then
                    Dim xlaNames As String() = regKey.GetValueNames()
                    For Each xlaName As String In xlaNames
                        If xlaName.Contains("MainXla.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("xlstar.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        ' "MainXla.xla" is also a substring of "MainXla.xlam", so such a name has
                        ' already been deleted by the first test; passing False stops this second
                        ' delete of a now-missing value from throwing.
                        If xlaName.Contains("MainXla.xlam") Then
                            regKey.DeleteValue(xlaName, False)
                        End If
                    Next
                End If
                Dim regKey2 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\12.0\Excel\Options")
                If regKey2.GetValue("OPEN") IsNot Nothing Then
                    regKey2.DeleteValue("OPEN")
                End If
                regKey2.SetValue("OPEN", Chr(34) & targetDir & "MainXla.xlam" & Chr(34))
            End If
            'EXCEL 14.0
            If targetExcel2010Path.Length > 0 AndAlso Directory.Exists(targetExcel2010Path) Then
                ' Same cleanup and OPEN setup as for 12.0, applied to the 14.0 keys.
                Dim regKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\14.0\Excel\Add-in Manager", True)
                If regKey IsNot Nothing Then
                    Dim xlaNames As String() = regKey.GetValueNames()
                    For Each xlaName As String In xlaNames
                        If xlaName.Contains("MainXla.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("xlstar.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("MainXla.xlam") Then
                            regKey.DeleteValue(xlaName, False)
                        End If
                    Next
                End If
                Dim regKey2 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\14.0\Excel\Options")
                If regKey2.GetValue("OPEN") IsNot Nothing Then
                    regKey2.DeleteValue("OPEN")
                End If
                regKey2.SetValue("OPEN", Chr(34) & targetDir & "MainXla.xlam" & Chr(34))
            End If
            '修改窗体文件路径 
            Dim xdoc As New System.Xml.XmlDocument
            ' One XmlDocument is reused, and each Load replaces its whole content, so each file
            ' must be saved before the next Load; if a selected child node is absent,
            ' SelectSingleNode returns Nothing, setting InnerText throws, and the install ends
            ' through the Catch.
            xdoc.Load(targetDir & "formInfo.xml")
            ' The XPath finds the first setForm element anywhere in the document and then its
            ' named child; e.g. with targetDir "C:\App\" tempPath becomes "C:\App\XLD".
            xdoc.SelectSingleNode("descendant::setForm/tempPath").InnerText = targetDir & "XLD"
            xdoc.SelectSingleNode("descendant::setForm/dbPath").InnerText = targetDir & "mdb"
            xdoc.SelectSingleNode("descendant::setForm/workPath").InnerText = targetDir & "统计表"
            'xml 文件保存
            xdoc.Save(targetDir & "\formInfo.xml")
            ' DesignInfo.xml receives full file paths for the two databases and the gs workbook,
            ' plus the fixed sheet name "gs1", along with the template and block folders.
            xdoc.Load(targetDir & "DesignInfo.xml")
            xdoc.SelectSingleNode("descendant::setForm/dbPath").InnerText = targetDir & "mdb\hdData.mdb"
            xdoc.SelectSingleNode("descendant::setForm/templatePath").InnerText = targetDir & "template"
            xdoc.SelectSingleNode("descendant::setForm/blockPath").InnerText = targetDir & "block"

            xdoc.SelectSingleNode("descendant::setForm/gsFileName").InnerText = targetDir & "standsheet\gs.xls"
            xdoc.SelectSingleNode("descendant::setForm/gydbPath").InnerText = targetDir & "mdb\hdGYdata.mdb"
            xdoc.SelectSingleNode("descendant::setForm/gsSheetName").InnerText = "gs1"
            'xml 文件保存
            xdoc.Save(targetDir & "\DesignInfo.xml")

            ' Only the xc folder path is updated in WSolverInfo.xml.
            xdoc.Load(targetDir & "WSolverInfo.xml")
            xdoc.SelectSingleNode("descendant::setForm/xcPath").InnerText = targetDir & "xc"
            xdoc.Save(targetDir & "\WSolverInfo.xml")
            ' formInfo.xml is loaded again from the file saved above, so the folder paths written
            ' earlier are kept and the four report workbook paths are added on top of them.
            xdoc.Load(targetDir & "formInfo.xml")
            xdoc.SelectSingleNode("descendant::setForm/xcReport").InnerText = targetDir & "ExtReport\xcReport.xls"
            xdoc.SelectSingleNode("descendant::setForm/fjReport").InnerText = targetDir & "ExtReport\pjReport.xls"
            xdoc.SelectSingleNode("descendant::setForm/bcReport").InnerText = targetDir & "ExtReport\blReport.xls"
            xdoc.SelectSingleNode("descendant::setForm/mcbReport").InnerText = targetDir & "ExtReport\mcbReport.xls"
            'xml 文件保存
            xdoc.Save(targetDir & "\formInfo.xml")
            '注册Com dll
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "hdMainExcel.dll" & Chr(34) & " /tlb /codebase", AppWinStyle.Hide, True)
            ' Each RegAsm run waits for completion (Wait True) with a hidden window, so the five
            ' assemblies are registered one at a time in this order before any shortcut is made;
            ' /codebase records each DLL's location in targetDir, and /tlb exports and registers a
            ' type library beside it.
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "hdFunction.dll" & Chr(34) & " /tlb /codebase", AppWinStyle.Hide, True)
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "hdPriceExcel.dll" & Chr(34) & " /tlb /codebase", AppWinStyle.Hide, True)
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "NewComyh.dll" & Chr(34) & " /tlb /codebase", AppWinStyle.Hide, True)
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "xldView.dll" & Chr(34) & " /tlb /codebase", AppWinStyle.Hide, True)
            '创建快捷方式 
            Dim WinScript As IWshRuntimeLibrary.WshShell
            ' WshShell comes from the Windows Script Host object model through COM interop;
            ' CreateShortcut only builds the object in memory, and nothing is written until Save.
            WinScript = New IWshRuntimeLibrary.WshShell
            Dim MyShortcut As IWshRuntimeLibrary.IWshShortcut
            MyShortcut = WinScript.CreateShortcut(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) & "\\门窗设计For Excel V9.lnk")
            MyShortcut.TargetPath = targetDir & "mcsj.exe"
            MyShortcut.WorkingDirectory = targetDir
            ' WindowStyle 1 starts the program in a normal window, and the working directory is
            ' set to targetDir so relative paths used by the program resolve there.
            MyShortcut.WindowStyle = 1
            MyShortcut.Description = ""
            MyShortcut.IconLocation = targetDir & "mcsj.exe"
            MyShortcut.Save()
            ' The second desktop shortcut starts WindowsDesign.exe with the same settings, taking
            ' its icon from that executable.
            MyShortcut = WinScript.CreateShortcut(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) & "\\门窗设计WindowsDesign V9.lnk")
            MyShortcut.TargetPath = targetDir & "WindowsDesign.exe"
            MyShortcut.WorkingDirectory = targetDir
            MyShortcut.WindowStyle = 1
            MyShortcut.Description = ""
            MyShortcut.IconLocation = targetDir & "WindowsDesign.exe"
            MyShortcut.Save()

            ' The Start-menu folder is created first because a shortcut cannot be saved into a
            ' folder that does not exist.
            If System.IO.Directory.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9") = False Then
                System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9")
            End If
            MyShortcut = WinScript.CreateShortcut(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9\\门窗设计For Excel V9.lnk")
            MyShortcut.TargetPath = targetDir & "mcsj.exe"
            MyShortcut.WorkingDirectory = targetDir
            MyShortcut.WindowStyle = 1
            MyShortcut.Description = ""
            MyShortcut.IconLocation = targetDir & "mcsj.exe"
            MyShortcut.Save()
            MyShortcut = WinScript.CreateShortcut(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9\\门窗设计WindowsDesign V9.lnk")
            MyShortcut.TargetPath = targetDir & "WindowsDesign.exe"
            MyShortcut.WorkingDirectory = targetDir
            MyShortcut.WindowStyle = 1
            MyShortcut.Description = ""
            MyShortcut.IconLocation = targetDir & "WindowsDesign.exe"
            MyShortcut.Save()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "安装提示")
            ' Throw with no argument passes the original exception and stack trace on to the
            ' install tool.
            Throw
        End Try
    End Sub
    Private Sub sysInstaller_BeforeUninstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.BeforeUninstall
        ' This handler reads the same parameter and Excel folders as the install handler so it can
        ' find the files and keys written there; if a version's folder no longer exists, that
        ' version is skipped and its registry entries stay.
        Dim targetDir As String = Me.Context.Parameters("targetDir")
        Dim targetExcel2003Path As String = getExcel2003Path()
        Dim targetExcel2007Path As String = getExcel2007Path()
        Dim targetExcel2010Path As String = getExcel2010Path()
        ' Unlike the install handler, the Catch below does not rethrow: the first exception skips
        ' the remaining steps of this handler, a message is shown, and uninstall goes on.
        Try
            '配置文件
            If targetExcel2003Path.Length > 0 AndAlso Directory.Exists(targetExcel2003Path) Then
                ' Only the config copied beside each Excel is removed; the copy in targetDir is
                ' not touched by this handler.
                If File.Exists(targetExcel2003Path & "Excel.exe.config") Then
                    File.Delete(targetExcel2003Path & "Excel.exe.config")
                End If
            End If
            If targetExcel2007Path.Length > 0 AndAlso Directory.Exists(targetExcel2007Path) Then
                If File.Exists(targetExcel2007Path & "Excel.exe.config") Then
                    File.Delete(targetExcel2007Path & "Excel.exe.config")
                End If
            End If
            If targetExcel2010Path.Length > 0 AndAlso Directory.Exists(targetExcel2010Path) Then
                If File.Exists(targetExcel2010Path & "Excel.exe.config") Then
                    File.Delete(targetExcel2010Path & "Excel.exe.config")
                End If
            End If
            'EXCEL 11.0
            If targetExcel2003Path.Length > 0 AndAlso Directory.Exists(targetExcel2003Path) Then
                Dim regKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\11.0\Excel\Add-in Manager", True)
                If regKey IsNot Nothing Then
                    Dim xlaNames As String() = regKey.GetValueNames()
                    For Each xlaName As String In xlaNames
                        If xlaName.Contains("MainXla.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("xlstar.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                    Next
                End If
                ' OpenSubKey returns Nothing when the key is absent, hence the extra check before
                ' reading OPEN; only the OPEN value is removed, and the Options key itself stays.
                Dim regKey2 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\11.0\Excel\Options", True)
                If regKey2 IsNot Nothing AndAlso regKey2.GetValue("OPEN") IsNot Nothing Then
                    regKey2.DeleteValue("OPEN")
                End If
            End If
            'EXCEL 12.0
            If targetExcel2007Path.Length > 0 AndAlso Directory.Exists(targetExcel2007Path) Then
                Dim regKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\12.0\Excel\Add-in Manager", True)
                If regKey IsNot Nothing Then
                    Dim xlaNames As String() = regKey.GetValueNames()
                    For Each xlaName As String In xlaNames
                        If xlaName.Contains("MainXla.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("xlstar.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("MainXla.xlam") Then
                            ' The substring overlap is the same as at install: a .xlam name has
                            ' already been removed by the first test, so this delete passes False
                            ' to avoid throwing on the missing value.
                            regKey.DeleteValue(xlaName, False)
                        End If
                    Next
                End If
                Dim regKey2 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\12.0\Excel\Options", True)
                If regKey2 IsNot Nothing AndAlso regKey2.GetValue("OPEN") IsNot Nothing Then
                    regKey2.DeleteValue("OPEN")
                End If
            End If
            'EXCEL 14.0
            If targetExcel2010Path.Length > 0 AndAlso Directory.Exists(targetExcel2010Path) Then
                Dim regKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\14.0\Excel\Add-in Manager", True)
                If regKey IsNot Nothing Then
                    Dim xlaNames As String() = regKey.GetValueNames()
                    For Each xlaName As String In xlaNames
                        If xlaName.Contains("MainXla.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("xlstar.xla") Then
                            regKey.DeleteValue(xlaName)
                        End If
                        If xlaName.Contains("MainXla.xlam") Then
                            regKey.DeleteValue(xlaName, False)
                        End If
                    Next
                End If
                Dim regKey2 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\14.0\Excel\Options", True)
                If regKey2 IsNot Nothing AndAlso regKey2.GetValue("OPEN") IsNot Nothing Then
                    regKey2.DeleteValue("OPEN")
                End If
            End If
            'UnReg Com dll
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "hdMainExcel.dll" & Chr(34) & " /u /tlb /codebase", AppWinStyle.Hide, True)
            ' The /u runs undo the registrations made at install, in the same order, waiting for
            ' each and hiding its window; RegAsm needs each DLL still present in targetDir to
            ' unregister it.
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "hdFunction.dll" & Chr(34) & " /u /tlb /codebase", AppWinStyle.Hide, True)
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "hdPriceExcel.dll" & Chr(34) & " /u /tlb /codebase", AppWinStyle.Hide, True)
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "NewComyh.dll" & Chr(34) & " /u /tlb /codebase", AppWinStyle.Hide, True)
            Shell(Chr(34) & targetDir & "RegAsm.exe" & Chr(34) & " " & Chr(34) & targetDir & "xldView.dll" & Chr(34) & " /u /tlb /codebase", AppWinStyle.Hide, True)
            ' The type libraries exported by /tlb at install are deleted after unregistering; each
            ' delete is guarded, so a file that is already gone is not an error.
            If File.Exists(targetDir & "hdMainExcel.tlb") Then
                File.Delete(targetDir & "hdMainExcel.tlb")
            End If
            If File.Exists(targetDir & "hdFunction.tlb") Then
                File.Delete(targetDir & "hdFunction.tlb")
            End If
            If File.Exists(targetDir & "hdPriceExcel.tlb") Then
                File.Delete(targetDir & "hdPriceExcel.tlb")
            End If
            If File.Exists(targetDir & "NewComyh.tlb") Then
                File.Delete(targetDir & "NewComyh.tlb")
            End If
            If File.Exists(targetDir & "xldView.tlb") Then
                File.Delete(targetDir & "xldView.tlb")
            End If
            '删除快捷方式
            If File.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) & "\\门窗设计For Excel V9.lnk") Then
                File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) & "\\门窗设计For Excel V9.lnk")
            End If
            ' Each shortcut path is rebuilt from the same folder and name strings used at install,
            ' so a change to those names must be made in both handlers.
            If File.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) & "\\门窗设计WindowsDesign V9.lnk") Then
                File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) & "\\门窗设计WindowsDesign V9.lnk")
            End If
            If File.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9\\门窗设计For Excel V9.lnk") Then
                File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9\\门窗设计For Excel V9.lnk")
            End If
            If File.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9\\门窗设计WindowsDesign V9.lnk") Then
                File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9\\门窗设计WindowsDesign V9.lnk")
            End If
            ' Directory.Delete without recursion throws if the folder still holds other files; the
            ' Catch then shows the message and uninstall continues.
            If System.IO.Directory.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9") = True Then
                System.IO.Directory.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) & "\\门窗设计For Excel V9")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "卸载提示")
        End Try

    End Sub
    ''' <summary>
    ''' The function checks the machine InstallRoot keys for 11.0, then 12.0, then 14.0 and returns
    ''' True at the first one that exists; only the key's existence counts, not its Path value or
    ''' the folder.
    ''' </summary>
    Private Function hasExcel() As Boolean
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim regKey2 As Microsoft.Win32.RegistryKey
        Dim regKey3 As Microsoft.Win32.RegistryKey
        regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\11.0\Excel\InstallRoot", False)
        If regKey IsNot Nothing Then
            Return True
        Else
            regKey2 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\12.0\Excel\InstallRoot", False)
            If regKey2 IsNot Nothing Then
                Return True
            Else
                regKey3 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\14.0\Excel\InstallRoot", False)
                If regKey3 IsNot Nothing Then
                    Return True
                Else
                    Return False
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' Returns the 11.0 InstallRoot Path value, converted implicitly from the Object that GetValue
    ''' returns, or "" when the key is absent; callers treat "" as not installed.
    ''' </summary>
    Private Function getExcel2003Path() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\11.0\Excel\InstallRoot", False)
        If regKey IsNot Nothing Then
            Return regKey.GetValue("Path")
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' The same lookup against the 12.0 key; both AfterInstall and BeforeUninstall call it, so both
    ''' act on the same folder.
    ''' </summary>
    Private Function getExcel2007Path() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\12.0\Excel\InstallRoot", False)
        If regKey IsNot Nothing Then
            Return regKey.GetValue("Path")
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' The same lookup against the 14.0 key, giving "" when that version's key is missing.
    ''' </summary>
    Private Function getExcel2010Path() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\14.0\Excel\InstallRoot", False)
        If regKey IsNot Nothing Then
            Return regKey.GetValue("Path")
        Else
            Return ""
        End If
    End Function

End Class
