' Provides permission-checked query, insert, update and delete operations for card-brand EDI
' contract records, each identified by four integer codes plus a checksum. Public methods open the
' shared BancoDeDados connection and call _acessoPermitido with an operation name. Queries then
' fetch rows through the IBandeiraCartaoContratoEDIDAL from FabricaDeDados and map them into
' BandeiraCartaoContratoEDIBO objects. Writes instead hand the connection to each BO via
' DefinirBDados and call the BO's own _salvar, _incluir, _alterar or _excluir. The Friend variants
' _consultar and _obter never open or close the connection. Saves and deletes reopen the
' connection inside a new TransactionScope so that a batch commits or rolls back together.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class BandeiraCartaoContratoEDIBP
		''' <summary>
		''' Connection holder used by every operation here and handed to each BO. It is chosen by
		''' module in the public constructor or injected by the Friend constructor.
		''' </summary>
		Private _BDados As BancoDeDados

''' <summary>
''' User passed to Contexto._obterUsuario on every permission check.
''' </summary>
Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ''' <summary>
    ''' Always throws, so instances must be built with a module and a user.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BandeiraCartaoContratoEDIBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Maps each listed ModuloSistema value to a BancoDeDados for that module, with an empty second
    ''' argument. A value not listed matches no Case and leaves _BDados as Nothing, while the user
    ''' is still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CRM
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CRM, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTE
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EDOC
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EDOC, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MDFE
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.MDFE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFCE
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFCE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFEENTRADA
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFEENTRADA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFESERVICO
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFESERVICO, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.OFX
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.OFX, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAT
                    _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAT, "")
        End Select
		_usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Takes an existing BancoDeDados instead of creating one, so other classes in the assembly can
    ''' share their connection with this one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
		_usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Exposes the connection holder so code holding this object can pass the same BDados on.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    
	   Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
		
			   Public Event AndamentoBandeiraCartaoContratoEDI(ByVal DsAndamento As String)
			
    ''' <summary>
    ''' The defaults, including -1 for CdBandeiraCartaoEDI, are forwarded unchanged to the DAL,
    ''' which decides how they filter. Returns an empty list, not Nothing, when no rows match.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAdministradoraCartaoEDI As Integer = 0, Optional ByVal CdBandeiraCartao As Integer = 0, Optional ByVal CdBandeiraCartaoEDI As Integer = -1, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of BandeiraCartaoContratoEDIBO)

        Dim DAO As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL

        Dim dr As Common.DbDataReader = Nothing
        Dim BandeiraCartaoContratoEDIBOL As New List(Of BandeiraCartaoContratoEDIBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = DAO._consultar(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)
			
			Dim BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO
			
            While (dr.Read())
				' Every mapped BO receives the same BDados so it can later act through it.
				BandeiraCartaoContratoEDIBO = New BandeiraCartaoContratoEDIBO(BDados)
				With BandeiraCartaoContratoEDIBO
					' Each NULL column becomes 0, so a stored 0 and a NULL look the same on the
					' BO. For example, a row with Cd_PessoaUsuaria NULL yields CdPessoaUsuaria =
					' 0.
					If Not dr.Item("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then
						.CdAdministradoraCartaoEDI = CInt(dr.Item("Cd_AdministradoraCartaoEDI"))
					Else
						.CdAdministradoraCartaoEDI = 0
					End If
					
					If Not dr.Item("Cd_BandeiraCartao") Is DBNull.Value Then
						.CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
					Else
						.CdBandeiraCartao = 0
					End If
					
					If Not dr.Item("Cd_BandeiraCartaoEDI") Is DBNull.Value Then
						.CdBandeiraCartaoEDI = CInt(dr.Item("Cd_BandeiraCartaoEDI"))
					Else
						.CdBandeiraCartaoEDI = 0
					End If
					
					If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
					Else
						.CdPessoaUsuaria = 0
					End If
					
					If Not dr.Item("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = CInt(dr.Item("No_CheckSum"))
					Else
						.NoCheckSum = 0
					End If
				End With
            BandeiraCartaoContratoEDIBOL.Add(BandeiraCartaoContratoEDIBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike, so the connection is closed even when the
            ' permission check throws.
            BDados.FecharConexao()

            ' dr is still Nothing if the permission check or the DAL call threw, hence the guard.
            If Not dr Is Nothing Then dr.Close()

        End Try
        Return BandeiraCartaoContratoEDIBOL
    End Function
    
		''' <summary>
		''' Returns Nothing when the DAL yields no row. Only the first row is mapped if several come
		''' back.
		''' </summary>
		Public Function Obter(ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As BandeiraCartaoContratoEDIBO
		
		' Rejects the call only when the administrator, brand and user codes are all 0.
		' CdBandeiraCartaoEDI is not part of the test, so (0,0,5,0) still throws while (0,3,0,0)
		' passes.
		If CdAdministradoraCartaoEDI = 0 And CdBandeiraCartao = 0 And CdPessoaUsuaria = 0 Then
            Throw New System.Exception("Erro na consulta da BandeiraCartaoContratoEDI, não foi informado o código para pesquisa")
       End If
       
			Dim DAO As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL
			
			Dim dr As Common.DbDataReader = Nothing
			Dim BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = DAO._obter(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)
			
			If dr.Read() Then
				BandeiraCartaoContratoEDIBO = New BandeiraCartaoContratoEDIBO(BDados)
				With BandeiraCartaoContratoEDIBO
					If Not dr.Item("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then
						.CdAdministradoraCartaoEDI = CInt(dr.Item("Cd_AdministradoraCartaoEDI"))
					Else
						.CdAdministradoraCartaoEDI = 0
					End If
					
					If Not dr.Item("Cd_BandeiraCartao") Is DBNull.Value Then
						.CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
					Else
						.CdBandeiraCartao = 0
					End If
					
					If Not dr.Item("Cd_BandeiraCartaoEDI") Is DBNull.Value Then
						.CdBandeiraCartaoEDI = CInt(dr.Item("Cd_BandeiraCartaoEDI"))
					Else
						.CdBandeiraCartaoEDI = 0
					End If
					
					If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
					Else
						.CdPessoaUsuaria = 0
					End If
					
					If Not dr.Item("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = CInt(dr.Item("No_CheckSum"))
					Else
						.NoCheckSum = 0
					End If
				End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If Not dr Is Nothing Then dr.Close()

        End Try
      
        Return BandeiraCartaoContratoEDIBO
		
	End Function
    
				''' <summary>
				''' Same mapping as Consultar, but it neither opens nor closes BDados. It therefore
				''' runs on whatever connection state the caller set up, for example inside an open
				''' transaction, without closing it. Only the reader is closed.
				''' </summary>
				Friend Function _consultar(Optional ByVal CdAdministradoraCartaoEDI As Integer = 0, Optional ByVal CdBandeiraCartao As Integer = 0, Optional ByVal CdBandeiraCartaoEDI As Integer = -1, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of BandeiraCartaoContratoEDIBO)

        Dim DAO As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL

        Dim dr As Common.DbDataReader = Nothing
        Dim BandeiraCartaoContratoEDIBOL As New List(Of BandeiraCartaoContratoEDIBO)
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

			dr = DAO._consultar(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)
			
			Dim BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO
			
            While (dr.Read())
				BandeiraCartaoContratoEDIBO = New BandeiraCartaoContratoEDIBO(BDados)
				With BandeiraCartaoContratoEDIBO
					If Not dr.Item("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then
						.CdAdministradoraCartaoEDI = CInt(dr.Item("Cd_AdministradoraCartaoEDI"))
					Else
						.CdAdministradoraCartaoEDI = 0
					End If
					
					If Not dr.Item("Cd_BandeiraCartao") Is DBNull.Value Then
						.CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
					Else
						.CdBandeiraCartao = 0
					End If
					
					If Not dr.Item("Cd_BandeiraCartaoEDI") Is DBNull.Value Then
						.CdBandeiraCartaoEDI = CInt(dr.Item("Cd_BandeiraCartaoEDI"))
					Else
						.CdBandeiraCartaoEDI = 0
					End If
					
					If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
					Else
						.CdPessoaUsuaria = 0
					End If
					
					If Not dr.Item("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = CInt(dr.Item("No_CheckSum"))
					Else
						.NoCheckSum = 0
					End If
				End With
            BandeiraCartaoContratoEDIBOL.Add(BandeiraCartaoContratoEDIBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally

            If Not dr Is Nothing Then dr.Close()

        End Try
        Return BandeiraCartaoContratoEDIBOL
    End Function
    
		''' <summary>
		''' Connection-neutral twin of Obter, with the same argument check and the same Nothing
		''' result when no row is found.
		''' </summary>
		Friend Function _obter(ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As BandeiraCartaoContratoEDIBO
		
		If CdAdministradoraCartaoEDI = 0 And CdBandeiraCartao = 0 And CdPessoaUsuaria = 0 Then
            Throw New System.Exception("Erro na consulta da BandeiraCartaoContratoEDI, não foi informado o código para pesquisa")
        End If
		
			Dim DAO As IBandeiraCartaoContratoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoContratoEDIDAL
			
		Dim dr As Common.DbDataReader = Nothing
			Dim BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = DAO._obter(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartao, CdBandeiraCartaoEDI, CdPessoaUsuaria)

			If dr.Read() Then
				BandeiraCartaoContratoEDIBO = New BandeiraCartaoContratoEDIBO(BDados)
				With BandeiraCartaoContratoEDIBO
					If Not dr.Item("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then
						.CdAdministradoraCartaoEDI = CInt(dr.Item("Cd_AdministradoraCartaoEDI"))
					Else
						.CdAdministradoraCartaoEDI = 0
					End If
					
					If Not dr.Item("Cd_BandeiraCartao") Is DBNull.Value Then
						.CdBandeiraCartao = CInt(dr.Item("Cd_BandeiraCartao"))
					Else
						.CdBandeiraCartao = 0
					End If
					
					If Not dr.Item("Cd_BandeiraCartaoEDI") Is DBNull.Value Then
						.CdBandeiraCartaoEDI = CInt(dr.Item("Cd_BandeiraCartaoEDI"))
					Else
						.CdBandeiraCartaoEDI = 0
					End If
					
					If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
						.CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
					Else
						.CdPessoaUsuaria = 0
					End If
					
					If Not dr.Item("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = CInt(dr.Item("No_CheckSum"))
					Else
						.NoCheckSum = 0
					End If
				End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
        
            If Not dr Is Nothing Then dr.Close()

        End Try
        Return BandeiraCartaoContratoEDIBO
		
	End Function
    
				''' <summary>
				''' Only items whose FoiAtualizado is True are written. The rest are skipped without
				''' touching the database.
				''' </summary>
				Public Sub Salvar(ByRef BandeiraCartaoContratoEDIBO As List(Of BandeiraCartaoContratoEDIBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closed after the check so the next open happens inside the scope below, where the
            ' connection can take part in the new transaction.
            BDados.FecharConexao()
			
			' RequiresNew starts a transaction independent of any ambient transaction the caller
			' already has.
			Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
				
				BDados.AbrirConexao()
            
            For Each item As BandeiraCartaoContratoEDIBO In BandeiraCartaoContratoEDIBO
                If item.FoiAtualizado Then
	                item.DefinirBDados(BDados)
                    item._salvar()
                End If
            Next
		
		' Reached only if every _salvar returned. If one throws, the scope is disposed without
		' Complete and the whole batch rolls back.
		scope.Complete()
				
			End Using
			
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection opened
            ' inside it.
            BDados.FecharConexao()
        End Try

    End Sub
		    ''' <summary>
		    ''' Single-item form of the batch Salvar. It saves the BO regardless of FoiAtualizado.
		    ''' </summary>
		    Public Sub Salvar(ByRef BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO)
	   	
		   Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
					
            BDados.FecharConexao()
			Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
                BandeiraCartaoContratoEDIBO.DefinirBDados(BDados)
                BandeiraCartaoContratoEDIBO._salvar()
			scope.Complete()
			End Using
				
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
		
	End Sub
	
			''' <summary>
			''' The Finally block runs after the Return value is built, so the connection is already
			''' closed by the time the caller receives the new BO bound to BDados.
			''' </summary>
			Public Function Novo() As BandeiraCartaoContratoEDIBO
		
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
					
            Return New BandeiraCartaoContratoEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
		
	End Function
	
		''' <summary>
		''' Returns whatever the BO's _incluir returns. Unlike Salvar and Excluir, no
		''' TransactionScope is created here.
		''' </summary>
		Public Function Incluir(ByRef BandeiraCartaoContratoEDI As BandeiraCartaoContratoEDIBO) As Integer
	   	
		   Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
					
                BandeiraCartaoContratoEDI.DefinirBDados(BDados)
                Return BandeiraCartaoContratoEDI._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
		
	End Function
	
		''' <summary>
		''' Same shape as Incluir, also without a TransactionScope, delegating to the BO's _alterar.
		''' </summary>
		Public Sub Alterar(ByRef BandeiraCartaoContratoEDI As BandeiraCartaoContratoEDIBO)
	   	
		   Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
					
                BandeiraCartaoContratoEDI.DefinirBDados(BDados)
                BandeiraCartaoContratoEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
		
	End Sub
	
    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction, so a failure on any item undoes the earlier deletes. An empty list still opens
    ''' and completes an empty scope.
    ''' </summary>
    Public Sub Excluir(ByRef BandeiraCartaoContratoEDIBO As List(Of BandeiraCartaoContratoEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
			
			Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
				
				BDados.AbrirConexao()
			
            For Each item As BandeiraCartaoContratoEDIBO In BandeiraCartaoContratoEDIBO
                item.DefinirBDados(BDados)
                item._excluir()
            Next
		' Only reached after all _excluir calls returned; otherwise disposal rolls the transaction
		' back.
		scope.Complete()
			End Using
				
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    
		''' <summary>
		''' Single-item delete, run in its own RequiresNew transaction after the same
		''' close-then-reopen step as the batch form.
		''' </summary>
		Public Sub Excluir(ByRef BandeiraCartaoContratoEDIBO As BandeiraCartaoContratoEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
			Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
                BandeiraCartaoContratoEDIBO.DefinirBDados(BDados)
                BandeiraCartaoContratoEDIBO._excluir()
			scope.Complete()
			End Using
				
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    
			''' <summary>
			''' Loads the user through Contexto._obterUsuario before looking at the name, so
			''' failures there surface first. The five names Consultar, Incluir, Alterar, Excluir
			''' and Imprimir yield True. Any other name throws instead of returning False; for
			''' example, "Exportar" produces a message ending in ": Exportar procure o suporte
			''' técnico".
			''' </summary>
			Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		
				Dim retorno As Boolean = False
		
					Dim UsBO As UsuarioBO
					UsBO = Contexto._obterUsuario(usuarioVO, BDados)
					
        		Select Case dsMetodo
            		
            		Case "Consultar"
            			retorno = True
            		Case "Incluir"
            			retorno = True
            		Case "Alterar"
            			retorno = True
            		Case "Excluir"
            			retorno = True
					Case "Imprimir"
            			retorno = True
            		Case Else
            			dsMetodo = dsMetodo & " procure o suporte técnico"
        			Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo))
        		End Select

			Return retorno
		
		End Function
		
 End Class
