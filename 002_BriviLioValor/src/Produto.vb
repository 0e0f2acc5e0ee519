' Business objects for two product link records: one ties a product to a code from an ECF sales
' import, and one ties a product to an integration code. Each object is loaded, validated and
' persisted through data access objects obtained from FabricaDeDados. The BancoDeDados handle
' given at construction is passed to every DAL call, so all operations on an object run against
' that handle. Data property setters raise a changed flag only when the value differs, and a
' successful query clears it. Saving dispatches on NoEdicaoObjeto to an insert or an update, and
' an update first checks NoCheckSum against the stored value, then writes only when a freshly read
' copy differs on the compared fields.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Maps one row keyed by user person code, ECF product code and import type code, carrying the
''' linked product, names, unit of measure, conversion rate, synchronized flag and checksum.
''' </summary>
Public Class ProdutoImportacaoVendaECFBO

#Region " ATRIBUTOS "

    Private _conexao As DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _nmProduto As String
    Private _cdProdutoVendaECF As String
    Private _nmProdutoVendaECF As String
    Private _dsUnidMedida As String
    Private _cdTipoImportacaoVendaECF As Integer
    Private _nmImportacaoVendaECF As String
    Private _icSincronizado As Boolean
    Private _txConversao As Decimal
    ''' <summary>
    ''' Checksum read with the row; _validar compares it with the stored value before an update, and
    ''' its setter never touches the changed flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode set by the caller; _salvar and _validar both branch on it.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, skipping both the checksum comparison and the required
    ''' field checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any data property setter that receives a different value, cleared at the end of
    ''' _consultar, and exposed through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region " CONSTRUTOR "

    ''' <summary>
    ''' Friend, so instances are created inside this assembly; the handle stored here is used by
    ''' every DAL call and handed on to clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " PROPRIEDADES "

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal valor As Integer)
            ' Comparing before assigning means writing the same value again, such as 7 over 7,
            ' leaves the changed flag as it was.
            If _cdPessoaUsuaria <> valor Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal valor As Integer)
            If _cdProduto <> valor Then
                _cdProduto = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal valor As String)
            ' VB string <> treats Nothing and String.Empty as equal, so replacing Nothing with an
            ' empty string does not mark the object as changed.
            If _nmProduto <> valor Then
                _nmProduto = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProdutoVendaECF() As String
        Get
            Return _cdProdutoVendaECF
        End Get
        Set(ByVal valor As String)
            If _cdProdutoVendaECF <> valor Then
                _cdProdutoVendaECF = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProdutoVendaECF() As String
        Get
            Return _nmProdutoVendaECF
        End Get
        Set(ByVal valor As String)
            If _nmProdutoVendaECF <> valor Then
                _nmProdutoVendaECF = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsUnidMedida() As String
        Get
            Return _dsUnidMedida
        End Get
        Set(ByVal valor As String)
            If _dsUnidMedida <> valor Then
                _dsUnidMedida = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoImportacaoVendaECF() As Integer
        Get
            Return _cdTipoImportacaoVendaECF
        End Get
        Set(ByVal valor As Integer)
            If _cdTipoImportacaoVendaECF <> valor Then
                _cdTipoImportacaoVendaECF = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmImportacaoVendaECF() As String
        Get
            Return _nmImportacaoVendaECF
        End Get
        Set(ByVal valor As String)
            If _nmImportacaoVendaECF <> valor Then
                _nmImportacaoVendaECF = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal valor As Boolean)
            If _icSincronizado <> valor Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxConversao() As Decimal
        Get
            Return _txConversao
        End Get
        Set(ByVal valor As Decimal)
            If _txConversao <> valor Then
                _txConversao = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' No change check in this setter, so loading or assigning a checksum never marks the object as
    ''' changed.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal valor As Integer)
            _noCheckSum = valor
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal valor As TipoEdicao)
            _noEdicaoObjeto = valor
        End Set
    End Property

    ''' <summary>
    ''' Setter has no change check; the value only steers _validar.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal valor As Boolean)
            _icSincronizando = valor
        End Set
    End Property

    ''' <summary>
    ''' Read only; DefinirBDados is the way to swap the handle after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields through their backing fields, so the changed flag, edit mode and sync
    ''' flag keep their current values.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _nmProduto = String.Empty
        _cdProdutoVendaECF = String.Empty
        _nmProdutoVendaECF = String.Empty
        _dsUnidMedida = String.Empty
        _cdTipoImportacaoVendaECF = 0
        _nmImportacaoVendaECF = String.Empty
        _icSincronizado = False
        _txConversao = 0
        _noCheckSum = 0
    End Sub
#End Region

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle used by later queries and saves; clones made afterwards take the new
    ''' handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region " MÉTODOS "

    Friend Sub _consultar()

        ' All three key parts are required: this throws when the user code is 0, the ECF product
        ' code is empty, or the import type is 0.
        If Not (Me.CdPessoaUsuaria <> 0 AndAlso Me.CdProdutoVendaECF <> String.Empty) OrElse Me.CdTipoImportacaoVendaECF = 0 Then
            Throw New Exception("Erro na consulta da ProdutoImportacaoVendaECF, não foi informado o código para pesquisa")
        End If

        Dim dao As IProdutoImportacaoVendaECFDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
        Dim reader As DbDataReader = Nothing

        Try

            ' The DAL hands back an open reader; the Finally block closes it whether or not the
            ' mapping below succeeds.
            reader = dao._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdProdutoVendaECF, Me.CdTipoImportacaoVendaECF)

            ' Only the first row is mapped; when no row comes back, every property keeps the value
            ' it had, including the key used for the search.
            If reader.Read Then

                ' Each column falls back to 0, an empty string or False when it holds DBNull, so
                ' no property ever receives DBNull.
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(reader.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If reader.Item("Cd_Produto") IsNot DBNull.Value Then
                    Me.CdProduto = CInt(reader.Item("Cd_Produto"))
                Else
                    Me.CdProduto = 0
                End If

                If reader.Item("Cd_ProdutoVendaECF") IsNot DBNull.Value Then
                    Me.CdProdutoVendaECF = CStr(reader.Item("Cd_ProdutoVendaECF"))
                Else
                    Me.CdProdutoVendaECF = String.Empty
                End If

                If reader.Item("Cd_TipoImportacaoVendaECF") IsNot DBNull.Value Then
                    Me.CdTipoImportacaoVendaECF = CInt(reader.Item("Cd_TipoImportacaoVendaECF"))
                Else
                    Me.CdTipoImportacaoVendaECF = 0
                End If

                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CBool(reader.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If

                If reader.Item("Tx_Conversao") IsNot DBNull.Value Then
                    Me.TxConversao = CDec(reader.Item("Tx_Conversao"))
                Else
                    Me.TxConversao = 0
                End If

                If reader.Item("Nm_Produto") IsNot DBNull.Value Then
                    Me.NmProduto = CStr(reader.Item("Nm_Produto"))
                Else
                    Me.NmProduto = String.Empty
                End If

                If reader.Item("Nm_ProdutoVendaECF") IsNot DBNull.Value Then
                    Me.NmProdutoVendaECF = CStr(reader.Item("Nm_ProdutoVendaECF"))
                Else
                    Me.NmProdutoVendaECF = String.Empty
                End If

                If reader.Item("Ds_UnidMedida") IsNot DBNull.Value Then
                    Me.DsUnidMedida = CStr(reader.Item("Ds_UnidMedida"))
                Else
                    Me.DsUnidMedida = String.Empty
                End If

                If reader.Item("Nm_ImportacaoVendaECF") IsNot DBNull.Value Then
                    Me.NmImportacaoVendaECF = CStr(reader.Item("Nm_ImportacaoVendaECF"))
                Else
                    Me.NmImportacaoVendaECF = String.Empty
                End If

                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(reader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Cleared after mapping because the setters above raise the flag whenever a loaded
            ' value differs from the previous one.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Incluindo always inserts and Alterando always updates; any other mode asks the DAL whether
    ''' the key already exists. On that fallback path the mode is not Alterando, so _validar skips
    ''' the checksum comparison.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (Me.NoEdicaoObjeto = TipoEdicao.Incluindo) Then
                Me._incluir()
            ElseIf (Me.NoEdicaoObjeto = TipoEdicao.Alterando) Then
                Me._alterar()
            Else
                If FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdProdutoVendaECF, Me.CdTipoImportacaoVendaECF) Then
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
    ''' Validation runs before the DAL insert, so a failed validation throws ErroValidacaoException
    ''' before anything is written.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dao As IProdutoImportacaoVendaECFDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
            Me._validar()
            dao._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation, including the checksum comparison in Alterando mode, runs before change
    ''' detection; the DAL update is issued only when _registroFoiAlterado finds a difference.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dao As IProdutoImportacaoVendaECFDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
            If Me._registroFoiAlterado Then
                dao._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the three key parts alone, with no validation or checksum comparison.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dao As IProdutoImportacaoVendaECFDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
            dao._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdProdutoVendaECF, Me.CdTipoImportacaoVendaECF)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clones this object's key, reloads the clone from the database and compares. Example:
    ''' TxConversao is 2.5 here and 1 in the stored row, so the reloaded clone differs and the
    ''' result is True. When no row is found, the clone keeps the copied values and the result is
    ''' False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoComparar As ProdutoImportacaoVendaECFBO = Me._clonarObjeto()
        objetoComparar._consultar()
        Return Not Me._objetoEIgual(objetoComparar)
    End Function

    ''' <summary>
    ''' Copies the three key parts plus CdProduto, IcSincronizado and TxConversao; names, unit of
    ''' measure and checksum are not carried over. The clone shares this object's handle.
    ''' </summary>
    Friend Function _clonarObjeto() As ProdutoImportacaoVendaECFBO

        Dim ProdutoImportacaoVendaECF As ProdutoImportacaoVendaECFBO = New ProdutoImportacaoVendaECFBO(Me.BDados)

        With (ProdutoImportacaoVendaECF)
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdProdutoVendaECF = Me.CdProdutoVendaECF
            .CdTipoImportacaoVendaECF = Me.CdTipoImportacaoVendaECF
            .IcSincronizado = Me.IcSincronizado
            .TxConversao = Me.TxConversao
        End With

        Return ProdutoImportacaoVendaECF

    End Function

    ''' <summary>
    ''' Compares the same six fields that _clonarObjeto copies and returns False at the first
    ''' difference; names, unit of measure and checksum play no part.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO) As Boolean

        With (ProdutoImportacaoVendaECFBO)

            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdProduto <> Me.CdProduto Then Return False
            If .CdProdutoVendaECF <> Me.CdProdutoVendaECF Then Return False
            If .CdTipoImportacaoVendaECF <> Me.CdTipoImportacaoVendaECF Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .TxConversao <> Me.TxConversao Then Return False

        End With
        Return True

    End Function

#End Region

#Region "   AUXILIARES  "

    ''' <summary>
    ''' Asks the DAL for an identifier using this object's handle and returns it as received.
    ''' </summary>
    Private Function _consultarIdentificadorProdutoImportacaoVendaECF(ByRef dal As IProdutoImportacaoVendaECFDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region "VALIDANDO"
    ''' <summary>
    ''' Gathers every failure into a list and throws one ErroValidacaoException at the end, so the
    ''' caller sees all failed fields at once.
    ''' </summary>
    Private Sub _validar()

        Dim dao As IProdutoImportacaoVendaECFDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim possuiErro = False

        ' Objects being synchronized bypass every check below.
        If Me.IcSincronizando Then
            Return
        ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterando Then
            ' Example: the object was loaded with checksum 5 and the stored row now holds 6, so
            ' Case Else records the outdated-record error.
            Select Case dao._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdProdutoVendaECF, Me.CdTipoImportacaoVendaECF)
                Case Me.NoCheckSum
                    'Nada a fazer, registro já pode ser atualizado
                Case Else
                    erros.Add(New ExceptionValidacaoVO("CdProdutoImportacaoVendaECF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    possuiErro = True
            End Select
        End If

        ' Key parts and the linked product are required; 0 or an empty code counts as missing.
        If Me.CdPessoaUsuaria = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            possuiErro = True
        End If


        If Me.CdTipoImportacaoVendaECF = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdTipoImportacaoVendaECF", "Obrigatório"))
            possuiErro = True
        End If


        If Me.CdProdutoVendaECF = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("CdProdutoVendaECF", "Obrigatório"))
            possuiErro = True
        End If


        If Me.CdProduto = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            possuiErro = True
        End If


        If possuiErro Then
            ' The message carries the ECF product code, and the list holds one entry per failed
            ' field.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdProdutoVendaECF), Nothing, erros)
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Maps one row keyed by user person code and product code, holding an integration code,
''' synchronized flag and checksum, with the same load, validate and save flow as the ECF link
''' class.
''' </summary>
Public Class ProdutoIntegracaoBO

#Region " ATRIBUTOS "

    Private _conexao As DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdProdutoIntegracao As Integer
    Private _icSincronizado As Boolean
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before the checksum comparison.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by data property setters on a real change and cleared after _consultar maps a row.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region " CONSTRUTOR "

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " PROPRIEDADES "

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal valor As Integer)
            If _cdPessoaUsuaria <> valor Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal valor As Integer)
            If _cdProduto <> valor Then
                _cdProduto = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProdutoIntegracao() As Integer
        Get
            Return _cdProdutoIntegracao
        End Get
        Set(ByVal valor As Integer)
            If _cdProdutoIntegracao <> valor Then
                _cdProdutoIntegracao = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal valor As Boolean)
            If _icSincronizado <> valor Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal valor As Integer)
            _noCheckSum = valor
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal valor As TipoEdicao)
            _noEdicaoObjeto = valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal valor As Boolean)
            _icSincronizando = valor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' As in the ECF link class, resets backing fields directly and leaves the changed flag, edit
    ''' mode and sync flag untouched.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _cdProdutoIntegracao = 0
        _icSincronizado = False
        _noCheckSum = 0
    End Sub
#End Region

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region " MÉTODOS "

    Friend Sub _consultar()

        ' Both key parts must be nonzero; the integration code is not part of the key.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProduto = 0 Then
            Throw New Exception("Erro na consulta da ProdutoIntegracao, não foi informado o código para pesquisa")
        End If

        Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL
        Dim reader As DbDataReader = Nothing

        Try

            ' The reader is closed in Finally; only the first row is mapped, and when no row comes
            ' back the key values stay as given.
            reader = dao._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)

            If reader.Read Then

                ' DBNull columns fall back to 0 or False.
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(reader.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If reader.Item("Cd_Produto") IsNot DBNull.Value Then
                    Me.CdProduto = CInt(reader.Item("Cd_Produto"))
                Else
                    Me.CdProduto = 0
                End If

                If reader.Item("Cd_ProdutoIntegracao") IsNot DBNull.Value Then
                    Me.CdProdutoIntegracao = CInt(reader.Item("Cd_ProdutoIntegracao"))
                Else
                    Me.CdProdutoIntegracao = 0
                End If

                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CBool(reader.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If

                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(reader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Cleared after mapping because the setters above raise it whenever a loaded value
            ' differs.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same dispatch as the ECF class; the existence check uses user code and product code.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (Me.NoEdicaoObjeto = TipoEdicao.Incluindo) Then
                Me._incluir()
            ElseIf (Me.NoEdicaoObjeto = TipoEdicao.Alterando) Then
                Me._alterar()
            Else
                If FabricaDeDados.FabricarProdutoIntegracaoDAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto) Then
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
            Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL
            Me._validar()
            ' Runs only after _validar has passed.
            dao._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()
            Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL
            ' The update is sent only when the stored row differs from this object on the compared
            ' fields.
            If Me._registroFoiAlterado Then
                dao._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL
            ' Deletes by user code and product code with no validation.
            dao._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a clone by key and reports a change when the stored integration code or synchronized
    ''' flag differs from this object's. Example: integration code 12 here and 9 stored gives True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoComparar As ProdutoIntegracaoBO = Me._clonarObjeto()
        objetoComparar._consultar()
        Return Not Me._objetoEIgual(objetoComparar)
    End Function

    ''' <summary>
    ''' Copies the four data fields but not the checksum; _consultar reloads the checksum anyway.
    ''' </summary>
    Friend Function _clonarObjeto() As ProdutoIntegracaoBO

        Dim ProdutoIntegracao As ProdutoIntegracaoBO = New ProdutoIntegracaoBO(Me.BDados)

        With (ProdutoIntegracao)
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdProdutoIntegracao = Me.CdProdutoIntegracao
            .IcSincronizado = Me.IcSincronizado
        End With

        Return ProdutoIntegracao

    End Function

    ''' <summary>
    ''' Checks the four fields that _clonarObjeto copies and stops at the first difference.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ProdutoIntegracaoBO As ProdutoIntegracaoBO) As Boolean

        With (ProdutoIntegracaoBO)

            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdProduto <> Me.CdProduto Then Return False
            If .CdProdutoIntegracao <> Me.CdProdutoIntegracao Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False

        End With
        Return True

    End Function

#End Region

#Region "   AUXILIARES  "

    ''' <summary>
    ''' Asks the DAL for an identifier using this object's handle.
    ''' </summary>
    Private Function _consultarIdentificadorProdutoIntegracao(ByRef dal As IProdutoIntegracaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region "VALIDANDO"
    ''' <summary>
    ''' Unlike the ECF class, this checks only the checksum; there are no required field checks, so
    ''' zero codes reach the DAL.
    ''' </summary>
    Private Sub _validar()

        Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim possuiErro = False

        If Me.IcSincronizando Then
            Return
        ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterando Then
            ' Example: loaded checksum 3 and stored checksum 4 do not match, so an outdated-record
            ' error keyed to CdProdutoIntegracao is added.
            Select Case dao._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)
                Case Me.NoCheckSum
                    'Nada a fazer, registro já pode ser atualizado
                Case Else
                    erros.Add(New ExceptionValidacaoVO("CdProdutoIntegracao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    possuiErro = True
            End Select
        End If

        If possuiErro Then
            ' The message carries the integration code as text, and the list holds the single
            ' checksum error.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdProdutoIntegracao.ToString()), Nothing, erros)
        End If
    End Sub
#End Region

End Class
