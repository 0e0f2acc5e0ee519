' Holds one stock record keyed by employee, user person, product, opening date and sequence
' number. It tracks whether its business fields change and persists the record through an
' IEstoquePVDAL from FabricaDeDados, using the shared BancoDeDados handle. Each business setter
' raises a dirty flag only when the value actually differs, and _consultar loads a row through
' those setters and then clears that flag. _salvar picks insert or update from NoEdicaoObjeto or,
' failing that, from whether the key already exists. Both paths run _validar first, and an update
' is sent only when a freshly read copy of the stored row differs from this object.
Imports BriviLio.Valor.Comum.Enumerador
''' <summary>
''' _consultar and _validar require the five key fields CdFuncionario, CdPessoaUsuaria, CdProduto,
''' DtAbertura and NoSequencial, and they treat a zero or the default Date as not informed.
''' </summary>
Public Class EstoquePVBO

#Region " Propriedades e Métodos "

    Private _cdFuncionario As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _dtAbertura As Date
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Byte, so the sequence ranges from 0 to 255; 0 counts as missing in _consultar and _validar,
    ''' which leaves 1 to 255 usable.
    ''' </summary>
    Private _noSequencial As Byte
    Private _qtAbertura As Decimal
    Private _qtDevolucao As Decimal
    Private _qtEntrada As Decimal
    Private _qtFechamento As Decimal
    Private _qtTotalVenda As Decimal
    Private _qtVendaCF As Decimal
    Private _qtVendaCFCaixaControlado As Decimal
    Private _qtVendaNF As Decimal
    Private _vlPreco As Decimal
    ''' <summary>
    ''' Loaded from the database by _consultar; on updates, _validar compares it with the stored
    ''' checksum to reject outdated edits, and its setter never raises the dirty flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides the branch taken in _salvar and whether _validar runs the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, skipping the checksum comparison and every
    ''' required-field check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by the business-field setters and cleared at the end of _consultar; it is
    ''' exposed through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal value As Integer)
            ' Setters compare before assigning, so writing the same value leaves the dirty flag
            ' untouched; each business property below follows this pattern.
            If _cdFuncionario <> value Then
                _cdFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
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
        Set(ByVal value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtAbertura() As Date
        Get
            Return _dtAbertura
        End Get
        Set(ByVal value As Date)
            If _dtAbertura <> value Then
                _dtAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequencial() As Byte
        Get
            Return _noSequencial
        End Get
        Set(ByVal value As Byte)
            If _noSequencial <> value Then
                _noSequencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAbertura() As Decimal
        Get
            Return _qtAbertura
        End Get
        Set(ByVal value As Decimal)
            If _qtAbertura <> value Then
                _qtAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDevolucao() As Decimal
        Get
            Return _qtDevolucao
        End Get
        Set(ByVal value As Decimal)
            If _qtDevolucao <> value Then
                _qtDevolucao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEntrada() As Decimal
        Get
            Return _qtEntrada
        End Get
        Set(ByVal value As Decimal)
            If _qtEntrada <> value Then
                _qtEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtFechamento() As Decimal
        Get
            Return _qtFechamento
        End Get
        Set(ByVal value As Decimal)
            If _qtFechamento <> value Then
                _qtFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtTotalVenda() As Decimal
        Get
            Return _qtTotalVenda
        End Get
        Set(ByVal value As Decimal)
            If _qtTotalVenda <> value Then
                _qtTotalVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVendaCF() As Decimal
        Get
            Return _qtVendaCF
        End Get
        Set(ByVal value As Decimal)
            If _qtVendaCF <> value Then
                _qtVendaCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVendaCFCaixaControlado() As Decimal
        Get
            Return _qtVendaCFCaixaControlado
        End Get
        Set(ByVal value As Decimal)
            If _qtVendaCFCaixaControlado <> value Then
                _qtVendaCFCaixaControlado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVendaNF() As Decimal
        Get
            Return _qtVendaNF
        End Get
        Set(ByVal value As Decimal)
            If _qtVendaNF <> value Then
                _qtVendaNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlPreco() As Decimal
        Get
            Return _vlPreco
        End Get
        Set(ByVal value As Decimal)
            If _vlPreco <> value Then
                _vlPreco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Assigns the fields directly instead of through the setters, so the dirty flag,
    ''' NoEdicaoObjeto, IcSincronizando and the database handle keep their values. Nothing on these
    ''' value-type fields yields 0, False or the default Date.
    ''' </summary>
    Public Sub Limpar()
        _cdFuncionario = 0
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _dtAbertura = Nothing
        _icSincronizado = Nothing
        _noSequencial = 0
        _qtAbertura = Nothing
        _qtDevolucao = Nothing
        _qtEntrada = Nothing
        _qtFechamento = Nothing
        _qtTotalVenda = Nothing
        _qtVendaCF = Nothing
        _qtVendaCFCaixaControlado = Nothing
        _qtVendaNF = Nothing
        _vlPreco = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the handle passed to every later DAL call, including those made by clones created
    ''' afterwards, since _clonarObjeto reuses this handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region "Funções SIMPLIFICADO"

#Region " Funções de manipulação de dados (CRUD) "

    ''' <summary>
    ''' Loads the stored row matching the five key fields into this object and overwrites its
    ''' current values; if no row matches, the fields keep what they had.
    ''' </summary>
    Friend Sub _consultar()

        ' The lookup is rejected unless all five keys are non-default, before any DAL call. For
        ' example, keys 10, 3 and 7 with a set date still throw here when NoSequencial is 0.
        If (Not (Me.CdFuncionario <> Nothing AndAlso Me.CdPessoaUsuaria <> Nothing AndAlso Me.CdProduto <> Nothing AndAlso Me.DtAbertura <> Nothing) OrElse Me.NoSequencial = Nothing) Then
            Throw New Exception("Erro na consulta da EstoquePV, não foi informado o código para pesquisa")
        End If

        Dim dal As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL
        Dim rs As System.Data.Common.DbDataReader = Nothing

        Try

            rs = dal._consultar(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.CdProduto, Me.DtAbertura, Me.NoSequencial)

            ' Only the first row is read, and a DBNull column is turned into the type's default
            ' (0, False or the default Date).
            If (rs.Read) Then

                If rs("Cd_Funcionario") IsNot DBNull.Value Then
                    Me.CdFuncionario = rs("Cd_Funcionario")
                Else
                    Me.CdFuncionario = CInt(Nothing)
                End If
                If rs("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = rs("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = CInt(Nothing)
                End If
                If rs("Cd_Produto") IsNot DBNull.Value Then
                    Me.CdProduto = rs("Cd_Produto")
                Else
                    Me.CdProduto = CInt(Nothing)
                End If
                If rs("Dt_Abertura") IsNot DBNull.Value Then
                    Me.DtAbertura = rs("Dt_Abertura")
                Else
                    Me.DtAbertura = CDate(Nothing)
                End If
                If rs("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = rs("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = CBool(Nothing)
                End If
                If rs("No_Sequencial") IsNot DBNull.Value Then
                    Me.NoSequencial = rs("No_Sequencial")
                Else
                    Me.NoSequencial = CByte(Nothing)
                End If
                If rs("Qt_Abertura") IsNot DBNull.Value Then
                    Me.QtAbertura = rs("Qt_Abertura")
                Else
                    Me.QtAbertura = CDec(Nothing)
                End If
                If rs("Qt_Devolucao") IsNot DBNull.Value Then
                    Me.QtDevolucao = rs("Qt_Devolucao")
                Else
                    Me.QtDevolucao = CDec(Nothing)
                End If
                If rs("Qt_Entrada") IsNot DBNull.Value Then
                    Me.QtEntrada = rs("Qt_Entrada")
                Else
                    Me.QtEntrada = CDec(Nothing)
                End If
                If rs("Qt_Fechamento") IsNot DBNull.Value Then
                    Me.QtFechamento = rs("Qt_Fechamento")
                Else
                    Me.QtFechamento = CDec(Nothing)
                End If
                If rs("Qt_TotalVenda") IsNot DBNull.Value Then
                    Me.QtTotalVenda = rs("Qt_TotalVenda")
                Else
                    Me.QtTotalVenda = CDec(Nothing)
                End If
                If rs("Qt_VendaCF") IsNot DBNull.Value Then
                    Me.QtVendaCF = rs("Qt_VendaCF")
                Else
                    Me.QtVendaCF = CDec(Nothing)
                End If
                If rs("Qt_VendaCFCaixaControlado") IsNot DBNull.Value Then
                    Me.QtVendaCFCaixaControlado = rs("Qt_VendaCFCaixaControlado")
                Else
                    Me.QtVendaCFCaixaControlado = CDec(Nothing)
                End If
                If rs("Qt_VendaNF") IsNot DBNull.Value Then
                    Me.QtVendaNF = rs("Qt_VendaNF")
                Else
                    Me.QtVendaNF = CDec(Nothing)
                End If
                If rs("Vl_Preco") IsNot DBNull.Value Then
                    Me.VlPreco = rs("Vl_Preco")
                Else
                    Me.VlPreco = CDec(Nothing)
                End If
                If rs("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = rs("No_CheckSum")
                Else
                    Me.NoCheckSum = CInt(Nothing)
                End If
            End If

            ' Cleared after the assignments through the setters, so a freshly loaded object
            ' reports FoiAtualizado as False whether or not a row was found.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed after success or failure; rs is still Nothing if the DAL call
            ' itself threw, hence the check.
            If Not (rs Is Nothing) Then
                rs.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' An explicit Insercao or Alteracao decides directly; any other edit mode asks the DAL whether
    ''' the key exists and then updates or inserts.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Insercao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                Dim dal As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL
                ' On this branch NoEdicaoObjeto is not Alteracao, so _validar skips the checksum
                ' comparison even when the update path is taken.
                If dal._existe(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.CdProduto, Me.DtAbertura, Me.NoSequencial) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs first, so an object failing it never reaches the DAL insert; the failure
    ''' propagates as ErroValidacaoException.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation runs before the change check, so an outdated checksum or a missing key fails even
    ''' when nothing differs from the stored row.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()

            Dim dal As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL

            ' The DAL update is skipped when the stored row already equals this object, so no
            ' write is issued for an unchanged record.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the five key fields alone, with no validation and no checksum comparison.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL

            dal._excluir(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.CdProduto, Me.DtAbertura, Me.NoSequencial)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Funções auxiliares "

    ''' <summary>
    ''' Clones this object, lets the clone overwrite its fields from the database, then compares the
    ''' two. Example: if QtEntrada is 5 here and 3 in the stored row, the clone ends with 3 and the
    ''' method returns True. If no row matches, the clone keeps this object's values and the result
    ''' is False. If any key is zero, the clone's _consultar throws.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoAntigo As EstoquePVBO = Me._clonarObjeto
        objetoAntigo._consultar()
        Return Not Me._objetoEIgual(objetoAntigo)
    End Function

    ''' <summary>
    ''' Copies the fifteen business fields through the setters and shares this object's database
    ''' handle. NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, and the setters may
    ''' raise the clone's own dirty flag.
    ''' </summary>
    Friend Function _clonarObjeto() As EstoquePVBO
        Dim novoObjeto As New EstoquePVBO(Me.BDados)
        With novoObjeto
            .CdFuncionario = Me.CdFuncionario
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .DtAbertura = Me.DtAbertura
            .IcSincronizado = Me.IcSincronizado
            .NoSequencial = Me.NoSequencial
            .QtAbertura = Me.QtAbertura
            .QtDevolucao = Me.QtDevolucao
            .QtEntrada = Me.QtEntrada
            .QtFechamento = Me.QtFechamento
            .QtTotalVenda = Me.QtTotalVenda
            .QtVendaCF = Me.QtVendaCF
            .QtVendaCFCaixaControlado = Me.QtVendaCFCaixaControlado
            .QtVendaNF = Me.QtVendaNF
            .VlPreco = Me.VlPreco
        End With
        Return novoObjeto
    End Function

    ''' <summary>
    ''' Checks the same fifteen fields that _clonarObjeto copies and stops at the first difference;
    ''' NoCheckSum and the state flags are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal EstoquePVBO As EstoquePVBO) As Boolean
        With EstoquePVBO
            If .CdFuncionario <> Me.CdFuncionario Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdProduto <> Me.CdProduto Then Return False
            If .DtAbertura <> Me.DtAbertura Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoSequencial <> Me.NoSequencial Then Return False
            If .QtAbertura <> Me.QtAbertura Then Return False
            If .QtDevolucao <> Me.QtDevolucao Then Return False
            If .QtEntrada <> Me.QtEntrada Then Return False
            If .QtFechamento <> Me.QtFechamento Then Return False
            If .QtTotalVenda <> Me.QtTotalVenda Then Return False
            If .QtVendaCF <> Me.QtVendaCF Then Return False
            If .QtVendaCFCaixaControlado <> Me.QtVendaCFCaixaControlado Then Return False
            If .QtVendaNF <> Me.QtVendaNF Then Return False
            If .VlPreco <> Me.VlPreco Then Return False
            Return True
        End With
    End Function

    ''' <summary>
    ''' Delegates to the DAL identifier lookup with this object's database handle; the DAL instance
    ''' is supplied by the caller rather than created here.
    ''' </summary>
    Private Function _consultarIdentificadorEstoquePV(ByRef dal As IEstoquePVDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every failure into one list and throws a single ErroValidacaoException, so the
    ''' caller sees all missing fields at once instead of only the first.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IEstoquePVDAL = FabricaDeDados.FabricarEstoquePVDAL()


        Dim val As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        ' Sync mode bypasses every check below, so a synchronizing object is saved without
        ' checksum or required-field validation.
        If Me.IcSincronizando = True Then Exit Sub

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            ' The checksum held since _consultar must equal the one stored now; any difference
            ' marks this object as outdated and blocks the update.
            Dim noCheckSumBanco As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.CdProduto, Me.DtAbertura, Me.NoSequencial)
            If noCheckSumBanco <> Me.NoCheckSum Then
                ' The outdated-record error is reported under the NoSequencial key.
                val.Add(New ExceptionValidacaoVO("NoSequencial", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' Each key check treats the type's default, 0 or the default Date, as not informed.
        If Me.CdPessoaUsuaria = Nothing Then
            val.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erro = True
        End If

        If Me.CdFuncionario = Nothing Then
            val.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório"))
            erro = True
        End If

        If Me.CdProduto = Nothing Then
            val.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            erro = True
        End If

        If Me.DtAbertura = Nothing Then
            val.Add(New ExceptionValidacaoVO("DtAbertura", "Obrigatório"))
            erro = True
        End If

        If Me.NoSequencial = Nothing Then
            val.Add(New ExceptionValidacaoVO("NoSequencial", "Obrigatório"))
            erro = True
        End If

        If erro = True Then
            ' The message embeds NoSequencial, which shows 0 when that key itself was the missing
            ' one.
            Throw New ErroValidacaoException(String.Format("Erro na validação da EstoquePV {0}", Me.NoSequencial.ToString), Nothing, val)
        End If
    End Sub

#End Region

#End Region

End Class
