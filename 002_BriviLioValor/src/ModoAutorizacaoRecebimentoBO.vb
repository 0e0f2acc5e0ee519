' Holds one record keyed by an integer code, with two path strings, a description, a synchronized
' flag and a checksum, and moves it to and from the database through a data-access object built by
' FabricaDeDados. _consultar fills the fields from the stored row and then clears the change flag
' that the tracked setters raise. _salvar chooses between insert and update from NoEdicaoObjeto,
' or by asking the data layer whether the code exists. An update is written only when the record
' differs from a fresh reload. When editing, _validar first compares the loaded checksum with the
' current one in the database.
Imports BriviLio.Valor.Comum

Public Class ModoAutorizacaoRecebimentoBO

   Private _conexao As System.Data.Common.DbConnection
   Private _cdModoAutorizacaoRecebimento As Integer
   Private _dsCaminhoRequisicao As String
   Private _dsCaminhoResposta As String
   Private _dsModoAutorizacaoRecebimento As String
   Private _icSincronizado As Boolean

   Private _noCheckSum As Integer
   Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
   Private _icSincronizando As Boolean

   Private _BDados As BriviLio.Valor.Comum.BancoDeDados
   ''' <summary>
   ''' Assigning Nothing to a Boolean gives False. Only the setters of the code, the three strings
   ''' and IcSincronizado set this flag, and only when the value actually changes; NoCheckSum,
   ''' NoEdicaoObjeto and IcSincronizando never touch it.
   ''' </summary>
   Private _icFoiAtualizado As Boolean = Nothing

   Friend Sub New(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
      _BDados = BDados
   End Sub

   Public Property CdModoAutorizacaoRecebimento() As Integer
      Get
         Return _cdModoAutorizacaoRecebimento
      End Get
      Set(ByVal value As Integer)
         If Not _cdModoAutorizacaoRecebimento = value Then
            _cdModoAutorizacaoRecebimento = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsCaminhoRequisicao() As String
      Get
         Return _dsCaminhoRequisicao
      End Get
      Set(ByVal value As String)
         ' VB string comparison treats Nothing and String.Empty as equal, so assigning "" to a
         ' field that is still Nothing does not mark the object as changed.
         If _dsCaminhoRequisicao <> value Then
            _dsCaminhoRequisicao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsCaminhoResposta() As String
      Get
         Return _dsCaminhoResposta
      End Get
      Set(ByVal value As String)
         If _dsCaminhoResposta <> value Then
            _dsCaminhoResposta = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property DsModoAutorizacaoRecebimento() As String
      Get
         Return _dsModoAutorizacaoRecebimento
      End Get
      Set(ByVal value As String)
         If _dsModoAutorizacaoRecebimento <> value Then
            _dsModoAutorizacaoRecebimento = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property IcSincronizado() As Boolean
      Get
         Return _icSincronizado
      End Get
      Set(ByVal value As Boolean)
         If Not _icSincronizado = value Then
            _icSincronizado = value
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

   Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
      Get
         Return _noEdicaoObjeto
      End Get
      Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
         _noEdicaoObjeto = value
      End Set
   End Property

   Public Property IcSincronizando() As Boolean
      Get
         Return _icSincronizando
      End Get
      Set(ByVal value As Boolean)
         _icSincronizando = value
      End Set
   End Property

   Public ReadOnly Property BDados() As BriviLio.Valor.Comum.BancoDeDados
      Get
         Return _BDados
      End Get
   End Property

   ''' <summary>
   ''' Writes the fields directly, bypassing the setters, so the change flag keeps its current
   ''' value. Nothing gives 0 for the Integer fields and False for the Boolean. Edit mode, the
   ''' synchronizing flag and BDados are left as they were.
   ''' </summary>
   Public Sub Limpar()
      _cdModoAutorizacaoRecebimento = Nothing
      _dsCaminhoRequisicao = String.Empty
      _dsCaminhoResposta = String.Empty
      _dsModoAutorizacaoRecebimento = String.Empty
      _icSincronizado = Nothing

      _noCheckSum = Nothing
   End Sub

   Public Function FoiAtualizado() As Boolean
      Return _icFoiAtualizado
   End Function

   Public Sub DefinirBDados(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
      _BDados = BDados
   End Sub

   ''' <summary>
   ''' Needs a nonzero code. Only the first row read is used. If no row comes back, every field
   ''' keeps its value, but the change flag is still cleared.
   ''' </summary>
   Friend Sub _consultar()
      If Me.CdModoAutorizacaoRecebimento = 0 Then
         Throw New Exception("Erro na consulta da ModoAutorizacaoRecebimento, não foi informado o código para pesquisa")
      End If

      Dim modoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL()
      Dim dataReader As System.Data.Common.DbDataReader = Nothing
      Try
         dataReader = modoAutorizacaoRecebimentoDAL._consultar(Me.BDados, Me.CdModoAutorizacaoRecebimento)

         ' Each NULL column maps to 0, an empty string or False. Because the values go through the
         ' setters, they raise the change flag, which is cleared below.
         If dataReader.Read Then
            If Not dataReader("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value Then
               Me.CdModoAutorizacaoRecebimento = CInt(dataReader("Cd_ModoAutorizacaoRecebimento"))
            Else
               Me.CdModoAutorizacaoRecebimento = Nothing
            End If

            If Not dataReader("Ds_CaminhoRequisicao") Is DBNull.Value Then
               Me.DsCaminhoRequisicao = CStr(dataReader("Ds_CaminhoRequisicao"))
            Else
               Me.DsCaminhoRequisicao = String.Empty
            End If

            If Not dataReader("Ds_CaminhoResposta") Is DBNull.Value Then
               Me.DsCaminhoResposta = CStr(dataReader("Ds_CaminhoResposta"))
            Else
               Me.DsCaminhoResposta = String.Empty
            End If

            If Not dataReader("Ds_ModoAutorizacaoRecebimento") Is DBNull.Value Then
               Me.DsModoAutorizacaoRecebimento = CStr(dataReader("Ds_ModoAutorizacaoRecebimento"))
            Else
               Me.DsModoAutorizacaoRecebimento = String.Empty
            End If

            If Not dataReader("Ic_Sincronizado") Is DBNull.Value Then
               Me.IcSincronizado = CBool(dataReader("Ic_Sincronizado"))
            Else
               Me.IcSincronizado = Nothing
            End If

            If Not dataReader("No_CheckSum") Is DBNull.Value Then
               Me.NoCheckSum = CInt(dataReader("No_CheckSum"))
            Else
               Me.NoCheckSum = Nothing
            End If

         End If

         ' Cleared after loading so that values just read from the database do not count as user
         ' changes.
         _icFoiAtualizado = False

      Catch ex As Exception

         Throw ex

      Finally

         ' The reader is closed even when the read or a conversion throws.
         If Not dataReader Is Nothing Then
            dataReader.Close()
         End If

      End Try

   End Sub

   Friend Sub _salvar()
      Try
         ' Incluindo and Alterando force the operation. Any other mode looks up the code and
         ' updates if the row exists, otherwise inserts. In that fallback, _validar skips the
         ' checksum check, because the mode is not Alterando.
         If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
            _incluir()

         ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            _alterar()

         Else
            Dim modoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL()

            If modoAutorizacaoRecebimentoDAL._existe(Me.BDados, Me.CdModoAutorizacaoRecebimento) Then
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
   ''' Validates before asking the data layer to insert this object.
   ''' </summary>
   Friend Function _incluir() As Integer
      Try
         Dim modoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL()
         Me._validar()

         modoAutorizacaoRecebimentoDAL._incluir(Me.BDados, Me)

      Catch ex As Exception
         Throw ex

      End Try

   End Function

   ''' <summary>
   ''' Validation runs before the difference check, so a stale checksum fails even when nothing
   ''' would be written.
   ''' </summary>
   Friend Function _alterar()
      Try
         Me._validar()

         Dim modoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL()

         ' Skips the database write when the stored row already matches the five compared fields.
         If Me._registroFoiAlterado Then
            modoAutorizacaoRecebimentoDAL._alterar(Me.BDados, Me)
         End If

      Catch ex As Exception
         Throw ex

      End Try

   End Function

   ''' <summary>
   ''' Deletes by code only. No validation or checksum check is made.
   ''' </summary>
   Friend Sub _excluir()
      Try
         Dim modoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL()
         modoAutorizacaoRecebimentoDAL._excluir(Me.BDados, Me.CdModoAutorizacaoRecebimento)

      Catch ex As Exception
         Throw ex

      End Try

   End Sub

   ''' <summary>
   ''' Clones this object and reloads the clone from the database by code, which overwrites its
   ''' fields with the stored ones, then compares. If no row exists, the clone keeps this object's
   ''' values and compares equal, so the result is False. A code of 0 makes _consultar throw.
   ''' </summary>
   Friend Function _registroFoiAlterado() As Boolean
      Dim modoAutorizacaoRecebimentoTempBO As ModoAutorizacaoRecebimentoBO = Me._clonarObjeto
      modoAutorizacaoRecebimentoTempBO._consultar()

      Return Not Me._objetoEIgual(modoAutorizacaoRecebimentoTempBO)

   End Function

   ''' <summary>
   ''' Copies only the five persisted fields. The checksum, edit mode and synchronizing flag stay at
   ''' their defaults, and the clone shares this object's BDados.
   ''' </summary>
   Friend Function _clonarObjeto() As ModoAutorizacaoRecebimentoBO
      Dim modoAutorizacaoRecebimento = New ModoAutorizacaoRecebimentoBO(Me.BDados)
      With modoAutorizacaoRecebimento
         .CdModoAutorizacaoRecebimento = Me.CdModoAutorizacaoRecebimento
         .DsCaminhoRequisicao = Me.DsCaminhoRequisicao
         .DsCaminhoResposta = Me.DsCaminhoResposta
         .DsModoAutorizacaoRecebimento = Me.DsModoAutorizacaoRecebimento
         .IcSincronizado = Me.IcSincronizado
      End With

      Return modoAutorizacaoRecebimento

   End Function

   ''' <summary>
   ''' Checks the code, the three strings and the synchronized flag in that order and stops at the
   ''' first difference. The checksum is not compared, and Nothing equals "" here as well.
   ''' </summary>
   Friend Function _objetoEIgual(ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO) As Boolean
      With ModoAutorizacaoRecebimentoBO

         If Not .CdModoAutorizacaoRecebimento = Me.CdModoAutorizacaoRecebimento Then
            Return False

         ElseIf .DsCaminhoRequisicao <> Me.DsCaminhoRequisicao Then
            Return False

         ElseIf .DsCaminhoResposta <> Me.DsCaminhoResposta Then
            Return False

         ElseIf .DsModoAutorizacaoRecebimento <> Me.DsModoAutorizacaoRecebimento Then
            Return False

         ElseIf Not .IcSincronizado = Me.IcSincronizado Then
            Return False

         End If

      End With

      Return True

   End Function

   ''' <summary>
   ''' Delegates to the data layer's _consultarIdentificador, using this object's BDados.
   ''' </summary>
   Private Function _consultarIdentificadorModoAutorizacaoRecebimento(ByRef dal As IModoAutorizacaoRecebimentoDAL) As Integer
      Return dal._consultarIdentificador(Me.BDados)

   End Function

   ''' <summary>
   ''' While IcSincronizando is set, validation returns without any checks.
   ''' </summary>
   Private Sub _validar()
      Dim modoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL()

      Dim listaDeErros As New List(Of ExceptionValidacaoVO)
      Dim erro As Boolean = False

      If Me.IcSincronizando Then
         Exit Sub
      End If

      ' This is an optimistic concurrency check. For example, if the record was loaded with
      ' checksum 5 and the database now reports 7, the row changed after loading, so the error is
      ' collected.
      If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
         Dim cdSQLCheckSum = modoAutorizacaoRecebimentoDAL._obterNoCheckSum(Me.BDados, Me.CdModoAutorizacaoRecebimento)
         If cdSQLCheckSum <> Me.NoCheckSum Then
            listaDeErros.Add(New ExceptionValidacaoVO("CdModoAutorizacaoRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            erro = True
         End If
      End If

      If erro Then
         ' The second, optional argument is left out, and the collected errors are passed as the
         ' third.
         Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdModoAutorizacaoRecebimento.ToString), , listaDeErros)
      End If

   End Sub

End Class
