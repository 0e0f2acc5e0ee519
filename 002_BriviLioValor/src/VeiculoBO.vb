' Holds one vehicle row in memory and moves it to and from the database through the DAL returned
' by FabricaDeDados, always passing the shared BancoDeDados handle. Tracked property setters raise
' a dirty flag only when the value really changes, and _consultar fills the object from the row
' keyed by CdPessoaUsuaria and CdVeiculo and then clears that flag. _salvar chooses between
' _incluir and _alterar, and both run _validar first. _alterar re-reads the stored row into a
' clone and writes only when the two differ. _validar refuses stale updates by comparing
' NoCheckSum with the stored value.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class VeiculoBO

    Dim _cdCliente As Integer
    Dim _cdPessoaUsuaria As Integer
    Dim _cdVeiculo As String
    Dim _dsSituacaoCredito As String
    Dim _flAbastecerSomento1VezDia As Integer
    Dim _icSincronizado As Boolean
    Dim _nmCor As String
    Dim _nmIdCliente As String
    Dim _nmInfFreAba As String
    Dim _nmMarca As String
    Dim _noSituacaoCredito As Integer
    Dim _txDesPag As Decimal
    Dim _vlLimite As Decimal
    Dim _nmCliente As String
    Dim _dsSituacao As String
    Dim _cdCentroDeCustoCliente As Int32
    ''' <summary>
    ''' Loaded by _consultar and compared by _validar with the stored checksum on updates; its
    ''' setter never raises the dirty flag.
    ''' </summary>
    Dim _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the insert/update path in _salvar and turns on the checksum check in _validar;
    ''' setting it does not count as a data change.
    ''' </summary>
    Dim _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so required-key and checksum checks are skipped.
    ''' </summary>
    Dim _icSincronizando As Boolean
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: raised by the tracked setters and cleared only at the end of _consultar, so
    ''' Limpar leaves it as it was.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    Dim _idConexaoCarregada As Integer

    ''' <summary>
    ''' Friend, so instances are created inside this assembly; the handle is stored and reused by
    ''' every DAL call and by clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdCliente As Integer
        Get
            Return _cdCliente
        End Get
        Set
            ' VB string "<>" treats Nothing and String.Empty as equal, so assigning "" to a field
            ' that holds Nothing does not raise the dirty flag; the same holds in every string
            ' setter.
            If _cdCliente <> Value Then
                _cdCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdVeiculo As String
        Get
            Return _cdVeiculo
        End Get
        Set
            If _cdVeiculo <> Value Then
                _cdVeiculo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSituacaoCredito As String
        Get
            Return _dsSituacaoCredito
        End Get
        Set
            If _dsSituacaoCredito <> Value Then
                _dsSituacaoCredito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlAbastecerSomento1VezDia As Integer
        Get
            Return _flAbastecerSomento1VezDia
        End Get
        Set
            If _flAbastecerSomento1VezDia <> Value Then
                _flAbastecerSomento1VezDia = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCor As String
        Get
            Return _nmCor
        End Get
        Set
            If _nmCor <> Value Then
                _nmCor = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmIdCliente As String
        Get
            Return _nmIdCliente
        End Get
        Set
            If _nmIdCliente <> Value Then
                _nmIdCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmInfFreAba As String
        Get
            Return _nmInfFreAba
        End Get
        Set
            If _nmInfFreAba <> Value Then
                _nmInfFreAba = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmMarca As String
        Get
            Return _nmMarca
        End Get
        Set
            If _nmMarca <> Value Then
                _nmMarca = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSituacaoCredito As Integer
        Get
            Return _noSituacaoCredito
        End Get
        Set
            If _noSituacaoCredito <> Value Then
                _noSituacaoCredito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxDesPag As Decimal
        Get
            Return _txDesPag
        End Get
        Set
            If _txDesPag <> Value Then
                _txDesPag = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlLimite As Decimal
        Get
            Return _vlLimite
        End Get
        Set
            If _vlLimite <> Value Then
                _vlLimite = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCliente As String
        Get
            Return _nmCliente
        End Get
        Set
            If _nmCliente <> Value Then
                _nmCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSituacao As String
        Get
            Return _dsSituacao
        End Get
        Set
            If _dsSituacao <> Value Then
                _dsSituacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCentroDeCustoCliente() As Int32
        Get
            Return _cdCentroDeCustoCliente
        End Get
        Set(ByVal Value As Int32)
            If _cdCentroDeCustoCliente <> Value Then
                _cdCentroDeCustoCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Unlike the tracked properties above, this setter and the two that follow store the value
    ''' without touching the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
    
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields to zero, empty or False (Nothing for a Boolean is False). It does not
    ''' reset the dirty flag, NoEdicaoObjeto, IcSincronizando or the database handle.
    ''' </summary>
    Public Sub Limpar()
        _cdCliente = 0
        _cdPessoaUsuaria = 0
        _cdVeiculo = String.Empty
        _dsSituacaoCredito = String.Empty
        _flAbastecerSomento1VezDia = 0
        _icSincronizado = Nothing
        _nmCor = String.Empty
        _nmIdCliente = String.Empty
        _nmInfFreAba = String.Empty
        _nmMarca = String.Empty
        _noSituacaoCredito = 0
        _txDesPag = 0
        _vlLimite = 0
        _nmCliente = String.Empty
        _dsSituacao = String.Empty
        _cdCentroDeCustoCliente = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Rebinds the handle that every later DAL call and every clone will use.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Both keys must be set first. Only the first row from the reader is read, and each DBNull
    ''' column becomes 0, False or String.Empty. Values go through the setters, which raise the
    ''' dirty flag while loading, and the flag is cleared afterwards.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdVeiculo = String.Empty Then
            Throw New Exception("Erro na consulta da Veiculo, não foi informado o código para pesquisa")
        End If
        Dim VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL
        Dim dtrRetorno As Data.Common.DbDataReader = Nothing
        Try
            dtrRetorno = VeiculoDAL._consultar(BDados, 0, CdPessoaUsuaria, CdVeiculo, 0, "")

            ' When no row matches, every field keeps its previous value, and the dirty flag is
            ' still cleared below.
            If dtrRetorno.Read Then
                If Not dtrRetorno.Item("Cd_Cliente") Is DBNull.Value Then
                    ' The column value is converted implicitly to the property's type, so a column
                    ' whose type does not fit throws here.
                    Me.CdCliente = dtrRetorno.Item("Cd_Cliente")
                Else
                    Me.CdCliente = 0
                End If
                If Not dtrRetorno.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = dtrRetorno.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If Not dtrRetorno.Item("Cd_Veiculo") Is DBNull.Value Then
                    Me.CdVeiculo = dtrRetorno.Item("Cd_Veiculo")
                Else
                    Me.CdVeiculo = String.Empty
                End If
                If Not dtrRetorno.Item("Ds_SituacaoCredito") Is DBNull.Value Then
                    Me.DsSituacaoCredito = dtrRetorno.Item("Ds_SituacaoCredito")
                Else
                    Me.DsSituacaoCredito = String.Empty
                End If
                If Not dtrRetorno.Item("Fl_AbastecerSomento1VezDia") Is DBNull.Value Then
                    Me.FlAbastecerSomento1VezDia = dtrRetorno.Item("Fl_AbastecerSomento1VezDia")
                Else
                    Me.FlAbastecerSomento1VezDia = 0
                End If
                If Not dtrRetorno.Item("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = dtrRetorno.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If Not dtrRetorno.Item("Nm_Cor") Is DBNull.Value Then
                    Me.NmCor = dtrRetorno.Item("Nm_Cor")
                Else
                    Me.NmCor = String.Empty
                End If
                If Not dtrRetorno.Item("Nm_IdCliente") Is DBNull.Value Then
                    Me.NmIdCliente = dtrRetorno.Item("Nm_IdCliente")
                Else
                    Me.NmIdCliente = String.Empty
                End If
                If Not dtrRetorno.Item("Nm_InfFreAba") Is DBNull.Value Then
                    Me.NmInfFreAba = dtrRetorno.Item("Nm_InfFreAba")
                Else
                    Me.NmInfFreAba = String.Empty
                End If
                If Not dtrRetorno.Item("Nm_Marca") Is DBNull.Value Then
                    Me.NmMarca = dtrRetorno.Item("Nm_Marca")
                Else
                    Me.NmMarca = String.Empty
                End If
                If Not dtrRetorno.Item("No_SituacaoCredito") Is DBNull.Value Then
                    Me.NoSituacaoCredito = dtrRetorno.Item("No_SituacaoCredito")
                Else
                    Me.NoSituacaoCredito = 0
                End If
                If Not dtrRetorno.Item("Tx_DesPag") Is DBNull.Value Then
                    Me.TxDesPag = dtrRetorno.Item("Tx_DesPag")
                Else
                    Me.TxDesPag = 0.0
                End If
                If Not dtrRetorno.Item("Vl_Limite") Is DBNull.Value Then
                    Me.VlLimite = dtrRetorno.Item("Vl_Limite")
                Else
                    Me.VlLimite = 0.0
                End If

                If Not dtrRetorno.Item("Nm_Cliente") Is DBNull.Value Then
                    Me.NmCliente = dtrRetorno.Item("Nm_Cliente")
                Else
                    Me.NmCliente = String.Empty
                End If
                If Not dtrRetorno.Item("Ds_Situacao") Is DBNull.Value Then
                    Me.DsSituacao = dtrRetorno.Item("Ds_Situacao")
                Else
                    Me.DsSituacao = String.Empty
                End If
                If Not dtrRetorno.Item("Cd_CentroDeCustoCliente") Is DBNull.Value Then
                    Me.CdCentroDeCustoCliente = dtrRetorno.Item("Cd_CentroDeCustoCliente")
                Else
                    Me.CdCentroDeCustoCliente = 0
                End If
                If Not dtrRetorno.Item("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = dtrRetorno.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' Runs whether or not a row was found, so right after a query FoiAtualizado returns
            ' False.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure, so the connection is not left with
            ' an open reader.
            If dtrRetorno IsNot Nothing Then
                dtrRetorno.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' An explicit Incluir or Alterar is obeyed as given. Any other edit mode asks the DAL whether
    ''' the key pair exists and updates or inserts to match, and on that path _validar skips the
    ''' checksum check because the mode is not Alterar.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                If FabricaDeDados.FabricarVeiculoDAL._existe(Me.BDados, CdPessoaUsuaria, CdVeiculo) Then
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
    ''' Validation runs before the insert, so a missing key stops the write with an
    ''' ErroValidacaoException.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
            _validar()
            VeiculoDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation runs first, including the checksum check when the mode is Alterar. The update is
    ''' then sent only if the stored row differs from this object in a compared field.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
            If _registroFoiAlterado() Then
                VeiculoDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by CdPessoaUsuaria and CdVeiculo with no validation, so empty keys go straight to
    ''' the DAL.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
            VeiculoDAL._excluir(BDados, CdPessoaUsuaria, CdVeiculo)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone carries the keys, and _consultar overwrites its fields with the stored row.
    ''' Example: with NmCor "Azul" here and "Preto" stored, the clone ends up with "Preto", the
    ''' comparison fails and the method returns True. If no row is found, the clone keeps this
    ''' object's values and the method returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim VeiculoBO As VeiculoBO = _clonarObjeto()
        VeiculoBO._consultar()
        Return Not _objetoEIgual(VeiculoBO)
    End Function

    ''' <summary>
    ''' Copies the key and data fields that _objetoEIgual compares. NmCliente, DsSituacao,
    ''' NoCheckSum and the edit and sync flags are not copied, and the copy goes through the
    ''' setters, so the clone's dirty flag ends up raised.
    ''' </summary>
    Friend Function _clonarObjeto() As VeiculoBO
        Dim VeiculoBONovo As New VeiculoBO(Me.BDados)
        With VeiculoBONovo
            .CdCliente = Me.CdCliente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdVeiculo = Me.CdVeiculo
            .DsSituacaoCredito = Me.DsSituacaoCredito
            .FlAbastecerSomento1VezDia = Me.FlAbastecerSomento1VezDia
            .IcSincronizado = Me.IcSincronizado
            .NmCor = Me.NmCor
            .NmIdCliente = Me.NmIdCliente
            .NmInfFreAba = Me.NmInfFreAba
            .NmMarca = Me.NmMarca
            .NoSituacaoCredito = Me.NoSituacaoCredito
            .TxDesPag = Me.TxDesPag
            .VlLimite = Me.VlLimite
            .CdCentroDeCustoCliente = Me.CdCentroDeCustoCliente
        End With
       Return VeiculoBONovo
    End Function

    ''' <summary>
    ''' Returns False at the first field that differs. NmCliente and DsSituacao are not compared, so
    ''' a change in only those two makes _registroFoiAlterado return False and _alterar skips the
    ''' write.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal VeiculoBO As VeiculoBO) As Boolean
        With VeiculoBO
            If Not .CdCliente = CdCliente Then
                Return False
            ElseIf Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdVeiculo = CdVeiculo Then
                Return False
            ElseIf Not .DsSituacaoCredito = DsSituacaoCredito Then
                Return False
            ElseIf Not .FlAbastecerSomento1VezDia = FlAbastecerSomento1VezDia Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NmCor = NmCor Then
                Return False
            ElseIf Not .NmIdCliente = NmIdCliente Then
                Return False
            ElseIf Not .NmInfFreAba = NmInfFreAba Then
                Return False
            ElseIf Not .NmMarca = NmMarca Then
                Return False
            ElseIf Not .NoSituacaoCredito = NoSituacaoCredito Then
                Return False
            ElseIf Not .TxDesPag = TxDesPag Then
                Return False
            ElseIf Not .VlLimite = VlLimite Then
                Return False
            ElseIf Not .CdCentroDeCustoCliente = CdCentroDeCustoCliente Then
                Return False
            End If
            Return True
        End With
    End Function

    Private Function _consultarIdentificadorVeiculo(ByRef dal As IVeiculoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' All failures are collected before a single ErroValidacaoException is thrown, so the caller
    ''' sees every field problem at once.
    ''' </summary>
    Private Sub _validar()

        Dim VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Dim lstExceptionItem As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        'Função utilziada para quando utilizar o sincronizador
        If IcSincronizando Then
            Exit Sub
        End If

        ' Optimistic concurrency check. The checksum loaded by _consultar must still equal the
        ' stored one. Example: loaded 5 and stored now 6 means another write happened, so the
        ' update is refused.
        If NoEdicaoObjeto = TipoEdicao.Alterar Then
            Dim noRegistroAtual As Integer = VeiculoDAL._obterNoCheckSum(BDados, CdPessoaUsuaria, CdVeiculo)
            If noRegistroAtual <> NoCheckSum Then
                lstExceptionItem.Add(New ExceptionValidacaoVO("CdVeiculo", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        ' Both keys are checked independently, so missing both adds two items to the list.
        If Me.CdPessoaUsuaria = 0 Then
            lstExceptionItem.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            icErro = True
        End If
        If Me.CdVeiculo = String.Empty Then
            lstExceptionItem.Add(New ExceptionValidacaoVO("CdVeiculo", "Obrigatório"))
            icErro = True
        End If
        If icErro Then
            ' The message shows CdPessoaUsuaria, and the per-field details travel in the item
            ' list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Veiculo {0}", CdPessoaUsuaria.ToString), Nothing, lstExceptionItem)
        End If
    End Sub

    ''' <summary>
    ''' Uses the arguments, which shadow the properties of the same names, so this object's own key
    ''' values are ignored here.
    ''' </summary>
    Friend Function _obterAcumulo(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdVeiculo As String, ByVal DtVencimento As DateTime) As Decimal
        Dim VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Return VeiculoDAL._obterAcumulo(BDados, CdPessoaUsuaria, CdCliente, CdVeiculo, DtVencimento)
    End Function

    ''' <summary>
    ''' Checks only the key pair, with the same DAL call _salvar uses when the edit mode is neither
    ''' Incluir nor Alterar.
    ''' </summary>
    Friend Function _existe() As Boolean
        Dim VeiculoDAL As IVeiculoDAL = FabricaDeDados.FabricarVeiculoDAL()
        Return VeiculoDAL._existe(Me.BDados, CdPessoaUsuaria, CdVeiculo)
    End Function

End Class
