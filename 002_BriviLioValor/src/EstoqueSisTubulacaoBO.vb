''' <summary>
''' Holds one stock row for a pipe system and moves it to and from the database. The row is keyed by
''' user code, CdSisTubulacao and date, and each operation gets its own IEstoqueSisTubulacaoDAL from
''' FabricaDeDados. Each data setter raises _IcFoiAtualizado only on a real change, and _consultar
''' clears it after loading, so FoiAtualizado reports edits made since the last read. _salvar picks
''' insert or update from NoEdicaoObjeto, or asks the DAL whether the key exists when neither is
''' set. Both write paths call _validar first, and an update is sent only if a fresh read of the
''' same key differs from this object.
''' </summary>
Public Class EstoqueSisTubulacaoBO

   Private _CdPessoaUsuaria As Integer
   Private _CdProduto As Integer
   ''' <summary>
   ''' Part of the key; it is a Byte, so codes must fit 0 to 255, and 0 counts as missing in
   ''' _consultar and _validar.
   ''' </summary>
   Private _CdSisTubulacao As Byte
   Private _DtEstoque As Date
   Private _FlCalcFecDiario As Boolean
   Private _IcSincronizado As Boolean
   Private _QtEntradas As Double
   Private _QtEstoque As Double
   Private _QtEstoqueAnt As Double
   Private _QtPerdas As Double
   Private _QtSaidas As Double
   Private _QtSobras As Double
   Private _NmProduto As String
   ''' <summary>
   ''' Loaded from No_CheckSum; on an Alteracao save, _validar compares it with the value stored now
   ''' to reject edits made on stale data. Its setter does not touch the change flag.
   ''' </summary>
   Private _NoCheckSum As Integer
   Private _NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
   Private _IcSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag shared by every data setter; it stays False until a setter receives a different
    ''' value, and _consultar resets it.
    ''' </summary>
    Private _IcFoiAtualizado As Boolean = False
    Private _IdConexaoCarregada As Integer

    ''' <summary>
    ''' Keeps the given connection object, which every DAL call of this instance receives;
    ''' DefinirBDados can replace it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

   Public Property CdPessoaUsuaria() As Integer
      Get
         Return _CdPessoaUsuaria
      End Get
      Set(value As Integer)
         ' Only a different value marks the object as changed; the same pattern repeats in each
         ' data setter below.
         If _CdPessoaUsuaria <> value Then
            _CdPessoaUsuaria = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property CdProduto() As Integer
      Get
         Return _CdProduto
      End Get
      Set(value As Integer)
         If _CdProduto <> value Then
            _CdProduto = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property CdSisTubulacao() As Byte
      Get
         Return _CdSisTubulacao
      End Get
      Set(value As Byte)
         If _CdSisTubulacao <> value Then
            _CdSisTubulacao = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DtEstoque() As Date
      Get
         Return _DtEstoque
      End Get
      Set(value As Date)
         If _DtEstoque <> value Then
            _DtEstoque = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property FlCalcFecDiario() As Boolean
      Get
         Return _FlCalcFecDiario
      End Get
      Set(value As Boolean)
         If _FlCalcFecDiario <> value Then
            _FlCalcFecDiario = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property IcSincronizado() As Boolean
      Get
         Return _IcSincronizado
      End Get
      Set(value As Boolean)
         If _IcSincronizado <> value Then
            _IcSincronizado = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property QtEntradas() As Double
      Get
         Return _QtEntradas
      End Get
      Set(value As Double)
         If _QtEntradas <> value Then
            _QtEntradas = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property QtEstoque() As Double
      Get
         Return _QtEstoque
      End Get
      Set(value As Double)
         If _QtEstoque <> value Then
            _QtEstoque = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property QtEstoqueAnt() As Double
      Get
         Return _QtEstoqueAnt
      End Get
      Set(value As Double)
         If _QtEstoqueAnt <> value Then
            _QtEstoqueAnt = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property QtPerdas() As Double
      Get
         Return _QtPerdas
      End Get
      Set(value As Double)
         If _QtPerdas <> value Then
            _QtPerdas = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property QtSaidas() As Double
      Get
         Return _QtSaidas
      End Get
      Set(value As Double)
         If _QtSaidas <> value Then
            _QtSaidas = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property QtSobras() As Double
      Get
         Return _QtSobras
      End Get
      Set(value As Double)
         If _QtSobras <> value Then
            _QtSobras = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NmProduto() As String
      Get
         Return _NmProduto
      End Get
      Set(value As String)
         ' VB string comparison treats Nothing and String.Empty as equal, so switching between
         ' them does not raise the flag.
         If _NmProduto <> value Then
            _NmProduto = value
            _IcFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoCheckSum() As Integer
      Get
         Return _NoCheckSum
      End Get
      Set(value As Integer)
         _NoCheckSum = value
      End Set
   End Property

   Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
      Get
         Return _NoEdicaoObjeto
      End Get
      Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
         _NoEdicaoObjeto = value
      End Set
   End Property

   Public Property IcSincronizando() As Boolean
      Get
         Return _IcSincronizando
      End Get
      Set(value As Boolean)
         _IcSincronizando = value
      End Set
   End Property

   Public ReadOnly Property BDados() As BancoDeDados
      Get
         Return _BDados
      End Get
   End Property

   ''' <summary>
   ''' Resets the data fields directly rather than through the setters, so _IcFoiAtualizado and the
   ''' edit mode keep their values. DtEstoque becomes the Date default, which the key checks treat
   ''' as missing.
   ''' </summary>
   Public Sub Limpar()
      _CdPessoaUsuaria = 0
      _CdProduto = 0
      _CdSisTubulacao = 0
      _DtEstoque = Nothing
      _FlCalcFecDiario = False
      _IcSincronizado = False
      _QtEntradas = 0
      _QtEstoque = 0
      _QtEstoqueAnt = 0
      _QtPerdas = 0
      _QtSaidas = 0
      _QtSobras = 0
      _NmProduto = String.Empty
      _NoCheckSum = Nothing
   End Sub

    Public Function FoiAtualizado() As Boolean
        Return _IcFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

   Friend Sub _consultar()
      ' Here = Nothing compares with the type default: 0 for the codes and the minimum Date. An
      ' unset key is therefore rejected before any database call.
      If (CdPessoaUsuaria = 0 OrElse CdSisTubulacao = 0 OrElse DtEstoque = Nothing) Then
         Throw New Exception("Erro na consulta da EstoqueSisTubulacao, não foi informado o código para pesquisa")
      End If
      Dim _dal As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL()
      Dim dr As Common.DbDataReader = Nothing

      Try

         dr = _dal._consultar(BDados, CdPessoaUsuaria, CdSisTubulacao, DtEstoque, -1)

         ' When no row matches, Read is False and every property keeps its current value; the flag
         ' below is still cleared.
         If dr.Read Then

            ' Each column falls back to its type default when it holds DBNull. The assignments go
            ' through the setters and may raise the flag, which is why it is reset after the
            ' block.
            If Not (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = 0
            If Not (dr("Cd_Produto") Is DBNull.Value) Then CdProduto = dr("Cd_Produto") Else CdProduto = 0
            If Not (dr("Cd_SisTubulacao") Is DBNull.Value) Then CdSisTubulacao = dr("Cd_SisTubulacao") Else CdSisTubulacao = 0
            If Not (dr("Dt_Estoque") Is DBNull.Value) Then DtEstoque = dr("Dt_Estoque") Else DtEstoque = Nothing
            If Not (dr("Fl_CalcFecDiario") Is DBNull.Value) Then FlCalcFecDiario = dr("Fl_CalcFecDiario") Else FlCalcFecDiario = False
            If Not (dr("Ic_Sincronizado") Is DBNull.Value) Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = False
            If Not (dr("Qt_Entradas") Is DBNull.Value) Then QtEntradas = dr("Qt_Entradas") Else QtEntradas = 0
            If Not (dr("Qt_Estoque") Is DBNull.Value) Then QtEstoque = dr("Qt_Estoque") Else QtEstoque = 0
            If Not (dr("Qt_EstoqueAnt") Is DBNull.Value) Then QtEstoqueAnt = dr("Qt_EstoqueAnt") Else QtEstoqueAnt = 0
            If Not (dr("Qt_Perdas") Is DBNull.Value) Then QtPerdas = dr("Qt_Perdas") Else QtPerdas = 0
            If Not (dr("Qt_Saidas") Is DBNull.Value) Then QtSaidas = dr("Qt_Saidas") Else QtSaidas = 0
            If Not (dr("Qt_Sobras") Is DBNull.Value) Then QtSobras = dr("Qt_Sobras") Else QtSobras = 0
            If Not (dr("Nm_Produto") Is DBNull.Value) Then NmProduto = dr("Nm_Produto") Else NmProduto = String.Empty
            If Not (dr("No_CheckSum") Is DBNull.Value) Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
         End If

         ' After a load the object counts as unchanged, whether or not a row was found.
         _IcFoiAtualizado = False

      Catch ex As Exception
         Throw ex
      Finally
         ' The reader is closed whether the read succeeds or throws.
         If dr IsNot Nothing Then dr.Close()
      End Try
   End Sub

   Friend Sub _salvar()
      Try
         If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Insercao Then
            _incluir()
         ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
            _alterar()
         Else
            ' Neither insert nor alter was requested, so the key's presence in the database
            ' decides. For example, an existing row for the same user, system and date goes to
            ' _alterar.
            Dim _dal As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL()
            If _dal._existe(BDados, CdPessoaUsuaria, CdSisTubulacao, DtEstoque) Then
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
         Dim _dal As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL()

         ' Validation runs before the DAL call, so an invalid object throws ErroValidacaoException
         ' and nothing is written.
         _validar()

         _dal._incluir(BDados, Me)

      Catch ex As Exception
         Throw ex
      End Try
    End Function

   Friend Function _alterar()
      Try
         _validar()
         Dim _dal As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL()
         ' Skips the write when the stored row already matches this object.
         If _registroFoiAlterado() Then
            _dal._alterar(BDados, Me)
         End If

      Catch ex As Exception
         Throw ex
      End Try
    End Function

   Friend Sub _excluir()
      Try
         Dim _dal As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL()
         ' Deletes by the three key parts only; the other properties play no part.
         _dal._excluir(BDados, CdPessoaUsuaria, CdSisTubulacao, DtEstoque)
      Catch ex As Exception
         Throw ex

      End Try
   End Sub

   ''' <summary>
   ''' Reloads the stored row into a clone and compares. Example: this object has QtEstoque 10 and
   ''' the row has 8, so the clone ends with 8, the comparison fails and True is returned. If no row
   ''' exists, the clone keeps this object's values and the result is False. _consultar on the clone
   ''' throws when a key part is zero or unset.
   ''' </summary>
   Friend Function _registroFoiAlterado() As Boolean
      Dim _EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO = _clonarObjeto()
      _EstoqueSisTubulacaoBO._consultar()
      Return Not _objetoEIgual(_EstoqueSisTubulacaoBO)
   End Function

   ''' <summary>
   ''' Copies the twelve values _objetoEIgual compares, through the setters and with the same
   ''' BDados. NmProduto, NoCheckSum and the edit mode are not copied.
   ''' </summary>
   Friend Function _clonarObjeto() As EstoqueSisTubulacaoBO
      With Me
         Dim cOut As New EstoqueSisTubulacaoBO(BDados)
         With cOut
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdSisTubulacao = Me.CdSisTubulacao
            .DtEstoque = Me.DtEstoque
            .FlCalcFecDiario = Me.FlCalcFecDiario
            .IcSincronizado = Me.IcSincronizado
            .QtEntradas = Me.QtEntradas
            .QtEstoque = Me.QtEstoque
            .QtEstoqueAnt = Me.QtEstoqueAnt
            .QtPerdas = Me.QtPerdas
            .QtSaidas = Me.QtSaidas
            .QtSobras = Me.QtSobras

         End With
         Return cOut
      End With
   End Function

   ''' <summary>
   ''' Equality over those same twelve values, returning False at the first difference. Doubles and
   ''' dates are compared exactly, so 1.0 against 1.0000001 counts as different.
   ''' </summary>
   Friend Function _objetoEIgual(ByVal EstoqueSisTubulacaoBO As EstoqueSisTubulacaoBO) As Boolean
      With EstoqueSisTubulacaoBO
         If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
         If Not .CdProduto = CdProduto Then Return False
         If Not .CdSisTubulacao = CdSisTubulacao Then Return False
         If Not .DtEstoque = DtEstoque Then Return False
         If Not .FlCalcFecDiario = FlCalcFecDiario Then Return False
         If Not .IcSincronizado = IcSincronizado Then Return False
         If Not .QtEntradas = QtEntradas Then Return False
         If Not .QtEstoque = QtEstoque Then Return False
         If Not .QtEstoqueAnt = QtEstoqueAnt Then Return False
         If Not .QtPerdas = QtPerdas Then Return False
         If Not .QtSaidas = QtSaidas Then Return False
         If Not .QtSobras = QtSobras Then Return False

      End With
      Return True
   End Function

   Private Function _consultarIdentificadorEstoqueSisTubulacao(ByRef dal As IEstoqueSisTubulacaoDAL) As Integer
      Return dal._consultarIdentificador(BDados)
   End Function

   Private Sub _validar()
      Dim Dao As IEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarEstoqueSisTubulacaoDAL()
      Dim _ListaDeErros As New List(Of ExceptionValidacaoVO)
      Dim _ErroNaValidacao As Boolean = False

      ' During synchronization every check below is skipped, including the stale-data test.
      If IcSincronizando = True Then Exit Sub

      ' For an update, the checksum stored now must equal the one loaded with the row. For
      ' example, if 41 was loaded and 42 is stored, the row was saved again since the load and the
      ' update is refused.
      If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
         Dim NoCheckSumAux As Integer = Dao._obterNoCheckSum(BDados, CdPessoaUsuaria, CdSisTubulacao, DtEstoque)
         If Not NoCheckSumAux = NoCheckSum Then
            _ListaDeErros.Add(New ExceptionValidacaoVO("CdSisTubulacao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            _ErroNaValidacao = True
         End If
      End If
      ' For Integer and Byte, Nothing means 0, and for Date it means the minimum value, so these
      ' tests flag a zero code or an unset date.
      If CdPessoaUsuaria = Nothing Then
         _ListaDeErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
         _ErroNaValidacao = True
      End If

      If CdSisTubulacao = Nothing Then
         _ListaDeErros.Add(New ExceptionValidacaoVO("CdSisTubulacao", "Obrigatório"))
         _ErroNaValidacao = True
      End If

      If DtEstoque = Nothing Then
         _ListaDeErros.Add(New ExceptionValidacaoVO("DtEstoque", "Obrigatório"))
         _ErroNaValidacao = True
      End If

      ' All problems found are collected first and reported together in one exception that carries
      ' the list, with CdSisTubulacao in the message.
      If _ErroNaValidacao = True Then
         Throw New ErroValidacaoException(String.Format("Erro na validação da cidade {0}", CdSisTubulacao.ToString), Nothing, _ListaDeErros)
      End If

   End Sub

End Class
