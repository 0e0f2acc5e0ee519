' Maps rows returned by a data-access object into PontoFuncionarioBO instances, and sends writes
' back through each object's own _incluir, _alterar, _salvar and _excluir methods. Each instance
' holds one BancoDeDados chosen at construction, plus a user value that is passed to the
' permission check. Public methods open the connection, call _acessoPermitido, do their work and
' close the connection in a Finally block. The Friend methods _consultar and _obter repeat the
' read logic without opening or closing the connection, so the caller must already have opened
' BDados. Batch saves and deletes close the connection after the check and reopen it inside a new
' TransactionScope, so all items commit or roll back together.
Imports System.Transactions

Public Class PontoFuncionarioBP

	''' <summary>
	''' Connection wrapper used by every query and write. A constructor sets it once, and it is also
	''' handed to each BO created or saved here, through the BO's constructor or DefinirBDados.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' User value passed to Contexto._obterUsuario during each permission check. It is stored as
	''' given and never changed afterwards.
	''' </summary>
	Private _usuarioVO As Comum.UsuarioVO


	''' <summary>
	''' Always throws, so the class cannot be built without a module. Callers must use one of the
	''' constructors that supply a BancoDeDados.
	''' </summary>
	Public Sub New()            
           Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PontoFuncionarioBP sem informar o módulo do Sistema")            
	End Sub


       ''' <summary>
       ''' Creates a BancoDeDados for the given module, passing the same enum value through along
       ''' with an empty second argument. The ByRef parameters are never reassigned, so the caller's
       ''' variables stay unchanged.
       ''' </summary>
       Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, byref UsuarioVO As Comum.UsuarioVO)                                           
           ' Each listed module has its own case. A value that is not listed leaves _BDados as
           ' Nothing, and the first BDados.AbrirConexao call in any public method then fails with
           ' a NullReferenceException.
           Select Case NoModuloSistema 
               Case Comum.Enumerador.ModuloSistema.BriviLioDSC 
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.BriviLioDSC, "")
               Case Comum.Enumerador.ModuloSistema.BriviLioTMS
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.BriviLioTMS, "")
               Case Comum.Enumerador.ModuloSistema.BrariTec
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.BrariTec, "")
               Case Comum.Enumerador.ModuloSistema.BriviLioDXD
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.BriviLioDXD, "")
               Case Comum.Enumerador.ModuloSistema.BriviLioDCR
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.BriviLioDCR, "")
               Case Comum.Enumerador.ModuloSistema.NortaVan
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.NortaVan, "")
               Case Comum.Enumerador.ModuloSistema.BriveVo
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.BriveVo, "")
               Case Comum.Enumerador.ModuloSistema.GalmeRen
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.GalmeRen, "")
               Case Comum.Enumerador.ModuloSistema.Gartalin
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.Gartalin, "")
               Case Comum.Enumerador.ModuloSistema.IxlaRix
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.IxlaRix, "")
               Case Comum.Enumerador.ModuloSistema.DordeTec
                   _BDados = new BancoDeDados(Comum.Enumerador.ModuloSistema.DordeTec, "")    
           End Select

           ' Stored even when Nothing. It is read only later, inside _acessoPermitido.
           _usuarioVO = UsuarioVO
          
       End Sub


       ''' <summary>
       ''' Reuses an existing BancoDeDados instead of building a new one, so work done here shares
       ''' that instance's connection state with the code that passed it in. Being Friend, it is
       ''' reachable only from within the same assembly.
       ''' </summary>
       Friend Sub New(byref BDados As BancoDeDados, byref UsuarioVO As Comum.UsuarioVO)
           _BDados = BDados
           _usuarioVO = UsuarioVO
       End Sub

			
	''' <summary>
	''' Exposes the connection wrapper. Every method below reaches the connection through this
	''' property rather than the field.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		get
			return _BDados 
		End get
	End Property

       Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
           get
               return _usuarioVO
           End get
       End Property


       Public Event AndamentoPontoFuncionario(DsAndamento As String)

      ''' <summary>
      ''' Opens the connection, checks permission, then reads every row returned by the DAL's
      ''' _consultar into a new list. The three optional filters default to 0, 0 and #12:00:00 AM#,
      ''' which is midnight of 1/1/0001 (DateTime.MinValue), and they are passed to the DAL
      ''' unchanged. An empty result gives an empty list, never Nothing.
      ''' </summary>
      Public Function Consultar(Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtPonto as DateTime = #12:00:00 AM#) As System.Collections.Generic.List(Of PontoFuncionarioBO)		          	
           ' The factory supplies a new DAL on every call; no DAL is kept on the class.
           Dim PontoFuncionarioDAL As IPontoFuncionarioDAL = FabricaDeDados.FabricarPontoFuncionarioDAL()
           ' Initialised to Nothing so the Finally block can tell whether a reader was ever
           ' created. It stays Nothing if AbrirConexao or the permission check throws.
           Dim _DbReader as Common.DbDataReader = Nothing
           Dim _lista As new List(Of PontoFuncionarioBO)

          Try


              ' Opened before the permission check because _acessoPermitido resolves the user
              ' through BDados.
              BDados.AbrirConexao()	                           

           If    _acessoPermitido("Consultar")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para consultar")
              End If

              ' Below, _DbReader!Cd_Funcionario is VB shorthand for _DbReader("Cd_Funcionario"), a
              ' lookup by column name. If a column is missing from the result set, that lookup
              ' throws and the whole call fails.
              _DbReader = PontoFuncionarioDAL._consultar(BDados, CdFuncionario, CdPessoaUsuaria, DtPonto)
              Do While _DbReader.Read()
              With  _DbReader
                  ' Each BO receives the same BDados, so it already carries this connection
                  ' wrapper. Salvar, Incluir, Alterar and Excluir still re-bind it before writing.
                  Dim  PontoFuncionarioBO As PontoFuncionarioBO = New PontoFuncionarioBO(BDados)
                  With PontoFuncionarioBO
	                       
	               ' Every column follows the same pattern: DBNull becomes 0, False or #12:00:00
	               ' AM#, and any other value is converted implicitly from Object to the
	               ' property's type. A NULL and a stored zero therefore look the same on the BO;
	               ' for example, a NULL Qt_MinutosTrabalhado and a stored 0 both give
	               ' QtMinutosTrabalhado = 0.
	               If _DbReader!Cd_Funcionario Is DBNull.Value Then
		               .CdFuncionario = 0
	               Else
		               .CdFuncionario = _DbReader!Cd_Funcionario
	               End If

                      If _DbReader!Cd_PessoaUsuaria Is DBNull.Value Then
                          .CdPessoaUsuaria = 0
                      Else
                          .CdPessoaUsuaria = _DbReader!Cd_PessoaUsuaria
                      End If
	

	               ' Date columns use #12:00:00 AM# as their empty marker, the same value the
	               ' query methods use as the default for their DtPonto argument.
	               If _DbReader!Dt_Entrada1 Is DBNull.Value Then
		               .DtEntrada1 = #12:00:00 AM#
	               Else
		               .DtEntrada1 = _DbReader!Dt_Entrada1
	               End If
	

	               If _DbReader!Dt_Entrada2 Is DBNull.Value Then
		               .DtEntrada2 = #12:00:00 AM#
	               Else
		               .DtEntrada2 = _DbReader!Dt_Entrada2
	               End If
	

	               If _DbReader!Dt_Ponto Is DBNull.Value Then
		               .DtPonto = #12:00:00 AM#
	               Else
		               .DtPonto = _DbReader!Dt_Ponto
	               End If
	

	               If _DbReader!Dt_Saida1 Is DBNull.Value Then
		               .DtSaida1 = #12:00:00 AM#
	               Else
		               .DtSaida1 = _DbReader!Dt_Saida1
	               End If
	

	               If _DbReader!Dt_Saida2 Is DBNull.Value Then
		               .DtSaida2 = #12:00:00 AM#
	               Else
		               .DtSaida2 = _DbReader!Dt_Saida2
	               End If
	

	               ' Ic_Sincronizado is converted to Boolean. A non-null value that cannot convert
	               ' throws InvalidCastException here, and the exception propagates out of the
	               ' method, so the caller gets no list.
	               If _DbReader!Ic_Sincronizado Is DBNull.Value Then
		               .IcSincronizado = false
	               Else
		               .IcSincronizado = _DbReader!Ic_Sincronizado
	               End If

                      If _DbReader!No_ProximoAndamento Is DBNull.Value Then
                          .NoProximoAndamento = 0
                      Else
                          .NoProximoAndamento = _DbReader!No_ProximoAndamento
                      End If

                      If _DbReader!Qt_MinutosDevidosNaEscala Is DBNull.Value Then
                          .QtMinutosDevidosNaEscala = 0
                      Else
                          .QtMinutosDevidosNaEscala = _DbReader!Qt_MinutosDevidosNaEscala
                      End If

                      If _DbReader!Qt_MinutosIntervaloDiluido Is DBNull.Value Then
                          .QtMinutosIntervaloDiluido = 0
                      Else
                          .QtMinutosIntervaloDiluido = _DbReader!Qt_MinutosIntervaloDiluido
                      End If

                      If _DbReader!Qt_MinutosPermanenciaEmpresa Is DBNull.Value Then
                          .QtMinutosPermanenciaEmpresa = 0
                      Else
                          .QtMinutosPermanenciaEmpresa = _DbReader!Qt_MinutosPermanenciaEmpresa
                      End If

                      If _DbReader!Qt_MinutosTrabalhado Is DBNull.Value Then
                          .QtMinutosTrabalhado = 0
                      Else
                          .QtMinutosTrabalhado = _DbReader!Qt_MinutosTrabalhado
                      End If



                      If _DbReader!Qt_SaldoParaBancoHoras Is DBNull.Value Then
                          .QtSaldoParaBancoHoras = 0
                      Else
                          .QtSaldoParaBancoHoras = _DbReader!Qt_SaldoParaBancoHoras
                      End If

                      If _DbReader!No_CheckSum Is DBNull.Value Then
                          .NoCheckSum = 0
                      Else
                          .NoCheckSum = _DbReader!No_CheckSum
                      End If


                  End With

                  ' The item is added only after all its fields are set, so a conversion failure
                  ' partway through never leaves a half-filled item in the list.
                  _lista.add( PontoFuncionarioBO)
          End With
          Loop
                                 
         Catch ex As Exception
             ' Rethrows to the caller. The Finally block still runs first, releasing the
             ' connection and the reader.
             Throw ex
           Finally
               ' The connection is closed before the reader, and both steps run on success and on
               ' any exception.
               BDados.FecharConexao()
               If _DbReader IsNot Nothing  Then
                _DbReader.Close()
               End If
           End Try

           return _lista
	End Function

        ''' <summary>
        ''' Returns the single record matching the given keys, or Nothing when the DAL returns no
        ''' row. The keys are ByRef but never reassigned here. Only the first row is read, and any
        ''' further rows are ignored.
        ''' </summary>
        Public Function Obter( ByRef CdFuncionario As Integer,  ByRef CdPessoaUsuaria As Integer,  ByRef DtPonto as DateTime) As PontoFuncionarioBO

		' The call is rejected only when all three keys are at their defaults; one non-default key
		' is enough. For example, CdFuncionario = 7 with CdPessoaUsuaria = 0 and DtPonto =
		' #12:00:00 AM# passes and is forwarded to the DAL as is.
		If CdFuncionario = 0 and CdPessoaUsuaria = 0 and DtPonto = #12:00:00 AM# Then
			Throw New Exception("Erro na consulta da PontoFuncionario, não foi informado o código para pesquisa")
		End If
						
           Dim PontoFuncionarioDAL As IPontoFuncionarioDAL    = FabricaDeDados.FabricarPontoFuncionarioDAL()
           ' Not initialised explicitly, but a VB reference local starts as Nothing, so the check
           ' in Finally still works if no reader is created. VB names are case-insensitive, so
           ' _DbReader below is this same variable.
           Dim _dbReader As Common.DbDataReader
           Dim _PontoFuncionarioBO As PontoFuncionarioBO    = Nothing
                                  
           
		Try 
               ' Opened before the check for the same reason as in Consultar: the permission
               ' lookup uses BDados.
               BDados.AbrirConexao()	

            If    _acessoPermitido("Consultar")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para consultar")
               End If	

               _DbReader = PontoFuncionarioDAL._obter(BDados, CdFuncionario, CdPessoaUsuaria, DtPonto)

               ' A single Read call. When it returns False, mapping is skipped and the method
               ' returns Nothing.
               If _DbReader.Read() Then				
                   With  _DbReader
		            Dim  PontoFuncionario As  new PontoFuncionarioBO(BDados)
		            With PontoFuncionario
						' Uses the same null-to-default mapping as Consultar, so a found record
						' with NULL columns cannot be told apart from one that stores zeros and
						' False.
						If _DbReader!Cd_Funcionario Is DBNull.Value Then
							.CdFuncionario = 0
						Else
							.CdFuncionario = _DbReader!Cd_Funcionario
						End If

                           If _DbReader!Cd_PessoaUsuaria Is DBNull.Value Then
                               .CdPessoaUsuaria = 0
                           Else
                               .CdPessoaUsuaria = _DbReader!Cd_PessoaUsuaria
                           End If
						

						If _DbReader!Dt_Entrada1 Is DBNull.Value Then
							.DtEntrada1 = #12:00:00 AM#
						Else
							.DtEntrada1 = _DbReader!Dt_Entrada1
						End If
						

						If _DbReader!Dt_Entrada2 Is DBNull.Value Then
							.DtEntrada2 = #12:00:00 AM#
						Else
							.DtEntrada2 = _DbReader!Dt_Entrada2
						End If
						

						If _DbReader!Dt_Ponto Is DBNull.Value Then
							.DtPonto = #12:00:00 AM#
						Else
							.DtPonto = _DbReader!Dt_Ponto
						End If
						

						If _DbReader!Dt_Saida1 Is DBNull.Value Then
							.DtSaida1 = #12:00:00 AM#
						Else
							.DtSaida1 = _DbReader!Dt_Saida1
						End If
						

						If _DbReader!Dt_Saida2 Is DBNull.Value Then
							.DtSaida2 = #12:00:00 AM#
						Else
							.DtSaida2 = _DbReader!Dt_Saida2
						End If
						

						If _DbReader!Ic_Sincronizado Is DBNull.Value Then
							.IcSincronizado = false
						Else
							.IcSincronizado = _DbReader!Ic_Sincronizado
						End If

                           If _DbReader!No_ProximoAndamento Is DBNull.Value Then
                               .NoProximoAndamento = 0
                           Else
                               .NoProximoAndamento = _DbReader!No_ProximoAndamento
                           End If

                           If _DbReader!Qt_MinutosDevidosNaEscala Is DBNull.Value Then
                               .QtMinutosDevidosNaEscala = 0
                           Else
                               .QtMinutosDevidosNaEscala = _DbReader!Qt_MinutosDevidosNaEscala
                           End If

                           If _DbReader!Qt_MinutosIntervaloDiluido Is DBNull.Value Then
                               .QtMinutosIntervaloDiluido = 0
                           Else
                               .QtMinutosIntervaloDiluido = _DbReader!Qt_MinutosIntervaloDiluido
                           End If

                           If _DbReader!Qt_MinutosPermanenciaEmpresa Is DBNull.Value Then
                               .QtMinutosPermanenciaEmpresa = 0
                           Else
                               .QtMinutosPermanenciaEmpresa = _DbReader!Qt_MinutosPermanenciaEmpresa
                           End If

                           If _DbReader!Qt_MinutosTrabalhado Is DBNull.Value Then
                               .QtMinutosTrabalhado = 0
                           Else
                               .QtMinutosTrabalhado = _DbReader!Qt_MinutosTrabalhado
                           End If



                           If _DbReader!Qt_SaldoParaBancoHoras Is DBNull.Value Then
                               .QtSaldoParaBancoHoras = 0
                           Else
                               .QtSaldoParaBancoHoras = _DbReader!Qt_SaldoParaBancoHoras
                           End If

                           If _DbReader!No_CheckSum Is DBNull.Value Then
                               .NoCheckSum = 0
                           Else
                               .NoCheckSum = _DbReader!No_CheckSum
                           End If

                       End With
                       ' Assigned only after every field is mapped, so the return value stays
                       ' Nothing if any conversion throws.
                       _PontoFuncionarioBO = PontoFuncionario
                   End With
               End If
				
           Catch ex As Exception
                   Throw ex
               Finally
                   ' Closes the connection, then the reader, on success and on failure alike.
                   BDados.FecharConexao()
                   If _dbReader IsNot Nothing then _dbReader.Close()
		End Try

           return _PontoFuncionarioBO
	End Function


       ''' <summary>
       ''' Consulta a PontoFuncionario no banco de dados
       ''' </summary>
       ''' <remarks>É utilizando somente na camada BP do Sistema</remarks>
       Friend Function _consultar(Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtPonto as DateTime = #12:00:00 AM#) As System.Collections.Generic.List(Of PontoFuncionarioBO)		          	
           ' Same mapping as Consultar, but with no AbrirConexao or FecharConexao. BDados must
           ' already be open, and it is left open on return so a BP-layer caller can keep working
           ' on the same connection.
           Dim PontoFuncionarioDAL As IPontoFuncionarioDAL = FabricaDeDados.FabricarPontoFuncionarioDAL()
           Dim _DbReader as Common.DbDataReader = Nothing
           Dim _lista As new List(Of PontoFuncionarioBO)

          Try


              ' The permission check still runs and resolves the user through BDados, which also
              ' depends on the caller having opened the connection.
              If    _acessoPermitido("Consultar")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para consultar")
              End If

              _DbReader = PontoFuncionarioDAL._consultar(BDados, CdFuncionario, CdPessoaUsuaria, DtPonto)
              Do While _DbReader.Read()
              With  _DbReader
                  Dim  PontoFuncionarioBO As PontoFuncionarioBO = New PontoFuncionarioBO(BDados)
                  With PontoFuncionarioBO
	                       
	               If _DbReader!Cd_Funcionario Is DBNull.Value Then
		               .CdFuncionario = 0
	               Else
		               .CdFuncionario = _DbReader!Cd_Funcionario
	               End If

                      If _DbReader!Cd_PessoaUsuaria Is DBNull.Value Then
                          .CdPessoaUsuaria = 0
                      Else
                          .CdPessoaUsuaria = _DbReader!Cd_PessoaUsuaria
                      End If
	

	               If _DbReader!Dt_Entrada1 Is DBNull.Value Then
		               .DtEntrada1 = #12:00:00 AM#
	               Else
		               .DtEntrada1 = _DbReader!Dt_Entrada1
	               End If
	

	               If _DbReader!Dt_Entrada2 Is DBNull.Value Then
		               .DtEntrada2 = #12:00:00 AM#
	               Else
		               .DtEntrada2 = _DbReader!Dt_Entrada2
	               End If
	

	               If _DbReader!Dt_Ponto Is DBNull.Value Then
		               .DtPonto = #12:00:00 AM#
	               Else
		               .DtPonto = _DbReader!Dt_Ponto
	               End If
	

	               If _DbReader!Dt_Saida1 Is DBNull.Value Then
		               .DtSaida1 = #12:00:00 AM#
	               Else
		               .DtSaida1 = _DbReader!Dt_Saida1
	               End If
	

	               If _DbReader!Dt_Saida2 Is DBNull.Value Then
		               .DtSaida2 = #12:00:00 AM#
	               Else
		               .DtSaida2 = _DbReader!Dt_Saida2
	               End If
	

	               If _DbReader!Ic_Sincronizado Is DBNull.Value Then
		               .IcSincronizado = false
	               Else
		               .IcSincronizado = _DbReader!Ic_Sincronizado
	               End If

                      If _DbReader!No_ProximoAndamento Is DBNull.Value Then
                          .NoProximoAndamento = 0
                      Else
                          .NoProximoAndamento = _DbReader!No_ProximoAndamento
                      End If

                      If _DbReader!Qt_MinutosDevidosNaEscala Is DBNull.Value Then
                          .QtMinutosDevidosNaEscala = 0
                      Else
                          .QtMinutosDevidosNaEscala = _DbReader!Qt_MinutosDevidosNaEscala
                      End If

                      If _DbReader!Qt_MinutosIntervaloDiluido Is DBNull.Value Then
                          .QtMinutosIntervaloDiluido = 0
                      Else
                          .QtMinutosIntervaloDiluido = _DbReader!Qt_MinutosIntervaloDiluido
                      End If

                      If _DbReader!Qt_MinutosPermanenciaEmpresa Is DBNull.Value Then
                          .QtMinutosPermanenciaEmpresa = 0
                      Else
                          .QtMinutosPermanenciaEmpresa = _DbReader!Qt_MinutosPermanenciaEmpresa
                      End If

                      If _DbReader!Qt_MinutosTrabalhado Is DBNull.Value Then
                          .QtMinutosTrabalhado = 0
                      Else
                          .QtMinutosTrabalhado = _DbReader!Qt_MinutosTrabalhado
                      End If



                      If _DbReader!Qt_SaldoParaBancoHoras Is DBNull.Value Then
                          .QtSaldoParaBancoHoras = 0
                      Else
                          .QtSaldoParaBancoHoras = _DbReader!Qt_SaldoParaBancoHoras
                      End If

                      If _DbReader!No_CheckSum Is DBNull.Value Then
                          .NoCheckSum = 0
                      Else
                          .NoCheckSum = _DbReader!No_CheckSum
                      End If


                  End With

                  ' Each mapped BO is appended in the order the reader returns rows.
                  _lista.add( PontoFuncionarioBO)
          End With
          Loop
                                 
         Catch ex As Exception
             Throw ex
           Finally
               ' Only the reader is closed here; the connection stays as the caller left it.
               If _DbReader IsNot Nothing  Then
                _DbReader.Close()
               End If
           End Try

           return _lista
	End Function


       ''' <summary>
   	''' Obtem uma vo com as informações da PontoFuncionario no banco de dados
   	''' </summary>
   	''' <remarks>É utilizando somente na camada BP do Sistema</remarks>
        Friend Function _obter( ByRef CdFuncionario As Integer,  ByRef CdPessoaUsuaria As Integer,  ByRef DtPonto as DateTime) As PontoFuncionarioBO

		' Same all-defaults guard as Obter. It is raised before any database access and before the
		' permission check.
		If CdFuncionario = 0 and CdPessoaUsuaria = 0 and DtPonto = #12:00:00 AM# Then
			Throw New Exception("Erro na consulta da PontoFuncionario, não foi informado o código para pesquisa")
		End If
						
           ' Unlike Obter, this method neither opens nor closes BDados; the caller owns the
           ' connection for the whole call.
           Dim PontoFuncionarioDAL As IPontoFuncionarioDAL    = FabricaDeDados.FabricarPontoFuncionarioDAL()
           Dim _dbReader As Common.DbDataReader
           Dim _PontoFuncionarioBO As PontoFuncionarioBO    = Nothing
                                  
           
		Try 

            If    _acessoPermitido("Consultar")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para consultar")
               End If	

               _DbReader = PontoFuncionarioDAL._obter(BDados, CdFuncionario, CdPessoaUsuaria, DtPonto)

               ' Returns Nothing when no row matches. Otherwise only the first row is mapped.
               If _DbReader.Read() Then				
                   With  _DbReader
		            Dim  PontoFuncionario As  new PontoFuncionarioBO(BDados)
		            With PontoFuncionario
						If _DbReader!Cd_Funcionario Is DBNull.Value Then
							.CdFuncionario = 0
						Else
							.CdFuncionario = _DbReader!Cd_Funcionario
						End If

                           If _DbReader!Cd_PessoaUsuaria Is DBNull.Value Then
                               .CdPessoaUsuaria = 0
                           Else
                               .CdPessoaUsuaria = _DbReader!Cd_PessoaUsuaria
                           End If
						

						If _DbReader!Dt_Entrada1 Is DBNull.Value Then
							.DtEntrada1 = #12:00:00 AM#
						Else
							.DtEntrada1 = _DbReader!Dt_Entrada1
						End If
						

						If _DbReader!Dt_Entrada2 Is DBNull.Value Then
							.DtEntrada2 = #12:00:00 AM#
						Else
							.DtEntrada2 = _DbReader!Dt_Entrada2
						End If
						

						If _DbReader!Dt_Ponto Is DBNull.Value Then
							.DtPonto = #12:00:00 AM#
						Else
							.DtPonto = _DbReader!Dt_Ponto
						End If
						

						If _DbReader!Dt_Saida1 Is DBNull.Value Then
							.DtSaida1 = #12:00:00 AM#
						Else
							.DtSaida1 = _DbReader!Dt_Saida1
						End If
						

						If _DbReader!Dt_Saida2 Is DBNull.Value Then
							.DtSaida2 = #12:00:00 AM#
						Else
							.DtSaida2 = _DbReader!Dt_Saida2
						End If
						

						If _DbReader!Ic_Sincronizado Is DBNull.Value Then
							.IcSincronizado = false
						Else
							.IcSincronizado = _DbReader!Ic_Sincronizado
						End If

                           If _DbReader!No_ProximoAndamento Is DBNull.Value Then
                               .NoProximoAndamento = 0
                           Else
                               .NoProximoAndamento = _DbReader!No_ProximoAndamento
                           End If

                           If _DbReader!Qt_MinutosDevidosNaEscala Is DBNull.Value Then
                               .QtMinutosDevidosNaEscala = 0
                           Else
                               .QtMinutosDevidosNaEscala = _DbReader!Qt_MinutosDevidosNaEscala
                           End If

                           If _DbReader!Qt_MinutosIntervaloDiluido Is DBNull.Value Then
                               .QtMinutosIntervaloDiluido = 0
                           Else
                               .QtMinutosIntervaloDiluido = _DbReader!Qt_MinutosIntervaloDiluido
                           End If

                           If _DbReader!Qt_MinutosPermanenciaEmpresa Is DBNull.Value Then
                               .QtMinutosPermanenciaEmpresa = 0
                           Else
                               .QtMinutosPermanenciaEmpresa = _DbReader!Qt_MinutosPermanenciaEmpresa
                           End If

                           If _DbReader!Qt_MinutosTrabalhado Is DBNull.Value Then
                               .QtMinutosTrabalhado = 0
                           Else
                               .QtMinutosTrabalhado = _DbReader!Qt_MinutosTrabalhado
                           End If



                           If _DbReader!Qt_SaldoParaBancoHoras Is DBNull.Value Then
                               .QtSaldoParaBancoHoras = 0
                           Else
                               .QtSaldoParaBancoHoras = _DbReader!Qt_SaldoParaBancoHoras
                           End If

                           If _DbReader!No_CheckSum Is DBNull.Value Then
                               .NoCheckSum = 0
                           Else
                               .NoCheckSum = _DbReader!No_CheckSum
                           End If

                       End With
                       _PontoFuncionarioBO = PontoFuncionario
                   End With
               End If
				
           Catch ex As Exception
                   Throw ex
           Finally
                       ' Closes only the reader, leaving BDados open for the caller.
                       If _dbReader IsNot Nothing then _dbReader.Close()
                   
           End Try

                       return _PontoFuncionarioBO
       End Function


       ''' <summary>
       ''' Saves, in one new transaction, only the items whose FoiAtualizado is True; unchanged
       ''' items are skipped. If any _salvar throws, Scope.Complete is never reached and disposing
       ''' the scope rolls the transaction back, so none of the items' writes commit. An empty list
       ''' completes a transaction that did no work.
       ''' </summary>
       Public Sub Salvar(byRef PontoFuncionarioBO As List(Of PontoFuncionarioBO))
                                 
           
           Try 
               ' Opened only for the permission check, and closed again before the transaction
               ' scope starts.
               BDados.AbrirConexao() 

            If    _acessoPermitido("Alterar")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para salvar")
               End If
               ' Closed here so that the next AbrirConexao happens inside the TransactionScope,
               ' while the new transaction is ambient.
               BDados.FecharConexao()

               ''' Determina que a inclusao dos objetos serao feito dentro de uma única transação
               Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)                    
                   ' Reopened after the scope exists. RequiresNew makes this transaction
                   ' independent of any transaction already active in the calling code.
                   BDados.AbrirConexao()
                   For Each item As PontoFuncionarioBO In PontoFuncionarioBO
                       If item.FoiAtualizado = true Then                    
                           ' Binds the item to this instance's BDados before saving, replacing
                           ' whatever BDados the item carried before.
                           item.DefinirBDados(BDados)
                           item._salvar()
                       End If
                   Next
                   ' Marks the transaction to commit when the scope is disposed at End Using. If
                   ' any item throws, this line is skipped.
                   Scope.Complete()
              End Using

           Catch ex As Exception
               Throw ex
           Finally
               ' Runs after End Using. It closes the connection reopened inside the scope, or the
               ' one opened for the check if the check failed.
               BDados.FecharConexao()                    
           End Try
       End Sub

       ''' <summary>
       ''' Single-item form of Salvar. It saves the object without looking at FoiAtualizado, still
       ''' inside its own RequiresNew transaction.
       ''' </summary>
       Public Sub Salvar(byRef PontoFuncionarioBO As PontoFuncionarioBO)
           Try 
               BDados.AbrirConexao()

            If    _acessoPermitido("Alterar")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para salvar")
               End If
               BDados.FecharConexao()

               ''' Determina que a inclusao dos objetos serao feito dentro de uma única transação
               Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)                    
                   BDados.AbrirConexao()
                   PontoFuncionarioBO.DefinirBDados(BDados)
                   ' _salvar is called without parentheses, which VB allows for a parameterless
                   ' call.
                   PontoFuncionarioBO._salvar
                   Scope.Complete()
              End Using

           Catch ex As Exception
               Throw ex
           Finally
               BDados.FecharConexao()                    
           End Try
       End Sub

      ''' <summary>
      ''' Checks the Alterar permission, not Incluir, and returns a new BO bound to BDados. The
      ''' Finally block runs after the Return value is produced, so the connection is already closed
      ''' when the caller receives the object.
      ''' </summary>
      Public Function Novo() As PontoFuncionarioBO
               Try 
                   BDados.AbrirConexao()
                               
	            If    _acessoPermitido("Alterar") = false Then	   
                       Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
                   End If

               Return new PontoFuncionarioBO(BDados)


               Catch ex As Exception
                   Throw ex            
               Finally
                   BDados.FecharConexao()                    
               End Try
       End Function

                       
       ''' <summary>
   	''' Inclui no banco de dados a PontoFuncionario
   	''' </summary>
   	''' <remarks>Gerado CodeSmith</remarks>
     	Public Function Incluir(ByRef PontoFuncionario As PontoFuncionarioBO) As Integer

           ' Inserts one record and returns the Integer produced by _incluir. No TransactionScope
           ' is used here; the insert runs on the connection opened below, which Finally closes.
           Try 
               BDados.AbrirConexao()
                               
	            If    _acessoPermitido("Incluir") = false Then	   
                       Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
                   End If


	
	            ' Re-binding makes the insert use this instance's connection, even for a BO that
	            ' was created or loaded elsewhere.
	            PontoFuncionario.DefinirBDados(BDados)



                Return PontoFuncionario._incluir()
                   

           Catch ex As Exception
               Throw ex            
           Finally
               BDados.FecharConexao()                    
           End Try

       End Function

               
       ''' <summary>
   	''' Salva uma instância de PontoFuncionario no banco de dados
   	''' </summary>
   	''' <remarks>Gerado CodeSmith</remarks>
	Public Sub Alterar(ByRef PontoFuncionario As PontoFuncionarioBO) 
		
           ' Updates one record through _alterar on this instance's connection, without a
           ' TransactionScope. Any exception from _alterar propagates to the caller after Finally
           ' closes the connection.
           Try 
               BDados.AbrirConexao()
                            
	        If    _acessoPermitido("Alterar")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
               End If


	
	            PontoFuncionario.DefinirBDados(BDados)

	

                   PontoFuncionario._alterar()

                            
           Catch ex As Exception
               Throw ex            
           Finally
               BDados.FecharConexao()                    
           End Try

	End Sub


     
               
       ''' <summary>
   	''' Exclui do banco de dados a PontoFuncionario
   	''' </summary>
   	''' <remarks>Gerado CodeSmith</remarks>
	Public Sub Excluir(byRef PontoFuncionarioBO As  List(of PontoFuncionarioBO), optional IcSincronizando As Boolean = false)
                           
           ' Deletes every item in the list inside one new transaction; unlike the list form of
           ' Salvar, no item is filtered out. A failure on any item stops the loop before
           ' Scope.Complete, and disposing the scope then rolls back the deletes already issued.
           Try 
               BDados.AbrirConexao()
                                       
	        If    _acessoPermitido("Excluir")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para excluir")
               End If
               ' Closed so the connection is reopened inside the scope, following the same
               ' sequence as in Salvar.
               BDados.FecharConexao()
 
                   ''' Determina que a inclusao dos objetos serao feito dentro de uma única transação
                   Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)                    
                       BDados.AbrirConexao()
                       For Each item As PontoFuncionarioBO In PontoFuncionarioBO                  
	                    ' Each item is re-bound to this instance's BDados before its delete runs.
	                    item.DefinirBDados(BDados)
	
                           item._excluir() 

                       Next
                    Scope.Complete()
               End Using 
       Catch ex As Exception
               Throw ex            
           Finally
               BDados.FecharConexao()                    
       End Try 
	End Sub

       
               
       ''' <summary>
   	''' Exclui do banco de dados a PontoFuncionario
   	''' </summary>
   	''' <remarks>Gerado CodeSmith</remarks>
	Public Sub Excluir(byRef PontoFuncionarioBO As PontoFuncionarioBO,  optional IcSincronizando As Boolean = false)                     
           
           ' Single-item delete, wrapped in its own RequiresNew transaction. It follows the same
           ' check, close and reopen sequence as the list form.
           Try 
               BDados.AbrirConexao()
                                       
	        If    _acessoPermitido("Excluir")        = false Then	   
                   Throw New ErroGenericoException("Usuário não tem permissão para excluir")
               End If
               BDados.FecharConexao()

                   ''' Determina que a inclusao dos objetos serao feito dentro de uma única transação
                   Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)                    
                       BDados.AbrirConexao() 
	                PontoFuncionarioBO.DefinirBDados(BDados)
	
                       PontoFuncionarioBO._excluir()

                    ' Commits only if _excluir returned without throwing; otherwise End Using
                    ' rolls the delete back.
                    Scope.Complete()
                End Using 
           Catch ex As Exception
               Throw ex            
           Finally
               BDados.FecharConexao()                    
           End Try
    End Sub

       ''' <summary>
       ''' Resolves the user first, then returns True for the five method names Consultar, Incluir,
       ''' Alterar, Excluir and Impremir. Any other name throws ErroGenericoException instead of
       ''' returning False.
       ''' </summary>
       Private Function _acessoPermitido(dsMetodo As String) As Boolean
           ' Assigning to the function name sets its return value. This False would be returned
           ' only if the Select ended without a match, which the Case Else prevents.
           _acessoPermitido = false
           ' Requires BDados to be open, which is why every public caller opens the connection
           ' before checking. An exception from this lookup propagates into the caller's Catch
           ' block.
           Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
           Select Case dsMetodo 
               Case "Consultar"         
                   _acessoPermitido = true
               Case "Incluir"
                   _acessoPermitido = true
               Case "Alterar"
                   _acessoPermitido = true
               Case "Excluir"
                   _acessoPermitido = true
               Case "Impremir"
                   _acessoPermitido = true
               Case Else
                   ' The method name and the support hint are joined into the message. For
                   ' example, passing "Listar" produces "O usuário não tem permissão para modulo
                   ' : Listar procure o suporte técnico".
                   throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}",dsMetodo & " procure o suporte técnico"))
           End Select
       End Function

           
End Class
