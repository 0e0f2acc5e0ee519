Imports System.Net.NetworkInformation

''' <summary>
''' Facts about the machine the program runs on.
''' </summary>
Public Class Computador

    ''' <summary>
    ''' True when some network interface other than loopback is up.
    ''' </summary>
    Public Shared Function ExisteConexaoInternet() As Boolean
        Return NetworkInterface.GetIsNetworkAvailable()
    End Function

    ''' <summary>
    ''' Serial number of the given drive letter ("C"), or of the current drive when empty; -1 when the
    ''' drive is not ready. The same lookup as the PDV name in ArquivoBeBlue.
    ''' </summary>
    Public Shared Function ObterNumeroDoSerieHd(ByVal Drive As String) As String
        Dim MProps As Object = CreateObject("Scripting.FileSystemObject")
        Dim Obj As Object

        If Drive <> "" Then
            Obj = MProps.GetDrive(Drive)
        Else
            Obj = MProps.GetDrive(MProps.GetDriveName())
        End If

        If Obj.IsReady Then
            Return CStr(Math.Abs(CLng(Obj.SerialNumber)))
        Else
            Return "-1"
        End If
    End Function

End Class
