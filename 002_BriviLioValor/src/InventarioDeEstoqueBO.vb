' Holds one stock inventory record keyed by the pair CdInventarioDeEstoque and CdPessoaUsuaria,
' and moves it to and from the database through an IInventarioDeEstoqueDAL that FabricaDeDados
' builds anew for each operation. _consultar fills the object from the row for that pair. _salvar
' picks _incluir or _alterar from NoEdicaoObjeto, or from an existence check on the pair when
' neither mode is set. _incluir gets a new CdInventarioDeEstoque from the DAL when it is zero and
' returns the code used, and _alterar writes only after _registroFoiAlterado reloads a clone and
' finds a difference. Every DAL call uses the BancoDeDados given to the constructor or to
' DefinirBDados.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class InventarioDeEstoqueBO

#Region " ATRIBUTOS "

    ''' <summary>
    ''' First part of the composite key. Zero means not yet assigned, and _incluir replaces it with
    ''' an identifier from the DAL.
    ''' </summary>
    Private _cdInventarioDeEstoque As Integer
    ''' <summary>
    ''' Second part of the key. _consultar refuses to run while it is zero, and so does any
    ''' _alterar, through the clone reload.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _hrGeracao As DateTime
    Private _icSincronizado As Boolean
    Private _noAndamento As Integer
    Private _dsInventarioDeEstoque As String
    Private _cdFuncionarioContagem As Integer
    Private _cdFuncionarioAjuste As Integer
    ''' <summary>
    ''' _consultar loads it, but the dirty flag, _clonarObjeto and _objetoEIgual all leave it out.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the path in _salvar; Limpar and _consultar leave it as it is.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' While True, _validar returns before reaching its error check.
    ''' </summary>
    Private _icSincronizando As Boolean
#End Region

#Region " PROPRIEDADES "

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: a tracked setter sets it only on a real change, the end of _consultar clears it,
    ''' and FoiAtualizado reads it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Public Property CdInventarioDeEstoque() As Integer
        Get
            Return _cdInventarioDeEstoque
        End Get
        Set(ByVal value As Integer)
            If (_cdInventarioDeEstoque <> value) Then
                _cdInventarioDeEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If (_cdPessoaUsuaria <> value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrGeracao() As DateTime
        Get
            Return _hrGeracao
        End Get
        Set(ByVal value As DateTime)
            If (_hrGeracao <> value) Then
                _hrGeracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            ' Boolean fields are tracked the same way, so writing the value already held does not
            ' mark the object as changed.
            If (_icSincronizado <> value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAndamento() As Integer
        Get
            Return _noAndamento
        End Get
        Set(ByVal value As Integer)
            If (_noAndamento <> value) Then
                _noAndamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsInventarioDeEstoque() As String
        Get
            Return _dsInventarioDeEstoque
        End Get
        Set(ByVal value As String)
            If (_dsInventarioDeEstoque <> value) Then
                _dsInventarioDeEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionarioContagem() As Integer
        Get
            Return _cdFuncionarioContagem
        End Get
        Set(ByVal value As Integer)
            If (_cdFuncionarioContagem <> value) Then
                _cdFuncionarioContagem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionarioAjuste() As Integer
        Get
            Return _cdFuncionarioAjuste
        End Get
        Set(ByVal value As Integer)
            If (_cdFuncionarioAjuste <> value) Then
                _cdFuncionarioAjuste = value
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

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region " METODOS PUBLICOS "

    ''' <summary>
    ''' Resets the fields directly, so the dirty flag stays as it was. Assigning Nothing to the
    ''' DateTime gives DateTime.MinValue, the same value _consultar uses for a null Hr_Geracao.
    ''' </summary>
    Public Sub Limpar()
        _cdInventarioDeEstoque = 0
        _cdPessoaUsuaria = 0
        _hrGeracao = Nothing
        _icSincronizado = False
        _noAndamento = 0
        _dsInventarioDeEstoque = String.Empty
        _cdFuncionarioContagem = 0
        _cdFuncionarioAjuste = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True after any tracked setter changed a value since construction or the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

#End Region

#Region " CONSTRUTORES "
    ''' <summary>
    ''' Friend, so only code in the same assembly can create instances; DefinirBDados can later
    ''' replace the BancoDeDados the object uses.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " METODOS INTERNOS "

    ''' <summary>
    ''' Fills the object through its setters from the row for the key pair; the last two DAL
    ''' arguments are passed as Nothing. Null columns become zero, an empty string, False or
    ''' DateTime.MinValue. If no row is read, the values stay but the flag is still cleared, and the
    ''' Finally block closes the reader in every case.
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts must be nonzero; either one at zero means no lookup is possible.
        If (Me.CdInventarioDeEstoque = 0 OrElse Me.CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da InventarioDeEstoque, não foi informado o código para pesquisa")
        End If
        Dim objDAL As IInventarioDeEstoqueDAL
        objDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
        Dim reader As DbDataReader = Nothing
        Try
            reader = objDAL._consultar(Me.BDados, Me.CdInventarioDeEstoque, Me.CdPessoaUsuaria, Nothing, Nothing)
            If (reader.Read) Then

                If (reader("Cd_InventarioDeEstoque") IsNot DBNull.Value) Then
                    Me.CdInventarioDeEstoque = CType(reader("Cd_InventarioDeEstoque"), Integer)
                Else
                    Me.CdInventarioDeEstoque = 0
                End If

                If (reader("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                    Me.CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If (reader("Hr_Geracao") IsNot DBNull.Value) Then
                    Me.HrGeracao = CType(reader("Hr_Geracao"), DateTime)
                Else
                    Me.HrGeracao = DateTime.MinValue
                End If

                If (reader("Ic_Sincronizado") IsNot DBNull.Value) Then
                    Me.IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = False
                End If

                If (reader("No_Andamento") IsNot DBNull.Value) Then
                    Me.NoAndamento = CType(reader("No_Andamento"), Integer)
                Else
                    Me.NoAndamento = 0
                End If

                If (reader("Ds_InventarioDeEstoque") IsNot DBNull.Value) Then
                    Me.DsInventarioDeEstoque = CType(reader("Ds_InventarioDeEstoque"), String)
                Else
                    Me.DsInventarioDeEstoque = String.Empty
                End If

                If (reader("Cd_FuncionarioContagem") IsNot DBNull.Value) Then
                    Me.CdFuncionarioContagem = CType(reader("Cd_FuncionarioContagem"), Integer)
                Else
                    Me.CdFuncionarioContagem = 0
                End If

                If (reader("Cd_FuncionarioAjuste") IsNot DBNull.Value) Then
                    Me.CdFuncionarioAjuste = CType(reader("Cd_FuncionarioAjuste"), Integer)
                Else
                    Me.CdFuncionarioAjuste = 0
                End If

                If (reader("No_CheckSum") IsNot DBNull.Value) Then
                    Me.NoCheckSum = CType(reader("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Clearing after the setters keeps values just read from counting as changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If Not (reader Is Nothing) Then
                reader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Incluir and Alterar force their path. Otherwise _existe checks the pair. Example: mode unset
    ''' and CdInventarioDeEstoque 0; if no row is reported, _incluir then fills the zero code.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim objDAL As IInventarioDeEstoqueDAL
                objDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
                If (objDAL._existe(Me.BDados, Me.CdInventarioDeEstoque, Me.CdPessoaUsuaria)) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills a zero CdInventarioDeEstoque before validating, so _validar and the DAL insert both
    ''' see the final code; a nonzero code is kept as given. Example: code 0 and the DAL returns 42,
    ''' so the row is inserted with 42 and 42 is returned.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim objDAL As IInventarioDeEstoqueDAL
            objDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
            If (Me.CdInventarioDeEstoque = 0) Then
                ' The assignment goes through the setter, so FoiAtualizado becomes True here.
                Me.CdInventarioDeEstoque = Me._consultarIdentificadorInventarioDeEstoque(objDAL)
            End If
            Me._validar()
            objDAL._incluir(Me.BDados, Me)
            Return Me.CdInventarioDeEstoque
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first, then sends the update only when the reloaded row differs in at least one
    ''' compared field. If either key part is zero, the reload inside _registroFoiAlterado throws.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim objDAL As IInventarioDeEstoqueDAL
            objDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
            If Me._registroFoiAlterado() Then
                objDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the key pair directly, with no validation or existence check first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim objDAL As IInventarioDeEstoqueDAL
            objDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
            objDAL._excluir(Me.BDados, Me.CdInventarioDeEstoque, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies this object into a clone and reloads the clone by the same pair. If no row comes
    ''' back, the clone keeps the copied values and compares equal, so the result is False and
    ''' _alterar writes nothing.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objInventarioDeEstoqueBOAtual As InventarioDeEstoqueBO
        objInventarioDeEstoqueBOAtual = Me._clonarObjeto
        objInventarioDeEstoqueBOAtual._consultar()
        Return Not (Me._objetoEIgual(objInventarioDeEstoqueBOAtual))
    End Function

    ''' <summary>
    ''' Copies the eight compared fields and the shared BancoDeDados. NoCheckSum, the edit mode and
    ''' the synchronizing flag are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As InventarioDeEstoqueBO
        Dim objInventarioDeEstoqueBO As New InventarioDeEstoqueBO(Me.BDados)

        With objInventarioDeEstoqueBO
            .CdInventarioDeEstoque = Me.CdInventarioDeEstoque
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .HrGeracao = Me.HrGeracao
            .IcSincronizado = Me.IcSincronizado
            .NoAndamento = Me.NoAndamento
            .DsInventarioDeEstoque = Me.DsInventarioDeEstoque
            .CdFuncionarioContagem = Me.CdFuncionarioContagem
            .CdFuncionarioAjuste = Me.CdFuncionarioAjuste
        End With

        Return objInventarioDeEstoqueBO
    End Function

    ''' <summary>
    ''' Checks the eight fields in order and returns False at the first difference. Example: all
    ''' fields equal except NoAndamento, 1 against 2, gives False, so _alterar sends the update.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal InventarioDeEstoqueBO As InventarioDeEstoqueBO) As Boolean
        With InventarioDeEstoqueBO
            If Not (.CdInventarioDeEstoque = Me.CdInventarioDeEstoque) Then
                Return False
            ElseIf Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then
                Return False
            ElseIf Not (.HrGeracao = Me.HrGeracao) Then
                Return False
            ElseIf Not (.IcSincronizado = Me.IcSincronizado) Then
                Return False
            ElseIf Not (.NoAndamento = Me.NoAndamento) Then
                Return False
            ElseIf Not (.DsInventarioDeEstoque = Me.DsInventarioDeEstoque) Then
                Return False
            ElseIf Not (.CdFuncionarioContagem = Me.CdFuncionarioContagem) Then
                Return False
            ElseIf Not (.CdFuncionarioAjuste = Me.CdFuncionarioAjuste) Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Called only from _incluir; returns whatever identifier the DAL gives for this BancoDeDados.
    ''' </summary>
    Private Function _consultarIdentificadorInventarioDeEstoque(ByRef dal As IInventarioDeEstoqueDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region " METODOS PRIVADOS "
    ''' <summary>
    ''' Returns at once while IcSincronizando is True. Otherwise it throws an ErroValidacaoException
    ''' carrying eLista only when noNumeroRegistrosComErro is above zero. Unlike the integration
    ''' record's check, it reads no stored checksum, so NoCheckSum is not compared before _alterar
    ''' writes.
    ''' </summary>
    Private Sub _validar()
        Dim objDAL As IInventarioDeEstoqueDAL
        objDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
        Dim eLista As New List(Of ExceptionValidacaoVO)
        Dim noNumeroRegistrosComErro As Integer = 0

        If (Me.IcSincronizando) Then Exit Sub

        If noNumeroRegistrosComErro > 0 Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdInventarioDeEstoque.ToString()), Nothing, eLista)
        End If
    End Sub
#End Region

End Class
