Imports BriviLio.Valor.Comum
Imports System.ComponentModel
Imports System.Data.Common

''' <summary>
''' Business object for a user reminder. It is keyed by CdLembrete together with CdPessoa, and every
''' lookup, existence check, checksum read and delete passes both.
''' </summary>
Public Class LembreteBO

#Region "Construtor(res)"
    
    ''' <summary>
    ''' The connection reference is stored as given. Later database calls from this object use it,
    ''' and so do copies made by _clonarObjeto, until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Atributos"

    Private _cdLembrete As Integer
    Private _cdPessoa As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdUsuario As Integer
    Private _dtLembrete As Date
    Private _icSincronizado As Boolean
    Private _nmAssunto As String
    Private _noDocumento As Integer
    Private _noTipoDocumento As Byte
    Private _teLembrete As String
    Private _nmUsuario As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer
#End Region

#Region "Propriedades"
    Public Property CdLembrete() As Integer
        Get
            Return _cdLembrete
        End Get
        Set(Value As Integer)
            ' The object is marked as changed only when the new value differs, so assigning the
            ' same value leaves FoiAtualizado False. The other mapped properties follow the same
            ' rule.
            If _cdLembrete <> Value Then
                _cdLembrete = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoa() As Integer
        Get
            Return _cdPessoa
        End Get
        Set(Value As Integer)
            If _cdPessoa <> Value Then
                _cdPessoa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdUsuario() As Integer
        Get
            Return _cdUsuario
        End Get
        Set(Value As Integer)
            If _cdUsuario <> Value Then
                _cdUsuario = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtLembrete() As Date
        Get
            Return _dtLembrete
        End Get
        Set(Value As Date)
            ' Nothing on a Date gives Date.MinValue. Assigning it marks a change only when the
            ' current date differs.
            If _dtLembrete <> Value Then
                _dtLembrete = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmAssunto() As String
        Get
            Return _nmAssunto
        End Get
        Set(Value As String)
            ' Visual Basic string comparison treats Nothing and an empty string as equal.
            ' Switching between them never marks the object as changed, and the same holds for
            ' TeLembrete and NmUsuario.
            If _nmAssunto <> Value Then
                _nmAssunto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoDocumento() As Integer
        Get
            Return _noDocumento
        End Get
        Set(Value As Integer)
            If _noDocumento <> Value Then
                _noDocumento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoDocumento() As Byte
        Get
            Return _noTipoDocumento
        End Get
        Set(Value As Byte)
            If _noTipoDocumento <> Value Then
                _noTipoDocumento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TeLembrete() As String
        Get
            Return _teLembrete
        End Get
        Set(Value As String)
            If _teLembrete <> Value Then
                _teLembrete = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmUsuario() As String
        Get
            Return _nmUsuario
        End Get
        Set(Value As String)
            If _nmUsuario <> Value Then
                _nmUsuario = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(Value As Integer)
            ' Unlike the mapped fields, setting the checksum never marks the object as changed. It
            ' holds the value read with the row, which _validar compares with the stored one.
            _noCheckSum = Value
        End Set
    End Property
    ''' <summary>
    ''' Indica o tipo de edição do objeto de domínio.
    ''' </summary>
    ''' <value>A forma de edição do objeto. Consultar <see cref="Comum.Enumerador.TipoEdicao">Valor.Comum.Enumerador.TipoEdicao</see> para informações dos tipos de edição existentes.</value>
    ''' <returns>Retorna um <see cref="Comum.Enumerador.TipoEdicao">Valor.Comum.Enumerador.TipoEdicao</see>representando a forma definida para edição do objeto.</returns>
    ''' <remarks>Esta informação é setada automaticamente nos objetos do domínio, contudo a mesma também pode ser sobreposta para forçar a forma pretendida de edição do objeto.</remarks>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
    ''' <summary>
    ''' Indica que o objeto está sendo sincronizado por uma sincronia de dados
    ''' </summary>
    ''' <value>1 se o objeto estiver sendo sincronizado e 0 se não estiver sincronizando.</value>
    ''' <returns>Retorna o um <see cref="Boolean">Boolean</see>representando o estado de sincronia do objeto.</returns>
    ''' <remarks>Quando um objeto está em processo de sincronia este pode conter inconsistências que podem ser desconsideradas. Durante a sincronia algumas validações e regras do banco de dados podem ser ignoradas.</remarks>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Limpa os dados do objeto na memória.
    ''' </summary>
    ''' <remarks>Este método desfaz alterações feitas no objeto que ainda não foram salvas. Não é possível recuperar os dados após utilizar este método.</remarks>
    Public Sub Limpar()
        ' Fields are cleared directly, bypassing the setters. The changed flag, NoEdicaoObjeto,
        ' IcSincronizando and BDados therefore keep their values.
        _cdLembrete = Nothing 
        _cdPessoa = Nothing 
        _cdPessoaUsuaria = Nothing 
        _cdUsuario = Nothing 
        _dtLembrete = Nothing 
        _icSincronizado = Nothing 
        ' Text fields are set to String.Empty rather than Nothing. This matches what _consultar
        ' stores for NULL text columns.
        _nmAssunto = String.Empty 
        _noDocumento = Nothing 
        _noTipoDocumento = Nothing 
        _teLembrete = String.Empty 
        _nmUsuario = String.Empty 
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Indica se algum dado do objeto foi alterado.
    ''' </summary>
    ''' <returns>Retorna um <see cref="Boolean">Valor.Boolean</see>True se algum valor da instância foi alterado e False se nada foi alterado.</returns>
    Public Function FoiAtualizado() As Boolean
        ' Becomes True once any mapped setter receives a different value. _consultar sets it back
        ' to False after loading.
        Return (_icFoiAtualizado)
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friends"
    ''' <summary>
    ''' Consulta no banco de dados com os dados informados no objeto instanciado.
    ''' </summary>
    ''' <remarks>Ao chamar o método Consultar, o objeto terá seus atributos preenchidos automaticamente com os dados que estão registrados no banco de dados.</remarks>
     Friend Sub _consultar()
        ' Both keys must be nonzero. A reminder with CdLembrete 0 or CdPessoa 0 cannot be loaded,
        ' and no database call is made.
        If CdLembrete = Nothing OrElse CdPessoa = Nothing Then Throw New Exception("Erro na consulta da Lembrete, não foi informado o código para pesquisa")
        Dim lembreteDAL As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL
        Dim drConsultar As DbDataReader = Nothing
        Try
            drConsultar = lembreteDAL._consultar(BDados, CdLembrete, CdPessoa )
            ' When no row matches, every field keeps its previous value. The changed flag is still
            ' cleared below. A NULL column becomes 0, False, Date.MinValue or an empty string.
            If drConsultar.Read Then
                    If Not drConsultar("Cd_Lembrete") Is DBNull.Value Then 
                        CdLembrete = CType(drConsultar("Cd_Lembrete"), Integer)
                    Else
                        CdLembrete = Nothing
	                End If 
                    If Not drConsultar("Cd_Pessoa") Is DBNull.Value Then 
                        CdPessoa = CType(drConsultar("Cd_Pessoa"), Integer)
                    Else
                        CdPessoa = Nothing
	                End If 
                    If Not drConsultar("Cd_PessoaUsuaria") Is DBNull.Value Then 
                        CdPessoaUsuaria = CType(drConsultar("Cd_PessoaUsuaria"), Integer)
                    Else
                        CdPessoaUsuaria = Nothing
	                End If 
                    If Not drConsultar("Cd_Usuario") Is DBNull.Value Then 
                        CdUsuario = CType(drConsultar("Cd_Usuario"), Integer)
                    Else
                        CdUsuario = Nothing
	                End If 
                    If Not drConsultar("Dt_Lembrete") Is DBNull.Value Then 
                        DtLembrete = CType(drConsultar("Dt_Lembrete"), Date)
                    Else
                        DtLembrete = Nothing
	                End If 
                    If Not drConsultar("Ic_Sincronizado") Is DBNull.Value Then 
                        IcSincronizado = CType(drConsultar("Ic_Sincronizado"), Boolean)
                    Else
                        IcSincronizado = Nothing
	                End If 
                    If Not drConsultar("Nm_Assunto") Is DBNull.Value Then 
                        NmAssunto = CType(drConsultar("Nm_Assunto"), String)
                    Else
                        NmAssunto = String.Empty
	                End If 
                    If Not drConsultar("No_Documento") Is DBNull.Value Then 
                        NoDocumento = CType(drConsultar("No_Documento"), Integer)
                    Else
                        NoDocumento = Nothing
	                End If 
                    If Not drConsultar("No_TipoDocumento") Is DBNull.Value Then 
                        NoTipoDocumento = CType(drConsultar("No_TipoDocumento"), Byte)
                    Else
                        NoTipoDocumento = Nothing
	                End If 
                    If Not drConsultar("Te_Lembrete") Is DBNull.Value Then 
                        TeLembrete = CType(drConsultar("Te_Lembrete"), String)
                    Else
                        TeLembrete = String.Empty
	                End If 
                    ' NmUsuario is loaded but is neither copied nor compared. A change in it alone
                    ' never triggers an update.
                    If Not drConsultar("Nm_Usuario") Is DBNull.Value Then 
                        NmUsuario = CType(drConsultar("Nm_Usuario"), String)
                    Else
                        NmUsuario = String.Empty
	                End If 
                    If Not drConsultar("No_CheckSum") Is DBNull.Value Then 
                        NoCheckSum = CType(drConsultar("No_CheckSum"), Integer)
                    Else
                        NoCheckSum = Nothing
	                End If 
	        End If 
            ' This runs after all assignments because each setter above may have raised the flag.
            ' A load always leaves the object unchanged, even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when a conversion throws, so it never
            ' stays open on the shared connection.
            If Not drConsultar Is Nothing Then drConsultar.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Salva o registro no banco de dados.
    ''' </summary>
    ''' <remarks>Se o ID no objeto já existir no banco de dados, o registro será atualizado com as alterações. Caso contrário, um novo registro será incluído no banco.</remarks>
     Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar is obeyed without asking the database. Any other edit
            ' mode checks whether a row with both keys exists, then updates it or inserts a new
            ' one.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' On this path _alterar runs while the mode is not Alterar, so _validar skips the
                ' checksum comparison.
                If FabricaDeDados.FabricarLembreteDAL._existe(BDados, CdLembrete , CdPessoa ) Then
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
    ''' Inclui este registro no banco de dados.
    ''' </summary>
     Friend Function _incluir() As Integer
        Try
            Dim lembreteDAL As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL
            ' Validation runs before the insert. It is skipped entirely while IcSincronizando is
            ' True.
            _validar()
            lembreteDAL._incluir(BDados, Me)
    	Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Altera este registro no banco de dados.
    ''' </summary>
    ''' <remarks>Este método altera os dados no banco de dados com base nas informações do objeto. Se algum campo for nulo(Nothing/null) e este não permitir nulos, uma exceção será lançada.</remarks>
     Friend Function _alterar()
        Try
            ' Validation comes first. In Alterar mode it refuses the update when the stored
            ' checksum differs from the loaded one, so a reminder saved elsewhere is not
            ' overwritten.
            _validar()
            Dim lembreteDAL As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL
            ' The update is sent only when the stored row differs in some compared field. An
            ' unchanged reminder causes no write.
            If _registroFoiAlterado()  Then 
                lembreteDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Exclui este registro do banco de dados.
    ''' </summary>
    ''' <remarks>Este método exclui o registro, com base no ID, do banco de dados. Caso a classe represente a junção de N:N, apenas as chaves serão excluídas. Este processo é irreversível.</remarks>
     Friend Sub _excluir()
        Try
            Dim lembreteDAL As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL
            ' Deletion does not call _validar. Neither the required-field check nor the checksum
            ' comparison applies, and the row is removed by both keys.
            lembreteDAL._excluir(BDados, CdLembrete , CdPessoa )
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored row into a copy and compares the copy with this object. If no row exists,
    ''' the copy keeps the copied values, so the result is False and nothing is written. If either
    ''' key is 0, the copy's _consultar throws.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objUltimaAlteracao As LembreteBO = _clonarObjeto()
        objUltimaAlteracao._consultar()
        Return Not _objetoEIgual(objUltimaAlteracao)
    End Function
    
    ''' <summary>
    ''' Copies the keys and the compared fields only. NmUsuario, NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As LembreteBO
        Dim novoobj As LembreteBO = New LembreteBO(BDados)
        With novoobj
            .CdLembrete = CdLembrete
            .CdPessoa = CdPessoa
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdUsuario = CdUsuario
            .DtLembrete = DtLembrete
            .IcSincronizado = IcSincronizado
            .NmAssunto = NmAssunto
            .NoDocumento = NoDocumento
            .NoTipoDocumento = NoTipoDocumento
            .TeLembrete = TeLembrete

        End With
        Return novoobj
    End Function

    ''' <summary>
    ''' NmUsuario and NoCheckSum are not compared. A difference in either alone never counts as a
    ''' change.
    ''' </summary>
    Friend Function _objetoEIgual(LembreteBO As LembreteBO) As Boolean

        Dim objetoParaComparacao As LembreteBO = LembreteBO

        With objetoParaComparacao
            If .CdLembrete <> CdLembrete Then Return False
            If .CdPessoa <> CdPessoa Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdUsuario <> CdUsuario Then Return False
            If .DtLembrete <> DtLembrete Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmAssunto <> NmAssunto Then Return False
            If .NoDocumento <> NoDocumento Then Return False
            If .NoTipoDocumento <> NoTipoDocumento Then Return False
            If .TeLembrete <> TeLembrete Then Return False

        End With
        Return True
    End Function

#End Region

#Region "Métodos Private"
    
    Private Function _consultarIdentificadorLembrete(ByRef dal As ILembreteDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Returns without any check while IcSincronizando is True. Otherwise it collects every failure
    ''' and throws them together in one ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()
        Dim lembreteDAL As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL()
        Dim listaDeErros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icTemErro As Boolean = False
        Dim NoCheckSumAtualBD As Integer
        If IcSincronizando Then Return
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
	            ' Runs only for explicit Alterar mode. NoCheckSum holds the value read by
	            ' _consultar. If the reminder was saved since then, the stored value differs and
	            ' the update is refused.
	            NoCheckSumAtualBD = lembreteDAL._obterNoCheckSum(BDados, CdLembrete , CdPessoa )
                If NoCheckSumAtualBD <> NoCheckSum Then
                    listaDeErros.Add(new ExceptionValidacaoVO("CdLembrete", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    icTemErro = True
                End If
        End If
        ' Only CdPessoa is required here. A CdLembrete of 0 passes this check, but on update the
        ' _consultar reached through _registroFoiAlterado then throws a general Exception.
        If CdPessoa    = Nothing  Then 
            listaDeErros.Add(new ExceptionValidacaoVO("CdPessoa", "Obrigatório"))
            icTemErro = True
        End If
        
        If icTemErro Then
            ' The message ends with CdLembrete as text. For example, a reminder with code 0 yields
            ' "Erro na validação da Lembrete 0".
            Throw New ErroValidacaoException(String.Format("Erro na validação da Lembrete {0}", CdLembrete.ToString), Nothing, listaDeErros)
        End If
    End Sub
#End Region

End Class
