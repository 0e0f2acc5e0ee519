' Holds one GrauInstrucao record, keyed by a single Byte code, and moves it to and from storage
' through an IGrauInstrucaoDAL that FabricaDeDados builds on each call. The setters for the code,
' IcSincronizado and NmGrauInstrucao mark the object as changed only when the value differs, and
' _consultar clears that mark after loading. _salvar chooses insert or update from NoEdicaoObjeto
' or from an existence check, and both paths validate first. An update is sent only when a
' reloaded copy differs from this object.
Imports BriviLio.Valor.Comum

Public Class GrauInstrucaoBO

#Region "Atributos"


   ''' <summary>
   ''' A Byte key, so it holds 0 to 255. _consultar and _validar treat 0 as not informed.
   ''' </summary>
   Private _cdGrauInstrucao As Byte

   Private _icSincronizado As Boolean

   Private _nmGrauInstrucao As String

   ''' <summary>
   ''' Filled by _consultar and compared by _validar with the stored value before an Alteracao
   ''' update. Setting it never marks a change.
   ''' </summary>
   Private _noCheckSum As Integer

   Private _noEdicaoObjeto As Enumerador.TipoEdicao

   ''' <summary>
   ''' When True, _validar returns without running any check.
   ''' </summary>
   Private _icSincronizando As Boolean

   Private _BDados As BancoDeDados

   ''' <summary>
   ''' Set by the data setters on a real change and cleared at the end of _consultar.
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

   Public Property CdGrauInstrucao() As Byte
      Get
         Return _cdGrauInstrucao
      End Get
      Set(value As Byte)
         If _cdGrauInstrucao <> value Then
            _cdGrauInstrucao = value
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

   Public Property NmGrauInstrucao() As String
      Get
         Return _nmGrauInstrucao
      End Get
      Set(value As String)
         ' VB compares Nothing and an empty string as equal, so changing one to the other does not
         ' set the changed flag.
         If _nmGrauInstrucao <> value Then
            _nmGrauInstrucao = value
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
   ''' Writes the fields directly, so FoiAtualizado, NoEdicaoObjeto and IcSincronizando keep their
   ''' values.
   ''' </summary>
   Public Sub Limpar()

      _cdGrauInstrucao = 0
      _icSincronizado = False
      _nmGrauInstrucao = String.Empty
      _noCheckSum = 0

   End Sub

   Public Function FoiAtualizado() As Boolean

      FoiAtualizado = _icFoiAtualizado

   End Function

   Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
      _BDados = BDados
   End Sub

#End Region

#Region "Métodos CRUD"

   Friend Sub _consultar()

      If CdGrauInstrucao = 0 Then
         Throw New Exception("Erro na consulta da GrauInstrucao, não foi informado o código para pesquisa")
      End If

      Dim dal As IGrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL()
      Dim dr As System.Data.Common.DbDataReader = Nothing

      Try

         dr = dal._consultar(BDados, CdGrauInstrucao)

         ' Only the first row is used. With no row, the properties stay as they were, but the
         ' changed flag is still cleared.
         If dr.Read Then

            If dr("Cd_GrauInstrucao") IsNot DBNull.Value Then
               ' A stored value above 255 cannot be converted to this Byte property, so the
               ' assignment throws.
               Me.CdGrauInstrucao = dr("Cd_GrauInstrucao")
            Else
               Me.CdGrauInstrucao = 0
            End If
            If dr("Ic_Sincronizado") IsNot DBNull.Value Then
               Me.IcSincronizado = dr("Ic_Sincronizado")
            Else
               Me.IcSincronizado = False
            End If
            If dr("Nm_GrauInstrucao") IsNot DBNull.Value Then
               Me.NmGrauInstrucao = dr("Nm_GrauInstrucao")
            Else
               Me.NmGrauInstrucao = String.Empty
            End If
            If dr("No_CheckSum") IsNot DBNull.Value Then
               Me.NoCheckSum = dr("No_CheckSum")
            Else
               Me.NoCheckSum = 0
            End If
         End If

         ' Placed after the assignments, so a freshly loaded object reports FoiAtualizado as
         ' False.
         _icFoiAtualizado = False

      Catch ex As Exception
         Throw ex
      Finally
         If dr IsNot Nothing Then
            dr.Close()
         End If
      End Try

   End Sub

   Friend Sub _salvar()

      Try
         ' A mode other than Inclusao or Alteracao falls back to _existe on CdGrauInstrucao to
         ' choose update or insert. That fallback skips the checksum check in _validar.
         If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then

            _incluir()

         ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then

            _alterar()

         Else

            Dim dao As IGrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL()
            If dao._existe(BDados, CdGrauInstrucao) Then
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

         Dim dao As IGrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL()

         ' A validation failure throws before dao._incluir runs, so nothing is inserted.
         _validar()
         dao._incluir(BDados, Me)


      Catch ex As Exception
         Throw ex
      End Try

   End Function

   Friend Function _alterar()

      Try

         _validar()

         Dim dao As IGrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL()

         ' The update is sent only if the stored row differs in code, IcSincronizado or
         ' NmGrauInstrucao.
         If _registroFoiAlterado() Then
            dao._alterar(BDados, Me)
         End If

      Catch ex As Exception
         Throw ex
      End Try

   End Function

   Friend Sub _excluir()

      Try

         Dim dao As IGrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL()
         ' Deletes by code without any validation first.
         dao._excluir(BDados, CdGrauInstrucao)

      Catch ex As Exception
         Throw ex
      End Try

   End Sub

#End Region

#Region "Métodos Auxliares"

   ''' <summary>
   ''' Reloads a copy with the same key and compares it with this object. When no row exists, the
   ''' copy keeps its copied values, compares equal, and no update happens.
   ''' </summary>
   Friend Function _registroFoiAlterado() As Boolean

      Dim GrauInstrucaoBO As GrauInstrucaoBO = _clonarObjeto()
      GrauInstrucaoBO._consultar()

      Return Not _objetoEIgual(GrauInstrucaoBO)

   End Function

   Friend Function _clonarObjeto() As GrauInstrucaoBO


      ' Copies exactly the three fields _objetoEIgual compares, and the copy shares BDados.
      Dim GrauInstrucaoBO = New GrauInstrucaoBO(BDados)
      With GrauInstrucaoBO
         .CdGrauInstrucao = Me.CdGrauInstrucao
         .IcSincronizado = Me.IcSincronizado
         .NmGrauInstrucao = Me.NmGrauInstrucao
      End With

      Return GrauInstrucaoBO

   End Function

   Friend Function _objetoEIgual(ByVal GrauInstrucaoBO As GrauInstrucaoBO) As Boolean

      With GrauInstrucaoBO

         If .CdGrauInstrucao <> Me.CdGrauInstrucao Then
            Return False
         End If
         If .IcSincronizado <> Me.IcSincronizado Then
            Return False
         End If
         If .NmGrauInstrucao <> Me.NmGrauInstrucao Then
            Return False
         End If
      End With

      Return True

   End Function

   ''' <summary>
   ''' Returns the result of the DAL's _consultarIdentificador for this object's BDados.
   ''' </summary>
   Private Function _consultarIdentificadorGrauInstrucao(ByRef dal as IGrauInstrucaoDAL) As Integer

      Return dal._consultarIdentificador(BDados)

   End Function

   Private Sub _validar()

      Dim dao As IGrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL()

      Dim erros As New List(Of ExceptionValidacaoVO)
      Dim temErro As Boolean = False

      If IcSincronizando Then
         Return
      End If
      
      ' For Alteracao, the stored checksum must equal the NoCheckSum that _consultar loaded, or
      ' the record is marked out of date.
      If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
         Dim NoCheckSumBD As Integer = dao._obterNoCheckSum(BDados, CdGrauInstrucao)
         If Not NoCheckSumBD = NoCheckSum Then
            erros.Add(New ExceptionValidacaoVO("CdGrauInstrucao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            temErro = True
         End If
      End If

         ' All errors are gathered first. A stale checksum and a zero code together give two
         ' entries in one ErroValidacaoException.
         If CdGrauInstrucao = 0 Then
            erros.Add(new ExceptionValidacaoVO("CdGrauInstrucao","Obrigatório"))
            temErro = True
         End If


      If temErro Then
         Throw new ErroValidacaoException(string.Format("Erro na validação da Grau Instrução {0}", CdGrauInstrucao.ToString()), nothing, erros)
      End If

   End Sub

#End Region

End Class
