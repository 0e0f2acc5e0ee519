' Holds one row identified by CdPessoaUsuaria, CdProduto and CdProgramaFidelidadeAdministradora
' with DsModalidadeProduto as its data, and reads and writes it through a DAL from FabricaDeDados,
' always passing the shared BancoDeDados. _consultar loads the row and its NoCheckSum. _salvar
' chooses _incluir or _alterar from NoEdicaoObjeto, or by asking the DAL whether the key exists
' when NoEdicaoObjeto is neither value. Both paths call _validar first, whose checksum comparison
' runs only for Alteracao. _alterar then updates only when a fresh read of the row differs from
' the object.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ProdutoProgramaFidelidadeAdministradoraBO

    Private _conexao As System.Data.Common.DbConnection
    Private _cdPessoaUsuaria As Int32
    Private _cdProduto As Int32
    Private _cdProgramaFidelidadeAdministradora As Int32
    Private _dsModalidadeProduto As String 
    Private _noCheckSum As Int32 
    Private _noEdicaoObjeto As Enumerador.TipoEdicao 
    Private _icSincronizando As Boolean 
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by a data setter when the value differs, and cleared only at the end of _consultar;
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando do not affect it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Friend, so only this assembly creates these objects; every DAL call uses the BancoDeDados
    ''' given here unless DefinirBDados swaps it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        MyBase.New()
        _BDados = BDados
    End Sub

    '''<summary>
    '''Sequencial usado para indicar uma pessoa usuária
    '''</summary>
    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Int32)
            ' Writing the value already held, for example 4 over 4, leaves the change flag as it
            ' was; the other code setters work the same way.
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
    '''Um valor que representa um código de programa de fidelidade
    '''</summary>
    Public Property CdProgramaFidelidadeAdministradora As Int32
        Get
            Return _cdProgramaFidelidadeAdministradora
        End Get
        Set(ByVal Value As Int32)
            If _cdProgramaFidelidadeAdministradora <> Value Then
                _cdProgramaFidelidadeAdministradora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<summary>
    '''Um valor que representa o texto da modalidade usada para a emissão 
    '''do CTe específico para uso de produto de aviação
    '''</summary>
    Public Property DsModalidadeProduto As String 
        Get
            Return _dsModalidadeProduto 
        End Get
        Set(ByVal value As String )
            ' VB string comparison treats Nothing and an empty string as equal, so setting
            ' String.Empty on a fresh object does not mark it updated.
            If _dsModalidadeProduto  <> value Then
                _dsModalidadeProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

     ''' <summary>
     ''' Checksum captured by _consultar and checked against the database by _validar before an
     ''' Alteracao; it is not part of the change comparison.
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
     ''' Selects the save path in _salvar, and only Alteracao turns on the checksum check in
     ''' _validar.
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
     ''' When True, _validar returns immediately and no checksum test runs.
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
    ''' Bypasses the setters, so the change flag is kept, and DsModalidadeProduto becomes
    ''' String.Empty rather than Nothing; the edit settings and BDados are not reset.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing 
        _cdProduto = Nothing 
        _cdProgramaFidelidadeAdministradora = Nothing 
        _dsModalidadeProduto  = String.Empty 
        _noCheckSum = Nothing 
    End Sub

    ''' <summary>
    ''' Reports whether any data property changed since construction or the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Comparing an Int32 with Nothing means comparing with 0, so a code of 0 in any of the
        ' three key parts throws before the DAL is called.
        If CdPessoaUsuaria = Nothing OrElse _
           CdProduto = Nothing OrElse _
           CdProgramaFidelidadeAdministradora = Nothing Then

           Throw New System.Exception("Erro na consulta da ProdutoProgramaFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim dalProdutoProgramaFidelidadeAdministradora As IProdutoProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Try
            ' Only the first row of the reader returned for the three key codes is read.
            dr = dalProdutoProgramaFidelidadeAdministradora._consultar(BDados,CdPessoaUsuaria ,CdProduto ,CdProgramaFidelidadeAdministradora ) 

            ' With no matching row the values stay as they were, but the change flag is still
            ' cleared below.
            If dr.Read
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
                If dr.Item("Cd_ProgramaFidelidadeAdministradora") IsNot DBNull.Value Then
                        CdProgramaFidelidadeAdministradora = dr.Item("Cd_ProgramaFidelidadeAdministradora")
                Else 
                        CdProgramaFidelidadeAdministradora = Nothing 
                End If
                ' A DBNull modality maps to String.Empty, a DBNull code or checksum to 0.
                If dr.Item("Ds_ModalidadeProduto") IsNot DBNull.Value Then
                        DsModalidadeProduto  = dr.Item("Ds_ModalidadeProduto")
                Else 
                        DsModalidadeProduto  = String.Empty 
                End If
                If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        NoCheckSum = dr.Item("No_CheckSum")
                Else 
                        NoCheckSum = Nothing 
                End If
            End If
            ' Clears the flag the setters above may have raised, so the loaded state counts as
            ' unchanged.
            _icFoiAtualizado = False 
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on error alike.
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
                ' Neither Inclusao nor Alteracao: existence of the key decides, and _validar does
                ' no checksum test here because NoEdicaoObjeto is not Alteracao.
                Dim dalProdutoProgramaFidelidadeAdministradora As IProdutoProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL()

                If dalProdutoProgramaFidelidadeAdministradora._existe(BDados, CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora ) Then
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
            Dim dalProdutoProgramaFidelidadeAdministradora As IProdutoProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL()

            ' A validation error stops the insert before the DAL receives the object.
            _validar()
                
            dalProdutoProgramaFidelidadeAdministradora._incluir(BDados,Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' The checksum check precedes the change comparison, so a stale object is rejected
            ' even if its values match the stored row.
            _validar()

            Dim dalProdutoProgramaFidelidadeAdministradora As IProdutoProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL()

            ' No DAL update is issued when the stored row already matches.
            If _registroFoiAlterado() Then
       dalProdutoProgramaFidelidadeAdministradora._alterar(BDados,Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dalProdutoProgramaFidelidadeAdministradora As IProdutoProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL()

            dalProdutoProgramaFidelidadeAdministradora._excluir(BDados, CdPessoaUsuaria, CdProduto, CdProgramaFidelidadeAdministradora )
            
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies key and modality but not NoCheckSum, and is re-read from the database
        ' while this object stays unchanged; a missing row leaves the copy intact, so the result
        ' is False.
        Dim ProdutoProgramaFidelidadeAdministradoraBOAntigo As ProdutoProgramaFidelidadeAdministradoraBO = _clonarObjeto()
        ProdutoProgramaFidelidadeAdministradoraBOAntigo._consultar()

        Return Not _objetoEIgual(ProdutoProgramaFidelidadeAdministradoraBOAntigo)
    End Function

    Friend Function _clonarObjeto() As ProdutoProgramaFidelidadeAdministradoraBO
        ' The clone uses the same BancoDeDados and keeps default edit settings and checksum.
        Dim ProdutoProgramaFidelidadeAdministradoraBONovo As ProdutoProgramaFidelidadeAdministradoraBO = New ProdutoProgramaFidelidadeAdministradoraBO(BDados)
        With ProdutoProgramaFidelidadeAdministradoraBONovo
            .CdPessoaUsuaria  = CdPessoaUsuaria 
            .CdProduto  = CdProduto 
            .CdProgramaFidelidadeAdministradora  = CdProgramaFidelidadeAdministradora 
            .DsModalidadeProduto  = DsModalidadeProduto 
        End With

        Return ProdutoProgramaFidelidadeAdministradoraBONovo
    End Function

    Friend Function _objetoEIgual(ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO) As Boolean
        ' Stops at the first difference among the three codes and the modality; for example "A"
        ' here against "B" stored returns False, so _registroFoiAlterado returns True.
        With ProdutoProgramaFidelidadeAdministradoraBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria  Then Return False 
            If .CdProduto <> CdProduto  Then Return False 
            If .CdProgramaFidelidadeAdministradora <> CdProgramaFidelidadeAdministradora  Then Return False 
            If .DsModalidadeProduto  <> DsModalidadeProduto  Then Return False
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorProdutoProgramaFidelidadeAdministradora(ByRef dal As IProdutoProgramaFidelidadeAdministradoraDAL) As Int32
        ' Hands only BancoDeDados to the DAL and returns its Int32 result as is.
        Return dal._consultarIdentificador(BDados )
    End Function


    Private Sub _validar()

        Dim dal As IProdutoProgramaFidelidadeAdministradoraDAL = FabricaDeDados.FabricarProdutoProgramaFidelidadeAdministradoraDAL()

	    'Verifica se o objeto é valido para ser incluido no banco
        Dim exceptionCollection As New List(Of ExceptionValidacaoVO)
        Dim temErro As Boolean = False

        ' Sync mode ends validation before any check.
        If IcSincronizando = True Then Exit Sub 

        Dim srCheckSumCampoCdProdutoProgramaFidelidadeAdministradora As Int32 
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' The stored checksum is looked up by the three key codes and must match the value
            ' captured by the last _consultar; any difference counts as a stale copy.
            srCheckSumCampoCdProdutoProgramaFidelidadeAdministradora = dal._obterNoCheckSum(BDados, CdPessoaUsuaria , CdProduto , CdProgramaFidelidadeAdministradora )
            If srCheckSumCampoCdProdutoProgramaFidelidadeAdministradora <> NoCheckSum Then 
                exceptionCollection.Add(New ExceptionValidacaoVO("CdProdutoProgramaFidelidadeAdministradora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If 
        End If

        ' Any collected error is thrown in one ErroValidacaoException whose message names only
        ' CdProgramaFidelidadeAdministradora, with details in the ExceptionValidacaoVO list.
        If temErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdProgramaFidelidadeAdministradora.ToString()), Nothing, exceptionCollection)
        End If

    End Sub

End Class
