' Holds one integration record (key, event, synchronization time, identifier, table name and
' checksum) and moves it to and from the database through an IIntegracaoDAL that FabricaDeDados
' builds anew for each operation. _consultar loads the row for IdIntegracao and keeps its
' checksum, which _validar later compares with the stored one before an update. _salvar picks
' _incluir or _alterar from NoEdicaoObjeto, or from an existence check when neither mode is set.
' _alterar writes only after _registroFoiAlterado reloads a clone from the database and finds a
' difference. Every DAL call uses the BancoDeDados given to the constructor or to DefinirBDados.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class IntegracaoBO

#Region " ATRIBUTOS "

    Private _conexao As DbConnection
    Private _dsChave As String
    Private _dsEvento As String
    Private _hrSincronizacao As DateTime
    Private _idIntegracao As Integer
    Private _nmTabela As String
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides the save path in _salvar and turns on the checksum comparison in _validar when it is
    ''' Alterar; neither Limpar nor _consultar resets it.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' While True, _validar returns before any check, so saves skip the checksum comparison.
    ''' </summary>
    Private _icSincronizando As Boolean
#End Region

#Region " PROPRIEDADES "

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: a tracked setter sets it only when the new value differs from the old one, and
    ''' the end of _consultar clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Public Property DsChave() As String
        Get
            Return _dsChave
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so assigning
            ' String.Empty to a Nothing key leaves the flag unchanged.
            If (_dsChave <> value) Then
                _dsChave = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEvento() As String
        Get
            Return _dsEvento
        End Get
        Set(ByVal value As String)
            If (_dsEvento <> value) Then
                _dsEvento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrSincronizacao() As DateTime
        Get
            Return _hrSincronizacao
        End Get
        Set(ByVal value As DateTime)
            If (_hrSincronizacao <> value) Then
                _hrSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdIntegracao() As Integer
        Get
            Return _idIntegracao
        End Get
        Set(ByVal value As Integer)
            If (_idIntegracao <> value) Then
                _idIntegracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTabela() As String
        Get
            Return _nmTabela
        End Get
        Set(ByVal value As String)
            If (_nmTabela <> value) Then
                _nmTabela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not tracked by the dirty flag and not compared by _objetoEIgual; it only carries the value
    ''' read in _consultar for the check in _validar.
    ''' </summary>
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
    ''' Writes the fields directly instead of through the setters, so the dirty flag, edit mode and
    ''' synchronizing flag keep their values.
    ''' </summary>
    Public Sub Limpar()
        _dsChave = String.Empty
        _dsEvento = String.Empty
        _hrSincronizacao = DateTime.MinValue
        _idIntegracao = 0
        _nmTabela = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

#End Region

#Region " CONSTRUTORES "
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " METODOS INTERNOS "

    ''' <summary>
    ''' Fills this object from the row for IdIntegracao through its setters, then clears the dirty
    ''' flag. A null column becomes an empty string, DateTime.MinValue or zero. If the reader
    ''' returns no row, the current values stay but the flag is still cleared. The Finally block
    ''' closes the reader on success and on failure.
    ''' </summary>
    Friend Sub _consultar()
        If (Me.IdIntegracao = 0) Then
            Throw New Exception("Erro na consulta da Integracao, não foi informado o código para pesquisa")
        End If
        Dim objDAL As IIntegracaoDAL
        objDAL = FabricaDeDados.FabricarIntegracaoDAL
        Dim reader As DbDataReader = Nothing
        Try
            reader = objDAL._consultar(Me.BDados, Me.IdIntegracao)
            If (reader.Read) Then

                If (reader("Ds_Chave") IsNot DBNull.Value) Then
                    Me.DsChave = CType(reader("Ds_Chave"), String)
                Else
                    Me.DsChave = String.Empty
                End If

                If (reader("Ds_Evento") IsNot DBNull.Value) Then
                    Me.DsEvento = CType(reader("Ds_Evento"), String)
                Else
                    Me.DsEvento = String.Empty
                End If

                If (reader("Hr_Sincronizacao") IsNot DBNull.Value) Then
                    Me.HrSincronizacao = CType(reader("Hr_Sincronizacao"), DateTime)
                Else
                    Me.HrSincronizacao = DateTime.MinValue
                End If

                If (reader("Id_Integracao") IsNot DBNull.Value) Then
                    Me.IdIntegracao = CType(reader("Id_Integracao"), Integer)
                Else
                    Me.IdIntegracao = 0
                End If

                If (reader("Nm_Tabela") IsNot DBNull.Value) Then
                    Me.NmTabela = CType(reader("Nm_Tabela"), String)
                Else
                    Me.NmTabela = String.Empty
                End If

                If (reader("No_CheckSum") IsNot DBNull.Value) Then
                    Me.NoCheckSum = CType(reader("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If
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
    ''' Incluir and Alterar force their path. Any other mode asks the DAL whether IdIntegracao
    ''' exists and then updates or inserts. On that path NoEdicaoObjeto is not Alterar, so _validar
    ''' skips the checksum comparison.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim objDAL As IIntegracaoDAL
                objDAL = FabricaDeDados.FabricarIntegracaoDAL
                If (objDAL._existe(Me.BDados, Me.IdIntegracao)) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim objDAL As IIntegracaoDAL
            objDAL = FabricaDeDados.FabricarIntegracaoDAL
            Me._validar()
            objDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation comes first, so a stale checksum throws before any read or write. The update is
    ''' then sent only when the stored row differs from this object in at least one compared field.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim objDAL As IIntegracaoDAL
            objDAL = FabricaDeDados.FabricarIntegracaoDAL
            If Me._registroFoiAlterado() Then
                objDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim objDAL As IIntegracaoDAL
            objDAL = FabricaDeDados.FabricarIntegracaoDAL
            objDAL._excluir(Me.BDados, Me.IdIntegracao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies this object into a clone, reloads the clone from the database by the same
    ''' IdIntegracao and reports whether the two differ. If no row is found, the clone keeps the
    ''' copied values, compares equal and the result is False, so _alterar writes nothing. If
    ''' IdIntegracao is 0, the clone's _consultar throws.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objIntegracaoBOAtual As IntegracaoBO
        objIntegracaoBOAtual = Me._clonarObjeto
        objIntegracaoBOAtual._consultar()
        Return Not (Me._objetoEIgual(objIntegracaoBOAtual))
    End Function

    ''' <summary>
    ''' Copies the five compared fields and the shared BancoDeDados. NoCheckSum, the edit mode and
    ''' the synchronizing flag are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As IntegracaoBO
        Dim objIntegracaoBO As New IntegracaoBO(Me.BDados)

        With objIntegracaoBO
            .DsChave = Me.DsChave
            .DsEvento = Me.DsEvento
            .HrSincronizacao = Me.HrSincronizacao
            .IdIntegracao = Me.IdIntegracao
            .NmTabela = Me.NmTabela
        End With

        Return objIntegracaoBO
    End Function

    ''' <summary>
    ''' Checks the five fields in order and returns False at the first difference; NoCheckSum is
    ''' left out. Example: the same key, event, identifier and table but HrSincronizacao one second
    ''' apart gives False.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal IntegracaoBO As IntegracaoBO) As Boolean
        With IntegracaoBO
            If Not (.DsChave = Me.DsChave) Then
                Return False
            ElseIf Not (.DsEvento = Me.DsEvento) Then
                Return False
            ElseIf Not (.HrSincronizacao = Me.HrSincronizacao) Then
                Return False
            ElseIf Not (.IdIntegracao = Me.IdIntegracao) Then
                Return False
            ElseIf Not (.NmTabela = Me.NmTabela) Then
                Return False
            End If
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorIntegracao(ByRef dal As IIntegracaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region " METODOS PRIVADOS "
    ''' <summary>
    ''' Returns at once while IcSincronizando is True. In Alterar mode it reads the stored checksum
    ''' for IdIntegracao and compares it with the one _consultar loaded; a mismatch is added to
    ''' eLista and thrown inside an ErroValidacaoException. Example: loaded NoCheckSum 5 with the
    ''' stored value now 6 refuses the update until the record is read again.
    ''' </summary>
    Private Sub _validar()
        Dim objDAL As IIntegracaoDAL
        objDAL = FabricaDeDados.FabricarIntegracaoDAL
        Dim eLista As New List(Of ExceptionValidacaoVO)
        Dim noNumeroRegistrosComErro As Integer = 0

        If (Me.IcSincronizando) Then Exit Sub
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            Dim noCheckSumAtual As Integer
            noCheckSumAtual = objDAL._obterNoCheckSum(Me.BDados, Me.IdIntegracao)
            If Not (noCheckSumAtual = NoCheckSum) Then
                eLista.Add(New ExceptionValidacaoVO("CdIntegracao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                noNumeroRegistrosComErro += 1
            End If
        End If

        If noNumeroRegistrosComErro > 0 Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdIntegracao.ToString()), Nothing, eLista)
        End If
    End Sub
#End Region
End Class
