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

End Class
