' Business objects for two kinds of record: a nozzle release (DesbloqueioBicoBO) and a discharge
' (DescargaBO), each persisted through a DAL interface that FabricaDeDados supplies. Tracked
' property setters raise a change flag, and _consultar fills the object from a data reader and
' then clears that flag. _salvar chooses _incluir or _alterar from NoEdicaoObjeto, or by asking
' the DAL whether the key exists. Both paths run _validar, which checks NoCheckSum against the
' stored value. _alterar writes only when a freshly reloaded copy differs from the object.
Imports System.Data.Common

''' <summary>
''' A record is identified by the pair CdDesbloqueioBico and CdPessoaUsuaria, which _consultar,
''' _excluir, _existe and _obterNoCheckSum all receive together.
''' </summary>
Public Class DesbloqueioBicoBO
  Private _conexao As DbConnection
  Private _cdBico As Byte
  Private _cdDesbloqueioBico As Int32
  Private _cdPessoaUsuaria As Int32
  Private _dsIdentificacaoCartaoCliente As String
  Private _dsIdentificacaoCartaoFrentista As String
  Private _qtLitros As Decimal
  Private _vlTotal As Decimal
  Private _noSituacaoDesbloqueioDoBico As Int32
  Private _noCheckSum As Int32
  Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
  Private _icSincronizando As Boolean
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Assigning Nothing to a Boolean gives False. Any tracked setter sets the flag when it changes a
  ''' value, and _consultar clears it after loading.
  ''' </summary>
  Private _icFoiAtualizado As Boolean = Nothing

  Friend Sub New(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub
#Region "Propriedades"

  Public Property CdBico As Byte
    Get
      Return _cdBico
    End Get
    Set(value As Byte)
      ' The flag is raised only when the value really differs, so assigning the current value
      ' again leaves FoiAtualizado False.
      If _cdBico <> value Then
        _cdBico = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property CdDesbloqueioBico As Int32
    Get
      Return _cdDesbloqueioBico
    End Get
    Set(value As Int32)
      If _cdDesbloqueioBico <> value Then
        _cdDesbloqueioBico = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property CdPessoaUsuaria As Int32
    Get
      Return _cdPessoaUsuaria
    End Get
    Set(value As Int32)
      If _cdPessoaUsuaria <> value Then
        _cdPessoaUsuaria = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property DsIdentificacaoCartaoCliente As String
    Get
      Return _dsIdentificacaoCartaoCliente
    End Get
    Set(value As String)
      ' The VB string <> operator treats Nothing and an empty string as equal, so switching
      ' between them does not mark the object as changed.
      If _dsIdentificacaoCartaoCliente <> value Then
        _dsIdentificacaoCartaoCliente = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property DsIdentificacaoCartaoFrentista As String
    Get
      Return _dsIdentificacaoCartaoFrentista
    End Get
    Set(value As String)
      If _dsIdentificacaoCartaoFrentista <> value Then
        _dsIdentificacaoCartaoFrentista = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property QtLitros As Decimal
    Get
      Return _qtLitros
    End Get
    Set(value As Decimal)
      If _qtLitros <> value Then
        _qtLitros = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property VlTotal As Decimal
    Get
      Return _vlTotal
    End Get
    Set(value As Decimal)
      If _vlTotal <> value Then
        _vlTotal = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property NoSituacaoDesbloqueioDoBico As Int32
    Get
      Return _noSituacaoDesbloqueioDoBico
    End Get
    Set(value As Int32)
      If _noSituacaoDesbloqueioDoBico <> value Then
        _noSituacaoDesbloqueioDoBico = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property NoCheckSum As Int32
    Get
      Return _noCheckSum
    End Get
    Set(value As Int32)
      ' This setter does not raise the change flag. It holds the version read by _consultar so
      ' that _validar can compare it with the stored one.
      _noCheckSum = value
    End Set
  End Property
  Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Get
      Return _noEdicaoObjeto
    End Get
    Set(value As Comum.Enumerador.TipoEdicao)
      _noEdicaoObjeto = value
    End Set
  End Property
  Public Property IcSincronizando As Boolean
    Get
      Return _icSincronizando
    End Get
    Set(value As Boolean)
      ' When True, _validar returns at once and runs none of its checks.
      _icSincronizando = value
    End Set
  End Property
  Public ReadOnly Property BDados As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property
#End Region

#Region "Metodos"
  ''' <summary>
  ''' Writes the fields directly rather than through the setters, so the change flag keeps its
  ''' value. NoEdicaoObjeto, IcSincronizando and BDados are not reset.
  ''' </summary>
  Public Sub Limpar()
    _cdBico = 0
    _cdDesbloqueioBico = 0
    _cdPessoaUsuaria = 0
    _dsIdentificacaoCartaoCliente = String.Empty
    _dsIdentificacaoCartaoFrentista = String.Empty
    _qtLitros = 0
    _vlTotal = 0
    _noSituacaoDesbloqueioDoBico = 0
    _noCheckSum = 0
  End Sub

  Public Function FoiAtualizado() As Boolean
    FoiAtualizado = _icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

  Friend Sub _consultar()
    ' Both key parts must be non-zero. Otherwise the method throws before any DAL call, and this
    ' also applies to the copy reloaded in _registroFoiAlterado.
    If CdDesbloqueioBico = 0 OrElse CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro na consulta da DesbloqueioBico, não foi informado o código para pesquisa")
    End If

    Dim DesbloqueioBicoDAL As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
    Dim rs As DbDataReader = Nothing
    Try
      ' The key pair goes in its own positions, with zero and empty strings in the other
      ' parameters. Only the first row returned is read.
      rs = DesbloqueioBicoDAL._consultar(BDados, 0, CdDesbloqueioBico, CdPessoaUsuaria, "", "")
      ' When no row comes back, every property keeps its previous value, yet the change flag is
      ' still cleared below.
      If rs.Read() Then
        If (rs.Item("Cd_Bico") IsNot DBNull.Value) Then
          ' CByte throws an OverflowException if the stored value is outside 0 to 255.
          CdBico = CByte(rs.Item("Cd_Bico"))
        Else
          ' Nothing assigned to a numeric property yields 0, the same as an absent value.
          CdBico = Nothing
        End If

        If (rs.Item("Cd_DesbloqueioBico") IsNot DBNull.Value) Then
          CdDesbloqueioBico = CInt(rs.Item("Cd_DesbloqueioBico"))
        Else
          CdDesbloqueioBico = Nothing
        End If

        If (rs.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
          CdPessoaUsuaria = CInt(rs.Item("Cd_PessoaUsuaria"))
        Else
          CdPessoaUsuaria = Nothing
        End If

        If (rs.Item("Ds_IdentificacaoCartaoCliente") IsNot DBNull.Value) Then
          DsIdentificacaoCartaoCliente = CStr(rs.Item("Ds_IdentificacaoCartaoCliente"))
        Else
          DsIdentificacaoCartaoCliente = String.Empty
        End If

        If (rs.Item("Ds_IdentificacaoCartaoFrentista") IsNot DBNull.Value) Then
          DsIdentificacaoCartaoFrentista = CStr(rs.Item("Ds_IdentificacaoCartaoFrentista"))
        Else
          DsIdentificacaoCartaoFrentista = String.Empty
        End If

        If (rs.Item("Qt_Litros") IsNot DBNull.Value) Then
          QtLitros = CDec(rs.Item("Qt_Litros"))
        Else
          QtLitros = Nothing
        End If

        If (rs.Item("Vl_Total") IsNot DBNull.Value) Then
          VlTotal = CDec(rs.Item("Vl_Total"))
        Else
          VlTotal = Nothing
        End If

        If (rs.Item("No_SituacaoDesbloqueioDoBico") IsNot DBNull.Value) Then
          NoSituacaoDesbloqueioDoBico = CInt(rs.Item("No_SituacaoDesbloqueioDoBico"))
        Else
          NoSituacaoDesbloqueioDoBico = Nothing
        End If

        If (rs.Item("No_CheckSum") IsNot DBNull.Value) Then
          NoCheckSum = CInt(rs.Item("No_CheckSum"))
        Else
          NoCheckSum = 0
        End If

      End If
      ' The setters above raise the flag while loading. Clearing it here makes a freshly loaded
      ' object report FoiAtualizado as False.
      _icFoiAtualizado = False
    Catch ex As Exception
      Throw ex
    Finally
      ' The Finally block closes the reader even when reading or a conversion fails.
      If rs IsNot Nothing Then
        rs.Close()
      End If
    End Try
  End Sub

  Friend Sub _salvar()
    Try
      ' Dispatches on NoEdicaoObjeto. For example, Inclusao always inserts and Alteracao always
      ' updates, while any other value lets the DAL decide by checking whether the key pair
      ' exists.
      If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
        _incluir()
      ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
        _alterar()
      Else

        Dim DesbloqueioBicoDAL As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
        ' In this branch NoEdicaoObjeto is not Alteracao, so the _alterar reached here skips the
        ' checksum comparison in _validar.
        If DesbloqueioBicoDAL._existe(BDados, CdDesbloqueioBico, CdPessoaUsuaria) Then
          _alterar()
        Else
          _incluir()
        End If

      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _incluir() As Int32
    Dim CodigoGerado As Int32
    Try
      Dim DesbloqueioBicoDAL As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL

      'Verificando se a chave esta zerada, caso sim, deve ser consultado o identificador.
      If CdDesbloqueioBico = 0 Then
        ' A zero key is replaced by an identifier from the DAL before validation and insertion, so
        ' the DAL insert receives the new key. When the caller already set a key, the result is 0.
        CdDesbloqueioBico = _consultarIdentificadorDesbloqueioBico(DesbloqueioBicoDAL)
        CodigoGerado = CdDesbloqueioBico
      End If


      _validar()

      ' The DAL reads the values to insert from this object itself.
      DesbloqueioBicoDAL._incluir(BDados, Me)
    Catch ex As Exception
      Throw ex
    End Try
    Return CodigoGerado
  End Function

  Friend Function _alterar()
    Try
      ' Validation comes before the change test, so a stale NoCheckSum throws even if nothing was
      ' edited.
      _validar()

      Dim DesbloqueioBicoDAL As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
      ' The DAL update runs only when the reloaded stored row differs from this object, which
      ' avoids writing identical data.
      If _registroFoiAlterado() Then
        DesbloqueioBicoDAL._alterar(BDados, Me)
      End If
    Catch ex As Exception
      Throw ex
    End Try
    Return Nothing
  End Function

  Friend Sub _excluir()
    Try
      Dim DesbloqueioBicoDAL As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
      ' Deletes by the key pair with no validation and no checksum check.
      DesbloqueioBicoDAL._excluir(BDados, CdDesbloqueioBico, CdPessoaUsuaria)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _registroFoiAlterado() As Boolean
    ' Builds a copy holding the same key, reloads that copy from the database, and compares it
    ' with this object. Any difference means the update must be written.
    Dim DesbloqueioBicoBOAntigo As DesbloqueioBicoBO = _clonarObjeto()
    DesbloqueioBicoBOAntigo._consultar()
    Return Not _objetoEIgual(DesbloqueioBicoBOAntigo)
  End Function

  ''' <summary>
  ''' The copy shares BDados and receives the data properties through the setters. NoCheckSum,
  ''' NoEdicaoObjeto and IcSincronizando are not copied.
  ''' </summary>
  Friend Function _clonarObjeto() As DesbloqueioBicoBO
    Dim DesbloqueioBicoBONovo As New DesbloqueioBicoBO(BDados)
    With DesbloqueioBicoBONovo
      .CdBico = CdBico
      .CdDesbloqueioBico = CdDesbloqueioBico
      .CdPessoaUsuaria = CdPessoaUsuaria
      .DsIdentificacaoCartaoCliente = DsIdentificacaoCartaoCliente
      .DsIdentificacaoCartaoFrentista = DsIdentificacaoCartaoFrentista
      .QtLitros = QtLitros
      .VlTotal = VlTotal
      .NoSituacaoDesbloqueioDoBico = NoSituacaoDesbloqueioDoBico
    End With
    Return DesbloqueioBicoBONovo
  End Function

  ''' <summary>
  ''' Compares property by property and returns at the first difference. NoCheckSum takes no part in
  ''' the comparison.
  ''' </summary>
  Friend Function _objetoEIgual(DesbloqueioBicoBO As DesbloqueioBicoBO) As Boolean
    With DesbloqueioBicoBO
      If .CdBico <> CdBico Then
        Return False
      End If
      If .CdDesbloqueioBico <> CdDesbloqueioBico Then
        Return False
      End If
      If .CdPessoaUsuaria <> CdPessoaUsuaria Then
        Return False
      End If
      If .DsIdentificacaoCartaoCliente <> DsIdentificacaoCartaoCliente Then
        Return False
      End If
      If .DsIdentificacaoCartaoFrentista <> DsIdentificacaoCartaoFrentista Then
        Return False
      End If
      If .QtLitros <> QtLitros Then
        Return False
      End If
      If .VlTotal <> VlTotal Then
        Return False
      End If
      If .NoSituacaoDesbloqueioDoBico <> NoSituacaoDesbloqueioDoBico Then
        Return False
      End If
      Return True
    End With
  End Function

  Private Function _consultarIdentificadorDesbloqueioBico(ByRef dal As IDesbloqueioBicoDAL) As Int32
    Return dal._consultarIdentificador(BDados)
  End Function

  Private Sub _validar()
    Dim DesbloqueioBicoDAL As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
    Dim lstErro As New List(Of ExceptionValidacaoVO)
    Dim temErro As Boolean = False

    ' Returns before any check while synchronizing, so neither the checksum nor anything else is
    ' tested.
    If IcSincronizando Then
      Return
    End If

    If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
      ' Optimistic concurrency check. For example, if this object was loaded with NoCheckSum 5 and
      ' another save has since made the stored value 6, then 6 <> 5 adds an error and the method
      ' throws.
      Dim CheckSum As Int32 = DesbloqueioBicoDAL._obterNoCheckSum(BDados, CdDesbloqueioBico, CdPessoaUsuaria)
      If CheckSum <> NoCheckSum Then
        lstErro.Add(New ExceptionValidacaoVO("CdDesbloqueioBico", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        temErro = True
      End If
    End If
    If temErro Then
      ' The collected errors travel in the exception, and the message carries the key value.
      Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdDesbloqueioBico.ToString), Nothing, lstErro)
    End If
  End Sub

#End Region

End Class

''' <summary>
''' A discharge is identified by three values, CdPessoaUsuaria, NoEntrada and NoTanque, which every
''' DAL call except the insert and identifier lookup receives.
''' </summary>
Public Class DescargaBO
  Private _cdPessoaUsuaria As Int32
  Private _cdProdutoDescarga As Int32
  Private _cdSisTubulacao As Byte
  Private _icSincronizado As Boolean
  Private _noEntrada As Int32
  Private _noNota As Int32
  Private _dtEmissao As Date
  Private _noTanque As Byte
  Private _qtUnidadeDescarga As Decimal
  Private _nmProdutoDescarga As String
  Private _somaDeQtUnidadeDescarga As Decimal
  Private _noCheckSum As Int32
  Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
  Private _icSincronizando As Boolean
  Private _BDados As BancoDeDados
  Private _icFoiAtualizado As Boolean = Nothing
  Private _idConexaoCarregada As Int32

  Friend Sub New(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub
#Region "Propriedades"

  Public Property CdPessoaUsuaria As Int32
    Get
      Return _cdPessoaUsuaria
    End Get
    Set(value As Int32)
      If _cdPessoaUsuaria <> value Then
        _cdPessoaUsuaria = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property CdProdutoDescarga As Int32
    Get
      Return _cdProdutoDescarga
    End Get
    Set(value As Int32)
      If _cdProdutoDescarga <> value Then
        _cdProdutoDescarga = value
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
  ''' <summary>
  ''' A persisted, tracked field, separate from IcSincronizando, which only controls validation.
  ''' </summary>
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
  Public Property NoEntrada As Int32
    Get
      Return _noEntrada
    End Get
    Set(value As Int32)
      If _noEntrada <> value Then
        _noEntrada = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property NoNota As Int32
    Get
      Return _noNota
    End Get
    Set(value As Int32)
      If _noNota <> value Then
        _noNota = value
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
  Public Property QtUnidadeDescarga As Decimal
    Get
      Return _qtUnidadeDescarga
    End Get
    Set(value As Decimal)
      If _qtUnidadeDescarga <> value Then
        _qtUnidadeDescarga = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property NmProdutoDescarga As String
    Get
      Return _nmProdutoDescarga
    End Get
    Set(value As String)
      If _nmProdutoDescarga <> value Then
        _nmProdutoDescarga = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property SomaDeQtUnidadeDescarga As Decimal
    Get
      Return _somaDeQtUnidadeDescarga
    End Get
    Set(value As Decimal)
      If _somaDeQtUnidadeDescarga <> value Then
        _somaDeQtUnidadeDescarga = value
        _icFoiAtualizado = True
      End If

    End Set
  End Property
  Public Property NoCheckSum As Int32
    Get
      Return _noCheckSum
    End Get
    Set(value As Int32)
      _noCheckSum = value
    End Set
  End Property
  Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Get
      Return _noEdicaoObjeto
    End Get
    Set(value As Comum.Enumerador.TipoEdicao)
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

#Region "Metodos"
  ''' <summary>
  ''' Resets the fields directly without touching the change flag. Assigning Nothing to the date
  ''' gives Date's default value.
  ''' </summary>
  Public Sub Limpar()
    _cdPessoaUsuaria = 0
    _cdProdutoDescarga = 0
    _cdSisTubulacao = 0
    _icSincronizado = Nothing
    _noEntrada = 0
    _noNota = 0
    _dtEmissao = Nothing
    _noTanque = 0
    _qtUnidadeDescarga = 0
    _nmProdutoDescarga = String.Empty
    _somaDeQtUnidadeDescarga = 0
    _noCheckSum = 0
  End Sub

  Public Function FoiAtualizado() As Boolean
    FoiAtualizado = _icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

  Friend Sub _consultar()
    ' All three key parts must be non-zero, or the method throws before querying.
    If CdPessoaUsuaria = 0 OrElse NoEntrada = 0 OrElse NoTanque = 0 Then
      Throw New Exception("Erro na consulta da Descarga, não foi informado o código para pesquisa")
    End If

    Dim DescargaDAL As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL
    Dim rs As DbDataReader = Nothing
    Try
      ' The three key values are passed in their positions, with zero in the other two parameters.
      ' Only the first row is read.
      rs = DescargaDAL._consultar(BDados, CdPessoaUsuaria, 0, NoEntrada, NoTanque, 0)
      ' Only the columns below are loaded. NoNota, DtEmissao and SomaDeQtUnidadeDescarga keep
      ' whatever values they already had.
      If rs.Read() Then
        If (rs.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
          CdPessoaUsuaria = CInt(rs.Item("Cd_PessoaUsuaria"))
        Else
          CdPessoaUsuaria = Nothing
        End If

        If (rs.Item("Cd_ProdutoDescarga") IsNot DBNull.Value) Then
          CdProdutoDescarga = CInt(rs.Item("Cd_ProdutoDescarga"))
        Else
          CdProdutoDescarga = Nothing
        End If

        If (rs.Item("Cd_SisTubulacao") IsNot DBNull.Value) Then
          ' CByte here and for No_Tanque throws an OverflowException if the value is outside 0 to
          ' 255.
          CdSisTubulacao = CByte(rs.Item("Cd_SisTubulacao"))
        Else
          CdSisTubulacao = Nothing
        End If

        If (rs.Item("Ic_Sincronizado") IsNot DBNull.Value) Then
          IcSincronizado = CBool(rs.Item("Ic_Sincronizado"))
        Else
          IcSincronizado = Nothing
        End If

        If (rs.Item("No_Entrada") IsNot DBNull.Value) Then
          NoEntrada = CInt(rs.Item("No_Entrada"))
        Else
          NoEntrada = Nothing
        End If

        If (rs.Item("No_Tanque") IsNot DBNull.Value) Then
          NoTanque = CByte(rs.Item("No_Tanque"))
        Else
          NoTanque = Nothing
        End If

        If (rs.Item("Qt_UnidadeDescarga") IsNot DBNull.Value) Then
          QtUnidadeDescarga = CDec(rs.Item("Qt_UnidadeDescarga"))
        Else
          QtUnidadeDescarga = Nothing
        End If

        If (rs.Item("Nm_ProdutoDescarga") IsNot DBNull.Value) Then
          NmProdutoDescarga = CStr(rs.Item("Nm_ProdutoDescarga"))
        Else
          NmProdutoDescarga = String.Empty
        End If

        If (rs.Item("No_CheckSum") IsNot DBNull.Value) Then
          NoCheckSum = CInt(rs.Item("No_CheckSum"))
        Else
          NoCheckSum = 0
        End If

      End If
      ' Clears the flag that the setters above raised while loading, and does so even when no row
      ' was found.
      _icFoiAtualizado = False
    Catch ex As Exception
      Throw ex
    Finally
      If rs IsNot Nothing Then
        ' The reader is closed whether or not loading succeeds.
        rs.Close()
      End If
    End Try
  End Sub

  Friend Sub _salvar()
    Try
      ' Inclusao inserts and Alteracao updates. Any other value asks the DAL whether the
      ' three-part key exists and updates or inserts accordingly.
      If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
        _incluir()
      ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
        _alterar()
      Else

        Dim DescargaDAL As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL
        ' The _alterar reached through this branch does not compare checksums, because
        ' NoEdicaoObjeto is not Alteracao.
        If DescargaDAL._existe(BDados, CdPessoaUsuaria, NoEntrada, NoTanque) Then
          _alterar()
        Else
          _incluir()
        End If

      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _incluir() As Int32
    Dim CodigoGerado As Int32
    Try
      Dim DescargaDAL As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL


      ' Validation also enforces the three required key values, so an insert with any of them at 0
      ' throws unless IcSincronizando is set.
      _validar()

      DescargaDAL._incluir(BDados, Me)
    Catch ex As Exception
      Throw ex
    End Try
    Return CodigoGerado
  End Function

  Friend Function _alterar()
    Try
      ' Runs the checksum and required-field checks before the change test, so failing validation
      ' stops the update even when nothing differs.
      _validar()

      Dim DescargaDAL As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL
      ' The update is written only if the stored row, reloaded into a copy, differs from this
      ' object.
      If _registroFoiAlterado() Then
        DescargaDAL._alterar(BDados, Me)
      End If
    Catch ex As Exception
      Throw ex
    End Try
    Return Nothing
  End Function

  Friend Sub _excluir()
    Try
      Dim DescargaDAL As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL
      ' Deletes by the three-part key without validation.
      DescargaDAL._excluir(BDados, CdPessoaUsuaria, NoEntrada, NoTanque)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _registroFoiAlterado() As Boolean
    ' The stored row is reloaded into a copy keyed like this object and then compared. Only the
    ' seven properties in _objetoEIgual count, so a difference in NoNota, DtEmissao,
    ' NmProdutoDescarga or SomaDeQtUnidadeDescarga alone does not trigger an update.
    Dim DescargaBOAntigo As DescargaBO = _clonarObjeto()
    DescargaBOAntigo._consultar()
    Return Not _objetoEIgual(DescargaBOAntigo)
  End Function

  Friend Function _clonarObjeto() As DescargaBO
    ' The copy shares BDados and receives the key and data properties through the setters.
    ' NoCheckSum and the editing flags are not copied.
    Dim DescargaBONovo As New DescargaBO(BDados)
    With DescargaBONovo
      .CdPessoaUsuaria = CdPessoaUsuaria
      .CdProdutoDescarga = CdProdutoDescarga
      .CdSisTubulacao = CdSisTubulacao
      .IcSincronizado = IcSincronizado
      .NoEntrada = NoEntrada
      .NoTanque = NoTanque
      .QtUnidadeDescarga = QtUnidadeDescarga
    End With
    Return DescargaBONovo
  End Function

  Friend Function _objetoEIgual(DescargaBO As DescargaBO) As Boolean
    ' Returns False at the first differing property and True only when all seven match.
    With DescargaBO
      If .CdPessoaUsuaria <> CdPessoaUsuaria Then
        Return False
      End If
      If .CdProdutoDescarga <> CdProdutoDescarga Then
        Return False
      End If
      If .CdSisTubulacao <> CdSisTubulacao Then
        Return False
      End If
      If .IcSincronizado <> IcSincronizado Then
        Return False
      End If
      If .NoEntrada <> NoEntrada Then
        Return False
      End If
      If .NoTanque <> NoTanque Then
        Return False
      End If
      If .QtUnidadeDescarga <> QtUnidadeDescarga Then
        Return False
      End If
      Return True
    End With
  End Function

  Private Function _consultarIdentificadorDescarga(ByRef dal As IDescargaDAL) As Int32
    Return dal._consultarIdentificador(BDados)
  End Function

  Private Sub _validar()
    Dim DescargaDAL As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL
    Dim lstErro As New List(Of ExceptionValidacaoVO)
    Dim temErro As Boolean = False

    ' While synchronizing, every check is skipped, including the required keys.
    If IcSincronizando Then
      Return
    End If

    If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
      ' The stored checksum for the three-part key must equal the one this object was loaded with.
      ' Otherwise the record changed after it was read.
      Dim CheckSum As Int32 = DescargaDAL._obterNoCheckSum(BDados, CdPessoaUsuaria, NoEntrada, NoTanque)
      If CheckSum <> NoCheckSum Then
        lstErro.Add(New ExceptionValidacaoVO("NoEntrada", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        temErro = True
      End If
    End If
    ' Errors accumulate rather than stopping at the first. For example, CdPessoaUsuaria 0 together
    ' with NoTanque 0 produces two entries in a single exception.
    If CdPessoaUsuaria = 0 Then
      lstErro.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório o CdPessoaUsuaria na Descarga"))
      temErro = True
    End If
    If NoEntrada = 0 Then
      lstErro.Add(New ExceptionValidacaoVO("NoEntrada", "Obrigatório o NoEntrada na Descarga"))
      temErro = True
    End If
    If NoTanque = 0 Then
      lstErro.Add(New ExceptionValidacaoVO("NoTanque", "Obrigatório o NoTanque na Descarga"))
      temErro = True
    End If
    If temErro Then
      ' All collected errors are thrown together, with NoEntrada in the message.
      Throw New ErroValidacaoException(String.Format("Erro na validação da Descarga {0}", NoEntrada.ToString), Nothing, lstErro)
    End If
  End Sub

#End Region

End Class
