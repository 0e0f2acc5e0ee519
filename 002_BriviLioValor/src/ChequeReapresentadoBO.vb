''' <summary>
''' Holds one cheque record keyed by the pair CdDevolucao and CdPessoaUsuaria, tracks whether its
''' business fields changed, and persists it through a DAL obtained from Valor.FabricaDeDados.
''' _consultar fills the fields from a data reader, and _salvar sends the object to _incluir or
''' _alterar by NoEdicaoObjeto or, for any other mode, by whether the key already exists. Both write
''' paths run _validar before the DAL call. _alterar writes only when _registroFoiAlterado finds a
''' difference between this object and a freshly reloaded clone. Every DAL call shares the
''' BancoDeDados handle given to the constructor or to DefinirBDados, and clones receive the same
''' handle.
''' </summary>
Public Class ChequeReapresentadoBO
    #Region " Propriedades "        
    Private _cdAgencia As Integer
    Private _cdBanco As Integer
    Private _cdConta As Integer
    Private _cdDevolucao As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsHistorico As String
    Private _dtDebito As Date
    Private _dtDeposito As Date
    Private _icSincronizado As Boolean
    Private _noLanCcBancariaDebito As Integer
    Private _noLanCcBancariaDeposito As Integer
    Private _vlCheque As Decimal
    ''' <summary>
    ''' Loaded from No_CheckSum and compared in _validar with the stored value when editing in
    ''' Alterando mode. _clonarObjeto does not copy it and _objetoEIgual does not compare it, and
    ''' its setter never marks the object as changed.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the insert or update path in _salvar. It also turns on the checksum check in
    ''' _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check, so inserts and updates go to the DAL
    ''' unvalidated.
    ''' </summary>
    Private _icSincronizando As Boolean    
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set only by the twelve tracked setters, and only when the value really changes. The end of
    ''' _consultar clears it, and Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
#End Region

    ''' <summary>
    ''' Only stores the handle, and every later DAL call uses it. Friend, so objects are created
    ''' inside this assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub



#Region " Construtores "

#End Region

#Region " Propriedades "

#Region " Públicas "

    Public Property CdAgencia() As Integer
        Get
            Return Me._cdAgencia
        End Get
        Set(value As Integer)
            ' Assigning the value already held does not mark the object as changed. All twelve
            ' tracked setters follow this pattern.
            If Me._cdAgencia <> value Then
                Me._cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco() As Integer
        Get
            Return Me._cdBanco
        End Get
        Set(value As Integer)
            If Me._cdBanco <> value Then
                Me._cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta() As Integer
        Get
            Return Me._cdConta
        End Get
        Set(value As Integer)
            If Me._cdConta <> value Then
                Me._cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdDevolucao() As Integer
        Get
            Return Me._cdDevolucao
        End Get
        Set(value As Integer)
            If Me._cdDevolucao <> value Then
                Me._cdDevolucao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Me._cdPessoaUsuaria <> value Then
                Me._cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsHistorico() As String
        Get
            Return Me._dsHistorico
        End Get
        Set(value As String)
            ' VB string inequality treats Nothing and String.Empty as equal, so changing one to
            ' the other does not set the flag.
            If Me._dsHistorico <> value Then
                Me._dsHistorico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtDebito() As Date
        Get
            Return Me._dtDebito
        End Get
        Set(value As Date)
            If Me._dtDebito <> value Then
                Me._dtDebito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtDeposito() As Date
        Get
            Return Me._dtDeposito
        End Get
        Set(value As Date)
            If Me._dtDeposito <> value Then
                Me._dtDeposito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(value As Boolean)
            If Me._icSincronizado <> value Then
                Me._icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLanCcBancariaDebito() As Integer
        Get
            Return Me._noLanCcBancariaDebito
        End Get
        Set(value As Integer)
            If Me._noLanCcBancariaDebito <> value Then
                Me._noLanCcBancariaDebito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLanCcBancariaDeposito() As Integer
        Get
            Return Me._noLanCcBancariaDeposito
        End Get
        Set(value As Integer)
            If Me._noLanCcBancariaDeposito <> value Then
                Me._noLanCcBancariaDeposito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCheque() As Decimal
        Get
            Return Me._vlCheque
        End Get
        Set(value As Decimal)
            If Me._vlCheque <> value Then
                Me._vlCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Integer)
            ' Not tracked, so loading or setting a checksum never counts as an edit.
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here. Use DefinirBDados to swap the handle.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' Writes the backing fields directly rather than through the setters, so _icFoiAtualizado
    ''' keeps its value. NoEdicaoObjeto, IcSincronizando and the database handle are kept as well.
    ''' </summary>
    Public Sub Limpar()
        _cdAgencia = 0
        _cdBanco = 0
        _cdConta = 0
        _cdDevolucao = 0
        _cdPessoaUsuaria = 0
        _dsHistorico = String.Empty
        _dtDebito = Date.MinValue
        _dtDeposito = Date.MinValue
        _icSincronizado = False
        _noLanCcBancariaDebito = 0
        _noLanCcBancariaDeposito = 0
        _vlCheque = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Reports whether a tracked setter changed a value since the object was created or since the
    ''' last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#Region " Funções de Inclusão/Alteração/Exclusão "

#Region " Privadas "

    Friend Sub _consultar()
        ' Both key parts must be non-zero before any lookup. _registroFoiAlterado inherits this
        ' rule through the clone it reloads.
        If CdDevolucao = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ChequeReapresentado, não foi informado o código para pesquisa")
        End If

        Dim dao As IChequeReapresentadoDAL = Valor.FabricaDeDados.FabricarChequeReapresentadoDAL
        Dim dtrChequeReapresentado As Data.Common.DbDataReader = Nothing
        Try
            dtrChequeReapresentado = dao._consultar(BDados, CdDevolucao, CdPessoaUsuaria, Date.MinValue, 0D)
            ' Only the first row is read. If no row is returned, every field keeps its current
            ' value and no error is raised.
            If dtrChequeReapresentado.Read Then
                ' Each DBNull column falls back to the same default Limpar uses, which is 0,
                ' String.Empty, Date.MinValue or False.
                If dtrChequeReapresentado.Item("Cd_Agencia") IsNot DBNull.Value Then
                    Me.CdAgencia = CInt(dtrChequeReapresentado.Item("Cd_Agencia"))
                Else
                    Me.CdAgencia = 0
                End If
                If dtrChequeReapresentado.Item("Cd_Banco") IsNot DBNull.Value Then
                    Me.CdBanco = CInt(dtrChequeReapresentado.Item("Cd_Banco"))
                Else
                    Me.CdBanco = 0
                End If
                If dtrChequeReapresentado.Item("Cd_Conta") IsNot DBNull.Value Then
                    Me.CdConta = CInt(dtrChequeReapresentado.Item("Cd_Conta"))
                Else
                    Me.CdConta = 0
                End If
                If dtrChequeReapresentado.Item("Cd_Devolucao") IsNot DBNull.Value Then
                    ' Goes through the setters, so loading may set _icFoiAtualizado. The reset
                    ' after the row undoes that.
                    Me.CdDevolucao = CInt(dtrChequeReapresentado.Item("Cd_Devolucao"))
                Else
                    Me.CdDevolucao = 0
                End If
                If dtrChequeReapresentado.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(dtrChequeReapresentado.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If dtrChequeReapresentado.Item("Ds_Historico") IsNot DBNull.Value Then
                    Me.DsHistorico = CStr(dtrChequeReapresentado.Item("Ds_Historico"))
                Else
                    Me.DsHistorico = String.Empty
                End If
                If dtrChequeReapresentado.Item("Dt_Debito") IsNot DBNull.Value Then
                    Me.DtDebito = CDate(dtrChequeReapresentado.Item("Dt_Debito"))
                Else
                    Me.DtDebito = Date.MinValue
                End If
                If dtrChequeReapresentado.Item("Dt_Deposito") IsNot DBNull.Value Then
                    Me.DtDeposito = CDate(dtrChequeReapresentado.Item("Dt_Deposito"))
                Else
                    Me.DtDeposito = Date.MinValue
                End If
                If dtrChequeReapresentado.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CBool(dtrChequeReapresentado.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If
                If dtrChequeReapresentado.Item("No_LanCcBancariaDebito") IsNot DBNull.Value Then
                    Me.NoLanCcBancariaDebito = CInt(dtrChequeReapresentado.Item("No_LanCcBancariaDebito"))
                Else
                    Me.NoLanCcBancariaDebito = 0
                End If
                If dtrChequeReapresentado.Item("No_LanCcBancariaDeposito") IsNot DBNull.Value Then
                    Me.NoLanCcBancariaDeposito = CInt(dtrChequeReapresentado.Item("No_LanCcBancariaDeposito"))
                Else
                    Me.NoLanCcBancariaDeposito = 0
                End If
                If dtrChequeReapresentado.Item("Vl_Cheque") IsNot DBNull.Value Then
                    Me.VlCheque = CDec(dtrChequeReapresentado.Item("Vl_Cheque"))
                Else
                    Me.VlCheque = 0
                End If
                If dtrChequeReapresentado.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(dtrChequeReapresentado.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Runs whether or not a row was found, so a freshly loaded object always reports
            ' unchanged.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure alike.
            If dtrChequeReapresentado IsNot Nothing Then
                dtrChequeReapresentado.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' An explicit Incluindo or Alterando mode skips the existence query.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else 
                Dim dao As IChequeReapresentadoDAL = Valor.FabricaDeDados.FabricarChequeReapresentadoDAL
                ' For any other mode, the stored key pair decides the path. Down this path
                ' _validar does not see Alterando, so the checksum check is skipped.
                If dao._existe(BDados, CdDevolucao, CdPessoaUsuaria) Then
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
        Try
            Dim dao As IChequeReapresentadoDAL = Valor.FabricaDeDados.FabricarChequeReapresentadoDAL
            ' A zero key receives the next identifier from the DAL before validation, so the
            ' CdDevolucao required check passes. The function returns the key actually used.
            If CdDevolucao = 0 Then
                CdDevolucao = _consultarIdentificadorChequeReapresentado(dao)
            End If            
            _validar()
            dao._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return CdDevolucao
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs, including the checksum query in Alterando mode, even when nothing
            ' differs and no write follows.
            _validar()
            Dim dao As IChequeReapresentadoDAL = Valor.FabricaDeDados.FabricarChequeReapresentadoDAL
            ' Costs one read of the stored row. The update is sent only when at least one of the
            ' twelve compared fields differs.
            If _registroFoiAlterado() Then
                dao._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dao As IChequeReapresentadoDAL = Valor.FabricaDeDados.FabricarChequeReapresentadoDAL
            ' Deletes by key pair with no validation and no prior load.
            dao._excluir(BDados, CdDevolucao, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#End Region

#Region " Metodos Auxiliares "
    ''' <summary>
    ''' Reloads a clone, not this object, so the pending values are not overwritten by the stored
    ''' ones. Example: VlCheque is 150 here and 100 in storage; the clone loads 100, the comparison
    ''' fails, and the result is True. If no stored row exists, the clone keeps the copied values
    ''' and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoOriginal As ChequeReapresentadoBO = Me._clonarObjeto
        objetoOriginal._consultar()
        Return Not Me._objetoEIgual(objetoOriginal)
    End Function

    ''' <summary>
    ''' Copies the same twelve fields that _objetoEIgual compares. NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando are not copied, so the clone starts with their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ChequeReapresentadoBO
        Dim retorno As New ChequeReapresentadoBO(BDados)
        With retorno
            .CdAgencia = CdAgencia
            .CdBanco = CdBanco
            .CdConta = CdConta
            .CdDevolucao = CdDevolucao
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsHistorico = DsHistorico
            .DtDebito = DtDebito
            .DtDeposito = DtDeposito
            .IcSincronizado = IcSincronizado
            .NoLanCcBancariaDebito = NoLanCcBancariaDebito
            .NoLanCcBancariaDeposito = NoLanCcBancariaDeposito
            .VlCheque = VlCheque
        End With
        Return retorno
    End Function

    ''' <summary>
    ''' Returns False on the first differing field. DsHistorico uses VB string comparison, so
    ''' Nothing and an empty string count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ChequeReapresentadoBO As ChequeReapresentadoBO) As Boolean
        With ChequeReapresentadoBO
            If .CdAgencia <> CdAgencia Then Return False
            If .CdBanco <> CdBanco Then Return False
            If .CdConta <> CdConta Then Return False
            If .CdDevolucao <> CdDevolucao Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .DsHistorico <> DsHistorico Then Return False
            If .DtDebito <> DtDebito Then Return False
            If .DtDeposito <> DtDeposito Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoLanCcBancariaDebito <> NoLanCcBancariaDebito Then Return False
            If .NoLanCcBancariaDeposito <> NoLanCcBancariaDeposito Then Return False
            If .VlCheque <> VlCheque Then Return False
        End With
        Return True
    End Function

#Region " Funções da Interface "

    ''' <summary>
    ''' Delegates to the DAL, which decides the next identifier, for example from data reached
    ''' through BDados.
    ''' </summary>
    Private Function _consultarIdentificadorChequeReapresentado(ByRef dal As IChequeReapresentadoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dao As IChequeReapresentadoDAL = Valor.FabricaDeDados.FabricarChequeReapresentadoDAL
        Dim listaExcecoes As New List(Of ExceptionValidacaoVO)
        Dim temErro As Boolean = False        
        ' Synchronization bypasses every rule, the checksum check included.
        If IcSincronizando Then Exit Sub
        
        ' Optimistic concurrency check. Example: the record was loaded with NoCheckSum 7 and the
        ' store now holds 8, so the update is rejected until the record is queried again.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
            Dim seqCheckSum As Integer = dao._obterNoCheckSum(BDados, CdDevolucao, CdPessoaUsuaria)
            If seqCheckSum <> NoCheckSum Then
                listaExcecoes.Add(New ExceptionValidacaoVO("CdDevolucao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        ' Each rule below appends to the list rather than throwing, so one exception reports every
        ' missing field at once. The dates, DsHistorico and IcSincronizado are not checked.
        If CdPessoaUsuaria = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            temErro = True
        End If

        ' During insert, _incluir has already filled a zero CdDevolucao, so this rule mainly
        ' affects updates.
        If CdDevolucao = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("CdDevolucao", "Obrigatório"))
            temErro = True
        End If

        If CdBanco = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("CdBanco", "Obrigatório"))
            temErro = True
        End If

        If CdAgencia = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("CdAgencia", "Obrigatório"))
            temErro = True
        End If

        If CdConta = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("CdConta", "Obrigatório"))
            temErro = True
        End If

        If NoLanCcBancariaDebito = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("NoLanCcBancariaDebito", "Obrigatório"))
            temErro = True
        End If

        If NoLanCcBancariaDeposito = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("NoLanCcBancariaDeposito", "Obrigatório"))
            temErro = True
        End If

        ' Zero is rejected, but negative values pass.
        If VlCheque = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("VlCheque", "Obrigatório"))
            temErro = True
        End If

        If temErro Then
            ' Thrown only once, after all rules have run. It carries the field-level list, and its
            ' message includes CdDevolucao.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Cheque Representado {0}", Me.CdDevolucao.ToString), Nothing, listaExcecoes)
        End If
    End Sub
#End Region

#End Region

End Class
