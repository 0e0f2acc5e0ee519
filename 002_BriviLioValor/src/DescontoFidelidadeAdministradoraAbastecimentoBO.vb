' Holds one per-unit discount record tied to a fueling and a user, and moves it to and from
' storage through a data-access object that FabricaDeDados supplies for each operation. The pair
' CdAbastecimento and CdPessoaUsuaria is the key for lookup, existence check, checksum read and
' deletion. The setters of the four data properties raise a change flag, and _consultar clears it
' after loading. _salvar picks insert or update from NoEdicaoObjeto, or from an existence check
' when the mode is neither. Each insert or update runs _validar first, and an update is sent only
' when the stored row differs from the object.
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum

Public Class DescontoFidelidadeAdministradoraAbastecimentoBO

    Private _conexao As System.Data.Common.DbConnection
 
    'Local para armazenar as propriedades.
    Private _cdAbastecimento As Integer
    Private _cdDescontoFidelidadeAdministradora As Integer
    Private _cdPessoaUsuaria As Integer
    Private _vlDescontoPorUnidade As Decimal
   
    ''' <summary>
    ''' Checksum as read by _consultar; _validar compares it with the stored value before an update,
    ''' and it is left out of change tracking and of _objetoEIgual.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Mode that _salvar and _validar branch on; it is set by the caller and never changed inside
    ''' this class.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no checksum check happens.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Database handle passed to every DAL call; _clonarObjeto gives the same handle to the clones
    ''' it makes.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set by the data property setters only when the new value differs, and cleared at the end of
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    ''' <summary>
    ''' The caller supplies the database handle; nothing else is set, so all keys start at 0.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdAbastecimento() As Integer
        Set(ByVal value As Integer)

            ' Comparing first means that assigning the same value leaves the change flag
            ' untouched.
            If (_cdAbastecimento <> value) Then
                _cdAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdAbastecimento
        End Get
    End Property

    Public Property CdDescontoFidelidadeAdministradora() As Integer
        Set(ByVal value As Integer)

            If (_cdDescontoFidelidadeAdministradora <> value) Then
                _cdDescontoFidelidadeAdministradora = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdDescontoFidelidadeAdministradora
        End Get
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Set(ByVal value As Integer)

            If (_cdPessoaUsuaria <> value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdPessoaUsuaria
        End Get
    End Property

    Public Property VlDescontoPorUnidade() As Decimal
        Set(ByVal value As Decimal)

            If (_vlDescontoPorUnidade <> value) Then
                _vlDescontoPorUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlDescontoPorUnidade
        End Get
    End Property

    Public Property NoCheckSum() As Integer
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
        Get
            Return _noCheckSum
        End Get
    End Property

    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
        Get
            Return _noEdicaoObjeto
        End Get
    End Property

    Public Property IcSincronizando() As Boolean
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
        Get
            Return _icSincronizando
        End Get
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data and checksum fields directly, bypassing the setters, so the change flag,
    ''' edit mode and sync flag keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdAbastecimento = 0
        _cdDescontoFidelidadeAdministradora = 0
        _cdPessoaUsuaria = 0
        _vlDescontoPorUnidade = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Replaces the handle used by every later DAL call on this object.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Zero counts as "not given"; both key parts are needed because the DAL lookup receives
        ' both, with the middle argument passed as Nothing.
        If CdAbastecimento = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraAbastecimento, não foi informado o código para pesquisa")
        End If

        Dim _dal As IDescontoFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL()
        Dim _dr As System.Data.Common.DbDataReader = Nothing

        Try
            _dr = _dal._consultar(BDados, CdAbastecimento, Nothing, CdPessoaUsuaria)

            ' Only the first row is read; if none is returned, the properties keep their current
            ' values.
            If _dr.Read Then
                ' A DBNull column becomes Nothing, which is 0 for Integer and Decimal, so a null
                ' discount reads back as 0.
                If _dr.Item("Cd_Abastecimento") IsNot DBNull.Value Then CdAbastecimento = CInt(_dr.Item("Cd_Abastecimento")) Else CdAbastecimento = Nothing
                If _dr.Item("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then CdDescontoFidelidadeAdministradora = CInt(_dr.Item("Cd_DescontoFidelidadeAdministradora")) Else CdDescontoFidelidadeAdministradora = Nothing
                If _dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then CdPessoaUsuaria = CInt(_dr.Item("Cd_PessoaUsuaria")) Else CdPessoaUsuaria = Nothing
                If _dr.Item("Vl_DescontoPorUnidade") IsNot DBNull.Value Then VlDescontoPorUnidade = CDec(_dr.Item("Vl_DescontoPorUnidade")) Else VlDescontoPorUnidade = Nothing
                If _dr.Item("No_CheckSum") IsNot DBNull.Value Then NoCheckSum = CInt(_dr.Item("No_CheckSum")) Else NoCheckSum = 0
            End If

            ' Cleared after loading because the setters above marked the object as changed while
            ' filling it; this also runs when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including a failed read.
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
       
        Try

            ' An explicit mode goes straight to the matching operation without asking the
            ' database.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.TeInclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.TeAlteracao Then
                _alterar()
            Else
                ' In any other mode, whether the key pair exists decides the operation; _validar
                ' checks the checksum only in TeAlteracao mode, so an update reached this way
                ' skips that check.
                Dim _dao As IDescontoFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL()

                'Se já existir no banco de dados, então altera, caso contrario cria
                If _dao._existe(BDados, CdAbastecimento, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Dim _id As Integer
        Try
            Dim _dal As IDescontoFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL()

            ' Validation runs before the DAL receives the whole object, so a failed check inserts
            ' nothing.
            _validar()
            _dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return _id
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum stops the update even when no field
            ' differs.
            _validar()

            Dim _dal As IDescontoFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL()

            ' Skips the write when the stored row already matches, for example when the same keys
            ' and a discount of 0.10 are in memory and in storage.
            If _registroFoiAlterado() Then
                _dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim _dal As IDescontoFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL()

            _dal._excluir(BDados, CdAbastecimento, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the same key pair and database handle, so its _consultar reloads the
        ' stored row without changing this object's values.
        Dim _registroAComparar As DescontoFidelidadeAdministradoraAbastecimentoBO = _clonarObjeto()

        ' If no stored row exists, the clone keeps the copied values and compares equal, so no
        ' update is sent.
        _registroAComparar._consultar()

        Return Not _objetoEIgual(_registroAComparar)
    End Function

    Friend Function _clonarObjeto() As DescontoFidelidadeAdministradoraAbastecimentoBO
        Dim _novaDescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO

        _novaDescontoFidelidadeAdministradoraAbastecimentoBO = New DescontoFidelidadeAdministradoraAbastecimentoBO(BDados)

        With _novaDescontoFidelidadeAdministradoraAbastecimentoBO
            .CdAbastecimento = CdAbastecimento
            .CdDescontoFidelidadeAdministradora = CdDescontoFidelidadeAdministradora
            .CdPessoaUsuaria = CdPessoaUsuaria
            .VlDescontoPorUnidade = VlDescontoPorUnidade
        End With

        Return _novaDescontoFidelidadeAdministradoraAbastecimentoBO
    End Function

    ''' <summary>
    ''' Compares the two key parts plus CdDescontoFidelidadeAdministradora and VlDescontoPorUnidade,
    ''' and ignores NoCheckSum and the modes. For example, 0.10 here against 0.12 stored returns
    ''' False.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal DescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO) As Boolean
        With DescontoFidelidadeAdministradoraAbastecimentoBO

            If Not .CdAbastecimento = Me.CdAbastecimento Then
                Return False
            End If

            If Not .CdDescontoFidelidadeAdministradora = Me.CdDescontoFidelidadeAdministradora Then
                Return False
            End If

            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            End If

            If Not .VlDescontoPorUnidade = Me.VlDescontoPorUnidade Then
                Return False
            End If

        End With

        Return True
    End Function

    Private Function _consultarIdentificadorDescontoFidelidadeAdministradoraAbastecimento(ByRef dal As IDescontoFidelidadeAdministradoraAbastecimentoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

   
    Private Sub _validar()
        Dim _daoDescontoFidelidadeAdministradoraAbastecimento As IDescontoFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL()
        Dim _listaValidacao As New List(Of ExceptionValidacaoVO)
        Dim _houveErro As Boolean = False
        Dim _noCheckSumAtual As Integer

        ' Sync mode bypasses every check, including the staleness check below.
        If IcSincronizando Then Return

        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.TeAlteracao) Then

            ' Reads the checksum currently stored for the key pair.
            _noCheckSumAtual = _daoDescontoFidelidadeAdministradoraAbastecimento._obterNoCheckSum(BDados, CdAbastecimento, CdPessoaUsuaria)

            ' Example: the object was loaded with NoCheckSum 5 and another save has since made the
            ' stored value 6. The mismatch marks the object as stale, and the update is rejected.
            If _noCheckSumAtual <> NoCheckSum Then
                _listaValidacao.Add(New ExceptionValidacaoVO("CdDescontoFidelidadeAdministradoraAbastecimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _houveErro = True
            End If

        End If

        ' Errors are first gathered in a list so the exception carries every validation failure;
        ' its message includes CdAbastecimento.
        If _houveErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdAbastecimento.ToString), Nothing, _listaValidacao)
        End If
    End Sub

End Class
