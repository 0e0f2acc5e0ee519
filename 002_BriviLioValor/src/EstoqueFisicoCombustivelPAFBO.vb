' Holds one physical fuel-stock row, keyed by user-person code, reference date and tank number,
' and loads, inserts, updates or deletes it through the DAL that FabricaDeDados builds. The
' tracked setters raise a dirty flag, and _consultar clears it after loading. _salvar picks insert
' or update from NoEdicaoObjeto, and falls back to a DAL existence query for any other mode.
' Writes pass through _validar first, and an update is sent only when a clone reread from the
' database differs from this object.
Imports BriviLio.Valor.Comum.Enumerador

Public Class EstoqueFisicoCombustivelPAFBO
#Region "Propriedades"
    Private _cdPessoaUsuaria As Integer
    Private _dtReferencia As DateTime
    Private _icImpressaoConcluida As Boolean
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Tank number, part of the key. A value of 0 counts as missing in _consultar and _validar, so
    ''' tank 0 can be neither queried nor saved.
    ''' </summary>
    Private _noTanque As Byte
    Private _qtEstoque As Decimal
    ''' <summary>
    ''' Row version set by _consultar. _validar compares it with the stored value only in Alteracao
    ''' mode. Its setter does not raise the dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar skips every check, including the required keys.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Cleared only at the end of _consultar. Limpar bypasses the setters and leaves it unchanged.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' The handle given here is passed to every DAL call and to clones made by _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' This property and every one below it down to QtEstoque set the dirty flag only when the
    ''' incoming value differs from the stored one.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtReferencia() As DateTime
        Get
            Return _dtReferencia
        End Get
        Set(value As DateTime)
            If _dtReferencia <> value Then
                _dtReferencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcImpressaoConcluida() As Boolean
        Get
            Return _icImpressaoConcluida
        End Get
        Set(value As Boolean)
            If _icImpressaoConcluida <> value Then
                _icImpressaoConcluida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque() As Byte
        Get
            Return _noTanque
        End Get
        Set(value As Byte)
            If _noTanque <> value Then
                _noTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoque() As Decimal
        Get
            Return _qtEstoque
        End Get
        Set(value As Decimal)
            If _qtEstoque <> value Then
                _qtEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


#End Region 'Propriedades

    ''' <summary>
    ''' Resets the data fields to type defaults: 0, False and DateTime.MinValue, with tank 0. The
    ''' cleared key then fails the checks in _consultar and _validar. Edit mode, sync mode and the
    ''' dirty flag stay as they were.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dtReferencia = Nothing
        _icImpressaoConcluida = Nothing
        _icSincronizado = Nothing
        _noTanque = Nothing
        _qtEstoque = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Comparing a value type with Nothing tests for its default, so user 0, date MinValue or
        ' tank 0 each stop the query here.
        If Me.CdPessoaUsuaria = Nothing OrElse
           Me.DtReferencia = Nothing OrElse
           Me.NoTanque = Nothing Then

            Throw New Exception("Erro na consulta da EstoqueFisicoCombustivelPAF, não foi informado o código para pesquisa")
        End If

        Dim EstoqueFisicoCombustivelPAFDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL
        Dim DbDataReader As Common.DbDataReader = Nothing
        Try
            DbDataReader = EstoqueFisicoCombustivelPAFDAL._consultar(BDados, Me.CdPessoaUsuaria, Me.DtReferencia, Me.NoTanque)

            ' Only the first row matters. With no row, the fields stay as they were, but the flag
            ' below is still cleared.
            If DbDataReader.Read Then
                ' A null column is stored as the type default; for example, a null
                ' Ic_ImpressaoConcluida becomes False.
                If Not DbDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = (DbDataReader("Cd_PessoaUsuaria")) Else Me.CdPessoaUsuaria = Nothing
                If Not DbDataReader("Dt_Referencia") Is DBNull.Value Then Me.DtReferencia = (DbDataReader("Dt_Referencia")) Else Me.DtReferencia = Nothing
                If Not DbDataReader("Ic_ImpressaoConcluida") Is DBNull.Value Then Me.IcImpressaoConcluida = (DbDataReader("Ic_ImpressaoConcluida")) Else Me.IcImpressaoConcluida = Nothing
                If Not DbDataReader("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = (DbDataReader("Ic_Sincronizado")) Else Me.IcSincronizado = Nothing
                ' The stored value is converted to Brivilio assignment, so a value outside 0 to
                ' 255 throws here.
                If Not DbDataReader("No_Tanque") Is DBNull.Value Then Me.NoTanque = (DbDataReader("No_Tanque")) Else Me.NoTanque = Nothing
                If Not DbDataReader("Qt_Estoque") Is DBNull.Value Then Me.QtEstoque = (DbDataReader("Qt_Estoque")) Else Me.QtEstoque = Nothing


                If Not DbDataReader("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = (DbDataReader("No_CheckSum")) Else Me.NoCheckSum = Nothing

            End If

            ' The setters above may have set the flag, so it is reset after loading to treat the
            ' loaded values as the baseline.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing happens whether loading succeeded or threw, provided the DAL returned a
            ' reader.
            If Not DbDataReader Is Nothing Then
                DbDataReader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Explicit Inclusao or Alteracao modes go straight to insert or update.
            If Me.NoEdicaoObjeto = TipoEdicao.Inclusao Then

                _incluir()

            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then

                _alterar()

            Else

                ' For any other mode the existence query decides. An update reached this way skips
                ' the version check, because that check requires NoEdicaoObjeto to be Alteracao.
                Dim EstoqueFisicoCombustivelPAFDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL
                If EstoqueFisicoCombustivelPAFDAL._existe(BDados, Me.CdPessoaUsuaria, Me.DtReferencia, Me.NoTanque) Then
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
    ''' The insert is reached only after _validar passes.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim EstoqueFisicoCombustivelPAFDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL

            _validar()
            EstoqueFisicoCombustivelPAFDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' _validar throws before the comparison read, and the DAL update is skipped when the reread
    ''' row already matches this object.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()

            Dim EstoqueFisicoCombustivelPAFDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL

            If _registroFoiAlterado() Then
                EstoqueFisicoCombustivelPAFDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Delete uses only the key, without _validar.
    ''' </summary>
    Friend Sub _excluir()
        Try

            Dim EstoqueFisicoCombustivelPAFDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL
            EstoqueFisicoCombustivelPAFDAL._excluir(BDados, Me.CdPessoaUsuaria, Me.DtReferencia, Me.NoTanque)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Rereads the stored row into a clone and reports whether it differs. For example, with
    ''' QtEstoque 500 here and 480 stored, the values differ and True is returned. When no row
    ''' matches the key, the clone keeps the copied values and False is returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim EstoqueFisicoCombustivelPAFBORetorno As EstoqueFisicoCombustivelPAFBO = _clonarObjeto()
        EstoqueFisicoCombustivelPAFBORetorno._consultar()

        Return Not (_objetoEIgual(EstoqueFisicoCombustivelPAFBORetorno))
    End Function

    ''' <summary>
    ''' Only the key and data fields are copied. The clone's _consultar needs just the key, and the
    ''' data fields are overwritten when a row is found.
    ''' </summary>
    Friend Function _clonarObjeto() As EstoqueFisicoCombustivelPAFBO
        _clonarObjeto = New EstoqueFisicoCombustivelPAFBO(BDados)
        With _clonarObjeto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtReferencia = Me.DtReferencia
            .IcImpressaoConcluida = Me.IcImpressaoConcluida
            .IcSincronizado = Me.IcSincronizado
            .NoTanque = Me.NoTanque
            .QtEstoque = Me.QtEstoque
        End With
    End Function

    ''' <summary>
    ''' Compares the six fields the clone copies. NoCheckSum is left out, so a row whose only change
    ''' is its version is treated as equal.
    ''' </summary>
    Friend Function _objetoEIgual(EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO) As Boolean
        With EstoqueFisicoCombustivelPAFBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            End If
            If Not .DtReferencia = Me.DtReferencia Then
                Return False
            End If
            If Not .IcImpressaoConcluida = Me.IcImpressaoConcluida Then
                Return False
            End If
            If Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If
            If Not .NoTanque = Me.NoTanque Then
                Return False
            End If
            If Not .QtEstoque = Me.QtEstoque Then
                Return False
            End If
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorEstoqueFisicoCombustivelPAF(ByRef dal As IEstoqueFisicoCombustivelPAFDAL) As Integer

        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim EstoqueFisicoCombustivelPAFDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL

        Dim ListExceptionVO As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim Erro As Boolean = False

        ' A syncing object returns here before any key or version check.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = TipoEdicao.Alteracao Then

            ' Example: if NoCheckSum was loaded as 12 and the database now returns 13, the save
            ' fails with a stale-record error, reported against NoTanque.
            Dim NoCheckSum As Integer = EstoqueFisicoCombustivelPAFDAL._obterNoCheckSum(BDados, CdPessoaUsuaria, DtReferencia, NoTanque)
            If Me.NoCheckSum <> NoCheckSum Then
                ListExceptionVO.Add(New ExceptionValidacaoVO("NoTanque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                Erro = True
            End If

        End If

        ' Missing keys are collected so that one exception lists them all; for example, user 0 and
        ' tank 0 give two entries.
        If Me.CdPessoaUsuaria = Nothing Then
            ListExceptionVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            Erro = True
        End If
        If Me.DtReferencia = Nothing Then
            ListExceptionVO.Add(New ExceptionValidacaoVO("DtReferencia", "Obrigatório"))
            Erro = True
        End If
        If Me.NoTanque = Nothing Then
            ListExceptionVO.Add(New ExceptionValidacaoVO("NoTanque", "Obrigatório"))
            Erro = True
        End If

        If Erro Then
            ' The message carries the tank number, for example "...Combustivel 0" when the tank is
            ' missing.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Estoque Fisico Combustivel {0}", Me.NoTanque.ToString), Nothing, ListExceptionVO)
        End If
    End Sub

End Class
