' Holds one payroll event record in memory and moves it to and from the database through a DAL
' interface obtained from FabricaDeDados, using the BancoDeDados handle given by the creator.
' _consultar fills the properties from a reader looked up by event code and user code. _salvar
' picks _incluir or _alterar from NoEdicaoObjeto, or asks the DAL whether the record exists when
' neither mode is set. Both write paths run _validar first, and _alterar also loads the stored row
' into a clone and skips the update when the compared fields match. Data-property setters raise a
' changed flag that loading clears.
Option Explicit On

Imports BriviLio.Valor.Comum

Imports BriviLio.Valor.Comum.BancoDeDados
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class EventoFolhaDePagamentoBO
#Region "[Propriedades]"

#Region "[Atributos]"

   ' Valores padrão com que os campos são limpos e comparados.
   Private Const ValGetFalse As Boolean = False
   Private Const ValGetTrue As Boolean = True
   Private Const ValGetNumeroZero As Integer = 0
   Private Const ValGetStringVazio As String = ""

   Private _cdContaGerencial As Integer
   Private _cdEventoFolhaDePagamento As Integer
   Private _cdPessoaUsuaria As Integer
   Private _icSincronizado As Boolean
   Private _nmEventoFolhaDePagamento As String
   Private _noTipoEventoFolhaDePagamento As Integer
   Private _nmContaGerencial As String
   Private _dsTipoEventoFolhaDePagamento As String

   ''' <summary>
   ''' Loaded from No_CheckSum; in Alterar mode _validar compares it with the value currently stored
   ''' for the same key to reject stale edits.
   ''' </summary>
   Private _noCheckSum As Integer
   ''' <summary>
   ''' Drives the branch taken by _salvar and whether _validar runs the checksum check.
   ''' </summary>
   Private _noEdicaoObjeto As TipoEdicao
   ''' <summary>
   ''' When True, _validar returns immediately, skipping every check including the required fields.
   ''' </summary>
   Private _icSincronizando As Boolean
   Private _BDados As BancoDeDados
   ''' <summary>
   ''' Starts False, is raised only by data-property setters when a value actually changes, is
   ''' cleared at the end of _consultar, and is read through FoiAtualizado.
   ''' </summary>
   Private _icFoiAtualizado As Boolean = ValGetFalse
#End Region

#Region "[Constructor]"
   ''' <summary>
   ''' Friend, so only code in the same assembly creates instances; the handle is passed to every
   ''' DAL call and to clones made by _clonarObjeto.
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados)
      _BDados = BDados
   End Sub

#End Region

#Region "[Gets] [Sets]"

   ''' <summary>
   ''' Each data-property setter below writes the field and raises _icFoiAtualizado only when the
   ''' new value differs, so assigning an equal value leaves the flag unchanged.
   ''' </summary>
   Public Property CdContaGerencial() As Integer
      Get
         Return _cdContaGerencial
      End Get
      Set(ByVal Value As Integer)
         If _cdContaGerencial <> Value Then
            _cdContaGerencial = Value
            _icFoiAtualizado = ValGetTrue
         End If
      End Set
   End Property

   Public Property CdEventoFolhaDePagamento() As Integer
      Get
         Return _cdEventoFolhaDePagamento
      End Get
      Set(ByVal Value As Integer)
         If _cdEventoFolhaDePagamento <> Value Then
            _cdEventoFolhaDePagamento = Value
            _icFoiAtualizado = ValGetTrue
         End If
      End Set
   End Property

   Public Property CdPessoaUsuaria() As Integer
      Get
         Return _cdPessoaUsuaria
      End Get
      Set(ByVal Value As Integer)
         If _cdPessoaUsuaria <> Value Then
            _cdPessoaUsuaria = Value
            _icFoiAtualizado = ValGetTrue
         End If
      End Set
   End Property

   Public Property IcSincronizado() As Boolean
      Get
         Return _icSincronizado
      End Get
      Set(ByVal Value As Boolean)
         If _icSincronizado <> Value Then
            _icSincronizado = Value
            _icFoiAtualizado = ValGetTrue
         End If
      End Set
   End Property

   Public Property NmEventoFolhaDePagamento() As String
      Get
         Return _nmEventoFolhaDePagamento
      End Get
      Set(ByVal Value As String)
         If _nmEventoFolhaDePagamento <> Value Then
            _nmEventoFolhaDePagamento = Value
            _icFoiAtualizado = ValGetTrue
         End If
      End Set
   End Property

   Public Property NoTipoEventoFolhaDePagamento() As Integer
      Get
         Return _noTipoEventoFolhaDePagamento
      End Get
      Set(ByVal Value As Integer)
         If _noTipoEventoFolhaDePagamento <> Value Then
            _noTipoEventoFolhaDePagamento = Value
            _icFoiAtualizado = ValGetTrue
         End If
      End Set
   End Property

   Public Property NmContaGerencial() As String
      Get
         Return _nmContaGerencial
      End Get
      Set(ByVal Value As String)
         If _nmContaGerencial <> Value Then
            _nmContaGerencial = Value
            _icFoiAtualizado = ValGetTrue
         End If
      End Set
   End Property

   Public Property DsTipoEventoFolhaDePagamento() As String
      Get
         Return _dsTipoEventoFolhaDePagamento
      End Get
      Set(ByVal Value As String)
         If _dsTipoEventoFolhaDePagamento <> Value Then
            _dsTipoEventoFolhaDePagamento = Value
            _icFoiAtualizado = ValGetTrue
         End If
      End Set
   End Property

   ''' <summary>
   ''' This setter and the next two store the value unconditionally and never raise the changed
   ''' flag, so setting them alone does not mark the record as modified.
   ''' </summary>
   Public Property NoCheckSum() As Integer
      Get
         Return _noCheckSum
      End Get
      Set(ByVal Value As Integer)
         _noCheckSum = Value
      End Set
   End Property

   Public Property NoEdicaoObjeto() As TipoEdicao
      Get
         Return _noEdicaoObjeto
      End Get
      Set(ByVal Value As TipoEdicao)
         _noEdicaoObjeto = Value
      End Set
   End Property

   Public Property IcSincronizando() As Boolean
      Get
         Return _icSincronizando
      End Get
      Set(ByVal Value As Boolean)
         _icSincronizando = Value
      End Set
   End Property

   Public ReadOnly Property BDados() As BancoDeDados
      Get
         Return _BDados
      End Get
   End Property

#End Region

#End Region

#Region "[Métodos]"

   ''' <summary>
   ''' Resets the record data and checksum only; edit mode, the synchronizing flag, the database
   ''' handle and the changed flag keep their values.
   ''' </summary>
   Public Sub Limpar()
      _cdContaGerencial = ValGetNumeroZero
      _cdEventoFolhaDePagamento = ValGetNumeroZero
      _cdPessoaUsuaria = ValGetNumeroZero
      _icSincronizado = ValGetFalse
      _nmEventoFolhaDePagamento = ValGetStringVazio
      _noTipoEventoFolhaDePagamento = ValGetNumeroZero
      _nmContaGerencial = ValGetStringVazio
      _dsTipoEventoFolhaDePagamento = ValGetStringVazio
      _noCheckSum = ValGetNumeroZero
   End Sub

   ''' <summary>
   ''' True once any data property has been set to a different value since construction or the last
   ''' _consultar.
   ''' </summary>
   Public Function FoiAtualizado() As Boolean
      Return _icFoiAtualizado
   End Function

   ''' <summary>
   ''' Replaces the handle; later DAL calls and clones use the new one.
   ''' </summary>
   Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
      _BDados = BDados
   End Sub

#End Region

#Region "[Métodos Friend]"

   Friend Sub _consultar()

      ' Both key parts are needed for the lookup, so a zero in either throws before any database
      ' access.
      If CdEventoFolhaDePagamento = ValGetNumeroZero OrElse CdPessoaUsuaria = ValGetNumeroZero Then Throw New System.Exception("Erro na consulta da EventoFolhaDePagamento, não foi informado o código para pesquisa")
      Dim dal As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL

      Dim dr As DbDataReader = Nothing
      Try

         ' Only the event code and user code act as filters here; the other arguments are passed
         ' as zero and empty.
         dr = dal._consultar(BDados, ValGetNumeroZero, CdEventoFolhaDePagamento,
                                 CdPessoaUsuaria, ValGetStringVazio, ValGetNumeroZero)

         ' Only the first row is read. If none comes back, every property keeps its previous
         ' value, yet the changed flag is still cleared afterwards.
         If dr.Read Then
            ' Each column maps DBNull to the class default. Assignments go through the setters and
            ' so raise the changed flag, which is reset after the block.
            If dr.Item("Cd_ContaGerencial") IsNot System.DBNull.Value Then
               CdContaGerencial = CInt(dr.Item("Cd_ContaGerencial"))
            Else
               CdContaGerencial = ValGetNumeroZero
            End If

            If dr.Item("Cd_EventoFolhaDePagamento") IsNot System.DBNull.Value Then
               CdEventoFolhaDePagamento = CInt(dr.Item("Cd_EventoFolhaDePagamento"))
            Else
               CdEventoFolhaDePagamento = ValGetNumeroZero
            End If

            If dr.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
               CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
            Else
               CdPessoaUsuaria = ValGetNumeroZero
            End If

            If dr.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then
               IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
            Else
               IcSincronizado = ValGetFalse
            End If

            If dr.Item("Nm_EventoFolhaDePagamento") IsNot System.DBNull.Value Then
               NmEventoFolhaDePagamento = CStr(dr.Item("Nm_EventoFolhaDePagamento"))
            Else
               NmEventoFolhaDePagamento = ValGetStringVazio
            End If

            If dr.Item("No_TipoEventoFolhaDePagamento") IsNot System.DBNull.Value Then
               NoTipoEventoFolhaDePagamento = CInt(dr.Item("No_TipoEventoFolhaDePagamento"))
            Else
               NoTipoEventoFolhaDePagamento = ValGetNumeroZero
            End If

            If dr.Item("Nm_ContaGerencial") IsNot System.DBNull.Value Then
               NmContaGerencial = CStr(dr.Item("Nm_ContaGerencial"))
            Else
               NmContaGerencial = ValGetStringVazio
            End If

            If dr.Item("Ds_TipoEventoFolhaDePagamento") IsNot System.DBNull.Value Then
               DsTipoEventoFolhaDePagamento = CStr(dr.Item("Ds_TipoEventoFolhaDePagamento"))
            Else
               DsTipoEventoFolhaDePagamento = ValGetStringVazio
            End If


            If dr.Item("No_CheckSum") IsNot System.DBNull.Value Then
               NoCheckSum = CInt(dr.Item("No_CheckSum"))
            Else
               NoCheckSum = ValGetNumeroZero
            End If

         End If

         'Evento de inicialização da classe
         _icFoiAtualizado = ValGetFalse

      Catch ex As System.Exception
         Throw ex

      Finally
         ' Closes the reader whether loading succeeded or threw; dr is still Nothing if the DAL
         ' query itself failed.
         If dr IsNot Nothing Then dr.Close()
      End Try
   End Sub

   Friend Sub _salvar()
      Try
         ' Explicit Inclusao or Alterar modes go straight to their path; any other mode decides by
         ' checking whether the key already exists.
         If NoEdicaoObjeto = TipoEdicao.Inclusao Then
            _incluir()

         ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
            _alterar()

         Else
            ' In this path NoEdicaoObjeto is not Alterar, so _validar skips the checksum check
            ' even when the existing record is updated.
            Dim efpdal As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL

            If efpdal._existe(BDados, CdEventoFolhaDePagamento, CdPessoaUsuaria) Then
               _alterar()
            Else
               _incluir()
            End If

         End If

      Catch ex As System.Exception
         Throw ex

      End Try
   End Sub

   Friend Function _incluir() As Integer
      Try
         Dim efpdal As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL

         ' A new identifier is taken from the DAL before validation; reversing these steps would
         ' make _validar report the code as required.
         If CdEventoFolhaDePagamento = ValGetNumeroZero Then CdEventoFolhaDePagamento = _consultarIdentificadorEventoFolhaDePagamento(efpdal)

         Me._validar()

         efpdal._incluir(BDados, Me)
      Catch ex As System.Exception
         Throw ex
      End Try

      ' Returns the code actually used, which is the newly fetched one when the caller left it at
      ' zero.
      Return CdEventoFolhaDePagamento
   End Function

   Friend Function _alterar()
      Try
         ' Validation comes first, so a stale checksum or a missing field throws even when nothing
         ' differs from the stored row.
         Me._validar()

         Dim efpdal As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL

         ' Writes only when at least one compared field differs from the stored row; otherwise the
         ' function exits without calling the DAL.
         If _registroFoiAlterado() Then
            efpdal._alterar(BDados, Me)
         Else
            Exit Function
         End If

         'Retorna o universal para ser usado caso necessário 
         Return CdEventoFolhaDePagamento

      Catch ex As System.Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Deletes by event code and user code with no validation or existence check.
   ''' </summary>
   Friend Sub _excluir()
      Try
         Dim EventoFolhaDePagamentoDAL As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL

         EventoFolhaDePagamentoDAL._excluir(BDados, CdEventoFolhaDePagamento, CdPessoaUsuaria)
      Catch ex As System.Exception
         Throw ex
      End Try
   End Sub

   Friend Function _registroFoiAlterado() As Boolean
      ' The clone starts with this object's values and _consultar overwrites them with the stored
      ' row, so if no row is found the clone stays identical and no change is reported.
      Dim clone As EventoFolhaDePagamentoBO = Me._clonarObjeto
      clone._consultar()

      ' Example: the stored name is "A" and this object holds "B", so _objetoEIgual returns False
      ' and the record counts as altered.
      Return Not _objetoEIgual(clone)
   End Function

   ''' <summary>
   ''' Copies only six fields; the account name, type description and checksum are left at their
   ''' defaults in the clone.
   ''' </summary>
   Friend Function _clonarObjeto() As EventoFolhaDePagamentoBO
      Dim EventoFolhaDePagamentoClone As New EventoFolhaDePagamentoBO(BDados)

      With EventoFolhaDePagamentoClone
         .CdContaGerencial = Me.CdContaGerencial
         .CdEventoFolhaDePagamento = Me.CdEventoFolhaDePagamento
         .CdPessoaUsuaria = Me.CdPessoaUsuaria
         .IcSincronizado = Me.IcSincronizado
         .NmEventoFolhaDePagamento = Me.NmEventoFolhaDePagamento
         .NoTipoEventoFolhaDePagamento = Me.NoTipoEventoFolhaDePagamento
      End With
      Return EventoFolhaDePagamentoClone
   End Function

   ''' <summary>
   ''' Compares the same six fields that _clonarObjeto copies, returning False at the first
   ''' mismatch.
   ''' </summary>
   Friend Function _objetoEIgual(EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO) As Boolean
      With EventoFolhaDePagamentoBO
         If .CdContaGerencial <> Me.CdContaGerencial Then Return False
         If .CdEventoFolhaDePagamento <> Me.CdEventoFolhaDePagamento Then Return False
         If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
         If .IcSincronizado <> Me.IcSincronizado Then Return False
         If .NmEventoFolhaDePagamento <> Me.NmEventoFolhaDePagamento Then Return False
         If .NoTipoEventoFolhaDePagamento <> Me.NoTipoEventoFolhaDePagamento Then Return False

         Return ValGetTrue
      End With
   End Function

#End Region

#Region "[Métodos Privates]"

   Private Function _consultarIdentificadorEventoFolhaDePagamento(ByRef dal As IEventoFolhaDePagamentoDAL) As Integer
      ' The DAL supplies the identifier used by _incluir when no code was given.
      Return dal._consultarIdentificador(BDados)
   End Function

   Private Sub _validar()
      Dim dal = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL
      Dim erros As New List(Of ExceptionValidacaoVO)()
      Dim houveErro As Boolean = ValGetFalse

      ' Synchronized writes bypass every rule below.
      If IcSincronizando Then Exit Sub

#Disable Warning BC42016 ' Conversão de "Boolean" para "Integer".

      ' Example: the stored checksum is 7 and this object loaded 5, so the edit is rejected as
      ' outdated.
      If NoEdicaoObjeto = TipoEdicao.Alterar Then
         Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdEventoFolhaDePagamento, CdPessoaUsuaria)
         If noCheckSumAtual <> Me.NoCheckSum Then
            erros.Add(New ExceptionValidacaoVO("CdEventoFolhaDePagamento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            houveErro = True
         End If
      End If

      If CdPessoaUsuaria = ValGetNumeroZero Then
         erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
         houveErro = True
      End If

      If CdEventoFolhaDePagamento = ValGetNumeroZero Then
         erros.Add(New ExceptionValidacaoVO("CdEventoFolhaDePagamento", "Obrigatório"))
         houveErro = True
      End If

      If NmEventoFolhaDePagamento = ValGetStringVazio Then
         erros.Add(New ExceptionValidacaoVO("NmEventoFolhaDePagamento", "Obrigatório"))
         houveErro = True
      End If

      If NoTipoEventoFolhaDePagamento = ValGetNumeroZero Then
         erros.Add(New ExceptionValidacaoVO("NoTipoEventoFolhaDePagamento", "Obrigatório"))
         houveErro = True
      End If

      ' Types 1 and 3 also require a management account; with type 3 and CdContaGerencial 0 an
      ' error is added, while type 2 with account 0 passes.
      If NoTipoEventoFolhaDePagamento <> ValGetNumeroZero Then
         If NoTipoEventoFolhaDePagamento = 1 OrElse NoTipoEventoFolhaDePagamento = 3 Then
            If CdContaGerencial = ValGetNumeroZero Then
               erros.Add(New ExceptionValidacaoVO("CdContaGerencial", "Obrigatório"))
               houveErro = True
            End If
         End If
      End If

      ' All failures are gathered first, so the thrown exception carries the complete list of
      ' invalid fields at once.
      If houveErro Then
         Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdEventoFolhaDePagamento.ToString), Nothing, erros)
      End If

#Enable Warning BC42016 ' Conversão de "Boolean" para "Integer".
   End Sub

#End Region

End Class
