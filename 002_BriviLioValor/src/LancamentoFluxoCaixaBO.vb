''' <summary>
''' Business object for one cash-flow entry, keyed by CdLancamentoFluxoCaixa together with
''' CdPessoaUsuaria. Each persistence call creates its DAL through FabricaDeDados and passes BDados
''' to it.
''' </summary>
Public Class LancamentoFluxoCaixaBO
    
    Private _conexao                        As System.Data.Common.DbConnection
    
    Private _cdContaGerencial               As Integer
    
    Private _cdLancamentoFluxoCaixa         As Integer
    
    Private _cdPessoaUsuaria                As Integer
    
    Private _cdTipoLancamentoFluxoCaixa     As Integer
    
    Private _dtLancamentoFluxoCaixa         As Date
    
    Private _icSincronizado                 As Boolean
    
    Private _noLancamentoCaixaGeral         As Integer
    
    Private _noLanCcBancaria                As Integer
    
    Private _noOrigemLancamentoFluxoCaixa   As Integer
    
    Private _vlLancamentoFluxoCaixa         As Decimal
        
    Private _noCheckSum                     As Integer
        
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        
    Private _icSincronizando As Boolean
        
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Nothing for a Boolean is False, so a new object starts as unchanged.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    
    ''' <summary>
    ''' Codigo da conta gerencial
	'''Campo obrigatório: ( )
	''' Tipo/tamanho:
    ''' Numerico(10,0)
	''' Observações: Conta Gerencial
    ''' </summary>
    Public Property CdContaGerencial() As Integer
        Get
            Return _cdContaGerencial
        End Get
        Set(value As Integer)
            ' The flag is set only on a real change, so assigning the current value leaves
            ' FoiAtualizado as it was. The other stored-field setters follow the same rule.
            If Not _cdContaGerencial = value Then
                _cdContaGerencial = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Descrição do Campo (Apresentação)
	'''Campo obrigatório: (X)
	''' Tipo/tamanho:
    ''' Numerico(10,0)
	''' Observações: Codigo do lancamento do fluxo de caixa
	'''Campo com autoincremento: (X)
	'''Campo chave: (X)
    ''' </summary>
    Public Property CdLancamentoFluxoCaixa() As Integer
        Get
            Return _cdLancamentoFluxoCaixa
        End Get
        Set(value As Integer)
            If Not _cdLancamentoFluxoCaixa = value Then
                _cdLancamentoFluxoCaixa = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Codigo da pessoa usuaria
	'''Campo obrigatório: (X)
	''' Tipo/tamanho:
    ''' Numerico(10,0)
	''' Observações: Pessoa Usuária
	'''Campo chave: (X)
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Codigo do tipo de lancamento 1 = recebimento 2 = pagamento
	'''Campo obrigatório: (X)
	''' Tipo/tamanho:
    ''' Numerico(10,0)
	''' Observações: Tipo de Lancamento
    ''' </summary>
    Public Property CdTipoLancamentoFluxoCaixa() As Integer
        Get
            Return _cdTipoLancamentoFluxoCaixa
        End Get
        Set(value As Integer)
            If Not _cdTipoLancamentoFluxoCaixa = value Then
                _cdTipoLancamentoFluxoCaixa = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Data da ocorrência do lançamento de caixa
	'''Campo obrigatório: (X)
	''' Tipo/tamanho:
    ''' Date(8,0)
	''' Observações: Data do Lancamento de Caixa
    ''' </summary>
    Public Property DtLancamentoFluxoCaixa() As Date
        Get
            Return _dtLancamentoFluxoCaixa
        End Get
        Set(value As Date)
            If Not _dtLancamentoFluxoCaixa = value Then
                _dtLancamentoFluxoCaixa = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Indica se o registro foi sincronizado
	''' Tipo/tamanho:
    ''' Boolean(8,0)
	''' Observações: Sincronizado
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Quando cadastrado código do lançamento gerencial
	''' Tipo/tamanho:
    ''' Numerico(10,0)
	''' Observações: Lancamento de Caixa Geral
    ''' </summary>
    Public Property NoLancamentoCaixaGeral() As Integer
        Get
            Return _noLancamentoCaixaGeral
        End Get
        Set(value As Integer)
            If Not _noLancamentoCaixaGeral = value Then
                _noLancamentoCaixaGeral = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Quando cadastrado código do lançamento bancário
	''' Tipo/tamanho:
    ''' Numerico(10,0)
	''' Observações: Lancamento de Conta Corrente Bancária
    ''' </summary>
    Public Property NoLanCcBancaria() As Integer
        Get
            Return _noLanCcBancaria
        End Get
        Set(value As Integer)
            If Not _noLanCcBancaria = value Then
                _noLanCcBancaria = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Codigo da origem do lançamento de fluxo de caixa 1 = Caixa geral 2 = Conta corrente bancária
	''' Tipo/tamanho:
    ''' Numerico(10,0)
	''' Observações: Origem do Lançamento de Fluxo de Caixa
    ''' </summary>
    Public Property NoOrigemLancamentoFluxoCaixa() As Integer
        Get
            Return _noOrigemLancamentoFluxoCaixa
        End Get
        Set(value As Integer)
            If Not _noOrigemLancamentoFluxoCaixa = value Then
                _noOrigemLancamentoFluxoCaixa = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Valor do Lancamento
	'''Campo obrigatório: (X)
	''' Tipo/tamanho:
    ''' Numerico(15,2)
	''' Observações: Valor do Lançamento de Fluxo de Caixa
    ''' </summary>
    Public Property VlLancamentoFluxoCaixa() As Decimal
        Get
            Return _vlLancamentoFluxoCaixa
        End Get
        Set(value As Decimal)
            If Not _vlLancamentoFluxoCaixa = value Then
                _vlLancamentoFluxoCaixa = value
                _icFoiAtualizado  = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Unlike the stored fields, setting this does not mark the object as changed. It carries the
    ''' version read from the database for the check in _validar.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property
    ''' <summary>
    ''' Retorna ou aplica se é uma edição ou um novo registro
	'''Campo não armazenado diretamente na classe de persistência.
	''' Tipo/tamanho:
    ''' BriviLio.Valor.Comum.Enum
    ''' </summary>
   Public Property NoEdicaoObjeto() As  BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    
    ''' <summary>
    ''' Indica que esta em processo de sincronização
	'''Campo não armazenado diretamente na classe de persistência.
	''' Tipo/tamanho:
    ''' Boolean(0,0)
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    
    Public ReadOnly Property BDados() As  BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Método que atribui valores padrões para os atributos da classe
    ''' </summary>
    Public Sub Limpar()
        
        ' Fields are reset directly, bypassing the setters, so FoiAtualizado keeps its current
        ' value. NoEdicaoObjeto, IcSincronizando and the database object are not reset.
        _cdContaGerencial               = 0
        _cdLancamentoFluxoCaixa         = 0
        _cdPessoaUsuaria                = 0
        _cdTipoLancamentoFluxoCaixa     = 0
        _dtLancamentoFluxoCaixa         = Nothing
        _icSincronizado                 = False
        _noLancamentoCaixaGeral         = 0
        _noLanCcBancaria                = 0
        _noOrigemLancamentoFluxoCaixa   = 0
        _vlLancamentoFluxoCaixa         = 0
        _noCheckSum                     = 0
    End Sub

    ''' <summary>
    ''' Método que indeica se o objeto foi atualizado
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

        ''' <summary>
    ''' Método que redefine o banco de dados utilizado pelo objeto
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados que será utilizado</param>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Only later calls are affected; clones made by _clonarObjeto receive whichever database
        ' object is set at that moment.
        Me._BDados = BDados
    End Sub
    
    ''' <summary>
    ''' Metodo executado para consultar as informações do LancamentoFluxoCaixa
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts must be non-zero, since 0 is treated as not informed.
        If Me.CdLancamentoFluxoCaixa = 0 OrElse Me.CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da LancamentoFluxoCaixa, não foi informado o código para pesquisa")
        Dim DAL As ILancamentoFluxoCaixaDAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL

        Dim dr As System.Data.Common.DbDataReader = Nothing
        Try
            dr = DAL._consultar(Me.BDados, 0, Me.CdLancamentoFluxoCaixa, Me.CdPessoaUsuaria, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Only the first row is read. When no row matches, nothing is overwritten and the
            ' object keeps the values it had before the call.
            If dr.Read Then
                ' A NULL column becomes 0, False or Nothing, so a NULL and a stored zero load the
                ' same and compare equal later.
                If Not dr("Cd_ContaGerencial") Is System.DBNull.Value Then
                    Me.CdContaGerencial = dr("Cd_ContaGerencial")
                Else
                    Me.CdContaGerencial = 0
                End If
                If Not dr("Cd_LancamentoFluxoCaixa") Is System.DBNull.Value Then
                    Me.CdLancamentoFluxoCaixa = dr("Cd_LancamentoFluxoCaixa")
                Else
                    Me.CdLancamentoFluxoCaixa = 0
                End If
                If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If Not dr("Cd_TipoLancamentoFluxoCaixa") Is System.DBNull.Value Then
                    Me.CdTipoLancamentoFluxoCaixa = dr("Cd_TipoLancamentoFluxoCaixa")
                Else
                    Me.CdTipoLancamentoFluxoCaixa = 0
                End If
                If Not dr("Dt_LancamentoFluxoCaixa") Is System.DBNull.Value Then
                    Me.DtLancamentoFluxoCaixa = dr("Dt_LancamentoFluxoCaixa")
                Else
                    Me.DtLancamentoFluxoCaixa = Nothing
                End If
                If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If Not dr("No_LancamentoCaixaGeral") Is System.DBNull.Value Then
                    Me.NoLancamentoCaixaGeral = dr("No_LancamentoCaixaGeral")
                Else
                    Me.NoLancamentoCaixaGeral = 0
                End If
                If Not dr("No_LanCcBancaria") Is System.DBNull.Value Then
                    Me.NoLanCcBancaria = dr("No_LanCcBancaria")
                Else
                    Me.NoLanCcBancaria = 0
                End If
                If Not dr("No_OrigemLancamentoFluxoCaixa") Is System.DBNull.Value Then
                    Me.NoOrigemLancamentoFluxoCaixa = dr("No_OrigemLancamentoFluxoCaixa")
                Else
                    Me.NoOrigemLancamentoFluxoCaixa = 0
                End If
                If Not dr("Vl_LancamentoFluxoCaixa") Is System.DBNull.Value Then
                    Me.VlLancamentoFluxoCaixa = dr("Vl_LancamentoFluxoCaixa")
                Else
                    Me.VlLancamentoFluxoCaixa = 0
                End If
                If Not dr("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Cleared after loading because the setters above mark the object as changed. It is
            ' cleared even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex

        Finally
            ' The reader is closed on both success and failure, including when no row was read.
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Método executado para salvar as alterações executadas no LancamentoFluxoCaixa
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Incluir always inserts and Alterar always updates; any other mode asks the database
            ' whether the key pair exists.
            If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim DAL As ILancamentoFluxoCaixaDAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL()
                If DAL._existe (Me.BDados,Me.CdLancamentoFluxoCaixa,Me.CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Metodo utilizado para incluir uma LancamentoFluxoCaixa;
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL As ILancamentoFluxoCaixaDAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL()
            _validar()
            DAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Metodo utilizado para alterar alguma informação da LancamentoFluxoCaixa
    ''' </summary>
    Friend Function _alterar()
        Try
           _validar()
            Dim DAL As ILancamentoFluxoCaixaDAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL()
            ' Write only when the stored row differs from this object; if every compared field
            ' matches, the DAL update is not called. It runs after _validar, so a stale record is
            ' refused before this extra read.
            If _registroFoiAlterado()
                DAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Metodo chamado para excluir ou inativar de acordo com a forma de implementação para o registro
    ''' </summary>
    Friend Sub _excluir()
        Try
    		Dim DAL As ILancamentoFluxoCaixaDAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL()
            ' Only the two key fields are sent. No validation or version check runs before
            ' deletion.
            DAL._excluir(Me.BDados, Me.CdLancamentoFluxoCaixa,Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Função executada para consultar se o registro sofreu alteração nos dados antes de realizar
    ''' a sua atualização
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim classeAux As LancamentoFluxoCaixaBO = _clonarObjeto()
        ' Reloading the copy overwrites its fields with the stored row. If no row exists, the copy
        ' keeps the values copied from this object, compares equal, and this function returns
        ' False.
        classeAux._consultar()
        Return Not _objetoEIgual(classeAux)
    End Function
    ''' <summary>
    ''' Função executada para gerar um clone do BO com os dados atuais do mesmo, para
    ''' a verificação de dados alterados
    ''' </summary>
    Friend Function _clonarObjeto() As LancamentoFluxoCaixaBO
        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied; only the keys and the ten
        ' stored fields matter for the reload and comparison.
        Dim cLancamentoFluxoCaixa As New LancamentoFluxoCaixaBO(Me.BDados)
        With cLancamentoFluxoCaixa
            .CdContaGerencial 	= 		Me.CdContaGerencial
            .CdLancamentoFluxoCaixa 	= 		Me.CdLancamentoFluxoCaixa
            .CdPessoaUsuaria 	= 		Me.CdPessoaUsuaria
            .CdTipoLancamentoFluxoCaixa 	= 		Me.CdTipoLancamentoFluxoCaixa
            .DtLancamentoFluxoCaixa 	= 		Me.DtLancamentoFluxoCaixa
            .IcSincronizado 	= 		Me.IcSincronizado
            .NoLancamentoCaixaGeral 	= 		Me.NoLancamentoCaixaGeral
            .NoLanCcBancaria 	= 		Me.NoLanCcBancaria
            .NoOrigemLancamentoFluxoCaixa 	= 		Me.NoOrigemLancamentoFluxoCaixa
            .VlLancamentoFluxoCaixa 	= 		Me.VlLancamentoFluxoCaixa
        End With
        Return cLancamentoFluxoCaixa
    End Function

    ''' <summary>
    ''' Função que testa se o objeto LancamentoFluxoCaixa passado por parâmetro é igual ao objeto
    ''' atual
    ''' </summary>
    ''' <param name="LancamentoFluxoCaixaBO">Objeto que será testado se possui as mesmas informações
    ''' do objeto atual</param>
    ''' <returns>Retorna True, caso seja igual ao objeto atual.
    ''' Retorna False, caso não seja igual ao objeto atual.</returns>
    Friend Function _objetoEIgual(ByVal LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO) As Boolean
        ' NoCheckSum is left out, so rows that differ only in checksum count as equal. Returns
        ' False at the first differing field.
        With LancamentoFluxoCaixaBO
            If Not .CdContaGerencial = CdContaGerencial Then Return False
            If Not .CdLancamentoFluxoCaixa = CdLancamentoFluxoCaixa Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .CdTipoLancamentoFluxoCaixa = CdTipoLancamentoFluxoCaixa Then Return False
            If Not .DtLancamentoFluxoCaixa = DtLancamentoFluxoCaixa Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral Then Return False
            If Not .NoLanCcBancaria = NoLanCcBancaria Then Return False
            If Not .NoOrigemLancamentoFluxoCaixa = NoOrigemLancamentoFluxoCaixa Then Return False
            If Not .VlLancamentoFluxoCaixa = VlLancamentoFluxoCaixa Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Função que consulta o proximo identificador disponivel na tabela LancamentoFluxoCaixa
    ''' </summary>
    ''' <param name="dal">Objeto DAL que será utilizado para a consulta do identificador</param>
    ''' <returns>Retorna o proximo identificador disponivel.</returns>
	Private Function _consultarIdentificadorLancamentoFluxoCaixa(ByRef dal As ILancamentoFluxoCaixaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Função que consulta se há erros de validação no objeto atual
    ''' </summary>
    Private Sub _validar()
        Dim DAL As ILancamentoFluxoCaixaDAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL()
        Dim ListaDeErros As New List(Of Valor.ExceptionValidacaoVO)
        Dim camposDesatualizados As Boolean = False
        ' While synchronising, validation is skipped entirely, including the version check.
        If Me.IcSincronizando = True Then Exit Sub
		
		' The version check runs only in Alterar mode. When _salvar falls back to the existence
		' check because the mode is neither Incluir nor Alterar, an update reached that way goes
		' ahead without this check.
		If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
			'versionamento no banco de dados
			Dim checkSumAtual As Integer = DAL._obterNoCheckSum(Me.BDados, Me.CdLancamentoFluxoCaixa,Me.CdPessoaUsuaria)
			' NoCheckSum holds the value loaded by _consultar or set by the caller. If the
			' database now returns a different one, for example 7 when read and 8 now, the record
			' was saved since it was read and the update is refused. A NULL checksum loads as 0.
			If checkSumAtual <> Me.NoCheckSum Then
				ListaDeErros.Add(New Valor.ExceptionValidacaoVO("CdLancamentoFluxoCaixa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				camposDesatualizados = True
			End If
		End If
        ' Errors are gathered in a list passed with the exception; only the version check adds to
        ' it.
        If camposDesatualizados Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdLancamentoFluxoCaixa.ToString), , ListaDeErros)
        End If
    End Sub
End Class
