Imports BriviLio.Valor.Comum
Imports Xunit

Public Class ComputadorTestes

    ''' <summary>
    ''' The program's own CreateObject("Scripting.FileSystemObject") call makes the class
    ''' whose ProgId fits among the loaded assemblies (the web host loads all of bin/; here the
    ''' expected value loads it), and the drive serial comes back as text without its sign.
    ''' </summary>
    <Fact>
    Public Sub ObterNumeroDoSerieHdDevolveOSerialDaMaquina()
        Dim Esperado As String = CStr(Math.Abs(CLng(New Scripting.FileSystemObject().GetDrive("C").SerialNumber)))

        Assert.Equal(Esperado, Computador.ObterNumeroDoSerieHd("C"))
    End Sub

End Class
