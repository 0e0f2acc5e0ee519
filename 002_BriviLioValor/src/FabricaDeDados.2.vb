' Resolves and caches, in Shared fields, the connection strings and ADO.NET connections for each
' module database of the system. For each module a connection string is requested from
' _obterConexaoServidorBrivilio and, for the first four modules, from _obterConexaoDoArquivoLocal
' when the server returns nothing; the result is pipe-separated, with the connection string in
' field 0 and the database type in field 1. The USUARIO and SENHA tokens in that string are
' replaced by fixed per-module login values before use. NoTipoBD picks the provider, and each
' Conexao* property builds a SqlConnection or NpgsqlConnection from the matching DsConexao* string
' and records its first segment in Contexto.DsInstanciaBancoDeDados.
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.Valor.Comum.Enumerador


Partial Public Class FabricaDeDados


#Region "Variáveis Globais"
   ''' <summary>
   ''' Built on the first read of ConexaoBP and then reused by every later caller in the process.
   ''' </summary>
   Private Shared _conexaoBP As Controlador.ConexaoBP
   ''' <summary>
   ''' Filled lazily by UsuarioVO with the system user and password constants.
   ''' </summary>
   Private Shared _usuarioVO As Comum.UsuarioVO
   ''' <summary>
   ''' Starts at the enum's default value; NoTipoBD only attempts a lookup while this equals
   ''' TipoBD.Indefinido.
   ''' </summary>
   Private Shared _noTipoBD As TipoBD = Nothing

   ''' <summary>
   ''' Per-module connection strings. For the properties that test them before looking up,
   ''' String.Empty means the string is not yet resolved.
   ''' </summary>
   Private Shared _dsConexaoBDValorWindowns As String = String.Empty
   Private Shared _dsConexaoBDValorFrotaWindows As String = String.Empty
   Private Shared _dsConexaoBDValorPDVeGAB As String = String.Empty
   Private Shared _dsConexaoBDSincronizacaoLocal As String = String.Empty
   Private Shared _dsConexaoBDSincronizacaoServidor As String = String.Empty
   Private Shared _dsConexaoBDValorDispMovel As String = String.Empty
   Private Shared _dsConexaoBDValorFidelidade As String = String.Empty
   Private Shared _dsConexaoBDSatServico As String = String.Empty
   Private Shared _dsConexaoBDSatDispositivoMovel As String = String.Empty
   Private Shared _dsConexaoBDValorPosSitef As String = String.Empty
   Private Shared _dsConexaoBDValorGerencial5 As String = String.Empty
   Private Shared _dsConexaoBDValorPDV5 As String = String.Empty
   Private Shared _dsConexaoBDValorGAB5 As String = String.Empty

   ''' <summary>
   ''' Holds a SqlConnection or an NpgsqlConnection, depending on NoTipoBD, and is built once by
   ''' ConexaoValorWindowns.
   ''' </summary>
   Private Shared _conexaoValorWindowns As IDbConnection = Nothing

   ''' <summary>
   ''' The Frota, PDVeGAB and local sync connections are each created on the first read of their
   ''' Conexao* property and reused afterwards.
   ''' </summary>
   Private Shared _conexaoValorFrotaWindows As System.Data.Common.DbConnection = Nothing

   Private Shared _conexaoValorPDVeGAB As System.Data.Common.DbConnection = Nothing

   Private Shared _conexaoSincronizacaoLocal As System.Data.Common.DbConnection = Nothing

   Private Shared _conexaoSincronizacaoServidor As System.Data.Common.DbConnection = Nothing


   ''' <summary>
   ''' Further per-module connection slots, all starting as Nothing.
   ''' </summary>
   Private Shared _conexaoSatServico As System.Data.Common.DbConnection = Nothing
   Private Shared _conexaoSatDispositivoMovel As System.Data.Common.DbConnection = Nothing
   Private Shared _conexaoValorPosSitef As System.Data.Common.DbConnection = Nothing
   Private Shared _conexaoValorGerencial5 As System.Data.Common.DbConnection = Nothing
   Private Shared _conexaoValorPDV5 As System.Data.Common.DbConnection = Nothing
   Private Shared _conexaoValorGAB5 As System.Data.Common.DbConnection = Nothing


   ''' <summary>
   ''' Per-module BancoDeDados slots, all starting as Nothing.
   ''' </summary>
   Private Shared _BancoDeDadosValorWindowns As BancoDeDados = Nothing
   Private Shared _BancoDeDadosValorGerencial As BancoDeDados = Nothing
   Private Shared _BancoDeDadosValorPDV As BancoDeDados = Nothing
   Private Shared _BancoDeDadosValorGAB As BancoDeDados = Nothing
   Private Shared _BancoDeDadosValorFrotaWindows As BancoDeDados = Nothing
   Private Shared _BancoDeDadosValorPDVeGAB As BancoDeDados = Nothing

   Private Shared _BancoDeDadosSincronizacaoLocal As BancoDeDados = Nothing

   Private Shared _BancoDeDadosSincronizacaoServidor As BancoDeDados = Nothing

   Private Shared _BancoDeDadosValorDispMovel As BancoDeDados = Nothing

   Private Shared _BancoDeDadosValorFidelidade As BancoDeDados = Nothing

   Private Shared _BancoDeDadosSatServico As BancoDeDados = Nothing
   Private Shared _BancoDeDadosSatDispositivoMovel As BancoDeDados = Nothing

#End Region

   ''' <summary>
   ''' Created on first access with the object returned by UsuarioVO, so ConexaoBP and UsuarioVO
   ''' share one UsuarioVO instance.
   ''' </summary>
   Public Shared ReadOnly Property ConexaoBP As Controlador.ConexaoBP
      Get
         If _conexaoBP Is Nothing Then _conexaoBP = New Controlador.ConexaoBP(UsuarioVO())
         Return _conexaoBP
      End Get
   End Property

   ''' <summary>
   ''' Builds the system user once from USUARIOSISTEMA and SENHAUSUARIOSISTEMA and returns the same
   ''' instance on every later call.
   ''' </summary>
   Public Shared Function UsuarioVO() As Comum.UsuarioVO
      If _usuarioVO Is Nothing Then
         _usuarioVO = New Comum.UsuarioVO()
         _usuarioVO.NmUsuario = Constante.USUARIOSISTEMA
         _usuarioVO.DsSenha = Constante.SENHAUSUARIOSISTEMA
      End If
      Return _usuarioVO
   End Function

   ''' <summary>
   ''' Resolves the database type in this order: Contexto.NoTipoBD first, then the server lookup,
   ''' then the local file, and throws when none of them gives a positive type.
   ''' </summary>
   Public Shared ReadOnly Property NoTipoBD(Optional NoModuloSistema As ModuloSistema = Nothing) As TipoBD
      Get
         If _noTipoBD = TipoBD.Indefinido Then
            ' A positive type already set in Contexto takes precedence over any lookup and is cast
            ' directly to TipoBD.
            If Contexto.NoTipoBD > 0 Then
               _noTipoBD = CType(Contexto.NoTipoBD, TipoBD)
            Else
               ' The server result is expected as "connection|type". For example, "DATA
               ' SOURCE=S;...|2" gives 2, which is cast to TipoBD. A zero or negative type leaves
               ' the cache unset, so the next read tries again.
               Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, NoModuloSistema)
               Dim arrDados As String() = dsRetorno.Split("|"c)
               If dsRetorno <> String.Empty Then
                  arrDados = dsRetorno.Split("|"c)
                  ' CDbl only tests the sign of field 1; CInt then converts the same text into the
                  ' enum value.
                  If CDbl(arrDados(1)) > 0 Then _noTipoBD = CType(CInt(arrDados(1)), TipoBD)
               Else
                  ' The local file is consulted only when the server returns an entirely empty
                  ' string.
                  dsRetorno = _obterConexaoDoArquivoLocal(Contexto.IdConexao, NoModuloSistema)
                  arrDados = dsRetorno.Split("|"c)
                  If CDbl(arrDados(1)) > 0 Then
                     _noTipoBD = CType(CInt(arrDados(1)), TipoBD)
                  Else
                     ' The message carries the value of _obterNumeroDoSerieHd for "C", the machine
                     ' name and the module name, so support can identify which install lacks a
                     ' connection.
                     Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema " & _obterNomeModuloSistema(NoModuloSistema) & " não esta tem conexão configurada")
                  End If
               End If
            End If
         End If
         ' The cache is Shared and not keyed by module, so the module argument only matters for
         ' the first successful resolution; later reads for any module return that same type.
         Return _noTipoBD
      End Get
   End Property

   ''' <summary>
   ''' Without an argument, this returns the cached string, or the string resolved from the server
   ''' and then the local file. With an argument, it composes the string from the caller's
   ''' semicolon-separated parts and overwrites the cache.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorWindowns(Optional DsConexaoEmpresaUsuaria As String = "") As String
      Get
         ' Without an explicit string, the cached value is reused once set, so the server and file
         ' are queried only until one returns a connection string.
         If DsConexaoEmpresaUsuaria = String.Empty Then
            If _dsConexaoBDValorWindowns = String.Empty Then
               Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorWindowns)
               Dim arrDados As String() = dsRetorno.Split("|"c)
               ' An empty field 0 means the server has no connection string for this module, and
               ' the local file is tried next.
               If arrDados(0) <> String.Empty Then
                  _dsConexaoBDValorWindowns = arrDados(0)
                  ' ToUpper runs before the replacements, so the whole string becomes upper case
                  ' and only the inserted user name keeps its mixed case. For example,
                  ' "server=s;user id=usuario;password=senha" becomes "SERVER=S;USER
                  ' ID=sValor5;PASSWORD=<SENHA_SVALOR5>".
                  _dsConexaoBDValorWindowns = _dsConexaoBDValorWindowns.ToUpper().Replace("USUARIO", "sValor5")
                  _dsConexaoBDValorWindowns = _dsConexaoBDValorWindowns.Replace("SENHA", "<SENHA_SVALOR5>")
               ElseIf arrDados(0) = String.Empty Then
                  dsRetorno = _obterConexaoDoArquivoLocal(Contexto.IdConexao, ModuloSistema.ValorWindowns)
                  arrDados = dsRetorno.Split("|"c)
                  If arrDados(0) <> String.Empty Then
                     _dsConexaoBDValorWindowns = arrDados(0)
                     _dsConexaoBDValorWindowns = _dsConexaoBDValorWindowns.ToUpper().Replace("USUARIO", "sValor5")
                     _dsConexaoBDValorWindowns = _dsConexaoBDValorWindowns.Replace("SENHA", "<SENHA_SVALOR5>")
                  Else
                     Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorWindowns' não esta tem conexão configurada")
                  End If
               End If
            End If
         Else
            Dim dsFonteDados As String = String.Empty
            Dim dsCatalogo As String = String.Empty
            Dim dsUsuario As String = String.Empty
            Dim dsSenha As String = String.Empty
            Dim dsComplemento As String = String.Empty
            ' The caller's string is split on ";", and the number of parts decides how the
            ' password segment is rebuilt.
            Dim arrParametros As String() = DsConexaoEmpresaUsuaria.Split(";"c)
            ' With four or fewer parts, at least four are required because index 3 is read. Parts
            ' 0 to 2 are kept, the caller's part 3 becomes the trailing complement, and a password
            ' segment is inserted before it.
            If Not (arrParametros.Length > 4) Then
               dsFonteDados = arrParametros(0)
               dsCatalogo = arrParametros(1)
               dsUsuario = arrParametros(2)
               ' A literal PASSWORD=SENHA segment is inserted here, so the SENHA swap on the
               ' following lines fills it with the fixed value.
               dsSenha = "PASSWORD=SENHA"
               dsComplemento = arrParametros(3)
               _dsConexaoBDValorWindowns = dsFonteDados & ";" & dsCatalogo & ";" & dsUsuario & ";" & dsSenha & ";" & dsComplemento
               _dsConexaoBDValorWindowns = _dsConexaoBDValorWindowns.ToUpper().Replace("USUARIO", "sValor5")
               _dsConexaoBDValorWindowns = _dsConexaoBDValorWindowns.Replace("SENHA", "<SENHA_SVALOR5>")
            Else
               ' With five or more parts, part 3 must have at least eight characters. Substring
               ' keeps its first eight, so "Password=abc" becomes "Password=<SENHA_SVALOR5>". Only
               ' parts 0 to 4 are kept, and only part 2 is upper-cased.
               arrParametros = DsConexaoEmpresaUsuaria.Split(";"c)
               dsFonteDados = arrParametros(0)
               dsCatalogo = arrParametros(1)
               dsUsuario = arrParametros(2).ToUpper().Replace("USUARIO", "sValor5")
               dsSenha = arrParametros(3).Substring(0, 8) & "=<SENHA_SVALOR5>"
               dsComplemento = arrParametros(4)
               ' Both branches overwrite the cache, so later calls without an argument return this
               ' composed string.
               _dsConexaoBDValorWindowns = dsFonteDados & ";" & dsCatalogo & ";" & dsUsuario & ";" & dsSenha & ";" & dsComplemento
            End If
         End If
         Return _dsConexaoBDValorWindowns
      End Get
   End Property

   ''' <summary>
   ''' Follows the same cache, server, local file and exception sequence as the default path of
   ''' DsConexaoBDValorWindowns, with the same user and password tokens.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorFrotaWindows As String
      Get
         If _dsConexaoBDValorFrotaWindows = String.Empty Then
            Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorFrotaWindows)
            Dim arrDados As String() = dsRetorno.Split("|"c)
            If arrDados(0) <> String.Empty Then
               _dsConexaoBDValorFrotaWindows = arrDados(0)
               _dsConexaoBDValorFrotaWindows = _dsConexaoBDValorFrotaWindows.ToUpper().Replace("USUARIO", "sValor5")
               _dsConexaoBDValorFrotaWindows = _dsConexaoBDValorFrotaWindows.Replace("SENHA", "<SENHA_SVALOR5>")
            ElseIf arrDados(0) = String.Empty Then
               dsRetorno = _obterConexaoDoArquivoLocal(Contexto.IdConexao, ModuloSistema.ValorFrotaWindows)
               arrDados = dsRetorno.Split("|"c)
               If arrDados(0) <> String.Empty Then
                  _dsConexaoBDValorFrotaWindows = arrDados(0)
                  _dsConexaoBDValorFrotaWindows = _dsConexaoBDValorFrotaWindows.ToUpper().Replace("USUARIO", "sValor5")
                  _dsConexaoBDValorFrotaWindows = _dsConexaoBDValorFrotaWindows.Replace("SENHA", "<SENHA_SVALOR5>")
               Else
                  Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorFrotaWindows' não esta tem conexão configurada")
               End If
            End If
         End If
         Return _dsConexaoBDValorFrotaWindows
      End Get
   End Property

   ''' <summary>
   ''' Follows the same cache, server and local file sequence as the properties above, for the
   ''' PDVeGAB module.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorPDVeGAB As String
      Get
         If _dsConexaoBDValorPDVeGAB = String.Empty Then
            Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorPDVeGAB)
            Dim arrDados As String() = dsRetorno.Split("|"c)
            If arrDados(0) <> String.Empty Then
               _dsConexaoBDValorPDVeGAB = arrDados(0)
               _dsConexaoBDValorPDVeGAB = _dsConexaoBDValorPDVeGAB.ToUpper().Replace("USUARIO", "sValor5")
               ' In the server branch, ToUpper runs again after the user swap, so the inserted
               ' user name ends up as "SVALOR5". The local-file branch keeps "sValor5".
               _dsConexaoBDValorPDVeGAB = _dsConexaoBDValorPDVeGAB.ToUpper().Replace("SENHA", "<SENHA_SVALOR5>")
            ElseIf arrDados(0) = String.Empty Then
               dsRetorno = _obterConexaoDoArquivoLocal(Contexto.IdConexao, ModuloSistema.ValorPDVeGAB)
               arrDados = dsRetorno.Split("|"c)
               If arrDados(0) <> String.Empty Then
                  _dsConexaoBDValorPDVeGAB = arrDados(0)
                  _dsConexaoBDValorPDVeGAB = _dsConexaoBDValorPDVeGAB.ToUpper().Replace("USUARIO", "sValor5")
                  _dsConexaoBDValorPDVeGAB = _dsConexaoBDValorPDVeGAB.Replace("SENHA", "<SENHA_SVALOR5>")
               Else
                  Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorPDVeGAB' não esta tem conexão configurada")
               End If
            End If
         End If
         Return _dsConexaoBDValorPDVeGAB
      End Get
   End Property

   ''' <summary>
   ''' Follows the same lookup sequence but uses the sAtualizacao5 user token and appends a fixed
   ''' Integrated Security / Trusted_Connection suffix to the result.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDSincronizacaoLocal As String
      Get
         If _dsConexaoBDSincronizacaoLocal = String.Empty Then
            Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.SincronizacaoLocal)
            Dim arrDados As String() = dsRetorno.Split("|"c)
            If arrDados(0) <> String.Empty Then
               _dsConexaoBDSincronizacaoLocal = arrDados(0)
               _dsConexaoBDSincronizacaoLocal = _dsConexaoBDSincronizacaoLocal.ToUpper().Replace("USUARIO", "sAtualizacao5")
               _dsConexaoBDSincronizacaoLocal = _dsConexaoBDSincronizacaoLocal.ToUpper().Replace("SENHA", "<SENHA_SATUALIZACAO5>")
               ' The suffix is appended after both replacements, so it keeps its mixed case. The
               ' second ToUpper has already upper-cased the inserted user name.
               _dsConexaoBDSincronizacaoLocal &= ";Integrated Security=SSPI;Trusted_Connection=False"
            ElseIf arrDados(0) = String.Empty Then
               dsRetorno = _obterConexaoDoArquivoLocal(Contexto.IdConexao, ModuloSistema.SincronizacaoLocal)
               arrDados = dsRetorno.Split("|"c)
               If arrDados(0) <> String.Empty Then
                  _dsConexaoBDSincronizacaoLocal = arrDados(0)
                  _dsConexaoBDSincronizacaoLocal = _dsConexaoBDSincronizacaoLocal.ToUpper().Replace("USUARIO", "sAtualizacao5")
                  _dsConexaoBDSincronizacaoLocal = _dsConexaoBDSincronizacaoLocal.ToUpper().Replace("SENHA", "<SENHA_SATUALIZACAO5>")
                  _dsConexaoBDSincronizacaoLocal &= ";Integrated Security=SSPI;Trusted_Connection=False"
               Else
                  Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorSincronizadorLocal' não esta tem conexão configurada")
               End If
            End If
         End If
         Return _dsConexaoBDSincronizacaoLocal
      End Get
   End Property

   ''' <summary>
   ''' Mirrors DsConexaoBDSincronizacaoLocal with its own cache field, module and error text.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDSincronizacaoServidor As String
      Get
         If _dsConexaoBDSincronizacaoServidor = String.Empty Then
            Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.SincronizacaoServidor)
            Dim arrDados As String() = dsRetorno.Split("|"c)
            If arrDados(0) <> String.Empty Then
               _dsConexaoBDSincronizacaoServidor = arrDados(0)
               _dsConexaoBDSincronizacaoServidor = _dsConexaoBDSincronizacaoServidor.ToUpper().Replace("USUARIO", "sAtualizacao5")
               _dsConexaoBDSincronizacaoServidor = _dsConexaoBDSincronizacaoServidor.ToUpper().Replace("SENHA", "<SENHA_SATUALIZACAO5>")
               _dsConexaoBDSincronizacaoServidor &= ";Integrated Security=SSPI;Trusted_Connection=False"
            ElseIf arrDados(0) = String.Empty Then
               dsRetorno = _obterConexaoDoArquivoLocal(Contexto.IdConexao, ModuloSistema.SincronizacaoServidor)
               arrDados = dsRetorno.Split("|"c)
               If arrDados(0) <> String.Empty Then
                  _dsConexaoBDSincronizacaoServidor = arrDados(0)
                  _dsConexaoBDSincronizacaoServidor = _dsConexaoBDSincronizacaoServidor.ToUpper().Replace("USUARIO", "sAtualizacao5")
                  _dsConexaoBDSincronizacaoServidor = _dsConexaoBDSincronizacaoServidor.ToUpper().Replace("SENHA", "<SENHA_SATUALIZACAO5>")
                  _dsConexaoBDSincronizacaoServidor &= ";Integrated Security=SSPI;Trusted_Connection=False"
               Else
                  Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorSincronizadorServidor' não esta tem conexão configurada")
               End If
            End If
         End If
         Return _dsConexaoBDSincronizacaoServidor
      End Get
   End Property

   ''' <summary>
   ''' There is no cache check and no local-file fallback here. Every read queries the server again,
   ''' rewrites the field and throws when the server returns no connection string.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorDispMovel As String
      Get
         Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorDispMovel)
         Dim arrDados As String() = dsRetorno.Split("|"c)
         If arrDados(0) <> String.Empty Then
            _dsConexaoBDValorDispMovel = arrDados(0)
            _dsConexaoBDValorDispMovel = _dsConexaoBDValorDispMovel.ToUpper().Replace("USUARIO", "sValor5")
            _dsConexaoBDValorDispMovel = _dsConexaoBDValorDispMovel.ToUpper().Replace("SENHA", "<SENHA_SVALOR5>")
            _dsConexaoBDValorDispMovel &= ";Integrated Security=SSPI;Trusted_Connection=False"
         Else
            Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorDispMovel' não esta tem conexão configurada")
         End If
         Return _dsConexaoBDValorDispMovel
      End Get
   End Property

   ''' <summary>
   ''' Uses the same per-read server lookup, with the sValor5 tokens and the appended suffix, as
   ''' DsConexaoBDValorDispMovel.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorFidelidade As String
      Get
         Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorFidelidade)
         Dim arrDados As String() = dsRetorno.Split("|"c)
         If arrDados(0) <> String.Empty Then
            _dsConexaoBDValorFidelidade = arrDados(0)
            _dsConexaoBDValorFidelidade = _dsConexaoBDValorFidelidade.ToUpper().Replace("USUARIO", "sValor5")
            _dsConexaoBDValorFidelidade = _dsConexaoBDValorFidelidade.ToUpper().Replace("SENHA", "<SENHA_SVALOR5>")
            _dsConexaoBDValorFidelidade &= ";Integrated Security=SSPI;Trusted_Connection=False"
         Else
            Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorFidelidade' não esta tem conexão configurada")
         End If
         Return _dsConexaoBDValorFidelidade
      End Get
   End Property

   ''' <summary>
   ''' Queries the server again on each read, with the sValor5 tokens and the appended suffix, and
   ''' throws when field 0 is empty.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDSatServico As String
      Get
         Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.SatServico)
         Dim arrDados As String() = dsRetorno.Split("|"c)
         If arrDados(0) <> String.Empty Then
            _dsConexaoBDSatServico = arrDados(0)
            _dsConexaoBDSatServico = _dsConexaoBDSatServico.ToUpper().Replace("USUARIO", "sValor5")
            _dsConexaoBDSatServico = _dsConexaoBDSatServico.ToUpper().Replace("SENHA", "<SENHA_SVALOR5>")
            _dsConexaoBDSatServico &= ";Integrated Security=SSPI;Trusted_Connection=False"
         Else
            Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorFidelidade' não esta tem conexão configurada")
         End If
         Return _dsConexaoBDSatServico
      End Get
   End Property

   ''' <summary>
   ''' Queries the server again on each read, with the same transformation as DsConexaoBDSatServico.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDSatDispositivoMovel As String
      Get
         Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.SatDispositivoMovel)
         Dim arrDados As String() = dsRetorno.Split("|"c)
         If arrDados(0) <> String.Empty Then
            _dsConexaoBDSatDispositivoMovel = arrDados(0)
            _dsConexaoBDSatDispositivoMovel = _dsConexaoBDSatDispositivoMovel.ToUpper().Replace("USUARIO", "sValor5")
            _dsConexaoBDSatDispositivoMovel = _dsConexaoBDSatDispositivoMovel.ToUpper().Replace("SENHA", "<SENHA_SVALOR5>")
            _dsConexaoBDSatDispositivoMovel &= ";Integrated Security=SSPI;Trusted_Connection=False"
         Else
            Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorFidelidade' não esta tem conexão configurada")
         End If
         Return _dsConexaoBDSatDispositivoMovel
      End Get
   End Property

   ''' <summary>
   ''' Queries the server again on each read, with the sValor5 tokens and the appended suffix.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorPosSitef As String
      Get
         Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorPosSitef)
         Dim arrDados As String() = dsRetorno.Split("|"c)
         If arrDados(0) <> String.Empty Then
            _dsConexaoBDValorPosSitef = arrDados(0)
            _dsConexaoBDValorPosSitef = _dsConexaoBDValorPosSitef.ToUpper().Replace("USUARIO", "sValor5")
            _dsConexaoBDValorPosSitef = _dsConexaoBDValorPosSitef.ToUpper().Replace("SENHA", "<SENHA_SVALOR5>")
            _dsConexaoBDValorPosSitef &= ";Integrated Security=SSPI;Trusted_Connection=False"
         Else
            Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorFidelidade' não esta tem conexão configurada")
         End If
         Return _dsConexaoBDValorPosSitef
      End Get
   End Property

   ''' <summary>
   ''' Queries the server again on each read and substitutes the sValorGerencial5 user token and its
   ''' matching password value.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorGerencial5 As String
      Get
         Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorGerencial5)
         Dim arrDados As String() = dsRetorno.Split("|"c)
         If arrDados(0) <> String.Empty Then
            _dsConexaoBDValorGerencial5 = arrDados(0)
            _dsConexaoBDValorGerencial5 = _dsConexaoBDValorGerencial5.ToUpper().Replace("USUARIO", "sValorGerencial5")
            _dsConexaoBDValorGerencial5 = _dsConexaoBDValorGerencial5.ToUpper().Replace("SENHA", "<SENHA_SVALORGERENCIAL5>")
            _dsConexaoBDValorGerencial5 &= ";Integrated Security=SSPI;Trusted_Connection=False"
         Else
            Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorFidelidade' não esta tem conexão configurada")
         End If
         Return _dsConexaoBDValorGerencial5
      End Get
   End Property

   ''' <summary>
   ''' Queries the server again on each read and substitutes the sValorPDV5 user token and its
   ''' matching password value.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorPDV5 As String
      Get
         Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorPDV5)
         Dim arrDados As String() = dsRetorno.Split("|"c)
         If arrDados(0) <> String.Empty Then
            _dsConexaoBDValorPDV5 = arrDados(0)
            _dsConexaoBDValorPDV5 = _dsConexaoBDValorPDV5.ToUpper().Replace("USUARIO", "sValorPDV5")
            _dsConexaoBDValorPDV5 = _dsConexaoBDValorPDV5.ToUpper().Replace("SENHA", "<SENHA_SVALORPDV5>")
            _dsConexaoBDValorPDV5 &= ";Integrated Security=SSPI;Trusted_Connection=False"
         Else
            Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorFidelidade' não esta tem conexão configurada")
         End If
         Return _dsConexaoBDValorPDV5
      End Get
   End Property

   ''' <summary>
   ''' Queries the server again on each read and substitutes the sValorGAB5 user token and its
   ''' matching password value.
   ''' </summary>
   Public Shared ReadOnly Property DsConexaoBDValorGAB5 As String
      Get
         Dim dsRetorno As String = _obterConexaoServidorBrivilio(Contexto.IdConexao, ModuloSistema.ValorGAB5)
         Dim arrDados As String() = dsRetorno.Split("|"c)
         If arrDados(0) <> String.Empty Then
            _dsConexaoBDValorGAB5 = arrDados(0)
            _dsConexaoBDValorGAB5 = _dsConexaoBDValorGAB5.ToUpper().Replace("USUARIO", "sValorGAB5")
            _dsConexaoBDValorGAB5 = _dsConexaoBDValorGAB5.ToUpper().Replace("SENHA", "<SENHA_SVALORGAB5>")
            _dsConexaoBDValorGAB5 &= ";Integrated Security=SSPI;Trusted_Connection=False"
         Else
            Throw New Exception("Entre em contato com suporte técnico é informa o número :" & _obterNumeroDoSerieHd("C") & " ,computador :" & My.Computer.Name & " ,Modulo Sistema 'ValorFidelidade' não esta tem conexão configurada")
         End If
         Return _dsConexaoBDValorGAB5
      End Get
   End Property

   ''' <summary>
   ''' Builds the connection once. Any DsConexao passed on a later read is ignored, because the
   ''' cached object is returned unchanged. The connection is created but not opened here.
   ''' </summary>
   Public Shared ReadOnly Property ConexaoValorWindowns(Optional DsConexao As String = "") As IDbConnection
      Get
         If _conexaoValorWindowns Is Nothing Then
            ' Types other than SqlServer and PostgreSQL leave the field Nothing, so the property
            ' returns Nothing and tries again on the next read.
            Select Case NoTipoBD(ModuloSistema.ValorWindowns)
               Case TipoBD.SqlServer
                  _conexaoValorWindowns = New System.Data.SqlClient.SqlConnection(DsConexaoBDValorWindowns(DsConexao))
                  ' With an empty argument, DsConexaoBDValorWindowns returns the string cached by
                  ' the line above. Its first ";" segment, for example "DATA SOURCE=S", is
                  ' recorded in Contexto.
                  Contexto.DsInstanciaBancoDeDados = DsConexaoBDValorWindowns("").Split(";"c)(0)
               Case TipoBD.PostgreSQL
                  _conexaoValorWindowns = New Npgsql.NpgsqlConnection(DsConexaoBDValorWindowns(DsConexao))
                  Contexto.DsInstanciaBancoDeDados = DsConexaoBDValorWindowns("").Split(";"c)(0)
            End Select
         End If
         Return _conexaoValorWindowns
      End Get
   End Property

   ''' <summary>
   ''' Only SqlServer is handled; for any other type the property returns Nothing. The instance name
   ''' is taken from the same resolved connection string.
   ''' </summary>
   Public Shared ReadOnly Property ConexaoValorFrotaWindows As System.Data.Common.DbConnection
      Get
         If _conexaoValorFrotaWindows Is Nothing Then
            Select Case NoTipoBD(ModuloSistema.ValorFrotaWindows)
               Case TipoBD.SqlServer
                  _conexaoValorFrotaWindows = New System.Data.SqlClient.SqlConnection(DsConexaoBDValorFrotaWindows)
                  Contexto.DsInstanciaBancoDeDados = DsConexaoBDValorFrotaWindows.Split(";"c)(0)
            End Select
         End If
         Return _conexaoValorFrotaWindows
      End Get
   End Property

   ''' <summary>
   ''' Only SqlServer is handled. The connection string comes from DsConexaoBDValorPDVeGAB, whose
   ''' cache means the lookup runs once.
   ''' </summary>
   Public Shared ReadOnly Property ConexaoValorPDVeGAB As System.Data.Common.DbConnection
      Get
         If _conexaoValorPDVeGAB Is Nothing Then
            Select Case NoTipoBD(ModuloSistema.ValorPDVeGAB)
               Case TipoBD.SqlServer
                  _conexaoValorPDVeGAB = New System.Data.SqlClient.SqlConnection(DsConexaoBDValorPDVeGAB)
                  Contexto.DsInstanciaBancoDeDados = DsConexaoBDValorPDVeGAB.Split(";"c)(0)
            End Select
         End If
         Return _conexaoValorPDVeGAB
      End Get
   End Property

   ''' <summary>
   ''' Only SqlServer is handled. The connection string already carries the Integrated Security
   ''' suffix added by DsConexaoBDSincronizacaoLocal.
   ''' </summary>
   Public Shared ReadOnly Property ConexaoSincronizacaoLocal As System.Data.Common.DbConnection
      Get
         If _conexaoSincronizacaoLocal Is Nothing Then
            Select Case NoTipoBD(ModuloSistema.SincronizacaoLocal)
               Case TipoBD.SqlServer
                  _conexaoSincronizacaoLocal = New System.Data.SqlClient.SqlConnection(DsConexaoBDSincronizacaoLocal)
                  Contexto.DsInstanciaBancoDeDados = DsConexaoBDSincronizacaoLocal.Split(";"c)(0)
            End Select
         End If
         Return _conexaoSincronizacaoLocal
      End Get
   End Property

End Class
