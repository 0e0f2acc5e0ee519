' Holds one row identified by four codes (CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria,
' CdProduto) with QtUnidade and IcSincronizado as its data, and moves it to and from the database
' through a DAL from FabricaDeDados, always passing the shared BancoDeDados. _consultar fills the
' object from the stored row and captures NoCheckSum. _salvar picks _incluir or _alterar from
' NoEdicaoObjeto, or asks the DAL whether the key exists when NoEdicaoObjeto is neither value.
' Both write paths run _validar first, which for Alteracao compares the captured NoCheckSum with
' the stored one. _alterar then writes only when a fresh read of the row differs from the object.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ProdutoPermitidoCentroDeCustoClienteBO

    Private _conexao As System.Data.Common.DbConnection
    Private _cdCentroDeCustoCliente As Int32
    Private _cdCliente As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdProduto As Int32
    Private _icSincronizado As Boolean
    Private _qtUnidade As Decimal
    Private _noCheckSum As Int32 
    Private _noEdicaoObjeto As Enumerador.TipoEdicao 
    Private _icSincronizando As Boolean 
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by any data property setter when the new value differs, and cleared only at the end of
    ''' _consultar; the NoCheckSum, NoEdicaoObjeto and IcSincronizando setters never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Friend, so objects are built only inside this assembly; every DAL call of this object
    ''' receives the BancoDeDados given here, until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        MyBase.New()
        _BDados = BDados
    End Sub

    '''<summary>
    '''Um valor que representa um centro de custo programa gerencial
    '''</summary>
    Public Property CdCentroDeCustoCliente As Int32
        Get
            Return _cdCentroDeCustoCliente
        End Get
        Set(ByVal Value As Int32)
            ' Assigning the value already held leaves the change flag alone, so writing 10 over 10
            ' does not mark the object as updated; the other data setters follow the same rule.
            If _cdCentroDeCustoCliente <> Value Then
                _cdCentroDeCustoCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<summary>
    '''Um valor que representa a cliente
    '''</summary>
    Public Property CdCliente As Int32
        Get
            Return _cdCliente
        End Get
        Set(ByVal Value As Int32)
            If _cdCliente <> Value Then
                _cdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<summary>
    '''Um valor que representa um identificador de um item de um objeto
    '''</summary>
    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Int32)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<summary>
    '''Um valor que representa um código de produto
    '''</summary>
    Public Property CdProduto As Int32
        Get
            Return _cdProduto
        End Get
        Set(ByVal Value As Int32)
            If _cdProduto <> Value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<summary>
    '''Um valor que representa indicador de coluna sincronizado
    '''</summary>
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<summary>
    '''Um valor que representa a quantidade de unidades
    '''</summary>
    Public Property QtUnidade As Decimal
        Get
            Return _qtUnidade
        End Get
        Set(ByVal Value As Decimal)
            If _qtUnidade <> Value Then
                _qtUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

     ''' <summary>
     ''' Checksum of the stored row as last read by _consultar; _validar compares it with the
     ''' database before an Alteracao, and the change comparison ignores it.
     ''' </summary>
     Public Property NoCheckSum As Int32 
        Get
            Return _noCheckSum 
        End Get
        Set(ByVal value As Int32 )
            _noCheckSum = value 
        End Set
    End Property

     ''' <summary>
     ''' Chooses the save path in _salvar, and only Alteracao makes _validar run the checksum check.
     ''' </summary>
     Public Property NoEdicaoObjeto As Enumerador.TipoEdicao 
        Get
            Return _noEdicaoObjeto 
        End Get
        Set(ByVal value As Enumerador.TipoEdicao )
            _noEdicaoObjeto = value 
        End Set
    End Property

     ''' <summary>
     ''' When True, _validar returns at once, so neither write path checks the checksum.
     ''' </summary>
     Public Property IcSincronizando As Boolean 
        Get
            Return _icSincronizando 
        End Get
        Set(ByVal value As Boolean )
            _icSincronizando = value 
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados 
        Get
            Return _BDados 
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly, so the change flag keeps its value, and NoEdicaoObjeto,
    ''' IcSincronizando and BDados are kept; Nothing here means 0 for the codes and QtUnidade and
    ''' False for IcSincronizado.
    ''' </summary>
    Public Sub Limpar()
        _cdCentroDeCustoCliente = Nothing 
        _cdCliente = Nothing 
        _cdPessoaUsuaria = Nothing 
        _cdProduto = Nothing 
        _icSincronizado = Nothing 
        _qtUnidade = Nothing 
        _noCheckSum = Nothing 
    End Sub

    ''' <summary>
    ''' True when any data property got a new value since construction or the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' For Int32, comparing with Nothing compares with 0, so any key code of 0 aborts the read;
        ' for example CdProduto = 0 throws before the DAL is reached.
        If CdCentroDeCustoCliente = Nothing OrElse _
           CdCliente = Nothing OrElse _
           CdPessoaUsuaria = Nothing OrElse _
           CdProduto = Nothing Then

           Throw New System.Exception("Erro na consulta da ProdutoPermitidoCentroDeCustoCliente, não foi informado o código para pesquisa")
        End If

        Dim dalProdutoPermitidoCentroDeCustoCliente As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Try
            ' The DAL is given the four key codes and returns an open reader, of which only the
            ' first row is used.
            dr = dalProdutoPermitidoCentroDeCustoCliente._consultar(BDados,CdCentroDeCustoCliente ,CdCliente ,CdPessoaUsuaria ,CdProduto ) 

            ' When no row matches, the object keeps its current values, yet the change flag below
            ' is still cleared.
            If dr.Read
                ' A DBNull column maps to the type default: 0 for the codes, QtUnidade and
                ' NoCheckSum, and False for IcSincronizado.
                If dr.Item("Cd_CentroDeCustoCliente") IsNot DBNull.Value Then
                        CdCentroDeCustoCliente = dr.Item("Cd_CentroDeCustoCliente")
                Else 
                        CdCentroDeCustoCliente = Nothing 
                End If
                If dr.Item("Cd_Cliente") IsNot DBNull.Value Then
                        CdCliente = dr.Item("Cd_Cliente")
                Else 
                        CdCliente = Nothing 
                End If
                If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                Else 
                        CdPessoaUsuaria = Nothing 
                End If
                If dr.Item("Cd_Produto") IsNot DBNull.Value Then
                        CdProduto = dr.Item("Cd_Produto")
                Else 
                        CdProduto = Nothing 
                End If
                If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        IcSincronizado = dr.Item("Ic_Sincronizado")
                Else 
                        IcSincronizado = Nothing 
                End If
                If dr.Item("Qt_Unidade") IsNot DBNull.Value Then
                        QtUnidade = dr.Item("Qt_Unidade")
                Else 
                        QtUnidade = Nothing 
                End If
                If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        NoCheckSum = dr.Item("No_CheckSum")
                Else 
                        NoCheckSum = Nothing 
                End If
            End If
            ' The assignments above go through the setters and may raise the flag; clearing it
            ' here makes the loaded state the baseline.
            _icFoiAtualizado = False 
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeds or throws.
            If dr IsNot Nothing Then dr.Close()
        End Try
    
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir() 

            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                _alterar() 
            
            Else
                ' Any other NoEdicaoObjeto value lets the key's existence in the database decide;
                ' on this path _validar skips the checksum test, since that test runs only for
                ' Alteracao.
                Dim dalProdutoPermitidoCentroDeCustoCliente As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL()

                If dalProdutoPermitidoCentroDeCustoCliente._existe(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto ) Then
                    _alterar
                Else
                    _incluir()
                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32 
        Try
            Dim dalProdutoPermitidoCentroDeCustoCliente As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL()

            ' Validation comes before the DAL call, so a failing check throws and nothing is
            ' inserted; the DAL receives the whole object.
            _validar()
                
            dalProdutoPermitidoCentroDeCustoCliente._incluir(BDados,Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' The checksum check runs before the change comparison, so an out-of-date object fails
            ' even when none of its values differ.
            _validar()

            Dim dalProdutoPermitidoCentroDeCustoCliente As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL()

            ' Skips the DAL update when the stored row already holds the same values.
            If _registroFoiAlterado() Then
       dalProdutoPermitidoCentroDeCustoCliente._alterar(BDados,Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dalProdutoPermitidoCentroDeCustoCliente As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL()

            dalProdutoPermitidoCentroDeCustoCliente._excluir(BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto )
            
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key and data fields but not NoCheckSum, and re-reading it by the
        ' same key replaces them with the stored values while this object stays untouched; if the
        ' row is missing, the clone keeps the copied values and the result is False.
        Dim ProdutoPermitidoCentroDeCustoClienteBOAntigo As ProdutoPermitidoCentroDeCustoClienteBO = _clonarObjeto()
        ProdutoPermitidoCentroDeCustoClienteBOAntigo._consultar()

        ' Example: QtUnidade 5 here against 3 stored makes the comparison fail, so this returns
        ' True.
        Return Not _objetoEIgual(ProdutoPermitidoCentroDeCustoClienteBOAntigo)
    End Function

    Friend Function _clonarObjeto() As ProdutoPermitidoCentroDeCustoClienteBO
        ' The clone shares this object's BancoDeDados, while its NoEdicaoObjeto, IcSincronizando
        ' and NoCheckSum stay at their defaults.
        Dim ProdutoPermitidoCentroDeCustoClienteBONovo As ProdutoPermitidoCentroDeCustoClienteBO = New ProdutoPermitidoCentroDeCustoClienteBO(BDados)
        With ProdutoPermitidoCentroDeCustoClienteBONovo
            .CdCentroDeCustoCliente  = CdCentroDeCustoCliente 
            .CdCliente  = CdCliente 
            .CdPessoaUsuaria  = CdPessoaUsuaria 
            .CdProduto  = CdProduto 
            .IcSincronizado  = IcSincronizado 
            .QtUnidade  = QtUnidade 
        End With

        Return ProdutoPermitidoCentroDeCustoClienteBONovo
    End Function

    Friend Function _objetoEIgual(ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO) As Boolean
        With ProdutoPermitidoCentroDeCustoClienteBO
            ' Compares the four key codes, IcSincronizado and QtUnidade, stopping at the first
            ' difference; NoCheckSum and the edit settings are not compared.
            If .CdCentroDeCustoCliente <> CdCentroDeCustoCliente  Then Return False 
            If .CdCliente <> CdCliente  Then Return False 
            If .CdPessoaUsuaria <> CdPessoaUsuaria  Then Return False 
            If .CdProduto <> CdProduto  Then Return False 
            If .IcSincronizado <> IcSincronizado  Then Return False 
            If .QtUnidade <> QtUnidade  Then Return False 
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorProdutoPermitidoCentroDeCustoCliente(ByRef dal As IProdutoPermitidoCentroDeCustoClienteDAL) As Int32
        ' Passes only BancoDeDados to the DAL and returns its Int32 result unchanged.
        Return dal._consultarIdentificador(BDados )
    End Function


    Private Sub _validar()

        Dim dal As IProdutoPermitidoCentroDeCustoClienteDAL = FabricaDeDados.FabricarProdutoPermitidoCentroDeCustoClienteDAL()

	    'Verifica se o objeto é valido para ser incluido no banco
        Dim exceptionCollection As New List(Of ExceptionValidacaoVO)
        Dim temErro As Boolean = False

        ' Sync mode skips every check below.
        If IcSincronizando = True Then Exit Sub 

        Dim srCheckSumCampoCdProdutoPermitidoCentroDeCustoCliente As Int32 
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' The stored checksum is read by the four key codes and must equal the one captured by
            ' the last _consultar; for example, loaded 7 against a stored 8 written since then
            ' adds an error.
            srCheckSumCampoCdProdutoPermitidoCentroDeCustoCliente = dal._obterNoCheckSum(BDados, CdCentroDeCustoCliente , CdCliente , CdPessoaUsuaria , CdProduto )
            If srCheckSumCampoCdProdutoPermitidoCentroDeCustoCliente <> NoCheckSum Then 
                exceptionCollection.Add(New ExceptionValidacaoVO("CdProdutoPermitidoCentroDeCustoCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If 
        End If

        ' Errors are gathered first and thrown together; the message names only
        ' CdCentroDeCustoCliente, and the detail travels in the list of ExceptionValidacaoVO.
        If temErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdCentroDeCustoCliente.ToString()), Nothing, exceptionCollection)
        End If

    End Sub

End Class
