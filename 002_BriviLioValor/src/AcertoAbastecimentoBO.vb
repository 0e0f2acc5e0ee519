''' <summary>
''' Holds one fuel-settlement record, identified by the pair CdPessoaUsuaria and
''' NoAcertoAbastecimento, and moves it to and from storage through the IAcertoAbastecimentoDAL that
''' FabricaDeDados supplies. The property setters track unsaved edits, and _consultar loads a stored
''' row and clears that tracking. _salvar picks insert or update from NoEdicaoObjeto, or from an
''' existence check on the key pair. Before an update, the stored row is read into a clone and
''' compared with this object, so an unchanged record is never written. Both write paths run
''' _validar first, and _validar is skipped entirely while IcSincronizando is set.
''' </summary>
Public Class AcertoAbastecimentoBO

#Region " Atributos!"

    Private _cdFuncionario As System.Int32
    Private _cdPessoaUsuaria As System.Int32
    Private _hrAcertoAbastecimento As System.DateTime
    Private _icSincronizado As System.Boolean
    Private _noAcertoAbastecimento As System.Int32
    Private _vlAcertoAbastecimento As System.Decimal
    ''' <summary>
    ''' Not marked as a change by its setter and left out of _clonarObjeto and _objetoEIgual, so a
    ''' checksum difference alone never causes an update.
    ''' </summary>
    Private _noCheckSum As System.Int32
    ''' <summary>
    ''' Decides whether _salvar inserts or updates; any value other than Incluir or Alterar falls
    ''' back to an existence check in storage.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As System.Boolean
    ''' <summary>
    ''' Nothing on a Boolean is False, so a new object starts as unchanged. Setters whose value
    ''' differs set it to True, and only _consultar sets it back to False.
    ''' </summary>
    Private _icFoiAtualizado As System.Boolean = Nothing
    ''' <summary>
    ''' The same BancoDeDados is handed to every DAL call and to clones made by _clonarObjeto.
    ''' </summary>
    Private _BDados As BancoDeDados

#End Region

#Region " Construtor!"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades!"

    Public Property CdFuncionario() As System.Int32
        Get
            Return _cdFuncionario
        End Get
        Set(valor As System.Int32)
            ' Assigning the value already held does not flag the object as changed; the other
            ' tracked setters follow the same rule.
            If _cdFuncionario <> valor Then
                _cdFuncionario = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As System.Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(valor As System.Int32)
            If _cdPessoaUsuaria <> valor Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrAcertoAbastecimento() As System.DateTime
        Get
            Return _hrAcertoAbastecimento
        End Get
        Set(valor As System.DateTime)
            If _hrAcertoAbastecimento <> valor Then
                _hrAcertoAbastecimento = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As System.Boolean
        Get
            Return _icSincronizado
        End Get
        Set(valor As System.Boolean)
            If _icSincronizado <> valor Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAcertoAbastecimento() As System.Int32
        Get
            Return _noAcertoAbastecimento
        End Get
        Set(valor As System.Int32)
            If _noAcertoAbastecimento <> valor Then
                _noAcertoAbastecimento = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAcertoAbastecimento() As System.Decimal
        Get
            Return _vlAcertoAbastecimento
        End Get
        Set(valor As System.Decimal)
            If _vlAcertoAbastecimento <> valor Then
                _vlAcertoAbastecimento = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As System.Int32
        Get
            Return _noCheckSum
        End Get
        Set(valor As System.Int32)
            _noCheckSum = valor
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(valor As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = valor
        End Set
    End Property

    Public Property IcSincronizando() As System.Boolean
        Get
            Return _icSincronizando
        End Get
        Set(valor As System.Boolean)
            _icSincronizando = valor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region " Métodos públicos!"

    ''' <summary>
    ''' Resets only the field values to their type defaults (0, False, DateTime.MinValue). It does
    ''' not touch the change flag, the edit mode, the sync flag or the database.
    ''' </summary>
    Public Sub Limpar()
        _cdFuncionario = Nothing
        _cdPessoaUsuaria = Nothing
        _hrAcertoAbastecimento = Nothing
        _icSincronizado = Nothing
        _noAcertoAbastecimento = Nothing
        _vlAcertoAbastecimento = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Métodos friend!"

    Friend Sub _consultar()
        ' Both parts of the key must be non-zero. The DAL is then queried with only these two
        ' values; the Nothing arguments leave its other filters unset.
        If CdPessoaUsuaria = 0 OrElse NoAcertoAbastecimento = 0 Then
            Throw New System.Exception("Erro na consulta da AcertoAbastecimento, não foi informado o código para pesquisa")
        End If
        Dim DAL As IAcertoAbastecimentoDAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Try
            dr = DAL._consultar(BDados, Nothing, CdPessoaUsuaria, Nothing, Nothing, NoAcertoAbastecimento)
            ' Only the first row is read. If no row matches, the fields keep their current values,
            ' but the change flag is still reset below.
            If dr.Read() Then
                ' A DBNull column becomes the type default, for example 0 or DateTime.MinValue.
                ' Values go through the setters, which may flag changes, so the flag is cleared
                ' only after every column is read.
                If Not dr("Cd_Funcionario") Is System.DBNull.Value Then
                    CdFuncionario = CInt(dr("Cd_Funcionario"))
                Else
                    CdFuncionario = Nothing
                End If
                If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If Not dr("Hr_AcertoAbastecimento") Is System.DBNull.Value Then
                    HrAcertoAbastecimento = CDate(dr("Hr_AcertoAbastecimento"))
                Else
                    HrAcertoAbastecimento = Nothing
                End If
                If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then
                    IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    IcSincronizado = Nothing
                End If
                If Not dr("No_AcertoAbastecimento") Is System.DBNull.Value Then
                    NoAcertoAbastecimento = CInt(dr("No_AcertoAbastecimento"))
                Else
                    NoAcertoAbastecimento = Nothing
                End If
                If Not dr("Vl_AcertoAbastecimento") Is System.DBNull.Value Then
                    VlAcertoAbastecimento = CDec(dr("Vl_AcertoAbastecimento"))
                Else
                    VlAcertoAbastecimento = Nothing
                End If
                If Not dr("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    NoCheckSum = Nothing
                End If
            End If
            _icFoiAtualizado = False
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The reader is closed on both success and error paths, so the connection is not left
            ' holding an open reader.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' For example, Alterar goes straight to _alterar. An unset mode runs _existe on
            ' (CdPessoaUsuaria, NoAcertoAbastecimento) and updates if the row exists, otherwise
            ' inserts.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim DAL As IAcertoAbastecimentoDAL
                DAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL()
                If DAL._existe(BDados, CdPessoaUsuaria, NoAcertoAbastecimento) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim AcertoAbastecimento As IAcertoAbastecimentoDAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL
            ' A zero number means none has been assigned, so one is fetched from the DAL before
            ' validation. The validation message and the returned value then carry the new number.
            If NoAcertoAbastecimento = Nothing Then
                NoAcertoAbastecimento = _consultarIdentificadorAcertoAbastecimento(AcertoAbastecimento)
            End If
            _validar()
            AcertoAbastecimento._incluir(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return NoAcertoAbastecimento
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs before the comparison with storage, so invalid data throws even when
            ' nothing differs from the stored row.
            _validar()
            Dim AcertoAbastecimento As IAcertoAbastecimentoDAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL
            ' When the stored row equals this object, the method leaves without calling the DAL's
            ' _alterar.
            If Not _registroFoiAlterado() Then
                Exit Function
            End If
            AcertoAbastecimento._alterar(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return NoAcertoAbastecimento
    End Function

    Friend Sub _excluir()
        Try
            Dim AcertoAbastecimento As IAcertoAbastecimentoDAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL
            AcertoAbastecimento._excluir(BDados, CdPessoaUsuaria, NoAcertoAbastecimento)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries this object's key, and _consultar then overwrites its fields with the
        ' stored row. For example, a local VlAcertoAbastecimento of 10.50 against a stored 10.00
        ' makes the objects unequal, so this returns True. The clone's keys must be non-zero, or
        ' _consultar throws.
        Dim BO As AcertoAbastecimentoBO = _clonarObjeto()
        BO._consultar()
        Return Not _objetoEIgual(BO)
    End Function

    Friend Function _clonarObjeto() As AcertoAbastecimentoBO
        ' The clone shares this object's BancoDeDados. NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando are not copied.
        Dim BO As New AcertoAbastecimentoBO(BDados)
        With BO
            .CdFuncionario = CdFuncionario
            .CdPessoaUsuaria = CdPessoaUsuaria
            .HrAcertoAbastecimento = HrAcertoAbastecimento
            .IcSincronizado = IcSincronizado
            .NoAcertoAbastecimento = NoAcertoAbastecimento
            .VlAcertoAbastecimento = VlAcertoAbastecimento
        End With
        Return BO
    End Function

    Friend Function _objetoEIgual(AcertoAbastecimentoBO As AcertoAbastecimentoBO) As Boolean
        With AcertoAbastecimentoBO
            ' Compares the same six fields that _clonarObjeto copies and returns False at the
            ' first difference.
            If .CdFuncionario <> CdFuncionario Then
                Return False
            ElseIf .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            ElseIf .HrAcertoAbastecimento <> HrAcertoAbastecimento Then
                Return False
            ElseIf .IcSincronizado <> IcSincronizado Then
                Return False
            ElseIf .NoAcertoAbastecimento <> NoAcertoAbastecimento Then
                Return False
            ElseIf .VlAcertoAbastecimento <> VlAcertoAbastecimento Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

#End Region

#Region " Métodos privados!"

    Private Function _consultarIdentificadorAcertoAbastecimento(ByRef dal As IAcertoAbastecimentoDAL) As System.Int32
        ' The DAL produces the next identifier from the database. Its scope is not narrowed by
        ' CdPessoaUsuaria here.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim DAL As IAcertoAbastecimentoDAL
        DAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL()
        Dim lsExceptions As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        ' While synchronizing, every check below is skipped, not just some of them.
        If IcSincronizando Then
            '' se estiver sincronizando , não vamos validar alguns campos
            Exit Sub
        End If
        ' Comparing a value type with Nothing tests for its default: 0 for the codes,
        ' DateTime.MinValue for the time.
        If CdPessoaUsuaria = Nothing Then
            lsExceptions.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If
        If HrAcertoAbastecimento = Nothing Then
            lsExceptions.Add(New ExceptionValidacaoVO("HrAcertoAbastecimento", "Obrigatório"))
            icErro = True
        End If
        If CdFuncionario = Nothing Then
            lsExceptions.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório"))
            icErro = True
        End If
        ' All missing fields are collected before a single throw. For example, CdPessoaUsuaria = 0
        ' and CdFuncionario = 0 give one ErroValidacaoException whose list has two entries.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NoAcertoAbastecimento.ToString), Nothing, lsExceptions)
        End If
    End Sub

#End Region

End Class
