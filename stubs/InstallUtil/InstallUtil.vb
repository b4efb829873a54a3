' Stand-in for InstallUtil.exe of the .NET Framework (Windows only), which WeldaRio's frmCopy starts to install
' the Windows service an update brings: InstallUtil.exe "<service exe>", in a v4.0.30319 folder it derives from
' the runtime's folder (the Framework's own on Windows; /usr/lib/v4.0.30319 with Debian's Mono 6.8).
' It installs the service the exe names (the file name without .exe, as frmCopy takes it) where Windows keeps
' services: the key HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\<name> of Mono's registry, with
' ImagePath the exe. Exit code 0, or 1 for a missing exe.
Imports Microsoft.Win32

Module InstallUtil

    Function Main(args As String()) As Integer
        If args.Length = 0 OrElse Not IO.File.Exists(args(0)) Then Return 1

        Using service = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\" & Path.GetFileNameWithoutExtension(args(0)))
            service.SetValue("ImagePath", args(0))
        End Using
        Return 0
    End Function

End Module
