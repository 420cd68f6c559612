' Stand-in for the Windows installers that the setup wizard starts (the downloaded prerequisite
' packages, SQL Server Express's package and msiexec.exe), which only Windows can run. It prints the
' command line it got and exits 0. Like SQL Server Express's package, "/X: <folder>" extracts setup.exe
' (a copy of this program) into that folder.
Imports System.IO
Imports System.Reflection

Module Program

    Function Main(args As String()) As Integer
        Dim self = Assembly.GetExecutingAssembly().Location
        Console.WriteLine("{0} {1}", Path.GetFileName(self), String.Join(" ", args))
        Dim extract = Array.FindIndex(args, Function(a) a.Equals("/X:", StringComparison.OrdinalIgnoreCase))
        If extract >= 0 AndAlso extract + 1 < args.Length Then
            File.Copy(self, Path.Combine(args(extract + 1), "setup.exe"), True)
        End If
        Return 0
    End Function

End Module
