' Stand-in for Windows Installer's COM library (the interop type WindowsInstaller.Installer), which
' only Windows has. CreateObject("WindowsInstaller.Installer") finds InstallerStandIn by its ProgId.
Imports System.Runtime.InteropServices

Namespace WindowsInstaller

    Public Interface Installer
        ReadOnly Property Version As String
    End Interface

    ''' <summary>Reports the Windows Installer version that Windows 7 ships.</summary>
    <ProgId("WindowsInstaller.Installer")>
    Public Class InstallerStandIn
        Implements Installer

        Public ReadOnly Property Version As String Implements Installer.Version
            Get
                Return "5.0.7601.17514"
            End Get
        End Property
    End Class

End Namespace
