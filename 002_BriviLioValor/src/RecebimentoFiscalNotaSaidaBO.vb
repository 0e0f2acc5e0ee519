''' <summary>
''' Business object for one stored row identified by four values: CdPessoaUsuaria, CdTipoNF, NoNota
''' and NoRecebimentoFiscal. _consultar fills the properties from a DAL supplied by FabricaDeDados
''' and then clears the changed flag. _salvar picks insert or update from NoEdicaoObjeto, or asks
''' the DAL whether the key exists when neither mode is set. Updates are guarded in two ways:
''' _validar compares the stored checksum with the one loaded earlier, and _registroFoiAlterado
''' rereads the row and skips the DAL update when nothing compared has changed. Every database call
''' goes through the BancoDeDados held in _BDados, so it must be set before any internal method
''' runs.
''' </summary>
Public Class RecebimentoFiscalNotaSaidaBO

    Private _conexao As System.Data.Common.DbConnection
    ''' <summary>
    ''' Set to True by the setters of the six data properties when a value really changes. It is
    ''' cleared only at the end of _consultar, and Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Stores the given BancoDeDados as the handle that every later DAL call receives.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

#Region "Atributos do Banco de Dados"

#Region "Cd_PessoaUsuaria"
    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' A flag is raised only on a real change, so assigning the current value again leaves
            ' FoiAtualizado as it was.
            If Not (Me._cdPessoaUsuaria = value) Then
                Me._cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "Cd_TipoNF"
    Private _cdTipoNF As System.Byte
    Public Property CdTipoNF() As System.Byte
        Get
            Return Me._cdTipoNF
        End Get
        Set(ByVal value As System.Byte)
            If Not (Me._cdTipoNF = value) Then
                Me._cdTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "Ic_Sincronizado"
    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not (Me._icSincronizado = value) Then
                Me._icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "No_BDFezAtualizacao"
    Private _noBDFezAtualizacao As System.Int32
    Public Property NoBDFezAtualizacao() As System.Int32
        Get
            Return Me._noBDFezAtualizacao
        End Get
        Set(ByVal value As System.Int32)
            If Not (Me._noBDFezAtualizacao = value) Then
                Me._noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "No_Nota"
    Private _noNota As System.Int32
    Public Property NoNota() As System.Int32
        Get
            Return Me._noNota
        End Get
        Set(ByVal value As System.Int32)
            If Not (Me._noNota = value) Then
                Me._noNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "No_RecebimentoFiscal"
    Private _noRecebimentoFiscal As System.Int32
    Public Property NoRecebimentoFiscal() As System.Int32
        Get
            Return Me._noRecebimentoFiscal
        End Get
        Set(ByVal value As System.Int32)
            If Not (Me._noRecebimentoFiscal = value) Then
                Me._noRecebimentoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "No_CheckSum"
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Holds the checksum read by _consultar. Its setter does not raise the changed flag, because
    ''' the value only serves _validar's comparison with the stored checksum.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
            Me._noCheckSum = value
        End Set
    End Property
#End Region

#Region "No_EdicaoObjeto"
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' Chooses the path in _salvar, and only the Alteracao value makes _validar check the checksum.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property
#End Region

#Region "NO_sincronizando"
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' While True, _validar returns at once, so no checksum check is done during synchronizing
    ''' saves.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
#End Region

#Region "BDados"

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#End Region

#Region "Métodos Públicos"

#Region "Limpar"

    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the changed flag keeps its
    ''' value. NoBDFezAtualizacao gets -1, the same value _consultar uses for a null column, while
    ''' NoEdicaoObjeto, IcSincronizando and BDados are left unchanged.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = Nothing
        _cdTipoNF = Nothing
        _icSincronizado = Nothing
        _noBDFezAtualizacao = -1
        _noNota = Nothing
        _noRecebimentoFiscal = Nothing
        _noCheckSum = Nothing

    End Sub

#End Region

#Region "FoiAtualizado"

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
#End Region

#Region "DefinirBDados"

    ''' <summary>
    ''' Replaces the database handle used by every later consult, save and delete on this instance.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#End Region

#Region "Métodos Internos"

#Region "Banco de Dados"

#Region "Consultar"

    Friend Sub _consultar()

        ' In VB, comparing a numeric value with Nothing compares it with 0. So a key part equal to
        ' zero, for example CdTipoNF = 0, raises this error even if such a row could exist.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.CdTipoNF = Nothing OrElse Me.NoNota = Nothing OrElse Me.NoRecebimentoFiscal = Nothing Then
            Throw New Exception("Erro na consulta da RecebimentoFiscalNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim daoRecebimentoFiscalNotaSaida As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL()

        Dim readerRecebimentoFiscalNotaSaida As System.Data.Common.DbDataReader = Nothing

        Try

            readerRecebimentoFiscalNotaSaida = daoRecebimentoFiscalNotaSaida._consultar(BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota, Me.NoRecebimentoFiscal)

            ' Only the first row is read. If there is none, every property keeps its current value
            ' and the flag is still cleared below.
            If readerRecebimentoFiscalNotaSaida.Read Then

                If Not (readerRecebimentoFiscalNotaSaida.Item("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
                    ' These assignments go through the setters, which raise the changed flag,
                    ' hence the reset after the block.
                    Me.CdPessoaUsuaria = readerRecebimentoFiscalNotaSaida.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not (readerRecebimentoFiscalNotaSaida.Item("Cd_TipoNF") Is System.DBNull.Value) Then
                    Me.CdTipoNF = readerRecebimentoFiscalNotaSaida.Item("Cd_TipoNF")
                Else
                    Me.CdTipoNF = Nothing
                End If

                If Not (readerRecebimentoFiscalNotaSaida.Item("Ic_Sincronizado") Is System.DBNull.Value) Then
                    Me.IcSincronizado = readerRecebimentoFiscalNotaSaida.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not (readerRecebimentoFiscalNotaSaida.Item("No_BDFezAtualizacao") Is System.DBNull.Value) Then
                    Me.NoBDFezAtualizacao = readerRecebimentoFiscalNotaSaida.Item("No_BDFezAtualizacao")
                Else
                    ' A null value maps to -1, matching the cleared state set by Limpar.
                    Me.NoBDFezAtualizacao = -1
                End If

                If Not (readerRecebimentoFiscalNotaSaida.Item("No_Nota") Is System.DBNull.Value) Then
                    Me.NoNota = readerRecebimentoFiscalNotaSaida.Item("No_Nota")
                Else
                    Me.NoNota = Nothing
                End If

                If Not (readerRecebimentoFiscalNotaSaida.Item("No_RecebimentoFiscal") Is System.DBNull.Value) Then
                    Me.NoRecebimentoFiscal = readerRecebimentoFiscalNotaSaida.Item("No_RecebimentoFiscal")
                Else
                    Me.NoRecebimentoFiscal = Nothing
                End If

                If Not (readerRecebimentoFiscalNotaSaida.Item("No_CheckSum") Is System.DBNull.Value) Then
                    Me.NoCheckSum = readerRecebimentoFiscalNotaSaida.Item("No_CheckSum")
                Else
                    ' A null checksum becomes 0, and an Alteracao save later compares that 0 with
                    ' the stored checksum.
                    Me.NoCheckSum = 0
                End If

            End If

            ' After a load the object counts as unchanged relative to the database, whether or not
            ' a row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on both success and failure, so the DAL connection is not left
            ' with an open reader.
            If readerRecebimentoFiscalNotaSaida IsNot Nothing Then
                readerRecebimentoFiscalNotaSaida.Close()
            End If
        End Try

    End Sub
#End Region

#Region "Salvar"

    Friend Sub _salvar()
        Try

            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Inclusao Then

                Me._incluir()

            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alteracao Then

                Me._alterar()

            Else

                Dim daoRecebimentoFiscalNotaSaida As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL()

                ' With no explicit edit mode, the key's existence decides between update and
                ' insert. Because that mode is neither Inclusao nor Alteracao, _validar skips its
                ' checksum check on this path.
                If daoRecebimentoFiscalNotaSaida._existe(BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota, Me.NoRecebimentoFiscal) Then

                    Me._alterar()

                Else

                    Me._incluir()

                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Incluir"

    Friend Function _incluir() As Integer

        Try

            Dim daoRecebimentoFiscalNotaSaida As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL()

            ' Validation runs before the DAL insert. In Inclusao mode it raises nothing, because
            ' the checksum check applies only to Alteracao.
            Me._validar()

            daoRecebimentoFiscalNotaSaida._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Alterar"
    Friend Function _alterar()

        Try

            ' The checksum check comes first, so a stale record fails even if none of its compared
            ' fields differ.
            Me._validar()

            Dim daoRecebimentoFiscalNotaSaida As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL()

            ' The DAL update runs only when the stored row differs in a field that _objetoEIgual
            ' compares, so a change to NoBDFezAtualizacao alone writes nothing.
            If Me._registroFoiAlterado Then
                daoRecebimentoFiscalNotaSaida._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Excluir"

    Friend Sub _excluir()

        Try

            Dim daoRecebimentoFiscalNotaSaida As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL()

            ' Deletes by the same four-part key used by _consultar and _existe.
            daoRecebimentoFiscalNotaSaida._excluir(BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota, Me.NoRecebimentoFiscal)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#End Region

    ''' <summary>
    ''' The clone carries the current key values, so its _consultar reads this record's stored row.
    ''' If no row is found, the clone keeps this object's values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim RecebimentoFiscalNotaSaidaAntes As RecebimentoFiscalNotaSaidaBO = Me._clonarObjeto()

        RecebimentoFiscalNotaSaidaAntes._consultar()

        Return Not Me._objetoEIgual(RecebimentoFiscalNotaSaidaAntes)

    End Function

    ''' <summary>
    ''' Copies the six data properties and shares BDados, while NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando keep their defaults. Each assignment raises the clone's changed flag until
    ''' its _consultar clears it.
    ''' </summary>
    Friend Function _clonarObjeto() As RecebimentoFiscalNotaSaidaBO

        Dim ClonagemRecebimentoFiscalNotaSaidaBO As New RecebimentoFiscalNotaSaidaBO(BDados)

        With ClonagemRecebimentoFiscalNotaSaidaBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoNF = Me.CdTipoNF
            .IcSincronizado = Me.IcSincronizado
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoNota = Me.NoNota
            .NoRecebimentoFiscal = Me.NoRecebimentoFiscal
        End With

        Return ClonagemRecebimentoFiscalNotaSaidaBO

    End Function

    ''' <summary>
    ''' Compares the four key parts and IcSincronizado, and returns False at the first difference.
    ''' NoBDFezAtualizacao and NoCheckSum are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO) As Boolean

        With RecebimentoFiscalNotaSaidaBO

            If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then
                Return False
            ElseIf Not (.CdTipoNF = Me.CdTipoNF) Then
                Return False
            ElseIf Not (.IcSincronizado = Me.IcSincronizado) Then
                Return False
            ElseIf Not (.NoNota = Me.NoNota) Then
                Return False
            ElseIf Not (.NoRecebimentoFiscal = Me.NoRecebimentoFiscal) Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

#Region "Validar"

    Private Function _consultarIdentificadorRecebimentoFiscalNotaSaida(ByRef dal As IRecebimentoFiscalNotaSaidaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()

        Dim daoRecebimentoFiscalNotaSaida As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL()
        Dim erros As New List(Of ExceptionValidacaoVO)
        ' Initialising a Boolean to Nothing gives False.
        Dim icHouveErro As Boolean = Nothing
        Dim noCheckSumAtual As Integer

        If IcSincronizando = True Then Exit Sub

        If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
            ' This is an optimistic concurrency check. For example, if the checksum loaded was 7
            ' and another save has since left 8 stored, the values differ, an error is recorded
            ' and the update is refused.
            noCheckSumAtual = daoRecebimentoFiscalNotaSaida._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota, Me.NoRecebimentoFiscal)
            If Not (noCheckSumAtual = Me.NoCheckSum) Then
                erros.Add(New ExceptionValidacaoVO("CdRecebimentoFiscalNotaSaida", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icHouveErro = True
            End If
        End If

        If icHouveErro Then
            ' The error list holds at most the single checksum entry, and the message identifies
            ' the record only by CdPessoaUsuaria.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, erros)
        End If

    End Sub


#End Region

#End Region

End Class
