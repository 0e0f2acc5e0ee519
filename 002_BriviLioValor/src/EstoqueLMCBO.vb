' Holds one tank stock record, identified by user person code, product, LMC date and tank number,
' and moves it to and from storage through the data-access object that FabricaDeDados supplies.
' Most setters raise a change flag only when the value really differs, and loading clears that
' flag afterwards. Saving picks insert or update from NoEdicaoObjeto, or asks the data layer
' whether the key exists. Updating runs validation first, including a checksum comparison against
' the stored row, then writes only when a freshly loaded copy differs from this instance.
Imports BriviLio.Valor.Comum

Public Class EstoqueLMCBO
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdSisTubulacao As Byte
    Private _dsTanque As String
    Private _dtLmc As DateTime
    Private _icSincronizado As Boolean
    Private _noTanque As Byte
    Private _qtEstoque As Double
    Private _noCheckSum As Integer 
    Private _noEdicaoObjeto As Enumerador.TipoEdicao 
    Private _icSincronizando As Boolean 
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean yields False, so a new instance starts as unchanged until a
    ''' tracked setter stores a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' The connection object is shared, not created here; clones made by _clonarObjeto reuse the
    ''' same BancoDeDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
 
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Setters compare before assigning, so writing the same value back, e.g. CdProduto 5
            ' over 5, leaves the change flag untouched.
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
    Public Property CdSisTubulacao As Byte
        Get
            Return _cdSisTubulacao
        End Get
        Set(value As Byte)
            If _cdSisTubulacao <> value Then
                _cdSisTubulacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTanque As String
        Get
            Return _dsTanque
        End Get
        Set(value As String)
            ' VB string inequality treats Nothing and String.Empty as equal, so switching between
            ' them does not count as a change.
            If _dsTanque <> value Then
                _dsTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtLmc As DateTime
        Get
            Return _dtLmc
        End Get
        Set(value As DateTime)
            If _dtLmc <> value Then
                _dtLmc = value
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
    Public Property NoTanque As Byte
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
    Public Property QtEstoque As Double
        Get
            Return _qtEstoque
        End Get
        Set(value As Double)
            ' Exact Double comparison: any difference in the stored quantity, however small, marks
            ' the object as changed.
            If _qtEstoque <> value Then
                _qtEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando assign directly and never raise the change
    ''' flag.
    ''' </summary>
    Public Property NoCheckSum As Integer 
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao  
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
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
    ''' <summary>
    ''' Resets the data fields through their backing fields, so no setter logic runs; the change
    ''' flag, edit mode and sync flag keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdSisTubulacao = Nothing
        _dsTanque = String.Empty
        _dtLmc = Nothing
        _icSincronizado = Nothing
        _noTanque = Nothing
        _qtEstoque = Nothing
        _noCheckSum = Nothing
    End Sub
    
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar() 
        ' DtLmc = Nothing tests against DateTime.MinValue, the default for a DateTime, so an unset
        ' date blocks the lookup like a zero key.
        If CdPessoaUsuaria = 0 OrElse CdProduto = 0 OrElse (DtLmc = Nothing) OrElse NoTanque = 0 Then
            Throw New Exception("Erro na consulta da EstoqueLMC, não foi informado o código para pesquisa")
        End If 
        Dim dal As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = dal._consultar(BDados, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)

            ' When no row matches, every field keeps its previous value and nothing signals the
            ' miss to the caller.
            If dr.Read() Then
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If dr("Cd_Produto") IsNot DBNull.Value Then
                    CdProduto = dr("Cd_Produto")
                Else
                    CdProduto = 0
                End If
                If dr("Cd_SisTubulacao") IsNot DBNull.Value Then
                    CdSisTubulacao = dr("Cd_SisTubulacao")
                Else
                    CdSisTubulacao = 0
                End If
                If dr("Ds_Tanque") IsNot DBNull.Value Then
                    DsTanque = dr("Ds_Tanque")
                Else
                    DsTanque = String.Empty
                End If
                If dr("Dt_Lmc") IsNot DBNull.Value Then
                    DtLmc = dr("Dt_Lmc")
                Else
                    DtLmc = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If dr("No_Tanque") IsNot DBNull.Value Then
                    NoTanque = dr("No_Tanque")
                Else
                    NoTanque = 0
                End If
                ' A null quantity becomes Nothing, which for a Double is 0.
                If dr("Qt_Estoque") IsNot DBNull.Value Then
                    QtEstoque = dr("Qt_Estoque")
                Else
                    QtEstoque = Nothing
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' The setters above raise the change flag while loading, so it is cleared here; a
            ' freshly loaded object therefore reports FoiAtualizado as False, and this also
            ' happens when no row was read.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally 
            ' The reader is closed in Finally so the connection is released even when reading a
            ' column throws.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            ' Any other edit mode lets the data layer decide: if the key already exists the record
            ' is updated, otherwise it is inserted.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()

            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()

            Else
                Dim dal As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
                 If dal._existe(BDados, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)  Then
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

            Dim dal As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()

            ' Validation runs before the insert, so an invalid key never reaches dal._incluir.
            _validar()
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Function _alterar() 
        Try

            _validar()
            Dim dal As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()

            ' The update is skipped when the stored row already holds the same values, so an
            ' unchanged save issues no write.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try

            Dim dal As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
            dal._excluir(BDados, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this instance's values, and _consultar then overwrites them with
        ' the stored row. If no row is found, the clone keeps the in-memory values, compares equal
        ' and no update follows.
        Dim EstoqueLMC As EstoqueLMCBO = _clonarObjeto()
        EstoqueLMC._consultar()
        Return Not _objetoEIgual(EstoqueLMC)
    End Function
    Friend Function _clonarObjeto() As EstoqueLMCBO
        ' NoCheckSum, edit mode and the sync flag are not copied, so the clone carries only the
        ' eight compared data fields.
        Dim EstoqueLMC As New EstoqueLMCBO(BDados)
        With EstoqueLMC
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .CdSisTubulacao = CdSisTubulacao
            .DsTanque = DsTanque
            .DtLmc = DtLmc
            .IcSincronizado = IcSincronizado
            .NoTanque = NoTanque
            .QtEstoque = QtEstoque
        End With
        Return EstoqueLMC
    End Function
    ''' <summary>
    ''' Compares the same eight fields that _clonarObjeto copies and returns False at the first
    ''' mismatch; the checksum takes no part in it.
    ''' </summary>
    Friend Function _objetoEIgual(EstoqueLMCBO As EstoqueLMCBO) As Boolean
        With EstoqueLMCBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdProduto <> CdProduto Then Return False
            If .CdSisTubulacao <> CdSisTubulacao Then Return False
            If .DsTanque <> DsTanque Then Return False
            If .DtLmc <> DtLmc Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoTanque <> NoTanque Then Return False
            If .QtEstoque <> QtEstoque Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorEstoqueLMC(ByRef dal As IEstoqueLMCDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IEstoqueLMCDAL = FabricaDeDados.FabricarEstoqueLMCDAL()
        Dim Erros As New List(Of ExceptionValidacaoVO)
        Dim IcErro As Boolean = False
        ' While synchronizing, validation is skipped entirely, including the checksum and
        ' required-key checks.
        If IcSincronizando = True Then Exit Sub 
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Concurrency check: the stored checksum must still equal the one loaded with this
            ' object. If another writer changed the row after it was read, the checksums differ
            ' and the update is rejected.
            Dim ObjNoCheckSum As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)
            If ObjNoCheckSum <> NoCheckSum Then
                Erros.Add(New ExceptionValidacaoVO("NoTanque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                IcErro = True
            End If
        End If 
        ' Each check adds its own entry instead of stopping, so CdProduto 0 and NoTanque 0
        ' together produce two errors in one exception.
        If CdPessoaUsuaria = 0 Then
            Erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            IcErro = True
        End If
        If CdProduto = 0 Then
            Erros.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            IcErro = True
        End If
        If DtLmc = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("DtLmc", "Obrigatório"))
            IcErro = True
        End If
        If NoTanque = 0 Then
            Erros.Add(New ExceptionValidacaoVO("NoTanque", "Obrigatório"))
            IcErro = True
        End If

        ' Every collected error is thrown at once in a single ErroValidacaoException whose message
        ' carries the tank number.
        If IcErro = True Then Throw New ErroValidacaoException(String.Format("Erro na validação da Estoque LMC {0}", NoTanque.ToString), Nothing, Erros)
    End Sub

End Class
