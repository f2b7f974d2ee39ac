' Stand-in for the install host, with InstallUtil's command line:
'     InstallUtil.exe [/u] /targetDir=DIR/ sysINI.dll
' It loads the assembly, creates each RunInstaller(True) Installer, gives it a Context holding the
' parameters as given (case kept, leading / or - dropped) and raises BeforeInstall, Install and
' AfterInstall, or BeforeUninstall, Uninstall and AfterUninstall; Mono's Installer.Install and
' Uninstall raise no events, so the host raises them. An exception is reported and ends the run
' with exit code 1. Nothing more: no saved state, no rollback.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.Reflection

Module InstallUtil
    Function Main(ByVal args() As String) As Integer
        Dim uninstall As Boolean = False
        Dim assemblyPath As String = Nothing
        Dim context As New InstallContext()
        For Each arg As String In args
            ' On Linux a path may start with / too, so a file that exists is the assembly.
            If File.Exists(arg) Then
                assemblyPath = arg
            ElseIf arg.StartsWith("/") OrElse arg.StartsWith("-") Then
                Dim parameter As String = arg.Substring(1)
                Dim equals As Integer = parameter.IndexOf("="c)
                If equals >= 0 Then
                    context.Parameters(parameter.Substring(0, equals)) = parameter.Substring(equals + 1)
                ElseIf parameter.ToLower() = "u" OrElse parameter.ToLower() = "uninstall" Then
                    uninstall = True
                Else
                    context.Parameters(parameter) = ""
                End If
            End If
        Next
        Try
            For Each installerType As Type In Assembly.LoadFrom(assemblyPath).GetTypes()
                Dim runInstaller As RunInstallerAttribute = Attribute.GetCustomAttribute(installerType, GetType(RunInstallerAttribute))
                If runInstaller IsNot Nothing AndAlso runInstaller.RunInstaller AndAlso GetType(Installer).IsAssignableFrom(installerType) Then
                    Dim installer As Installer = Activator.CreateInstance(installerType)
                    installer.Context = context
                    Dim state As New Hashtable
                    If uninstall Then
                        Raise(installer, "OnBeforeUninstall", state)
                        installer.Uninstall(state)
                        Raise(installer, "OnAfterUninstall", state)
                    Else
                        Raise(installer, "OnBeforeInstall", state)
                        installer.Install(state)
                        Raise(installer, "OnAfterInstall", state)
                    End If
                End If
            Next
        Catch ex As Exception
            Console.Error.WriteLine(ex.GetBaseException().Message)
            Return 1
        End Try
        Return 0
    End Function

    ' The On... methods are Protected; each raises its event.
    Private Sub Raise(ByVal installer As Installer, ByVal methodName As String, ByVal state As IDictionary)
        GetType(Installer).GetMethod(methodName, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(installer, New Object() {state})
    End Sub
End Module
