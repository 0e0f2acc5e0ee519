' Keeps one fidelity-accumulation coupon record in memory, identified by five key values
' (accumulation code, user person code, issue date, coupon number and printer number), and moves
' it to and from the database through the DAL returned by FabricaDeDados. _consultar fills the
' fields from a reader and clears the dirty flag that the changing property setters raise. _salvar
' picks insert or update from NoEdicaoObjeto, and asks the DAL whether the key exists when the
' mode is neither. Updates run _validar first, which compares the stored NoCheckSum with the
' loaded one, and then write only when a fresh copy read from the database differs in a compared
' field.
Imports System.Transactions
Imports System.Data.Common

Public Class AcumuloFidelidadeAdministradoraCupomFiscalBO

   Private _conexao As DbConnection
   Private _cdAcumuloFidelidadeAdministradora As Integer
   Private _cdPessoaUsuaria As Integer
   Private _dtEmissao As Date
   Private _icSincronizado As Boolean
   ''' <summary>
   ''' Uses -1 rather than 0 as its empty value, both in Limpar and when the column is NULL.
   ''' </summary>
   Private _noBDFezAtualizacao As Integer
   Private _noCupomFiscal As Integer
   Private _noImpressora As Byte
   Private _noCheckSum As Integer
   ''' <summary>
   ''' Decides which branch _salvar takes and whether _validar runs the checksum test.
   ''' </summary>
   Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

   ''' <summary>
   ''' When True, _validar returns before any check.
   ''' </summary>
   Private _icSincronizando As Boolean

   Private _BDados As BancoDeDados
   ''' <summary>
   ''' Dirty flag: raised by the data setters only when a value actually changes, and cleared only
   ''' at the end of _consultar.
   ''' </summary>
   Private _icFoiAtualizado As Boolean

   Friend Sub New(ByRef BDados As BancoDeDados)
      _BDados = BDados
   End Sub

#Region "Propriedades"

   Public Property CdAcumuloFidelidadeAdministradora() As Integer
      Get
         Return _cdAcumuloFidelidadeAdministradora
      End Get
      Set(value As Integer)
         ' Only a real change raises the dirty flag, so assigning 5 over 5 leaves FoiAtualizado as
         ' it was.
         If _cdAcumuloFidelidadeAdministradora <> value Then
            _cdAcumuloFidelidadeAdministradora = value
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

   Public Property DtEmissao() As Date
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

   Public Property NoBDFezAtualizacao() As Integer
      Get
         Return _noBDFezAtualizacao
      End Get
      Set(value As Integer)
         If _noBDFezAtualizacao <> value Then
            _noBDFezAtualizacao = value
            _icFoiAtualizado = True
         End If
      End Set
   End Property

   Public Property NoCupomFiscal() As Integer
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

   Public Property NoImpressora() As Byte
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

   Public Property NoCheckSum() As Integer
      Get
         Return _noCheckSum
      End Get
      Set(value As Integer)
         ' The setter has no comparison and raises no dirty flag. The checksum serves the
         ' concurrency test in _validar and is left out of _objetoEIgual.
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
   ''' <summary>
   ''' Flag que define se está sendo sincronizado
   ''' </summary>
   Public Property IcSincronizando As Boolean
      Get
         Return _icSincronizando
      End Get
      Set(ByVal value As Boolean)
         _icSincronizando = value
      End Set
   End Property

   Public ReadOnly Property BDados() As BancoDeDados
      Get
         Return _BDados
      End Get
   End Property
#End Region

   ''' <summary>
   ''' Returns the data fields to their type defaults (0, the Date default, False) except
   ''' NoBDFezAtualizacao, which gets -1. The dirty flag, edit mode, sync flag and database
   ''' reference are kept.
   ''' </summary>
   Public Sub Limpar()
      _cdAcumuloFidelidadeAdministradora = Nothing
      _cdPessoaUsuaria = Nothing
      _dtEmissao = Nothing
      _icSincronizado = Nothing
      _noBDFezAtualizacao = -1
      _noCupomFiscal = Nothing
      _noImpressora = Nothing
      _noCheckSum = Nothing
   End Sub
   Public Function FoiAtualizado() As Boolean
      Return _icFoiAtualizado
   End Function

   ''' <summary>
   ''' Replaces the database reference that every DAL call in this class receives.
   ''' </summary>
   Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
      _BDados = BDados
   End Sub

   Friend Sub _consultar()

      ' A default value counts as missing: any of the four keys equal to 0 (or DtEmissao equal to
      ' the Date default), or NoImpressora equal to 0, makes the lookup throw. A key of 0
      ' therefore can never be consulted.
      If Not (CdAcumuloFidelidadeAdministradora <> Nothing _
              AndAlso CdPessoaUsuaria <> Nothing _
              AndAlso DtEmissao <> Nothing _
              AndAlso NoCupomFiscal <> Nothing _
             ) OrElse NoImpressora = Nothing Then
         Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraCupomFiscal, não foi informado o código para pesquisa")
      End If

      Dim Dal As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()
      Dim dr As DbDataReader = Nothing

      Try
         ' Only the first row is read. If there is no row, every field keeps its current value,
         ' but the dirty flag is still cleared below.
         dr = Dal._consultar(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
         If dr.Read Then
            ' Assignments go through the property setters, which raise the dirty flag, so the flag
            ' must be reset after the whole row is mapped.
            If dr("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then
               CdAcumuloFidelidadeAdministradora = Nothing
            Else
               CdAcumuloFidelidadeAdministradora = dr("Cd_AcumuloFidelidadeAdministradora")
            End If

            If dr("Cd_PessoaUsuaria") Is DBNull.Value Then
               CdPessoaUsuaria = Nothing
            Else
               ''' <summary>Codigo da Pessoa (Usuaria) detentora dos recursos - tabela Pessoa</summary>
               CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
            End If

            If dr("Dt_Emissao") Is DBNull.Value Then
               DtEmissao = Nothing
            Else
               DtEmissao = dr("Dt_Emissao")
            End If

            If dr("Ic_Sincronizado") Is DBNull.Value Then
               IcSincronizado = Nothing
            Else
               IcSincronizado = dr("Ic_Sincronizado")
            End If

            If dr("No_BDFezAtualizacao") Is DBNull.Value Then
               ' A NULL maps to -1, the same empty value Limpar uses.
               NoBDFezAtualizacao = -1
            Else
               ''' <summary>
               ''' No BDados que realizou a ultima atualização
               ''' </summary>
               NoBDFezAtualizacao = dr("No_BDFezAtualizacao")
            End If

            If dr("No_CupomFiscal") Is DBNull.Value Then
               NoCupomFiscal = Nothing
            Else
               NoCupomFiscal = dr("No_CupomFiscal")
            End If

            If dr("No_Impressora") Is DBNull.Value Then
               NoImpressora = Nothing
            Else
               NoImpressora = dr("No_Impressora")
            End If

            If dr("No_CheckSum") Is DBNull.Value Then
               ' A NULL checksum becomes 0, so it matches a record whose NoCheckSum was never set.
               NoCheckSum = 0
            Else
               ''' <summary>Controla qual versão do registro a alteração está sendo realizada</summary>
               NoCheckSum = dr("No_CheckSum")
            End If
         End If

         ' Cleared last so that a freshly loaded object reports no pending change.
         _icFoiAtualizado = False

      Catch ex As Exception
         Throw ex
      Finally
         ' Closes the reader whether the mapping succeeded or threw.
         If dr IsNot Nothing Then dr.Close()
      End Try

   End Sub

   Friend Sub _salvar()

      Try
         If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
            _incluir()
         ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editar Then
            _alterar()
         Else
            ' With neither mode set, the DAL's existence check on the five keys decides. Because
            ' NoEdicaoObjeto is not Editar here, the update path skips the checksum test.
            If FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()._existe(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora) Then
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
         Dim AcumuloFidelidadeAdministradoraCupomFiscalDal As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()
         ' In insert mode _validar never runs the checksum test, so it can only pass or be skipped
         ' by the sync flag.
         _validar()
         AcumuloFidelidadeAdministradoraCupomFiscalDal._incluir(BDados, Me)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   Friend Function _alterar() As Object
      Try
         ' Validation comes first, so a stale checksum throws before any comparison or write.
         _validar()
         Dim AcumuloFidelidadeAdministradoraCupomFiscalDal As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()
         ' Skips the update when the database row already holds the same compared values.
         If _registroFoiAlterado() Then
            AcumuloFidelidadeAdministradoraCupomFiscalDal._alterar(BDados, Me)
         End If

      Catch ex As Exception
         Throw ex
      End Try
   End Function

   Friend Sub _excluir()

      Try
         Dim AcumuloFidelidadeAdministradoraCupomFiscalDal As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = _
                                    FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()

         ' Deletes by the five key values only; no validation or checksum test runs first.
         AcumuloFidelidadeAdministradoraCupomFiscalDal._excluir(Bdados, _
                                                                CdAcumuloFidelidadeAdministradora, _
                                                                CdPessoaUsuaria, _
                                                                DtEmissao, _
                                                                NoCupomFiscal, _
                                                                NoImpressora)


      Catch ex As Exception
         Throw ex
      End Try

   End Sub

   Friend Function _registroFoiAlterado() As Boolean
      ' The clone carries this object's values and is refilled from the database. If no row is
      ' found, it keeps this object's values, so the result is False and nothing is written. A
      ' default key value makes _consultar throw here.
      Dim AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO = _clonarObjeto()
      AcumuloFidelidadeAdministradoraCupomFiscalBO._consultar()
      Return Not _objetoEIgual(AcumuloFidelidadeAdministradoraCupomFiscalBO)
   End Function

   Friend Function _clonarObjeto() As AcumuloFidelidadeAdministradoraCupomFiscalBO

      Dim AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO
      ' The clone shares the same BDados and copies seven data fields, but not NoCheckSum, the
      ' edit mode or the sync flag.
      AcumuloFidelidadeAdministradoraCupomFiscalBO = New AcumuloFidelidadeAdministradoraCupomFiscalBO(BDados) : With AcumuloFidelidadeAdministradoraCupomFiscalBO
         .CdAcumuloFidelidadeAdministradora = CdAcumuloFidelidadeAdministradora
         .CdPessoaUsuaria = CdPessoaUsuaria
         .DtEmissao = DtEmissao
         .IcSincronizado = IcSincronizado
         .NoBDFezAtualizacao = NoBDFezAtualizacao
         .NoCupomFiscal = NoCupomFiscal
         .NoImpressora = NoImpressora
      End With

      Return AcumuloFidelidadeAdministradoraCupomFiscalBO
   End Function

   ''' <summary>
   ''' Compares six fields in order and stops at the first difference. NoBDFezAtualizacao and
   ''' NoCheckSum are not compared, so a change in only those counts as no change.
   ''' </summary>
   Friend Function _objetoEIgual(AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO) As Boolean
      With AcumuloFidelidadeAdministradoraCupomFiscalBO
         If (.CdAcumuloFidelidadeAdministradora <> CdAcumuloFidelidadeAdministradora) Then
            Return False
         ElseIf (.CdPessoaUsuaria <> CdPessoaUsuaria) Then
            Return False
         ElseIf (.DtEmissao <> DtEmissao) Then
            Return False
         ElseIf (.IcSincronizado <> IcSincronizado) Then
            Return False
         ElseIf (.NoCupomFiscal <> NoCupomFiscal) Then
            Return False
         ElseIf (.NoImpressora <> NoImpressora) Then
            Return False
         Else
            Return True
         End If
      End With
   End Function

   Private Function _consultarIdentificadorAcumuloFidelidadeAdministradoraCupomFiscal(ByRef dal As IAcumuloFidelidadeAdministradoraCupomFiscalDAL) As Integer
      ' Passes this object's database reference to the DAL and returns its result.
      Return dal._consultarIdentificador(BDados)
   End Function

   ''' <summary>
   ''' Validar a entidade antes de persistir o dado na tabela. 
  ''' </summary>
  Private Sub _validar()
    Dim DAL As IAcumuloFidelidadeAdministradoraCupomFiscalDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL()
    Dim listExceptionValidacao As New List(Of ExceptionValidacaoVO)
    Dim idErro As Boolean = False
    ' During synchronization the whole validation is skipped, including the checksum test.
    If Me.IcSincronizando Then Return

    If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editar Then
      ' Optimistic concurrency: the checksum stored for this key must equal the one loaded with
      ' the record. For example, if the record was loaded with 3 and the database now holds 4, the
      ' edit is rejected.
      Dim noCheckSumBD As Integer = DAL._obterNoCheckSum(BDados, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
      If noCheckSumBD <> Me.NoCheckSum Then
        listExceptionValidacao.Add(New ExceptionValidacaoVO("CdAcumuloFidelidadeAdministradoraCupomFiscal",
                                                            "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        idErro = True
      End If
    End If

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '@Desc Fim das validações no VB do form 
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    If idErro Then
      ' All collected validation errors travel in one exception whose message includes the
      ' accumulation code.
      Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdAcumuloFidelidadeAdministradora.ToString()), Nothing, listExceptionValidacao)
    End If

  End Sub

End Class
