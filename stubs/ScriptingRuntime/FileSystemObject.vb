' Stand-in for the Windows Scripting Runtime's FileSystemObject (no COM here): CreateObject finds
' it by its ProgId. Only what the program asks of a drive: whether it is ready and its serial.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    ''' <summary>
    ''' Drive letters have no meaning here: every letter is the file system of this machine.
    ''' </summary>
    Public Function GetDrive(ByVal DriveSpec As String) As Drive
        Return New Drive()
    End Function

    Public Function GetDriveName(Optional ByVal Path As String = "") As String
        Return "C:"
    End Function

End Class

Public Class Drive

    Public ReadOnly Property IsReady As Boolean
        Get
            Return Directory.Exists(System.IO.Path.GetPathRoot(Environment.CurrentDirectory))
        End Get
    End Property

    ''' <summary>
    ''' The machine's identity (/etc/machine-id, else the host name) folded to 32 bits, as a volume
    ''' serial number is.
    ''' </summary>
    Public ReadOnly Property SerialNumber As Integer
        Get
            Dim DsIdentidade As String = If(File.Exists("/etc/machine-id"), File.ReadAllText("/etc/machine-id").Trim(), Environment.MachineName)
            Dim Hash As Byte() = Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.ASCII.GetBytes(DsIdentidade))
            Return BitConverter.ToInt32(Hash, 0)
        End Get
    End Property

End Class
