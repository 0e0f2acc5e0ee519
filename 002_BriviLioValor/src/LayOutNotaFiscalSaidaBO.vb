Imports BriviLio.Valor.Comum
Imports System.ComponentModel
Imports System.Data.Common

''' <summary>
''' Business object for one user's printed sales-invoice layout. Its only key is CdPessoaUsuaria.
''' Every load, save and delete goes through the DAL that FabricaDeDados builds, using the
''' connection held in BDados.
''' </summary>
Public Class LayOutNotaFiscalSaidaBO

#Region "Construtor(res)"
    
    ''' <summary>
    ''' The connection reference is stored as given. Later database calls from this object use it,
    ''' and so do copies made by _clonarObjeto, until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Atributos"

    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noLocalNFCanhoto As Integer
    Private _qtComprimentoPapel As Integer
    Private _qtDistanciaDoTopoLinhaObservacao As Integer
    Private _qtDistanciaDoTopoPrimeiroItem As Integer
    Private _qtDistanciaDoTopoUltimoItem As Integer
    Private _qtLarguraPapel As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer
#End Region

#Region "Propriedades"
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(Value As Integer)
            ' The object is marked as changed only when the new value differs, so assigning the
            ' same value leaves FoiAtualizado False. The other layout properties follow the same
            ' rule.
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoLocalNFCanhoto() As Integer
        Get
            Return _noLocalNFCanhoto
        End Get
        Set(Value As Integer)
            If _noLocalNFCanhoto <> Value Then
                _noLocalNFCanhoto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtComprimentoPapel() As Integer
        Get
            Return _qtComprimentoPapel
        End Get
        Set(Value As Integer)
            If _qtComprimentoPapel <> Value Then
                _qtComprimentoPapel = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtDistanciaDoTopoLinhaObservacao() As Integer
        Get
            Return _qtDistanciaDoTopoLinhaObservacao
        End Get
        Set(Value As Integer)
            If _qtDistanciaDoTopoLinhaObservacao <> Value Then
                _qtDistanciaDoTopoLinhaObservacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtDistanciaDoTopoPrimeiroItem() As Integer
        Get
            Return _qtDistanciaDoTopoPrimeiroItem
        End Get
        Set(Value As Integer)
            If _qtDistanciaDoTopoPrimeiroItem <> Value Then
                _qtDistanciaDoTopoPrimeiroItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtDistanciaDoTopoUltimoItem() As Integer
        Get
            Return _qtDistanciaDoTopoUltimoItem
        End Get
        Set(Value As Integer)
            If _qtDistanciaDoTopoUltimoItem <> Value Then
                _qtDistanciaDoTopoUltimoItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtLarguraPapel() As Integer
        Get
            Return _qtLarguraPapel
        End Get
        Set(Value As Integer)
            If _qtLarguraPapel <> Value Then
                _qtLarguraPapel = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the layout fields, setting the checksum never marks the object as changed. It holds
    ''' the value read with the row, which _validar compares with the stored one.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(Value As Integer)
            _noCheckSum = Value
        End Set
    End Property
    ''' <summary>
    ''' Indica o tipo de edição do objeto de domínio.
    ''' </summary>
    ''' <value>A forma de edição do objeto. Consultar <see cref="Comum.Enumerador.TipoEdicao">Valor.Comum.Enumerador.TipoEdicao</see> para informações dos tipos de edição existentes.</value>
    ''' <returns>Retorna um <see cref="Comum.Enumerador.TipoEdicao">Valor.Comum.Enumerador.TipoEdicao</see>representando a forma definida para edição do objeto.</returns>
    ''' <remarks>Esta informação é setada automaticamente nos objetos do domínio, contudo a mesma também pode ser sobreposta para forçar a forma pretendida de edição do objeto.</remarks>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
    ''' <summary>
    ''' Indica que o objeto está sendo sincronizado por uma sincronia de dados
    ''' </summary>
    ''' <value>1 se o objeto estiver sendo sincronizado e 0 se não estiver sincronizando.</value>
    ''' <returns>Retorna o um <see cref="Boolean">Boolean</see>representando o estado de sincronia do objeto.</returns>
    ''' <remarks>Quando um objeto está em processo de sincronia este pode conter inconsistências que podem ser desconsideradas. Durante a sincronia algumas validações e regras do banco de dados podem ser ignoradas.</remarks>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Limpa os dados do objeto na memória.
    ''' </summary>
    ''' <remarks>Este método desfaz alterações feitas no objeto que ainda não foram salvas. Não é possível recuperar os dados após utilizar este método.</remarks>
    Public Sub Limpar()
        ' Fields are cleared directly, bypassing the setters. The changed flag, NoEdicaoObjeto,
        ' IcSincronizando and BDados therefore keep their values. Nothing on an Integer or Boolean
        ' gives 0 or False.
        _cdPessoaUsuaria = Nothing 
        _icSincronizado = Nothing 
        _noLocalNFCanhoto = Nothing 
        _qtComprimentoPapel = Nothing 
        _qtDistanciaDoTopoLinhaObservacao = Nothing 
        _qtDistanciaDoTopoPrimeiroItem = Nothing 
        _qtDistanciaDoTopoUltimoItem = Nothing 
        _qtLarguraPapel = Nothing 
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Indica se algum dado do objeto foi alterado.
    ''' </summary>
    ''' <returns>Retorna um <see cref="Boolean">Valor.Boolean</see>True se algum valor da instância foi alterado e False se nada foi alterado.</returns>
    Public Function FoiAtualizado() As Boolean
        ' Becomes True once any layout setter receives a different value. _consultar sets it back
        ' to False after loading.
        Return (_icFoiAtualizado)
    End Function
    ''' <summary>
    ''' Moves the object to another connection. Copies made afterwards by _clonarObjeto take this
    ''' one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friends"
    ''' <summary>
    ''' Consulta no banco de dados com os dados informados no objeto instanciado.
    ''' </summary>
    ''' <remarks>Ao chamar o método Consultar, o objeto terá seus atributos preenchidos automaticamente com os dados que estão registrados no banco de dados.</remarks>
     Friend Sub _consultar()
        ' Comparing an Integer with Nothing tests for 0. A key of 0 therefore counts as not
        ' informed, and the lookup stops before any database call.
        If CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da LayOutNotaFiscalSaida, não foi informado o código para pesquisa")
        Dim layOutNotaFiscalSaidaDAL As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL
        Dim drConsultar As DbDataReader = Nothing
        Try
            drConsultar = layOutNotaFiscalSaidaDAL._consultar(BDados, CdPessoaUsuaria)
            ' When no row matches, every field keeps its previous value. The changed flag is still
            ' cleared below. A NULL column becomes 0 or False.
            If drConsultar.Read Then
                    If Not drConsultar("Cd_PessoaUsuaria") Is DBNull.Value Then 
                        CdPessoaUsuaria = CType(drConsultar("Cd_PessoaUsuaria"), Integer)
                    Else
                        CdPessoaUsuaria = Nothing
	                End If 
                    If Not drConsultar("Ic_Sincronizado") Is DBNull.Value Then 
                        IcSincronizado = CType(drConsultar("Ic_Sincronizado"), Boolean)
                    Else
                        IcSincronizado = Nothing
	                End If 
                    If Not drConsultar("No_LocalNFCanhoto") Is DBNull.Value Then 
                        NoLocalNFCanhoto = CType(drConsultar("No_LocalNFCanhoto"), Integer)
                    Else
                        NoLocalNFCanhoto = Nothing
	                End If 
                    If Not drConsultar("Qt_ComprimentoPapel") Is DBNull.Value Then 
                        QtComprimentoPapel = CType(drConsultar("Qt_ComprimentoPapel"), Integer)
                    Else
                        QtComprimentoPapel = Nothing
	                End If 
                    If Not drConsultar("Qt_DistanciaDoTopoLinhaObservacao") Is DBNull.Value Then 
                        QtDistanciaDoTopoLinhaObservacao = CType(drConsultar("Qt_DistanciaDoTopoLinhaObservacao"), Integer)
                    Else
                        QtDistanciaDoTopoLinhaObservacao = Nothing
	                End If 
                    If Not drConsultar("Qt_DistanciaDoTopoPrimeiroItem") Is DBNull.Value Then 
                        QtDistanciaDoTopoPrimeiroItem = CType(drConsultar("Qt_DistanciaDoTopoPrimeiroItem"), Integer)
                    Else
                        QtDistanciaDoTopoPrimeiroItem = Nothing
	                End If 
                    If Not drConsultar("Qt_DistanciaDoTopoUltimoItem") Is DBNull.Value Then 
                        QtDistanciaDoTopoUltimoItem = CType(drConsultar("Qt_DistanciaDoTopoUltimoItem"), Integer)
                    Else
                        QtDistanciaDoTopoUltimoItem = Nothing
	                End If 
                    If Not drConsultar("Qt_LarguraPapel") Is DBNull.Value Then 
                        QtLarguraPapel = CType(drConsultar("Qt_LarguraPapel"), Integer)
                    Else
                        QtLarguraPapel = Nothing
	                End If 
                    If Not drConsultar("No_CheckSum") Is DBNull.Value Then 
                        NoCheckSum = CType(drConsultar("No_CheckSum"), Integer)
                    Else
                        NoCheckSum = Nothing
	                End If 
	        End If 
            ' This runs after all assignments because each setter above may have raised the flag.
            ' A load always leaves the object unchanged, even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when a conversion throws, so it never
            ' stays open on the shared connection.
            If Not drConsultar Is Nothing Then drConsultar.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Salva o registro no banco de dados.
    ''' </summary>
    ''' <remarks>Se o ID no objeto já existir no banco de dados, o registro será atualizado com as alterações. Caso contrário, um novo registro será incluído no banco.</remarks>
     Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar is obeyed without asking the database. Any other edit
            ' mode checks whether a row with this key exists, then updates it or inserts a new
            ' one.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' On this path _alterar runs while the mode is not Alterar, so _validar skips the
                ' checksum comparison.
                If FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL._existe(BDados, CdPessoaUsuaria ) Then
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
    ''' Inclui este registro no banco de dados.
    ''' </summary>
     Friend Function _incluir() As Integer
        Try
            Dim layOutNotaFiscalSaidaDAL As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL
            ' Validation runs before the insert, so a missing key stops it before the DAL is
            ' called. It is skipped entirely while IcSincronizando is True.
            _validar()
            layOutNotaFiscalSaidaDAL._incluir(BDados, Me)
    	Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Altera este registro no banco de dados.
    ''' </summary>
    ''' <remarks>Este método altera os dados no banco de dados com base nas informações do objeto. Se algum campo for nulo(Nothing/null) e este não permitir nulos, uma exceção será lançada.</remarks>
     Friend Function _alterar()
        Try
            ' Validation comes first. In Alterar mode it refuses the update when the stored
            ' checksum differs from the loaded one, so a row saved elsewhere is not overwritten.
            _validar()
            Dim layOutNotaFiscalSaidaDAL As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL
            ' The update is sent only when the stored row differs in some compared field. An
            ' unchanged object causes no write.
            If _registroFoiAlterado()  Then 
                layOutNotaFiscalSaidaDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Exclui este registro do banco de dados.
    ''' </summary>
    ''' <remarks>Este método exclui o registro, com base no ID, do banco de dados. Caso a classe represente a junção de N:N, apenas as chaves serão excluídas. Este processo é irreversível.</remarks>
     Friend Sub _excluir()
        Try
            Dim layOutNotaFiscalSaidaDAL As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL
            ' Deletion does not call _validar. Neither the key check nor the checksum comparison
            ' applies, and the row is removed by CdPessoaUsuaria alone.
            layOutNotaFiscalSaidaDAL._excluir(BDados, CdPessoaUsuaria )
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored row into a copy and compares the copy with this object. If no row exists,
    ''' the copy keeps the copied values, so the result is False and nothing is written. A key of 0
    ''' makes the copy's _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objUltimaAlteracao As LayOutNotaFiscalSaidaBO = _clonarObjeto()
        objUltimaAlteracao._consultar()
        Return Not _objetoEIgual(objUltimaAlteracao)
    End Function
    
    ''' <summary>
    ''' Copies the key and the compared fields only. NoCheckSum, NoEdicaoObjeto and IcSincronizando
    ''' stay at their defaults. The copy is only loaded and compared.
    ''' </summary>
    Friend Function _clonarObjeto() As LayOutNotaFiscalSaidaBO
        Dim novoobj As LayOutNotaFiscalSaidaBO = New LayOutNotaFiscalSaidaBO(BDados)
        With novoobj
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .NoLocalNFCanhoto = NoLocalNFCanhoto
            .QtComprimentoPapel = QtComprimentoPapel
            .QtDistanciaDoTopoLinhaObservacao = QtDistanciaDoTopoLinhaObservacao
            .QtDistanciaDoTopoPrimeiroItem = QtDistanciaDoTopoPrimeiroItem
            .QtDistanciaDoTopoUltimoItem = QtDistanciaDoTopoUltimoItem
            .QtLarguraPapel = QtLarguraPapel

        End With
        Return novoobj
    End Function

    ''' <summary>
    ''' NoCheckSum is not compared, so a checksum difference alone never counts as a change.
    ''' </summary>
    Friend Function _objetoEIgual(LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO) As Boolean

        Dim objetoParaComparacao As LayOutNotaFiscalSaidaBO = LayOutNotaFiscalSaidaBO

        With objetoParaComparacao
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoLocalNFCanhoto <> NoLocalNFCanhoto Then Return False
            If .QtComprimentoPapel <> QtComprimentoPapel Then Return False
            If .QtDistanciaDoTopoLinhaObservacao <> QtDistanciaDoTopoLinhaObservacao Then Return False
            If .QtDistanciaDoTopoPrimeiroItem <> QtDistanciaDoTopoPrimeiroItem Then Return False
            If .QtDistanciaDoTopoUltimoItem <> QtDistanciaDoTopoUltimoItem Then Return False
            If .QtLarguraPapel <> QtLarguraPapel Then Return False

        End With
        Return True
    End Function

#End Region

#Region "Métodos Private"
    
    Private Function _consultarIdentificadorLayOutNotaFiscalSaida(ByRef dal As ILayOutNotaFiscalSaidaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Returns without any check while IcSincronizando is True. Otherwise it collects every failure
    ''' and throws them together in one ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()
        Dim layOutNotaFiscalSaidaDAL As ILayOutNotaFiscalSaidaDAL = FabricaDeDados.FabricarLayOutNotaFiscalSaidaDAL()
        Dim listaDeErros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icTemErro As Boolean = False
        Dim NoCheckSumAtualBD As Integer
        If IcSincronizando Then Return
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
	            ' Runs only for explicit Alterar mode. NoCheckSum holds the value read by
	            ' _consultar. If the row was saved since then, the stored value differs and the
	            ' update is refused.
	            NoCheckSumAtualBD = layOutNotaFiscalSaidaDAL._obterNoCheckSum(BDados, CdPessoaUsuaria )
                If NoCheckSumAtualBD <> NoCheckSum Then
                    listaDeErros.Add(new ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    icTemErro = True
                End If
        End If
        ' A key of 0 counts as missing, because an Integer compared with Nothing tests for 0.
        If CdPessoaUsuaria  = Nothing  Then 
            listaDeErros.Add(new ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icTemErro = True
        End If
        
        If icTemErro Then
            ' The message ends with the key as text. For example, a missing key yields "Erro na
            ' validação da LayOutNotaFiscalSaida 0".
            Throw New ErroValidacaoException(String.Format("Erro na validação da LayOutNotaFiscalSaida {0}", CdPessoaUsuaria.ToString), Nothing, listaDeErros)
        End If
    End Sub
#End Region

End Class
