Imports BriviLio.Valor.Comum

''' <summary>
''' Reads the local connection file of a system module, CAMIMHO_ARQUIVOS_COMUNS\&lt;module&gt;.Config:
''' one encrypted line (the form GerarArquivoDeConfiguracao writes and the business layer's
''' FabricaDeDados reads), whose entries are split on CR and whose items are key=value pairs split
''' on '|', e.g. "IdConexao=1|CdPessoaUsuaria=1|IdClienteBD=1|NoTipoBD=1|DsConexao=...".
''' </summary>
Public Class LerArquivoConf

    ''' <summary>
    ''' The same key FabricaDeDados uses to read this file.
    ''' </summary>
    Private Const CHAVE As String = "CHAVE_CRIPTOGRAFIA"

    ''' <summary>
    ''' One ConexaoVO per entry of the file, its properties filled from the items whose key names
    ''' one of them. A missing file throws, with the message the callers look for.
    ''' </summary>
    Public Shared Function ObterConexao(ByVal NmModuloSistema As String) As List(Of ConexaoVO)
        Dim DsCaminhoArquivo As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\" & NmModuloSistema & ".Config"
        If Not IO.File.Exists(DsCaminhoArquivo) Then
            Throw New Exception("Nao encontrado arquivo de configuracao:" & DsCaminhoArquivo)
        End If

        Dim LinhaEncriptada As String
        Using Leitor As New IO.StreamReader(DsCaminhoArquivo)
            LinhaEncriptada = Leitor.ReadLine()
        End Using

        Dim ListaConexao As New List(Of ConexaoVO)
        For Each DsEntrada As String In Seguranca.Cripto.DesCriptografar(LinhaEncriptada, CHAVE).Split(Chr(13))
            DsEntrada = DsEntrada.Replace(vbLf, "")
            If DsEntrada.Trim() = String.Empty Then Continue For

            Dim Conexao As New ConexaoVO
            For Each DsItem As String In DsEntrada.Split("|"c)
                If DsItem.IndexOf("=") = -1 Then Continue For
                Dim NmPropriedade As String = DsItem.Substring(0, DsItem.IndexOf("="))
                Dim DsValor As String = DsItem.Substring(DsItem.IndexOf("=") + 1)
                Dim Propriedade = GetType(ConexaoVO).GetProperty(NmPropriedade)
                If Propriedade Is Nothing OrElse DsValor = String.Empty Then Continue For
                Propriedade.SetValue(Conexao, Convert.ChangeType(DsValor, Propriedade.PropertyType))
            Next
            ListaConexao.Add(Conexao)
        Next
        Return ListaConexao
    End Function

End Class
