' Holds one tax record keyed by CdProdutoANP and CdUF, with state and federal values, and moves it
' to and from storage through the DAL from FabricaDeDados.FabricarImpostoFecombustiveisDal over
' the held BancoDeDados. The data setters raise a dirty flag only when a value changes, and
' _consultar loads the first matching row and then clears it. _salvar chooses insert or update
' from NoEdicaoObjeto or, failing that, from an existence query. An update is written only when a
' freshly loaded copy differs, and _validar checks only the stored checksum, and only in Alteracao
' mode.
Imports System.Data.Common

Public Class ImpostoFecombustiveisBO
    Private _conexao As DbConnection
    Private _cdProdutoANP As Int32
    Private _cdUF As Int32
    Private _icSincronizado As Boolean
    Private _vlEstadualSeProdutoNacional As Decimal
    Private _vlFederalSeProdutoNacional As Decimal
    ''' <summary>
    ''' Checksum read with the row; it is used only by the Alteracao check in _validar and is
    ''' neither cloned nor compared.
    ''' </summary>
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before the checksum test.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by the data setters on a real change and cleared when _consultar finishes;
    ''' Limpar leaves it alone.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Friend Sub New(ByRef BDados As BancoDeDados)

        _BDados = BDados
    End Sub

    Public Property CdProdutoANP() As Int32
        Get
            Return _cdProdutoANP
        End Get
        Set(ByVal Valor As Int32)
            ' Flags only a real change; assigning the value already held leaves _icFoiAtualizado
            ' as it was.
            If Not _cdProdutoANP = Valor Then
                _cdProdutoANP = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUF() As Int32
        Get
            Return _cdUF
        End Get
        Set(ByVal Valor As Int32)
            If Not _cdUF = Valor Then
                _cdUF = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Valor As Boolean)
            If Not _icSincronizado = Valor Then
                _icSincronizado = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlEstadualSeProdutoNacional() As Decimal
        Get
            Return _vlEstadualSeProdutoNacional
        End Get
        Set(ByVal Valor As Decimal)
            ' Decimal equality ignores scale, so replacing 1.5 with 1.50 counts as no change and
            ' does not raise the flag.
            If Not _vlEstadualSeProdutoNacional = Valor Then
                _vlEstadualSeProdutoNacional = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlFederalSeProdutoNacional() As Decimal
        Get
            Return _vlFederalSeProdutoNacional
        End Get
        Set(ByVal Valor As Decimal)
            If Not _vlFederalSeProdutoNacional = Valor Then
                _vlFederalSeProdutoNacional = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando assign without touching the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Valor As Int32)
            _noCheckSum = Valor
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Valor As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Valor As Boolean)
            _icSincronizando = Valor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the backing fields directly, so the dirty flag is not raised; NoEdicaoObjeto and
    ''' IcSincronizando are kept. Nothing gives 0, False or 0D here.
    ''' </summary>
    Public Sub Limpar()
        _cdProdutoANP = Nothing
        _cdUF = Nothing
        _icSincronizado = Nothing
        _vlEstadualSeProdutoNacional = Nothing
        _vlFederalSeProdutoNacional = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Needs both keys non-zero; since Nothing for an Int32 is 0, a CdUF of 0 throws before the
    ''' query.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdProdutoANP = Nothing OrElse Me.CdUF = Nothing Then
            Throw New Exception("Erro na consulta da ImpostoFecombustiveis, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarImpostoFecombustiveisDal
        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._consultar(BDados, CdProdutoANP, CdUF)
            ' Only the first row is read; with no row the fields stay as they were, but the dirty
            ' flag is still cleared.
            If dr.Read Then

                ' Each column passes through its setter, with DBNull becoming 0, False or 0D.
                If Not dr("Cd_ProdutoANP") Is DBNull.Value Then
                    CdProdutoANP = dr("Cd_ProdutoANP")
                Else
                    CdProdutoANP = Nothing
                End If
                If Not dr("Cd_UF") Is DBNull.Value Then
                    CdUF = dr("Cd_UF")
                Else
                    CdUF = Nothing
                End If
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If Not dr("Vl_EstadualSeProdutoNacional") Is DBNull.Value Then
                    VlEstadualSeProdutoNacional = dr("Vl_EstadualSeProdutoNacional")
                Else
                    VlEstadualSeProdutoNacional = Nothing
                End If
                If Not dr("Vl_FederalSeProdutoNacional") Is DBNull.Value Then
                    VlFederalSeProdutoNacional = dr("Vl_FederalSeProdutoNacional")
                Else
                    VlFederalSeProdutoNacional = Nothing
                End If
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure alike.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Inclusao inserts and Alteracao updates; any other mode picks by whether the DAL finds the
    ''' key pair. On that fallback path the mode is not Alteracao, so the checksum test in _validar
    ''' does not run.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim dal = FabricaDeDados.FabricarImpostoFecombustiveisDal
                If dal._existe(Me.BDados, Me.CdProdutoANP, Me.CdUF) Then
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
    ''' Validates first, so a checksum error stops the insert only when the mode is Alteracao.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal = FabricaDeDados.FabricarImpostoFecombustiveisDal
            _validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validates, then writes only when the stored row differs in one of the five compared fields.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal = FabricaDeDados.FabricarImpostoFecombustiveisDal
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()
        Try
            Dim dal = FabricaDeDados.FabricarImpostoFecombustiveisDal
            dal._excluir(BDados, Me.CdProdutoANP, Me.CdUF)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reloads a clone from storage and compares; a missing row leaves the clone equal to this
    ''' object, so no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objConsultado As ImpostoFecombustiveisBO = _clonarObjeto()
        objConsultado._consultar()
        Return Not _objetoEIgual(objConsultado)
    End Function

    ''' <summary>
    ''' Copies the keys and the three data fields; the checksum and edit mode stay at their defaults
    ''' in the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As ImpostoFecombustiveisBO
        Dim objClone = New ImpostoFecombustiveisBO(BDados)
        With objClone
            .CdProdutoANP = Me.CdProdutoANP
            .CdUF = Me.CdUF
            .IcSincronizado = Me.IcSincronizado
            .VlEstadualSeProdutoNacional = Me.VlEstadualSeProdutoNacional
            .VlFederalSeProdutoNacional = Me.VlFederalSeProdutoNacional
        End With

        Return objClone

    End Function

    ''' <summary>
    ''' Returns False at the first differing field; NoCheckSum is not part of the comparison.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ImpostoFecombustiveisBO As ImpostoFecombustiveisBO) As Boolean
        With ImpostoFecombustiveisBO
            If Not .CdProdutoANP = Me.CdProdutoANP Then
                Return False
            End If
            If Not .CdUF = Me.CdUF Then
                Return False
            End If
            If Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If
            If Not .VlEstadualSeProdutoNacional = Me.VlEstadualSeProdutoNacional Then
                Return False
            End If
            If Not .VlFederalSeProdutoNacional = Me.VlFederalSeProdutoNacional Then
                Return False
            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorImpostoFecombustiveis(ByRef dal As IImpostoFecombustiveisDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' No required-field checks are made, so zero keys pass here; _consultar is where zero keys are
    ''' rejected.
    ''' </summary>
    Private Sub _validar()

        Dim dal = FabricaDeDados.FabricarImpostoFecombustiveisDal
        Dim listaDeValidacao As New List(Of ExceptionValidacaoVO)
        Dim ehNecessarioThrow = False

        If IcSincronizando Then
            Exit Sub
        End If

        ' Concurrency check: a NoCheckSum loaded as 3 against a stored 4 adds an error filed under
        ' CdImpostoFecombustiveis.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            Dim noCheckSumAtual = dal._obterNoCheckSum(BDados, Me.CdProdutoANP, Me.CdUF)
            If Not noCheckSumAtual = Me.NoCheckSum Then
                listaDeValidacao.Add(
              New ExceptionValidacaoVO(
              "CdImpostoFecombustiveis",
              "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'")
              )
                ehNecessarioThrow = True
            End If
        End If

        ' Throws once with every collected entry; the message shows CdProdutoANP.
        If ehNecessarioThrow Then
            Throw New ErroValidacaoException(
            String.Format("Erro na validação da {0}",
            Me.CdProdutoANP.ToString),
                 Nothing, listaDeValidacao)
        End If

    End Sub


End Class
