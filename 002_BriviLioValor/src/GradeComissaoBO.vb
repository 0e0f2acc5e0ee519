' Holds one GradeComissao record, keyed by CdFuncao, CdGrupoCliente, CdGrupoProduto and
' CdPessoaUsuaria, and moves it to and from storage through an IGradeComissaoDAL that
' FabricaDeDados builds on each call. The data property setters mark the object as changed only
' when the new value differs, and _consultar clears that mark after it loads the first row from a
' reader. _salvar chooses insert or update from NoEdicaoObjeto, or from an existence check when
' the mode is neither, and both paths run _validar first. An update is sent only when a reloaded
' copy differs from this object in the compared fields.
Imports BriviLio.Valor.Comum

Public Class GradeComissaoBO

#Region "Atributos"


   Private _cdFuncao As Integer

   Private _cdGrupoCliente As Integer

   Private _cdGrupoProduto As Integer

   Private _cdPessoaUsuaria As Integer

   Private _icSincronizado As Boolean

   Private _txComissao As Decimal

   Private _nmGrupoCliente As String

   Private _nmGrupoProduto As String

   ''' <summary>
   ''' Filled by _consultar and checked by _validar against the stored value before an Alteracao
   ''' update. Its setter never marks the object as changed.
   ''' </summary>
   Private _noCheckSum As Integer

   ''' <summary>
   ''' Decides the path in _salvar and whether _validar runs the checksum check. Limpar does not
   ''' reset it.
   ''' </summary>
   Private _noEdicaoObjeto As Enumerador.TipoEdicao

   ''' <summary>
   ''' When True, _validar returns at once, so no key or checksum check runs.
   ''' </summary>
   Private _icSincronizando As Boolean

   ''' <summary>
   ''' Passed to every DAL call and shared with the copies that _clonarObjeto makes.
   ''' </summary>
   Private _BDados As BancoDeDados

   ''' <summary>
   ''' Set by the data setters on a real change and cleared at the end of _consultar. FoiAtualizado
   ''' reports it.
   ''' </summary>
   Private _icFoiAtualizado As Boolean = False

   Private _idConexaoCarregada As Integer


#End Region

#Region "Construtores"


   Friend Sub New(ByRef BDados As BancoDeDados)

      _BDados = BDados

   End Sub

#End Region

#Region "Propriedades"

   Public Property CdFuncao() As Integer
      Get
         Return _cdFuncao
      End Get
      Set(value As Integer)
         ' Only a differing value marks a change, so assigning the same code again leaves
         ' FoiAtualizado as it was.
         If _cdFuncao <> value Then
            _cdFuncao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property CdGrupoCliente() As Integer
      Get
         Return _cdGrupoCliente
      End Get
      Set(value As Integer)
         If _cdGrupoCliente <> value Then
            _cdGrupoCliente = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property CdGrupoProduto() As Integer
      Get
         Return _cdGrupoProduto
      End Get
      Set(value As Integer)
         If _cdGrupoProduto <> value Then
            _cdGrupoProduto = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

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

   Public Property TxComissao() As Decimal
      Get
         Return _txComissao
      End Get
      Set(value As Decimal)
         If _txComissao <> value Then
            _txComissao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NmGrupoCliente() As String
      Get
         Return _nmGrupoCliente
      End Get
      Set(value As String)
         ' VB string comparison treats Nothing and an empty string as equal, so changing one to
         ' the other does not mark a change.
         If _nmGrupoCliente <> value Then
            _nmGrupoCliente = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NmGrupoProduto() As String
      Get
         Return _nmGrupoProduto
      End Get
      Set(value As String)
         If _nmGrupoProduto <> value Then
            _nmGrupoProduto = value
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

   Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
      Get
         Return _noEdicaoObjeto
      End Get
      Set(value As Enumerador.TipoEdicao)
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


#End Region

#Region "Métodos Públicos"

   ''' <summary>
   ''' Writes the fields directly, not through the setters, so the changed flag, NoEdicaoObjeto,
   ''' IcSincronizando and BDados keep their values.
   ''' </summary>
   Public Sub Limpar()

      _cdFuncao = 0
      _cdGrupoCliente = 0
      _cdGrupoProduto = 0
      _cdPessoaUsuaria = 0
      _icSincronizado = False
      _txComissao = 0
      _nmGrupoCliente = String.Empty
      _nmGrupoProduto = String.Empty
      _noCheckSum = 0

   End Sub

   ''' <summary>
   ''' True once any flagged setter has changed a value since construction or since the last
   ''' _consultar.
   ''' </summary>
   Public Function FoiAtualizado() As Boolean

      FoiAtualizado = _icFoiAtualizado

   End Function

   ''' <summary>
   ''' Later DAL calls and new copies use the database object stored here.
   ''' </summary>
   Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
      _BDados = BDados
   End Sub

#End Region

#Region "Métodos CRUD"

   Friend Sub _consultar()

      ' All four codes form the lookup key, and any code at 0 counts as not informed, so the query
      ' is refused.
      If CdFuncao = 0 OrElse CdGrupoCliente = 0 OrElse CdGrupoProduto = 0 OrElse CdPessoaUsuaria = 0 Then
         Throw New Exception("Erro na consulta da GradeComissao, não foi informado o código para pesquisa")
      End If

      Dim dal As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()
      Dim dr As System.Data.Common.DbDataReader = Nothing

      Try

         dr = dal._consultar(BDados, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria, String.Empty, String.Empty)

         ' Only the first row is read. If no row is found, the properties keep their current
         ' values, but the changed flag is still cleared below.
         If dr.Read Then

            ' Each DBNull column becomes 0, False or an empty string. Values pass through the
            ' setters, which may set the changed flag.
            If dr("Cd_Funcao") IsNot DBNull.Value Then
               Me.CdFuncao = dr("Cd_Funcao")
            Else
               Me.CdFuncao = 0
            End If
            If dr("Cd_GrupoCliente") IsNot DBNull.Value Then
               Me.CdGrupoCliente = dr("Cd_GrupoCliente")
            Else
               Me.CdGrupoCliente = 0
            End If
            If dr("Cd_GrupoProduto") IsNot DBNull.Value Then
               Me.CdGrupoProduto = dr("Cd_GrupoProduto")
            Else
               Me.CdGrupoProduto = 0
            End If
            If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
               Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
            Else
               Me.CdPessoaUsuaria = 0
            End If
            If dr("Ic_Sincronizado") IsNot DBNull.Value Then
               Me.IcSincronizado = dr("Ic_Sincronizado")
            Else
               Me.IcSincronizado = False
            End If
            If dr("Tx_Comissao") IsNot DBNull.Value Then
               Me.TxComissao = dr("Tx_Comissao")
            Else
               Me.TxComissao = 0
            End If
            If dr("Nm_GrupoCliente") IsNot DBNull.Value Then
               Me.NmGrupoCliente = dr("Nm_GrupoCliente")
            Else
               Me.NmGrupoCliente = String.Empty
            End If
            If dr("Nm_GrupoProduto") IsNot DBNull.Value Then
               Me.NmGrupoProduto = dr("Nm_GrupoProduto")
            Else
               Me.NmGrupoProduto = String.Empty
            End If
            If dr("No_CheckSum") IsNot DBNull.Value Then
               Me.NoCheckSum = dr("No_CheckSum")
            Else
               Me.NoCheckSum = 0
            End If
         End If

         ' This must come after the assignments above, because their setters mark changes, so a
         ' freshly loaded object reports FoiAtualizado as False.
         _icFoiAtualizado = False

      Catch ex As Exception
         Throw ex
      Finally
         ' Closes the reader on both success and failure. dr stays Nothing if the DAL call itself
         ' throws.
         If dr IsNot Nothing Then
            dr.Close()
         End If
      End Try

   End Sub

   Friend Sub _salvar()

      Try
         ' Inclusao always inserts and Alteracao always updates. Any other mode asks the DAL
         ' whether the four-code key exists, then updates or inserts.
         If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then

            _incluir()

         ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then

            _alterar()

         Else

            Dim dao As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()
            ' On this path NoEdicaoObjeto is not Alteracao, so _validar inside _alterar skips the
            ' checksum comparison.
            If dao._existe(BDados, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria) Then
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

         Dim dao As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()

         ' Validation runs before the insert, so a failed check throws ErroValidacaoException and
         ' nothing is written.
         _validar()
         dao._incluir(BDados, Me)


      Catch ex As Exception
         Throw ex
      End Try

   End Function

   Friend Function _alterar()

      Try

         _validar()

         Dim dao As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()

         ' The DAL update is skipped when the stored row matches the compared fields. For example,
         ' a change to NmGrupoCliente alone is not written, because names are not compared.
         If _registroFoiAlterado() Then
            dao._alterar(BDados, Me)
         End If

      Catch ex As Exception
         Throw ex
      End Try

   End Function

   Friend Sub _excluir()

      Try

         Dim dao As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()
         ' Deletes by the four codes without any validation or checksum check.
         dao._excluir(BDados, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria)

      Catch ex As Exception
         Throw ex
      End Try

   End Sub

#End Region

#Region "Métodos Auxliares"

   ''' <summary>
   ''' Copies the key, reloads that copy from the database and reports a change when it differs from
   ''' this object. If no row matches, the copy keeps its copied values and compares equal, so no
   ''' update follows.
   ''' </summary>
   Friend Function _registroFoiAlterado() As Boolean

      Dim GradeComissaoBO As GradeComissaoBO = _clonarObjeto()
      GradeComissaoBO._consultar()

      Return Not _objetoEIgual(GradeComissaoBO)

   End Function

   Friend Function _clonarObjeto() As GradeComissaoBO


      ' The copy shares BDados and takes the four codes, IcSincronizado and TxComissao, which are
      ' exactly the fields _objetoEIgual compares.
      Dim GradeComissaoBO = New GradeComissaoBO(BDados)
      With GradeComissaoBO
         .CdFuncao = Me.CdFuncao
         .CdGrupoCliente = Me.CdGrupoCliente
         .CdGrupoProduto = Me.CdGrupoProduto
         .CdPessoaUsuaria = Me.CdPessoaUsuaria
         .IcSincronizado = Me.IcSincronizado
         .TxComissao = Me.TxComissao
      End With

      Return GradeComissaoBO

   End Function

   Friend Function _objetoEIgual(ByVal GradeComissaoBO As GradeComissaoBO) As Boolean

      ' Returns False at the first difference. TxComissao uses Decimal equality, so 1.5 and 1.50
      ' compare equal.
      With GradeComissaoBO

         If .CdFuncao <> Me.CdFuncao Then
            Return False
         End If
         If .CdGrupoCliente <> Me.CdGrupoCliente Then
            Return False
         End If
         If .CdGrupoProduto <> Me.CdGrupoProduto Then
            Return False
         End If
         If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
            Return False
         End If
         If .IcSincronizado <> Me.IcSincronizado Then
            Return False
         End If
         If .TxComissao <> Me.TxComissao Then
            Return False
         End If
      End With

      Return True

   End Function

   Private Function _consultarIdentificadorGradeComissao(ByRef dal as IGradeComissaoDAL) As Integer

      ' Returns the result of the DAL's _consultarIdentificador for this object's BDados.
      Return dal._consultarIdentificador(BDados)

   End Function

   Private Sub _validar()

      Dim dao As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()

      Dim erros As New List(Of ExceptionValidacaoVO)
      Dim temErro As Boolean = False

      ' Records being synchronized skip every check, including the required codes and the
      ' checksum.
      If IcSincronizando Then
         Return
      End If
      
      If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
         ' The checksum that _consultar loaded must still equal the stored one, or the record is
         ' reported as out of date.
         Dim NoCheckSumBD As Integer = dao._obterNoCheckSum(BDados, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria)
         If Not NoCheckSumBD = NoCheckSum Then
            ' The out-of-date error is filed under the key CdPessoaUsuaria.
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            temErro = True
         End If
      End If

         ' Errors are collected, not thrown one at a time. With CdFuncao and CdGrupoProduto both
         ' at 0, the list gets two entries and one exception carries both.
         If CdPessoaUsuaria = 0 Then
            erros.Add(new ExceptionValidacaoVO("CdPessoaUsuaria","Obrigatório CdPessoaUsuaria"))
            temErro = True
         End If      
      
         If CdFuncao = 0 Then
            erros.Add(new ExceptionValidacaoVO("CdFuncao","Obrigatório"))
            temErro = True
         End If
         If CdGrupoCliente = 0 Then
            erros.Add(new ExceptionValidacaoVO("CdGrupoCliente","Obrigatório"))
            temErro = True
         End If
         If CdGrupoProduto = 0 Then
            erros.Add(new ExceptionValidacaoVO("CdGrupoProduto","Obrigatório"))
            temErro = True
         End If


      If temErro Then
         ' The exception carries CdPessoaUsuaria in its message, Nothing as the inner exception,
         ' and the whole error list.
         Throw new ErroValidacaoException(string.Format("Erro na validação da Grade Comissão {0}", CdPessoaUsuaria.ToString()), nothing, erros)
      End If

   End Sub

#End Region

End Class
