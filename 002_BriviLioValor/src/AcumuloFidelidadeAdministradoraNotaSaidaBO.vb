' Holds one database record identified by four keys (CdAcumuloFidelidadeAdministradora,
' CdPessoaUsuaria, CdTipoNF, NoNota) and moves it to and from a data-access object built by
' FabricaDeDados, passing BDados to every call. Tracked property setters raise a dirty flag only
' on a real change, and each load routine clears that flag afterwards, so FoiAtualizado reports
' edits made since the last load. _salvar chooses insert or update from NoEdicaoObjeto, or asks
' the DAL whether the keys exist when the mode is neither. Updates pass through _validar, which
' compares NoCheckSum with the value stored in the database, and through _registroFoiAlterado,
' which reloads a key-only clone before the DAL write happens.
Imports BriviLio.Valor.Comum

Public Class AcumuloFidelidadeAdministradoraNotaSaidaBO
    Private _conexao As Common.DbConnection

    Private _CdAcumuloFidelidadeAdministradora As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoNF As Byte
    Private _noNota As Integer
    Private _dsIdentificacaoVenda As String
    Private _noAndamento As Integer
    Private _dtAcumuloFidelidadeAdministradora As DateTime
    Private _VlCompra As Decimal
    Private _dsCPFCliente As String
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Drives the branch taken in _salvar and whether _validar runs its checksum comparison; only
    ''' OBJETO_EXISTENTE triggers that comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns immediately, so every check it contains, including the checksum,
    ''' is skipped.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag; Nothing on a Boolean is False, so it starts cleared. Tracked setters raise it on
    ''' a change and the load routines reset it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' Friend, so instances are created inside this assembly; the BDados given here is the one
    ''' handed to every DAL call until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Each tracked setter writes and flags only when the value differs, so assigning 5 over an
    ''' existing 5 leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property CdAcumuloFidelidadeAdministradora As Integer
        Get
            Return _CdAcumuloFidelidadeAdministradora
        End Get
        Set(ByVal value As Integer)
            If _CdAcumuloFidelidadeAdministradora <> value Then
                _CdAcumuloFidelidadeAdministradora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Integer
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
    Public Property CdTipoNF As Byte
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal value As Byte)
            If _cdTipoNF <> value Then
                _cdTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoNota As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal value As Integer)
            If _noNota <> value Then
                _noNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' VB string comparison treats Nothing and an empty string as equal, so swapping one for the
    ''' other does not raise the dirty flag.
    ''' </summary>
    Public Property DsIdentificacaoVenda As String
        Get
            Return _dsIdentificacaoVenda
        End Get
        Set(ByVal value As String)
            If _dsIdentificacaoVenda <> value Then
                _dsIdentificacaoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoAndamento As Integer
        Get
            Return _noAndamento
        End Get
        Set(ByVal value As Integer)
            If _noAndamento <> value Then
                _noAndamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtAcumuloFidelidadeAdministradora As DateTime
        Get
            Return _dtAcumuloFidelidadeAdministradora
        End Get
        Set(ByVal value As DateTime)
            If _dtAcumuloFidelidadeAdministradora <> value Then
                _dtAcumuloFidelidadeAdministradora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlCompra As Decimal
        Get
            Return _VlCompra
        End Get
        Set(ByVal value As Decimal)
            If _VlCompra <> value Then
                _VlCompra = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsCPFCliente As String
        Get
            Return _dsCPFCliente
        End Get
        Set(ByVal value As String)
            If _dsCPFCliente <> value Then
                _dsCPFCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Version value read from the database and compared in _validar; unlike the other data
    ''' setters, this one never raises the dirty flag.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the backing fields directly, bypassing the setters, so the dirty flag,
    ''' NoEdicaoObjeto, IcSincronizando and BDados keep their values. Nothing on DateTime and
    ''' Decimal gives DateTime.MinValue and 0.
    ''' </summary>
    Public Sub Limpar()
        _CdAcumuloFidelidadeAdministradora = 0
        _cdPessoaUsuaria = 0
        _cdTipoNF = 0
        _noNota = 0
        _dsIdentificacaoVenda = String.Empty
        _noAndamento = 0
        _dtAcumuloFidelidadeAdministradora = Nothing
        _VlCompra = Nothing
        _dsCPFCliente = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the database object used by all later DAL calls made through this instance.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Nothing on a numeric type means zero, so a key of 0 counts as missing: CdTipoNF set to 0
        ' throws here even when set on purpose.
        If Me.CdAcumuloFidelidadeAdministradora = Nothing OrElse Me.CdPessoaUsuaria = Nothing OrElse Me.CdTipoNF = Nothing OrElse Me.NoNota = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraNotaSaida, não foi informado o código para pesquisa")

        Dim DALReader As Common.DbDataReader = Nothing
        Dim cDALAcumuloFidelidadeAdministradoraNotaSaida As IAcumuloFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL()

        Try
            ' Only the first row of the returned reader is used; any further rows are ignored.
            DALReader = cDALAcumuloFidelidadeAdministradoraNotaSaida._consultar(BDados, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota)

            ' If no row matches, every field keeps its current value and no error is raised.
            If DALReader.Read Then
                ' Assigning through the properties raises the dirty flag whenever a loaded value
                ' differs from the current one; the reset after the block undoes that.
                If Not DALReader("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then Me.CdAcumuloFidelidadeAdministradora = DALReader("Cd_AcumuloFidelidadeAdministradora") Else Me.CdAcumuloFidelidadeAdministradora = Nothing
                If Not DALReader("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = DALReader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                If Not DALReader("Cd_TipoNF") Is DBNull.Value Then Me.CdTipoNF = DALReader("Cd_TipoNF") Else Me.CdTipoNF = Nothing
                If Not DALReader("No_Nota") Is DBNull.Value Then Me.NoNota = DALReader("No_Nota") Else Me.NoNota = Nothing
                If Not DALReader("Ds_IdentificacaoVenda") Is DBNull.Value Then Me.DsIdentificacaoVenda = DALReader("Ds_IdentificacaoVenda") Else Me.DsIdentificacaoVenda = String.Empty
                If Not DALReader("No_Andamento") Is DBNull.Value Then Me.NoAndamento = DALReader("No_Andamento") Else Me.NoAndamento = Nothing
                If Not DALReader("Dt_AcumuloFidelidadeAdministradora") Is DBNull.Value Then Me.DtAcumuloFidelidadeAdministradora = DALReader("Dt_AcumuloFidelidadeAdministradora") Else Me.DtAcumuloFidelidadeAdministradora = Nothing
                If Not DALReader("Vl_Compra") Is DBNull.Value Then Me.VlCompra = DALReader("Vl_Compra") Else Me.VlCompra = Nothing
                If Not DALReader("Ds_CPFCliente") Is DBNull.Value Then Me.DsCPFCliente = DALReader("Ds_CPFCliente") Else Me.DsCPFCliente = String.Empty
                If Not DALReader("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = DALReader("No_CheckSum") Else Me.NoCheckSum = Nothing
            End If
            ' Clearing after all assignments makes a freshly loaded object report FoiAtualizado as
            ' False.
            _icFoiAtualizado = Nothing

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader even when reading a column or a type
            ' conversion throws.
            If DALReader IsNot Nothing Then
                DALReader.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try

            ' NOVO_OBJETO always inserts and OBJETO_EXISTENTE always updates; any other mode falls
            ' through to an existence probe by the four keys.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.NOVO_OBJETO Then
                Call _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.OBJETO_EXISTENTE Then
                Call _alterar()
            Else

                ' In this branch NoEdicaoObjeto is neither value, so the _validar call inside
                ' _alterar or _incluir skips its checksum comparison.
                Dim cDALPessoaUsuaria As IAcumuloFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL()

                If cDALPessoaUsuaria._existe(BDados, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota) Then 'Se já existir incluido o produto será esta operação de interesse para a pesquisa do código do objeto para que seja feita uma edição no objeto no BD
                    Call _alterar()
                Else
                    Call _incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Dim CdAcumuloFidelidadeAdministradoraNotaSaida As Integer

        Try
            Dim cDALAcumuloFidelidadeAdministradoraNotaSaida As IAcumuloFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL()

            ' An ErroValidacaoException raised by _validar propagates and stops the DAL insert.
            Me._validar()

            cDALAcumuloFidelidadeAdministradoraNotaSaida._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Validates first, then writes only when _registroFoiAlterado reports a difference between
    ''' this object and the reloaded copy.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()

            Dim cDALAcumuloFidelidadeAdministradoraNotaSaida As IAcumuloFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL()

            ' This check reloads the record through _consultar, which throws if any of the four
            ' keys is 0.
            If Me._registroFoiAlterado() Then
                cDALAcumuloFidelidadeAdministradoraNotaSaida._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the four keys alone; no validation or checksum comparison precedes the DAL call.
    ''' </summary>
    Friend Sub _excluir()
        Try


            Dim cDALAcumuloFidelidadeAdministradoraNotaSaida As IAcumuloFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL()
            cDALAcumuloFidelidadeAdministradoraNotaSaida._excluir(BDados, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a key-only clone, loads it with _consultar and returns True only when the loaded keys
    ''' differ from this object's. If no row is found the clone keeps the copied keys, so the result
    ''' is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim FoiAlterado As Boolean = False
        Dim AcumuloFidelidadeAdministradoraNotaSaida As AcumuloFidelidadeAdministradoraNotaSaidaBO = Nothing

        AcumuloFidelidadeAdministradoraNotaSaida = Me._clonarObjeto()
        AcumuloFidelidadeAdministradoraNotaSaida._consultar()

        Return Not Me._objetoEIgual(AcumuloFidelidadeAdministradoraNotaSaida)
    End Function
    ''' <summary>
    ''' Copies only the four keys onto a new instance sharing this BDados; the other fields stay at
    ''' their defaults until the clone is loaded.
    ''' </summary>
    Friend Function _clonarObjeto() As AcumuloFidelidadeAdministradoraNotaSaidaBO
        Dim cAcumuloFidelidadeAdministradoraNotaSaida As New AcumuloFidelidadeAdministradoraNotaSaidaBO(BDados)
        With cAcumuloFidelidadeAdministradoraNotaSaida
            .CdAcumuloFidelidadeAdministradora = Me.CdAcumuloFidelidadeAdministradora
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoNF = Me.CdTipoNF
            .NoNota = Me.NoNota
        End With
        Return cAcumuloFidelidadeAdministradoraNotaSaida
    End Function

    ''' <summary>
    ''' Compares the four key fields in order and returns False at the first mismatch; non-key
    ''' fields such as VlCompra or DsCPFCliente do not affect the result.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO) As Boolean
        With AcumuloFidelidadeAdministradoraNotaSaidaBO
            If .CdAcumuloFidelidadeAdministradora <> Me.CdAcumuloFidelidadeAdministradora Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CdTipoNF <> Me.CdTipoNF Then
                Return False
            ElseIf .NoNota <> Me.NoNota Then
                Return False
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier using only the current BDados, with no key values passed.
    ''' </summary>
    Private Function _consultarIdentificadorAcumuloFidelidadeAdministradoraNotaSaida(ByRef dal As IAcumuloFidelidadeAdministradoraNotaSaidaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects failures into a list and throws a single ErroValidacaoException at the end, so any
    ''' checks added here are reported together.
    ''' </summary>
    Private Sub _validar()

        Dim cDALAcumuloFidelidadeAdministradoraNotaSaida As IAcumuloFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL()
        Dim ListaExceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' Sync mode bypasses validation entirely, including the stale-record check below.
        If Me.IcSincronizando Then Exit Sub

        'COLOAC OS MÉTODOS DE VALIDAÇÃO PARA A CLASSE EM QUESTÃO PREENCHENDO O MÉTODO CRIADO ABAIXO
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.OBJETO_EXISTENTE Then
            ' Reads the checksum stored for the four keys; a mismatch, such as 7 held here while
            ' the database now has 8, means the record was saved again after this object was
            ' loaded.
            Dim CheckSumBancoDados As Integer = cDALAcumuloFidelidadeAdministradoraNotaSaida._obterNoCheckSum(BDados, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota)

            If CheckSumBancoDados <> Me.NoCheckSum Then
                ListaExceptionValidacao.Add(New ExceptionValidacaoVO("CdAcumuloFidelidadeAdministradoraNotaSaida", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        If icErro Then
            ' The message is formatted with CdPessoaUsuaria, while the field-level detail travels
            ' in ListaExceptionValidacao.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString()), Nothing, ListaExceptionValidacao)
        End If

    End Sub

    ''' <summary>
    ''' Finds a record by user, note type and note number, passing 0 in place of
    ''' CdAcumuloFidelidadeAdministradora, and loads only the keys and checksum; descriptive fields
    ''' such as VlCompra keep their current values.
    ''' </summary>
    Friend Sub _consultarAcumuloFidelidadeAdministradoraNotaSaida()
        ' Each missing key is reported with its own message, unlike the single combined check in
        ' _consultar.
        If Me.CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraNotaSaida, não foi informado o código CdPessoaUsuaria para pesquisa")
        If Me.CdTipoNF = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraNotaSaida, não foi informado o código CdTipoNF para pesquisa")
        If Me.NoNota = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraNotaSaida, não foi informado o código NoNota para pesquisa")

        Dim cDALAcumuloFidelidadeAdministradoraNotaSaida As IAcumuloFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL()
        Dim DALReader As Common.DbDataReader = Nothing

        Try
            ' The returned code fills CdAcumuloFidelidadeAdministradora, so after this call the
            ' object holds the full key needed by _consultar or _salvar.
            DALReader = cDALAcumuloFidelidadeAdministradoraNotaSaida._consultar(BDados, 0, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota)

            If DALReader.Read Then
                If Not DALReader("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then Me.CdAcumuloFidelidadeAdministradora = DALReader("Cd_AcumuloFidelidadeAdministradora") Else Me.CdAcumuloFidelidadeAdministradora = Nothing
                If Not DALReader("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = DALReader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                If Not DALReader("Cd_TipoNF") Is DBNull.Value Then Me.CdTipoNF = DALReader("Cd_TipoNF") Else Me.CdTipoNF = Nothing
                If Not DALReader("No_Nota") Is DBNull.Value Then Me.NoNota = DALReader("No_Nota") Else Me.NoNota = Nothing
                If Not DALReader("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = DALReader("No_CheckSum") Else Me.NoCheckSum = Nothing
            End If
            ' Resetting after the key assignments keeps a lookup from counting as a user edit.
            _icFoiAtualizado = Nothing

        Catch ex As Exception
            Throw ex
        Finally
            If DALReader IsNot Nothing Then
                DALReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Looks up by CdAcumuloFidelidadeAdministradora and CdPessoaUsuaria, passing 0 for CdTipoNF
    ''' and NoNota, then fills those two keys and the checksum from the first row.
    ''' </summary>
    Friend Sub _consultarAcumuloFidelidadeAdministradoraNotaSaidaPeloCodigo()
        If Me.CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraNotaSaida, não foi informado o código CdPessoaUsuaria para pesquisa")
        If Me.CdAcumuloFidelidadeAdministradora = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraNotaSaida, não foi informado o código CdAcumuloFidelidadeAdministradora para pesquisa")

        Dim cDALAcumuloFidelidadeAdministradoraNotaSaida As IAcumuloFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL()
        Dim DALReader As Common.DbDataReader = Nothing

        Try
            DALReader = cDALAcumuloFidelidadeAdministradoraNotaSaida._consultar(BDados, Me.CdAcumuloFidelidadeAdministradora, Me.CdPessoaUsuaria, 0, 0)

            If DALReader.Read Then
                If Not DALReader("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then Me.CdAcumuloFidelidadeAdministradora = DALReader("Cd_AcumuloFidelidadeAdministradora") Else Me.CdAcumuloFidelidadeAdministradora = Nothing
                If Not DALReader("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = DALReader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                If Not DALReader("Cd_TipoNF") Is DBNull.Value Then Me.CdTipoNF = DALReader("Cd_TipoNF") Else Me.CdTipoNF = Nothing
                If Not DALReader("No_Nota") Is DBNull.Value Then Me.NoNota = DALReader("No_Nota") Else Me.NoNota = Nothing
                If Not DALReader("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = DALReader("No_CheckSum") Else Me.NoCheckSum = Nothing
            End If
            ' As in the other loads, the flag is cleared so the filled keys do not read as pending
            ' changes.
            _icFoiAtualizado = Nothing

        Catch ex As Exception
            Throw ex
        Finally
            If DALReader IsNot Nothing Then
                DALReader.Close()
            End If
        End Try

    End Sub

End Class
