''' <summary>
''' Business object for one nozzle release record: it holds the record's columns, loads them through
''' `_consultar`, and writes them back through `_salvar`, `_incluir`, `_alterar` or `_excluir`, all
''' via the data-access object returned by `FabricaDeDados.FabricarLiberacaoBicoDAL`. The record is
''' identified by the composite key `CdBico`, `CdLiberacaoBico` and `CdPessoaUsuaria`. Property
''' setters raise `_icFoiAtualizado` only when a value really changes, and a successful load clears
''' the flag again. Before an update, `_validar` compares the stored checksum with `NoCheckSum` and
''' rejects a stale copy. `_registroFoiAlterado` re-reads the stored row into a clone and skips the
''' update when nothing differs.
''' </summary>
Public Class LiberacaoBicoBO

  Private _conexao As Common.DbConnection

  Private _cdAbastecimento As Integer
  Private _cdBico As Byte
  Private _cdCliente As Integer
  Private _cdFuncionario As Integer
  Private _cdLiberacaoBico As Integer
  Private _cdPessoaUsuaria As Integer
  Private _cdVeiculo As String
  Private _dsIdentificadorRFIDCliente As String
  Private _dsIdentificadorRFIDFrentista As String
  Private _noKm As Integer
  Private _noSituacao As Integer
  Private _qtLitros As Decimal
  Private _vlLimite As Decimal
  Private _vlSaldo As Decimal
  Private _vlTotal As Decimal

  ''' <summary>
  ''' Filled from `No_CheckSum` on load and checked by `_validar` in update mode; it is not part of
  ''' `_objetoEIgual` and does not mark the object as changed.
  ''' </summary>
  Private _noCheckSum As Integer
 
  ''' <summary>
  ''' Chooses the path in `_salvar` and decides whether `_validar` runs the checksum check.
  ''' </summary>
  Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
  ''' <summary>
  ''' When True, `_validar` returns at once, so neither the checksum check nor any other validation
  ''' runs.
  ''' </summary>
  Private _icSincronizando As Boolean

#Region " Propriedades "

  ''' <summary>
  ''' Código Da Abastecimento  Db:INT  Nulo:NO
  ''' </summary>
  Public Property CdAbastecimento() As Integer
    Get
      Return _cdAbastecimento
    End Get
    Set(ByVal value As Integer)
      ' The same pattern is used by each data property: assigning an equal value leaves
      ' `_icFoiAtualizado` untouched, so only real changes mark the object as modified.
      If Not _cdAbastecimento = value Then
        _cdAbastecimento = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Código Da Bico  Db:TINYINT  Nulo:NO
  ''' </summary>
  Public Property CdBico() As Byte
    Get
      Return _cdBico
    End Get
    Set(ByVal value As Byte)
      If Not _cdBico = value Then
        _cdBico = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Código Da Cliente  Db:INT  Nulo:NO
  ''' </summary>
  Public Property CdCliente() As Integer
    Get
      Return _cdCliente
    End Get
    Set(ByVal value As Integer)
      If Not _cdCliente = value Then
        _cdCliente = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Código Da Funcionario  Db:INT  Nulo:NO
  ''' </summary>
  Public Property CdFuncionario() As Integer
    Get
      Return _cdFuncionario
    End Get
    Set(ByVal value As Integer)
      If Not _cdFuncionario = value Then
        _cdFuncionario = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Código Da Liberação Da Bico  Db:INT  Nulo:NO
  ''' </summary>
  Public Property CdLiberacaoBico() As Integer
    Get
      Return _cdLiberacaoBico
    End Get
    Set(ByVal value As Integer)
      If Not _cdLiberacaoBico = value Then
        _cdLiberacaoBico = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Código Da Pessoa Usuaria  Db:INT  Nulo:NO
  ''' </summary>
  Public Property CdPessoaUsuaria() As Integer
    Get
      Return _cdPessoaUsuaria
    End Get
    Set(ByVal value As Integer)
      If Not _cdPessoaUsuaria = value Then
        _cdPessoaUsuaria = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Código Da Veiculo  Db:VARCHAR  Nulo:NO
  ''' </summary>
  Public Property CdVeiculo() As String
    Get
      Return _cdVeiculo
    End Get
    Set(ByVal value As String)
      If Not _cdVeiculo = value Then
        _cdVeiculo = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Ds Identificador Radio Frequencia Da Cliente  Db:VARCHAR  Nulo:NO
  ''' </summary>
  Public Property DsIdentificadorRFIDCliente() As String
    Get
      Return _dsIdentificadorRFIDCliente
    End Get
    Set(ByVal value As String)
      If Not _dsIdentificadorRFIDCliente = value Then
        _dsIdentificadorRFIDCliente = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Ds Identificador Radio Frequencia Da Frentista  Db:VARCHAR  Nulo:NO
  ''' </summary>
  Public Property DsIdentificadorRFIDFrentista() As String
    Get
      Return _dsIdentificadorRFIDFrentista
    End Get
    Set(ByVal value As String)
      If Not _dsIdentificadorRFIDFrentista = value Then
        _dsIdentificadorRFIDFrentista = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' No Km  Db:INT  Nulo:NO
  ''' </summary>
  Public Property NoKm() As Integer
    Get
      Return _noKm
    End Get
    Set(ByVal value As Integer)
      If Not _noKm = value Then
        _noKm = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' No Situação  Db:INT  Nulo:NO
  ''' </summary>
  Public Property NoSituacao() As Integer
    Get
      Return _noSituacao
    End Get
    Set(ByVal value As Integer)
      If Not _noSituacao = value Then
        _noSituacao = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Qt Litros  Db:DECIMAL  Nulo:NO
  ''' </summary>
  Public Property QtLitros() As Decimal
    Get
      Return _qtLitros
    End Get
    Set(ByVal value As Decimal)
      If Not _qtLitros = value Then
        _qtLitros = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Vl Limite  Db:DECIMAL  Nulo:NO
  ''' </summary>
  Public Property VlLimite() As Decimal
    Get
      Return _vlLimite
    End Get
    Set(ByVal value As Decimal)
      If Not _vlLimite = value Then
        _vlLimite = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Vl Saldo  Db:DECIMAL  Nulo:NO
  ''' </summary>
  Public Property VlSaldo() As Decimal
    Get
      Return _vlSaldo
    End Get
    Set(ByVal value As Decimal)
      If Not _vlSaldo = value Then
        _vlSaldo = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Vl Total  Db:DECIMAL  Nulo:NO
  ''' </summary>
  Public Property VlTotal() As Decimal
    Get
      Return _vlTotal
    End Get
    Set(ByVal value As Decimal)
      If Not _vlTotal = value Then
        _vlTotal = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' No Check Sum  Db:INT  Nulo:NO
  ''' </summary>
  Public Property NoCheckSum() As Integer
    Get
      Return _noCheckSum
    End Get
    Set(ByVal value As Integer)
      ' Unlike the data properties, this setter never raises `_icFoiAtualizado`, so loading or
      ' changing the checksum alone does not count as an edit.
      _noCheckSum = value
    End Set
  End Property

  Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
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


#End Region

  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Set by the property setters and reset by `_consultar` after a load; `FoiAtualizado` exposes
  ''' it. `Limpar` does not reset it.
  ''' </summary>
  Private _icFoiAtualizado As Boolean = False

#Region " Construtores "

  ' Construtores da classe LiberacaoBico

  'Construtor padrão exige o BancoDeDados como parametro
  Friend Sub New(ByRef BDados As BancoDeDados)
    ' Stores the caller's database object; every DAL call in this class receives it as its first
    ' argument.
    _BDados = BDados
  End Sub

  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

#End Region

#Region " Métodos "

  ''' <summary>
  ''' Resets every column field to its default: 0 for the numeric fields and `String.Empty` for the
  ''' strings. The edit mode, the sync flag, the database reference and `_icFoiAtualizado` keep
  ''' their values.
  ''' </summary>
  Public Sub Limpar()

    _cdAbastecimento = Nothing
    _cdBico = Nothing
    _cdCliente = Nothing
    _cdFuncionario = Nothing
    _cdLiberacaoBico = Nothing
    _cdPessoaUsuaria = Nothing
    _cdVeiculo = String.Empty
    _dsIdentificadorRFIDCliente = String.Empty
    _dsIdentificadorRFIDFrentista = String.Empty
    _noKm = Nothing
    _noSituacao = Nothing
    _qtLitros = Nothing
    _vlLimite = Nothing
    _vlSaldo = Nothing
    _vlTotal = Nothing

    _noCheckSum = Nothing

  End Sub

  Public Function FoiAtualizado() As Boolean
    Return _icFoiAtualizado
  End Function

#End Region

#Region " Métodos Internos"

  ''' <summary>
  ''' Lets a caller swap the database object after construction, for example before reusing the
  ''' instance.
  ''' </summary>
  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

  Friend Sub _consultar()
    ' The key parts are compared with `Nothing`, which for Integer and Byte means 0. A call with
    ' `CdBico` = 3, `CdLiberacaoBico` = 0 and any user therefore throws before any query runs.
    If ((Not (Me.CdBico <> Nothing AndAlso Me.CdLiberacaoBico <> Nothing)) OrElse
        Me.CdPessoaUsuaria = Nothing) Then

      Throw New Exception(
          "Erro na consulta da LiberacaoBico, não foi informado o código para pesquisa")

    End If

    Dim dal As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL
    Dim dr As Common.DbDataReader = Nothing
    Try
   
      ' Only the three key parts are passed as filters. The other arguments are `Nothing` or empty
      ' strings, which presumably leave those filters unused.
      dr = dal._consultar(BDados, Nothing, Me.CdBico, Nothing, Nothing, Me.CdLiberacaoBico, Me.CdPessoaUsuaria, "", "", "", Nothing)

      ' Only the first row is read. If no row matches, every property keeps its current value, and
      ' the method still clears `_icFoiAtualizado`.
      If dr.Read() Then
        ' Each column goes through its property setter, and a `DBNull` column becomes 0 or
        ' `String.Empty`, matching what `Limpar` uses.
        If Not dr("Cd_Abastecimento") Is DBNull.Value Then Me.CdAbastecimento = dr("Cd_Abastecimento") Else CdAbastecimento = Nothing
        If Not dr("Cd_Bico") Is DBNull.Value Then Me.CdBico = dr("Cd_Bico") Else CdBico = Nothing
        If Not dr("Cd_Cliente") Is DBNull.Value Then Me.CdCliente = dr("Cd_Cliente") Else CdCliente = Nothing
        If Not dr("Cd_Funcionario") Is DBNull.Value Then Me.CdFuncionario = dr("Cd_Funcionario") Else CdFuncionario = Nothing
        If Not dr("Cd_LiberacaoBico") Is DBNull.Value Then Me.CdLiberacaoBico = dr("Cd_LiberacaoBico") Else CdLiberacaoBico = Nothing
        If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
        If Not dr("Cd_Veiculo") Is DBNull.Value Then Me.CdVeiculo = dr("Cd_Veiculo") Else CdVeiculo = String.Empty
        If Not dr("Ds_IdentificadorRFIDCliente") Is DBNull.Value Then Me.DsIdentificadorRFIDCliente = dr("Ds_IdentificadorRFIDCliente") Else DsIdentificadorRFIDCliente = String.Empty
        If Not dr("Ds_IdentificadorRFIDFrentista") Is DBNull.Value Then Me.DsIdentificadorRFIDFrentista = dr("Ds_IdentificadorRFIDFrentista") Else DsIdentificadorRFIDFrentista = String.Empty
        If Not dr("No_Km") Is DBNull.Value Then Me.NoKm = dr("No_Km") Else NoKm = Nothing
        If Not dr("No_Situacao") Is DBNull.Value Then Me.NoSituacao = dr("No_Situacao") Else NoSituacao = Nothing
        If Not dr("Qt_Litros") Is DBNull.Value Then Me.QtLitros = dr("Qt_Litros") Else QtLitros = Nothing
        If Not dr("Vl_Limite") Is DBNull.Value Then Me.VlLimite = dr("Vl_Limite") Else VlLimite = Nothing
        If Not dr("Vl_Saldo") Is DBNull.Value Then Me.VlSaldo = dr("Vl_Saldo") Else VlSaldo = Nothing
        If Not dr("Vl_Total") Is DBNull.Value Then Me.VlTotal = dr("Vl_Total") Else VlTotal = Nothing

        If Not dr("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = dr("No_CheckSum") Else NoCheckSum = Nothing

      End If

      ' Assigning through the setters above raised `_icFoiAtualizado`, so it is cleared here to
      ' make a freshly loaded object read as unmodified.
      _icFoiAtualizado = False

    Catch ex As Exception
      Throw ex
    Finally
      ' The reader is closed in `Finally`, so it is released whether the read succeeds or fails.
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try
  End Sub

  Friend Sub _salvar()
    Try
      ' Inclusao always inserts and Alteracao always updates. Any other mode asks the DAL whether
      ' the key already exists and then updates or inserts accordingly.
      Select Case Me.NoEdicaoObjeto
        Case Comum.Enumerador.TipoEdicao.Inclusao
          _incluir()
        Case Comum.Enumerador.TipoEdicao.Alteracao
          _alterar()
        Case Else

          Dim dal As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL

          ' On this path `NoEdicaoObjeto` is not Alteracao, so the checksum check in `_validar` is
          ' skipped even though an update may follow.
          If dal._existe(BDados, Me.CdBico, Me.CdLiberacaoBico, Me.CdPessoaUsuaria) Then
            _alterar()
          Else
            _incluir()
          End If
      End Select
    Catch ex As Exception

      Throw ex

    End Try

  End Sub

  Friend Function _incluir() As Integer
    Try
    
      Dim dal As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL

      ' A key value of 0 means no identifier yet, so one is requested from the DAL before
      ' validation and insertion. A non-zero value supplied by the caller is kept.
      If Me.CdLiberacaoBico = Nothing Then Me.CdLiberacaoBico = _consultarIdentificadorLiberacaoBico(dal)

      _validar()

      dal._incluir(BDados, Me)

    Catch ex As Exception

      Throw ex

    End Try

    ' Returns the key after insertion, including any identifier obtained above.
    Return CdLiberacaoBico

  End Function

  ''' <summary>
  ''' Validation runs first, so a checksum mismatch throws before the stored row is re-read for
  ''' comparison.
  ''' </summary>
  Friend Function _alterar()

    Try

      _validar()

      'Recupera o DAL de acordo com o Banco 
      Dim dal As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL

      've se o registro foi atualizado
      'so executa o update se o registro foi modificado
      If _registroFoiAlterado() Then
        ' The update runs only when the stored row differs from this object in at least one
        ' compared field. Otherwise the method leaves without calling the DAL.
        dal._alterar(BDados, Me)
      Else
        Exit Function
      End If

    Catch ex As Exception

      Throw ex

    End Try

    Return CdLiberacaoBico

  End Function

  Friend Sub _excluir()

    Try

      'Recupera o DAL de acordo com o Banco 
      Dim dal As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL
      ' Deletes by the three key parts only. No validation or checksum check is done here.
      dal._excluir(BDados, Me.CdBico, Me.CdLiberacaoBico, Me.CdPessoaUsuaria)

    Catch ex As Exception

      Throw ex

    End Try

  End Sub

  ''' <summary>
  ''' The clone starts as a copy of this object, and `_consultar` then overwrites it with the stored
  ''' row. If no row matches, the clone keeps the copied values, compares equal, and the method
  ''' returns False.
  ''' </summary>
  Friend Function _registroFoiAlterado() As Boolean
    Dim clone As LiberacaoBicoBO = _clonarObjeto()
    clone._consultar()
    Return Not _objetoEIgual(clone)
  End Function

  ''' <summary>
  ''' Copies the fifteen column properties into a new object sharing the same database reference.
  ''' `NoCheckSum`, the edit mode and the sync flag are not copied.
  ''' </summary>
  Friend Function _clonarObjeto() As LiberacaoBicoBO

    ' The clone's setters raise its own `_icFoiAtualizado`; that flag belongs to the clone and
    ' does not affect this object.
    Dim retorno As New LiberacaoBicoBO(BDados)

    With retorno
      .CdAbastecimento = Me.CdAbastecimento
      .CdBico = Me.CdBico
      .CdCliente = Me.CdCliente
      .CdFuncionario = Me.CdFuncionario
      .CdLiberacaoBico = Me.CdLiberacaoBico
      .CdPessoaUsuaria = Me.CdPessoaUsuaria
      .CdVeiculo = Me.CdVeiculo
      .DsIdentificadorRFIDCliente = Me.DsIdentificadorRFIDCliente
      .DsIdentificadorRFIDFrentista = Me.DsIdentificadorRFIDFrentista
      .NoKm = Me.NoKm
      .NoSituacao = Me.NoSituacao
      .QtLitros = Me.QtLitros
      .VlLimite = Me.VlLimite
      .VlSaldo = Me.VlSaldo
      .VlTotal = Me.VlTotal

    End With

    Return retorno

  End Function

  ''' <summary>
  ''' Compares the fifteen column properties and returns False at the first difference. `NoCheckSum`
  ''' and the edit and sync flags are ignored.
  ''' </summary>
  Friend Function _objetoEIgual(ByVal LiberacaoBicoBO As LiberacaoBicoBO) As Boolean

    With LiberacaoBicoBO

      If Not .CdAbastecimento = Me.CdAbastecimento Then Return False
      If Not .CdBico = Me.CdBico Then Return False
      If Not .CdCliente = Me.CdCliente Then Return False
      If Not .CdFuncionario = Me.CdFuncionario Then Return False
      If Not .CdLiberacaoBico = Me.CdLiberacaoBico Then Return False
      If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
      ' VB string `=` treats `Nothing` and `String.Empty` as equal, so a `DBNull` column loaded as
      ' empty still matches a string never set.
      If Not .CdVeiculo = Me.CdVeiculo Then Return False
      If Not .DsIdentificadorRFIDCliente = Me.DsIdentificadorRFIDCliente Then Return False
      If Not .DsIdentificadorRFIDFrentista = Me.DsIdentificadorRFIDFrentista Then Return False
      If Not .NoKm = Me.NoKm Then Return False
      If Not .NoSituacao = Me.NoSituacao Then Return False
      If Not .QtLitros = Me.QtLitros Then Return False
      If Not .VlLimite = Me.VlLimite Then Return False
      If Not .VlSaldo = Me.VlSaldo Then Return False
      If Not .VlTotal = Me.VlTotal Then Return False

    End With

    Return True

  End Function

  Private Function _consultarIdentificadorLiberacaoBico(ByRef dal As ILiberacaoBicoDAL) As Integer
    ' The DAL decides how the new identifier is produced; this wrapper only supplies the database
    ' object.
    Return dal._consultarIdentificador(BDados)
  End Function

  Private Sub _validar()
    Dim dal As ILiberacaoBicoDAL = FabricaDeDados.FabricarLiberacaoBicoDAL
    ' Mismatch messages are collected here and thrown together in one `ErroValidacaoException` at
    ' the end.
    Dim lista As New List(Of ExceptionValidacaoVO)
    Dim _erroValidacao As Boolean = False

    ' Se estiver sincronizando, então não faz as validações.
    If IcSincronizando Then
      Exit Sub
    End If

    ' The checksum is compared only in Alteracao mode. For example, if this object was loaded with
    ' checksum 7 and the stored row now holds 8, the update is rejected as out of date.
    If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
      Dim checkSum As Integer = dal._obterNoCheckSum(BDados,
                                        Me.CdBico,
                                        Me.CdLiberacaoBico,
                                        Me.CdPessoaUsuaria)

      If Not checkSum = Me.NoCheckSum Then
        lista.Add(New ExceptionValidacaoVO("CdLiberacaoBico", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        _erroValidacao = True

      End If

    End If

    If _erroValidacao Then
      ' The message includes the release key, and the collected list travels with the exception so
      ' the caller can show each field's error.
      Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdLiberacaoBico.ToString), Nothing, lista)
    End If

  End Sub

#End Region

End Class
