' Holds one consolidated stock row, keyed by user-person code, product code and reference date,
' and moves it to and from the database through the DAL that FabricaDeDados builds. The tracked
' setters raise a dirty flag, and _consultar clears it after loading, so FoiAtualizado reports
' edits made since the last load. _salvar picks insert or update from NoEdicaoObjeto, and asks the
' DAL whether the key exists when the mode is neither. Both write paths call _validar first. The
' update path also rereads the stored row through a clone and skips the write when nothing
' differs.
Imports BriviLio.Valor.Comum.Enumerador

Public Class EstoqueConsolidadoBO
#Region "Propriedades"
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _dtReferencia As DateTime
    Private _icSincronizado As Boolean
    Private _noChecksumPAF As Integer
    Private _qtEstoque As Decimal
    Private _vlCustoMedio As Decimal
    Private _vlIcmsRecuperar As Decimal
    ''' <summary>
    ''' Row version filled by _consultar. In Alteracao mode _validar compares it with the value the
    ''' DAL returns for the key and refuses the save when they differ. Its setter does not touch the
    ''' dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the save path in _salvar and decides whether _validar runs the version check.
    ''' Neither Limpar nor _consultar changes it.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the required keys nor the version are
    ''' checked.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: the tracked setters set it, and only the end of _consultar clears it. Limpar
    ''' writes the fields directly, so it leaves this flag as it was.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Connection handle passed to every DAL call made by this object and its clones; DefinirBDados
    ''' can replace it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Every property from here down to VlIcmsRecuperar follows this pattern: a different value
    ''' sets the dirty flag, and an equal value leaves it unchanged.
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

    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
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

    Public Property NoChecksumPAF() As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(value As Integer)
            If _noChecksumPAF <> value Then
                _noChecksumPAF = value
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

    Public Property VlCustoMedio() As Decimal
        Get
            Return _vlCustoMedio
        End Get
        Set(value As Decimal)
            If _vlCustoMedio <> value Then
                _vlCustoMedio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlIcmsRecuperar() As Decimal
        Get
            Return _vlIcmsRecuperar
        End Get
        Set(value As Decimal)
            If _vlIcmsRecuperar <> value Then
                _vlIcmsRecuperar = value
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
    ''' Resets the data fields to their type defaults (0, False, DateTime.MinValue). Afterwards the
    ''' key checks in _consultar and _validar treat the object as having no key. NoEdicaoObjeto,
    ''' IcSincronizando and the dirty flag are kept.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _dtReferencia = Nothing
        _icSincronizado = Nothing
        _noChecksumPAF = Nothing
        _qtEstoque = Nothing
        _vlCustoMedio = Nothing
        _vlIcmsRecuperar = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' On value types "= Nothing" tests for the default, so a product code of 0 or a date equal
        ' to DateTime.MinValue counts as missing and stops the query.
        If Me.CdPessoaUsuaria = Nothing OrElse
           Me.CdProduto = Nothing OrElse
           Me.DtReferencia = Nothing Then

            Throw New Exception("Erro na consulta da EstoqueConsolidado, não foi informado o código para pesquisa")
        End If

        Dim EstoqueConsolidadoDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL
        Dim DbDataReader As Common.DbDataReader = Nothing
        Try
            DbDataReader = EstoqueConsolidadoDAL._consultar(BDados, Me.CdPessoaUsuaria, Me.CdProduto, Me.DtReferencia)

            ' Only the first row is read. If no row is found, every field keeps its current value,
            ' yet the dirty flag is still cleared below.
            If DbDataReader.Read Then
                ' A DBNull column becomes the type default; for example, a null Qt_Estoque leaves
                ' QtEstoque at 0.
                If Not DbDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = (DbDataReader("Cd_PessoaUsuaria")) Else Me.CdPessoaUsuaria = Nothing
                If Not DbDataReader("Cd_Produto") Is DBNull.Value Then Me.CdProduto = (DbDataReader("Cd_Produto")) Else Me.CdProduto = Nothing
                If Not DbDataReader("Dt_Referencia") Is DBNull.Value Then Me.DtReferencia = (DbDataReader("Dt_Referencia")) Else Me.DtReferencia = Nothing
                If Not DbDataReader("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = (DbDataReader("Ic_Sincronizado")) Else Me.IcSincronizado = Nothing
                If Not DbDataReader("No_ChecksumPAF") Is DBNull.Value Then Me.NoChecksumPAF = (DbDataReader("No_ChecksumPAF")) Else Me.NoChecksumPAF = Nothing
                If Not DbDataReader("Qt_Estoque") Is DBNull.Value Then Me.QtEstoque = (DbDataReader("Qt_Estoque")) Else Me.QtEstoque = Nothing
                If Not DbDataReader("Vl_CustoMedio") Is DBNull.Value Then Me.VlCustoMedio = (DbDataReader("Vl_CustoMedio")) Else Me.VlCustoMedio = Nothing
                If Not DbDataReader("Vl_IcmsRecuperar") Is DBNull.Value Then Me.VlIcmsRecuperar = (DbDataReader("Vl_IcmsRecuperar")) Else Me.VlIcmsRecuperar = Nothing


                If Not DbDataReader("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = (DbDataReader("No_CheckSum")) Else Me.NoCheckSum = Nothing

            End If

            ' The setters above may have raised the flag, so it is cleared last to mark the loaded
            ' state as unmodified.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even when loading throws. It is still Nothing if the DAL call
            ' itself failed.
            If Not DbDataReader Is Nothing Then
                DbDataReader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Inclusao always inserts and Alteracao always updates, with no existence query.
            If Me.NoEdicaoObjeto = TipoEdicao.Inclusao Then

                _incluir()

            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then

                _alterar()

            Else

                ' Any other mode asks the DAL whether the key exists. On this path NoEdicaoObjeto
                ' is not Alteracao, so an update chosen here skips the version check in _validar.
                Dim EstoqueConsolidadoDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL
                If EstoqueConsolidadoDAL._existe(BDados, Me.CdPessoaUsuaria, Me.CdProduto, Me.DtReferencia) Then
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
    ''' Validation must pass before the whole object is handed to the DAL insert.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim EstoqueConsolidadoDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL

            _validar()
            EstoqueConsolidadoDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation runs first, so a missing key or a stale version throws before the extra read in
    ''' _registroFoiAlterado. The DAL update runs only when the stored row differs from this object.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()

            Dim EstoqueConsolidadoDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL

            If _registroFoiAlterado() Then
                EstoqueConsolidadoDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by key alone with no validation, so a zero key is passed straight to the DAL.
    ''' </summary>
    Friend Sub _excluir()
        Try

            Dim EstoqueConsolidadoDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL
            EstoqueConsolidadoDAL._excluir(BDados, Me.CdPessoaUsuaria, Me.CdProduto, Me.DtReferencia)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Compares this object with a fresh read of its own key. For example, with QtEstoque 10 here
    ''' and 8 stored, the clone loads 8, the comparison fails, and True is returned. If no row
    ''' matches, the clone keeps the copied values and False is returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' A clone is reread so that the pending values on this object are not overwritten.
        Dim EstoqueConsolidadoBORetorno As EstoqueConsolidadoBO = _clonarObjeto()
        EstoqueConsolidadoBORetorno._consultar()

        Return Not (_objetoEIgual(EstoqueConsolidadoBORetorno))
    End Function

    ''' <summary>
    ''' Copies the key and data fields through the setters. NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando are not copied; _consultar on the clone needs only the key.
    ''' </summary>
    Friend Function _clonarObjeto() As EstoqueConsolidadoBO
        _clonarObjeto = New EstoqueConsolidadoBO(BDados)
        With _clonarObjeto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .DtReferencia = Me.DtReferencia
            .IcSincronizado = Me.IcSincronizado
            .NoChecksumPAF = Me.NoChecksumPAF
            .QtEstoque = Me.QtEstoque
            .VlCustoMedio = Me.VlCustoMedio
            .VlIcmsRecuperar = Me.VlIcmsRecuperar
        End With
    End Function

    ''' <summary>
    ''' Field-by-field equality over the same fields the clone copies. NoCheckSum is not compared,
    ''' so two rows that differ only in version count as equal. Decimals compare by value, so 8.0
    ''' equals 8.00.
    ''' </summary>
    Friend Function _objetoEIgual(EstoqueConsolidadoBO As EstoqueConsolidadoBO) As Boolean
        With EstoqueConsolidadoBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            End If
            If Not .CdProduto = Me.CdProduto Then
                Return False
            End If
            If Not .DtReferencia = Me.DtReferencia Then
                Return False
            End If
            If Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If
            If Not .NoChecksumPAF = Me.NoChecksumPAF Then
                Return False
            End If
            If Not .QtEstoque = Me.QtEstoque Then
                Return False
            End If
            If Not .VlCustoMedio = Me.VlCustoMedio Then
                Return False
            End If
            If Not .VlIcmsRecuperar = Me.VlIcmsRecuperar Then
                Return False
            End If
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorEstoqueConsolidado(ByRef dal As IEstoqueConsolidadoDAL) As Integer

        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim EstoqueConsolidadoDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL

        Dim ListExceptionVO As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim Erro As Boolean = False

        ' This exit comes before every check, so a syncing object with zero keys still reaches the
        ' DAL insert or update.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = TipoEdicao.Alteracao Then

            ' Version check: if this object loaded NoCheckSum 5 and another writer has since moved
            ' the stored value to 6, then 5 <> 6 adds an error and the save is refused until the
            ' row is reloaded.
            Dim NoCheckSum As Integer = EstoqueConsolidadoDAL._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProduto, DtReferencia)
            If Me.NoCheckSum <> NoCheckSum Then
                ListExceptionVO.Add(New ExceptionValidacaoVO("CdProduto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                Erro = True
            End If

        End If

        ' Errors are collected, not thrown one at a time, so the caller sees every missing key in
        ' one ErroValidacaoException. For example, product 0 together with date MinValue gives two
        ' entries.
        If Me.CdPessoaUsuaria = Nothing Then
            ListExceptionVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            Erro = True
        End If
        If Me.CdProduto = Nothing Then
            ListExceptionVO.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            Erro = True
        End If
        If Me.DtReferencia = Nothing Then
            ListExceptionVO.Add(New ExceptionValidacaoVO("DtReferencia", "Obrigatório"))
            Erro = True
        End If

        If Erro Then
            ' The message carries the product code, for example "...Estoque Consolidado 0" when
            ' the product is missing.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Estoque Consolidado {0}", Me.CdProduto.ToString), Nothing, ListExceptionVO)
        End If
    End Sub

End Class
