''' <summary>
''' Holds one SisTubulacao record keyed by the pair CdPessoaUsuaria and CdSisTubulacao and moves it
''' to and from the database through the DAL that FabricaDeDados creates. _consultar fills the
''' properties from the matching row, then clears the updated flag that setters raise on real
''' changes. _salvar picks insert or update from NoEdicaoObjeto and falls back to an existence check
''' on the key pair. Updates are guarded twice: _validar rejects an Alterando save whose NoCheckSum
''' no longer matches the stored one, and _alterar writes only when a reloaded copy differs. Every
''' DAL call uses the BancoDeDados in BDados.
''' </summary>
Public Class SisTubulacaoBO

#Region "Atributos Privados"

    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    ''' <summary>
    ''' A Byte key, so zero means it is not set. CByte raises an OverflowException when a loaded
    ''' value falls outside 0 to 255.
    ''' </summary>
    Private _cdSisTubulacao As Byte
    Private _icAtivo As Boolean
    Private _icSincronizado As Boolean
    Private _nmSisTubulacao As String
    ''' <summary>
    ''' QtDiferenca and QtEstoqueInicial are Double, while QtEstoque and SomaDeQtCapacidade are
    ''' Decimal. _objetoEIgual compares all the compared quantities for exact equality.
    ''' </summary>
    Private _qtDiferenca As Double
    Private _qtEstoque As Decimal
    Private _qtEstoqueInicial As Double
    Private _nmProduto As String
    ''' <summary>
    ''' _consultar does not load QtConciliacao or SomaDeQtCapacidade, _clonarObjeto does not copy
    ''' them, and _objetoEIgual does not compare them. Within this class, only direct assignment or
    ''' Limpar changes them.
    ''' </summary>
    Private _qtConciliacao As Integer
    Private _somaDeQtCapacidade As Decimal
    ''' <summary>
    ''' The checksum taken when the row was loaded. _validar compares it with the database's current
    ''' value to find a row that was saved after this object read it.
    ''' </summary>
    Private _noCheckSum As Integer
#End Region

#Region "Atributos Públicos"

    ''' <summary>
    ''' Raised by the setters on a real change and cleared at the end of _consultar, so
    ''' FoiAtualizado reports the edits made since the last load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    ''' <summary>
    ''' Chooses the path in _salvar, and Alterando also switches on the checksum check in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check, including the checksum comparison.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' The connection passed to every DAL call made by this object and by its clones.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _idConexaoCarregada As Int32

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' Assigning a value equal to the current one neither changes the field nor raises the
            ' updated flag.
            If Me._cdPessoaUsuaria <> value Then
                Me._cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            If Me._cdProduto <> value Then
                Me._cdProduto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdSisTubulacao() As Byte
        Get
            Return _cdSisTubulacao
        End Get
        Set(ByVal value As Byte)
            If Me._cdSisTubulacao <> value Then
                Me._cdSisTubulacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAtivo() As Boolean
        Get
            Return _icAtivo
        End Get
        Set(ByVal value As Boolean)
            If Me._icAtivo <> value Then
                Me._icAtivo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Me._icSincronizado <> value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmSisTubulacao() As String
        Get
            Return _nmSisTubulacao
        End Get
        Set(ByVal value As String)
            If Me._nmSisTubulacao <> value Then
                Me._nmSisTubulacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDiferenca() As Double
        Get
            Return _qtDiferenca
        End Get
        Set(ByVal value As Double)
            If Me._qtDiferenca <> value Then
                Me._qtDiferenca = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoque() As Decimal
        Get
            Return _qtEstoque
        End Get
        Set(ByVal value As Decimal)
            If Me._qtEstoque <> value Then
                Me._qtEstoque = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoqueInicial() As Double
        Get
            Return _qtEstoqueInicial
        End Get
        Set(ByVal value As Double)
            If Me._qtEstoqueInicial <> value Then
                Me._qtEstoqueInicial = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            If Me._nmProduto <> value Then
                Me._nmProduto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtConciliacao() As Integer
        Get
            Return _qtConciliacao
        End Get
        Set(ByVal value As Integer)
            If Me._qtConciliacao <> value Then
                Me._qtConciliacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property SomaDeQtCapacidade() As Decimal
        Get
            Return _somaDeQtCapacidade
        End Get
        Set(ByVal value As Decimal)
            If Me._somaDeQtCapacidade <> value Then
                Me._somaDeQtCapacidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Assigned without a comparison and without raising the updated flag, so loading or
            ' changing the checksum never makes FoiAtualizado return True by itself.
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Resets the data fields directly, bypassing the setters. The updated flag, edit mode,
    ''' IcSincronizando and connection keep their values.
    ''' </summary>
    Public Sub Limpar()
        Me._cdPessoaUsuaria = 0
        Me._cdProduto = 0
        Me._cdSisTubulacao = 0
        Me._icAtivo = False
        Me._icSincronizado = False
        Me._nmSisTubulacao = String.Empty
        Me._qtDiferenca = 0
        Me._qtEstoque = Decimal.Zero
        Me._qtEstoqueInicial = 0
        Me._nmProduto = String.Empty
        Me._qtConciliacao = 0
        Me._somaDeQtCapacidade = Decimal.Zero
        Me._noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls use the new connection, and _clonarObjeto passes it on to its copies.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Needs both halves of the key, and either one being zero throws before any database access.
    ''' The matching row then overwrites every loaded property, key columns included.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdSisTubulacao = 0 Then
            Throw New Exception("Erro na consulta da SisTubulacao, não foi informado o código para pesquisa")
        Else
            Dim sisTubulacaoDAL As ISisTubulacaoDAL
            Dim dr As Common.DbDataReader
            sisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
            Try
                dr = sisTubulacaoDAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdSisTubulacao)
                ' Only the first row is read. If none is found, the properties keep their earlier
                ' values, but the flag is still cleared.
                If dr.Read Then
                    ' Each DBNull becomes the same empty value Limpar sets, so a null column and a
                    ' cleared field compare equal.
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        Me.CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                    Else
                        Me.CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then
                        Me.CdProduto = CInt(dr.Item("Cd_Produto"))
                    Else
                        Me.CdProduto = 0
                    End If
                    If dr.Item("Cd_SisTubulacao") IsNot DBNull.Value Then
                        Me.CdSisTubulacao = CByte(dr.Item("Cd_SisTubulacao"))
                    Else
                        Me.CdSisTubulacao = 0
                    End If
                    If dr.Item("Ic_Ativo") IsNot DBNull.Value Then
                        Me.IcAtivo = CBool(dr.Item("Ic_Ativo"))
                    Else
                        Me.IcAtivo = False
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        Me.IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                    Else
                        Me.IcSincronizado = False
                    End If
                    If dr.Item("Nm_SisTubulacao") IsNot DBNull.Value Then
                        Me.NmSisTubulacao = CStr(dr.Item("Nm_SisTubulacao"))
                    Else
                        Me.NmSisTubulacao = String.Empty
                    End If
                    If dr.Item("Qt_Diferenca") IsNot DBNull.Value Then
                        Me.QtDiferenca = CDbl(dr.Item("Qt_Diferenca"))
                    Else
                        Me.QtDiferenca = 0
                    End If
                    If dr.Item("Qt_Estoque") IsNot DBNull.Value Then
                        Me.QtEstoque = CDec(dr.Item("Qt_Estoque"))
                    Else
                        Me.QtEstoque = Decimal.Zero
                    End If
                    If dr.Item("Qt_EstoqueInicial") IsNot DBNull.Value Then
                        Me.QtEstoqueInicial = CDbl(dr.Item("Qt_EstoqueInicial"))
                    Else
                        Me.QtEstoqueInicial = 0
                    End If
                    If dr.Item("Nm_Produto") IsNot DBNull.Value Then
                        Me.NmProduto = CStr(dr.Item("Nm_Produto"))
                    Else
                        Me.NmProduto = String.Empty
                    End If
                    ' Refreshing NoCheckSum here gives _validar the baseline for its later
                    ' staleness check.
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        Me.NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        Me.NoCheckSum = 0
                    End If

                End If
                ' The loads above went through the setters and raised the flag. Clearing it marks
                ' the loaded state as unchanged.
                Me._icFoiAtualizado = False
            Catch ex As Exception
                Throw ex
            Finally
                ' The reader is closed whether loading succeeds or fails.
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' With no explicit mode, _existe on the key pair decides: an existing row is updated and a
    ''' missing one is inserted.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                Dim sisTubulacaoDAL As ISisTubulacaoDAL
                sisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
                If sisTubulacaoDAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdSisTubulacao) Then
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
    ''' Validates and hands the object to the DAL for insertion. Because the mode is not Alterando
    ''' here, the checksum check in _validar does not run.
    ''' </summary>
    Friend Function _incluir() As Integer
        Dim sisTubulacaoDAL As ISisTubulacaoDAL
        Try
            sisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
            Me._validar()
            sisTubulacaoDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Dim SisTubulacaoDAL As ISisTubulacaoDAL
        Try
            ' In Alterando mode, validation also runs the checksum check, so a stale object fails
            ' here before the comparison query is made.
            Me._validar()
            SisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
            ' The write is skipped when the reloaded row equals this object in all nine compared
            ' fields.
            If Me._registroFoiAlterado Then SisTubulacaoDAL._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Dim sisTubulacaoDAL As ISisTubulacaoDAL
        Try
            sisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
            ' Deletes by the key pair with no validation or existence check.
            sisTubulacaoDAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdSisTubulacao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a copy carrying the same key and reports a change when any compared field differs.
    ''' Example: QtEstoque is edited from 10 to 12 while the stored row holds 10. The copy reloads
    ''' 10, the comparison fails and True is returned. If IcSincronizando skipped validation and a
    ''' key half is zero, the copy's _consultar throws.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim SisTubulacaoBOTemp As SisTubulacaoBO
        SisTubulacaoBOTemp = Me._clonarObjeto
        SisTubulacaoBOTemp._consultar()
        Return Not Me._objetoEIgual(SisTubulacaoBOTemp)
    End Function

    ''' <summary>
    ''' Copies the two key fields and seven data fields into a new object on the same connection.
    ''' NmProduto, QtConciliacao, SomaDeQtCapacidade and NoCheckSum are left out, and _consultar
    ''' later fills NmProduto and NoCheckSum from the row.
    ''' </summary>
    Friend Function _clonarObjeto() As SisTubulacaoBO
        Dim SisTubulacaoBOTemp As New SisTubulacaoBO(Me.BDados)
        With SisTubulacaoBOTemp
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdSisTubulacao = Me.CdSisTubulacao
            .IcAtivo = Me.IcAtivo
            .IcSincronizado = Me.IcSincronizado
            .NmSisTubulacao = Me.NmSisTubulacao
            .QtDiferenca = Me.QtDiferenca
            .QtEstoque = Me.QtEstoque
            .QtEstoqueInicial = Me.QtEstoqueInicial
        End With
        Return SisTubulacaoBOTemp
    End Function

    ''' <summary>
    ''' Compares the nine fields the clone copies and returns False at the first mismatch.
    ''' NmProduto, QtConciliacao, SomaDeQtCapacidade and NoCheckSum never make two objects differ.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal SisTubulacaoBO As SisTubulacaoBO) As Boolean
        With SisTubulacaoBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CdProduto <> Me.CdProduto Then
                Return False
            ElseIf .CdSisTubulacao <> Me.CdSisTubulacao Then
                Return False
            ElseIf .IcAtivo <> Me.IcAtivo Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NmSisTubulacao <> Me.NmSisTubulacao Then
                Return False
            ElseIf .QtDiferenca <> Me.QtDiferenca Then
                Return False
            ElseIf .QtEstoque <> Me.QtEstoque Then
                Return False
            ElseIf .QtEstoqueInicial <> Me.QtEstoqueInicial Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

#End Region

#Region "Métodos Privados"


    Private Function _consultarIdentificadorSisTubulacao(ByRef dal As ISisTubulacaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Gathers every problem before throwing, so one ErroValidacaoException lists the staleness
    ''' error together with any missing keys.
    ''' </summary>
    Private Sub _validar()
        Dim SisTubulacaoDAL As ISisTubulacaoDAL = FabricaDeDados.FabricarSisTubulacaoDAL
        Dim exceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim erroValidacao As Boolean = False
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' AndAlso means the stored checksum is only queried in Alterando mode. Example: the object
        ' was loaded with NoCheckSum 500 and the row now reports 731, so the row was saved after
        ' loading and the change is refused until a fresh query reloads it.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando AndAlso Not Me.NoCheckSum = SisTubulacaoDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdSisTubulacao) Then
            exceptionValidacao.Add(New ExceptionValidacaoVO("CdSisTubulacao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            erroValidacao = True
        End If
        ' Both halves of the key are required and zero means unset. When either is missing, the
        ' error is collected here.
        If Me.CdPessoaUsuaria = 0 Then
            exceptionValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erroValidacao = True
        End If
        If Me.CdSisTubulacao = 0 Then
            exceptionValidacao.Add(New ExceptionValidacaoVO("CdSisTubulacao", "Obrigatório"))
            erroValidacao = True
        End If
        If erroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da SisTubulação {0}", Me.CdSisTubulacao.ToString), Nothing, exceptionValidacao)
        End If
    End Sub

#End Region

End Class
