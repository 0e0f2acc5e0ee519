''' <summary>
''' Holds one consumption record, keyed by user code, ticket number and consumption number, and
''' moves it between memory and the database through a DAL that FabricaDeDados creates on each call.
''' Setters that change a value raise _icFoiAtualizado, and _consultar loads a row and then clears
''' that flag. _salvar chooses insert or update from NoEdicaoObjeto, or else asks the DAL whether
''' the key already exists. Both paths run _validar, which, during an alteration, rejects the save
''' when the checksum in the database differs from NoCheckSum. _alterar writes only when a fresh
''' copy read from the database differs on the compared fields.
''' </summary>
Public Class ConsumoComandaEletronicaBO

#Region "Atributos"

    Private _conexao As Data.Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _dtEmissao As DateTime
    Private _icSincronizado As Boolean
    Private _noAndamento As Integer
    Private _noComandaEletronica As Integer
    Private _noConsumoComandaEletronica As Integer
    Private _noCupomFiscal As Integer
    Private _noImpressora As Byte
    Private _noItem As Byte
    Private _qtUnidade As Decimal
    Private _nmProduto As String
    Private _dsAndamento As String
    ''' <summary>
    ''' Holds the checksum read by the last load. _validar compares it with the stored value, and
    ''' its setter never raises the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode read by _salvar to choose insert or update, and by _validar to decide whether the
    ''' checksum comparison runs.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips every check, including the checksum
    ''' comparison.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag raised by the comparing setters and cleared only at the end of _consultar.
    ''' Limpar writes the fields directly and leaves this flag as it was.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Friend, so only the same assembly can create instances. The stored BancoDeDados is passed to
    ''' every DAL call this object makes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' The value is compared before it is assigned, so writing the current value leaves the
            ' flag alone. For example, setting CdProduto to 5 when it is already 5 keeps
            ' FoiAtualizado False.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto As Integer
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

    Public Property DtEmissao As Date
        Get
            Return _dtEmissao
        End Get
        Set(value As Date)
            If _dtEmissao <> value Then
                _dtEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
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

    Public Property NoAndamento As Integer
        Get
            Return _noAndamento
        End Get
        Set(value As Integer)
            If _noAndamento <> value Then
                _noAndamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoComandaEletronica As Integer
        Get
            Return _noComandaEletronica
        End Get
        Set(value As Integer)
            If _noComandaEletronica <> value Then
                _noComandaEletronica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoConsumoComandaEletronica As Integer
        Get
            Return _noConsumoComandaEletronica
        End Get
        Set(value As Integer)
            If _noConsumoComandaEletronica <> value Then
                _noConsumoComandaEletronica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCupomFiscal As Integer
        Get
            Return _noCupomFiscal
        End Get
        Set(value As Integer)
            If _noCupomFiscal <> value Then
                _noCupomFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImpressora As Byte
        Get
            Return _noImpressora
        End Get
        Set(value As Byte)
            If _noImpressora <> value Then
                _noImpressora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoItem As Byte
        Get
            Return _noItem
        End Get
        Set(value As Byte)
            If _noItem <> value Then
                _noItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtUnidade As Decimal
        Get
            Return _qtUnidade
        End Get
        Set(value As Decimal)
            If _qtUnidade <> value Then
                _qtUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(value As String)
            ' VB string inequality treats Nothing and String.Empty as equal, so switching between
            ' those two does not count as a change.
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsAndamento As String
        Get
            Return _dsAndamento
        End Get
        Set(value As String)
            If _dsAndamento <> value Then
                _dsAndamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Has no comparison and no flag, because this value tracks the stored version rather
            ' than record data.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


#End Region

#Region "Métodos"

    ''' <summary>
    ''' Nothing assigned to Byte, Decimal, Boolean and Date fields gives 0, 0, False and
    ''' DateTime.MinValue. NoEdicaoObjeto, IcSincronizando, BDados and the change flag keep their
    ''' current values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _dtEmissao = Nothing
        _icSincronizado = Nothing
        _noAndamento = 0
        _noComandaEletronica = 0
        _noConsumoComandaEletronica = 0
        _noCupomFiscal = 0
        _noImpressora = Nothing
        _noItem = Nothing
        _qtUnidade = Nothing
        _nmProduto = String.Empty
        _dsAndamento = String.Empty
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Returns True if a comparing setter changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database handle used by later DAL calls. Clones made afterwards by
    ''' _clonarObjeto also use the new handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Gerais"

    Friend Sub _consultar()

        ' For Integer, "= Nothing" compares with 0, so a zero in any key part throws before the
        ' DAL is called.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.NoComandaEletronica = Nothing OrElse Me.NoConsumoComandaEletronica = Nothing Then
            Throw New System.Exception("Erro na consulta da ConsumoComandaEletronica, não foi informado o código para pesquisa")
        End If

        Dim dal As IConsumoComandaEletronicaDAL
        dal = FabricaDeDados.FabricarConsumoComandaEletronicaDAL

        Dim dr As Data.Common.DbDataReader = Nothing

        Try

            With dal
                dr = ._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoComandaEletronica, Me.NoConsumoComandaEletronica)
            End With

            ' Only the first row is read. If there is none, every property keeps the value it had
            ' before the call.
            If dr.Read() Then

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    ' These assignments go through the setters and raise the change flag, which is
                    ' why the flag is cleared after loading.
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    ' A null column becomes the type default: 0, DateTime.MinValue or False, and
                    ' an empty string for the two text columns.
                    Me.CdPessoaUsuaria = Nothing
                End If
                If dr("Cd_Produto") IsNot DBNull.Value Then
                    Me.CdProduto = dr("Cd_Produto")
                Else
                    Me.CdProduto = Nothing
                End If
                If dr("Dt_Emissao") IsNot DBNull.Value Then
                    Me.DtEmissao = dr("Dt_Emissao")
                Else
                    Me.DtEmissao = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dr("No_Andamento") IsNot DBNull.Value Then
                    Me.NoAndamento = dr("No_Andamento")
                Else
                    Me.NoAndamento = Nothing
                End If
                If dr("No_ComandaEletronica") IsNot DBNull.Value Then
                    Me.NoComandaEletronica = dr("No_ComandaEletronica")
                Else
                    Me.NoComandaEletronica = Nothing
                End If
                If dr("No_ConsumoComandaEletronica") IsNot DBNull.Value Then
                    Me.NoConsumoComandaEletronica = dr("No_ConsumoComandaEletronica")
                Else
                    Me.NoConsumoComandaEletronica = Nothing
                End If
                If dr("No_CupomFiscal") IsNot DBNull.Value Then
                    Me.NoCupomFiscal = dr("No_CupomFiscal")
                Else
                    Me.NoCupomFiscal = Nothing
                End If
                If dr("No_Impressora") IsNot DBNull.Value Then
                    Me.NoImpressora = dr("No_Impressora")
                Else
                    Me.NoImpressora = Nothing
                End If
                If dr("No_Item") IsNot DBNull.Value Then
                    Me.NoItem = dr("No_Item")
                Else
                    Me.NoItem = Nothing
                End If
                If dr("Qt_Unidade") IsNot DBNull.Value Then
                    Me.QtUnidade = dr("Qt_Unidade")
                Else
                    Me.QtUnidade = Nothing
                End If
                If dr("Nm_Produto") IsNot DBNull.Value Then
                    Me.NmProduto = dr("Nm_Produto")
                Else
                    Me.NmProduto = String.Empty
                End If
                If dr("Ds_Andamento") IsNot DBNull.Value Then
                    Me.DsAndamento = dr("Ds_Andamento")
                Else
                    Me.DsAndamento = String.Empty
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If


            End If

            ' The flag is cleared whether or not a row was found, so FoiAtualizado reports False
            ' after a load until a caller changes a value.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw (ex)
        Finally
            ' The reader is closed in Finally, so it is released even when reading a column
            ' throws.
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub

    Friend Sub _salvar()
        Try

            ' An explicit Inclusão or Alteração mode skips the existence query to the database.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusão Then

                Me._incluir()

            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteração Then

                Me._alterar()

            Else

                ' With no explicit mode, existence of the three-part key decides the path. Because
                ' the mode here is not Alteração, _validar skips the checksum comparison.
                Dim dalConsumoComandaEletronica As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL
                If dalConsumoComandaEletronica._existe((Me.BDados), Me.CdPessoaUsuaria, Me.NoComandaEletronica, Me.NoConsumoComandaEletronica) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try

            Dim dalConsumoComandaEletronica As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL

            ' A zero key means no identifier has been assigned yet. The DAL supplies one before
            ' validation and insert, and a non-zero key is kept as given.
            If Me.NoConsumoComandaEletronica = Nothing Then
                Me.NoConsumoComandaEletronica = _consultarIdentificadorConsumoComandaEletronica(dalConsumoComandaEletronica)
            End If

            Me._validar()

            dalConsumoComandaEletronica._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        ' Returns the key, including one that was just generated above.
        Return Me.NoConsumoComandaEletronica
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs before the difference check, so a stale checksum throws even when
            ' nothing changed.
            Me._validar()

            Dim dalConsumoComandaEletronica As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL

            If Me._registroFoiAlterado() Then
                dalConsumoComandaEletronica._alterar(Me.BDados, Me)
                Return Me.NoConsumoComandaEletronica
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try

            Dim dalConsumoComandaEletronica As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL

            ' Deletes by the three key parts only. No validation or checksum check runs before the
            ' delete.
            dalConsumoComandaEletronica._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoComandaEletronica, Me.NoConsumoComandaEletronica)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Decides "changed" by comparing with the current database state, not by reading the in-memory
    ''' change flag.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim objeto As ConsumoComandaEletronicaBO

        ' Works on a clone so that _consultar does not overwrite this object. If the row is
        ' missing, the clone keeps the copied values, the comparison finds them equal, and the
        ' result is False.
        objeto = Me._clonarObjeto()
        objeto._consultar()

        Return Not Me._objetoEIgual(objeto)

    End Function

    ''' <summary>
    ''' Copies the key and the same eleven fields that _objetoEIgual compares. NmProduto,
    ''' DsAndamento, NoCheckSum and the edit mode keep their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ConsumoComandaEletronicaBO

        Dim objClon As New ConsumoComandaEletronicaBO(Me.BDados)

        With objClon
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .DtEmissao = Me.DtEmissao
            .IcSincronizado = Me.IcSincronizado
            .NoAndamento = Me.NoAndamento
            .NoComandaEletronica = Me.NoComandaEletronica
            .NoConsumoComandaEletronica = Me.NoConsumoComandaEletronica
            .NoCupomFiscal = Me.NoCupomFiscal
            .NoImpressora = Me.NoImpressora
            .NoItem = Me.NoItem
            .QtUnidade = Me.QtUnidade

        End With

        Return objClon
    End Function

    ''' <summary>
    ''' Checks the fields in order and returns False at the first difference. NmProduto, DsAndamento
    ''' and NoCheckSum are not compared, so a change only to those still counts as equal, and
    ''' _alterar then skips the write.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO) As Boolean

        With ConsumoComandaEletronicaBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            ElseIf .CdProduto <> CdProduto Then
                Return False
            ElseIf .DtEmissao <> DtEmissao Then
                Return False
            ElseIf .IcSincronizado <> IcSincronizado Then
                Return False
            ElseIf .NoAndamento <> NoAndamento Then
                Return False
            ElseIf .NoComandaEletronica <> NoComandaEletronica Then
                Return False
            ElseIf .NoConsumoComandaEletronica <> NoConsumoComandaEletronica Then
                Return False
            ElseIf .NoCupomFiscal <> NoCupomFiscal Then
                Return False
            ElseIf .NoImpressora <> NoImpressora Then
                Return False
            ElseIf .NoItem <> NoItem Then
                Return False
            ElseIf .QtUnidade <> QtUnidade Then
                Return False
            Else : Return True
            End If
        End With

    End Function

#End Region

#Region "Privados"


    ''' <summary>
    ''' Asks the DAL for a new consumption identifier, using this object's database handle.
    ''' </summary>
    Private Function _consultarIdentificadorConsumoComandaEletronica(ByRef dal As IConsumoComandaEletronicaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        Dim dalConsumoComandaEletronica As IConsumoComandaEletronicaDAL = FabricaDeDados.FabricarConsumoComandaEletronicaDAL
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' A record being synchronized bypasses validation entirely, so no checksum error can be
        ' raised.
        If Me.IcSincronizando = True Then
            Exit Sub
        Else
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteração Then

                Dim noCheckSumNoBanco As Integer

                ' Optimistic concurrency check. If this object was loaded with checksum 7 and the
                ' database now holds 8, an error is recorded and the alteration is refused.
                noCheckSumNoBanco = dalConsumoComandaEletronica._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoComandaEletronica, Me.NoConsumoComandaEletronica)

                If Not noCheckSumNoBanco = Me.NoCheckSum Then
                    erros.Add(New ExceptionValidacaoVO("CdConsumoComandaEletronica", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    existeErro = True
                End If
            End If
        End If

        If existeErro Then
            ' Raised only when an error was recorded. The collected list travels with the
            ' exception, and the message shows NoComandaEletronica.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoComandaEletronica.ToString), Nothing, erros)
        End If

    End Sub

#End Region

End Class
