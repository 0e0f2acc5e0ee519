' Holds one report record keyed by a user code and a report code. It loads the record from the
' database and writes it back through an IRelatorioDAL obtained from FabricaDeDados, and it tracks
' whether its properties changed since the last load. Callers set both keys and call _consultar to
' fill the other properties from the first returned row, which also clears the change flag.
' _salvar chooses insert or update from NoEdicaoObjeto, or asks the DAL whether the keys exist
' when it holds neither value. An update first reloads a clone from the database and writes only
' when the compared fields differ.
#Region "Imports"
Imports BriviLio.Valor.Comum


#End Region
Public Class RelatorioBO


    ''' <summary>
    ''' Backing fields for the public properties. Most setters store a value only when it differs
    ''' from the current one and then set _icFoiAtualizado, so assigning the same value again leaves
    ''' the flag untouched.
    ''' </summary>
    Private _cdFiltroRelatorio As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdRelatorio As Integer
    Private _dsAgrupamento As String
    Private _dsAplicacao As String
    Private _dsRelatorio As String
    Private _icAtivo As Boolean
    Private _icSincronizado As Boolean
    Private _icAlertarSobreFechamentoDiarioAtrasado As Boolean
    Private _nmArquivoRelatorio As String
    Private _DsLocalRelatorio As String
    Private _noExecutarAntesChamadaRelatorio As Integer
    Private _dsFiltroRelatorio As String
    Private _dsCamposFiltrosDesabilitar As String
    Private _icUtilizadoSistema01 As Boolean
    Private _icUtilizadoSistema05 As Boolean
    Private _icExigirSincronizacao As Boolean
    Private _dsCamposFiltrosObrigatorio As String
    Private _dsCampoFiltroNaoAtribuirParametro As String
    ''' <summary>
    ''' _noCheckSum, _noEdicaoObjeto and _icSincronizando have plain setters that never mark the
    ''' object as changed, and none of them is compared by _objetoEIgual.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the branch taken by _salvar: Inclusao inserts, Alteracao updates, and any other
    ''' value makes _salvar ask the DAL whether the record already exists.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' Indica se está baixando o relatorio da central
    ''' </summary>
    ''' <remarks></remarks>
    Private _icSincronizando As Boolean


    ''' <summary>
    ''' Connection passed to every DAL call. It is set by the constructor or by DefinirBDados and
    ''' exposed read-only through BDados.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Change flag returned by FoiAtualizado. It starts False, turns True on the first flagged
    ''' setter that changes a value, and is cleared only at the end of a successful _consultar.
    ''' Limpar writes the fields directly, so it leaves this flag as it was.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False


    ''' <summary>
    ''' Friend constructor, so instances are created inside this assembly with a connection supplied
    ''' up front.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Property CdFiltroRelatorio() As Integer
        Get
            Return _cdFiltroRelatorio
        End Get
        Set(ByVal value As Integer)
            If _cdFiltroRelatorio <> value Then
                _cdFiltroRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing a key through this setter also raises the flag. _consultar rewrites the keys from
    ''' the row, which may flag, and then clears the flag at its end.
    ''' </summary>
    Public Property CdRelatorio() As Integer
        Get
            Return _cdRelatorio
        End Get
        Set(ByVal value As Integer)
            If _cdRelatorio <> value Then
                _cdRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsAgrupamento() As String
        Get
            Return _dsAgrupamento
        End Get
        Set(ByVal value As String)
            ' Under VB string comparison, Nothing and an empty string compare equal. Assigning
            ' String.Empty to a field holding Nothing therefore neither stores the value nor sets
            ' the flag, and the same holds for every string property here.
            If _dsAgrupamento <> value Then
                _dsAgrupamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsAplicacao() As String
        Get
            Return _dsAplicacao
        End Get
        Set(ByVal value As String)
            If _dsAplicacao <> value Then
                _dsAplicacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsRelatorio() As String
        Get
            Return _dsRelatorio
        End Get
        Set(ByVal value As String)
            If _dsRelatorio <> value Then
                _dsRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAtivo() As Boolean
        Get
            Return _icAtivo
        End Get
        Set(ByVal value As Boolean)
            If _icAtivo <> value Then
                _icAtivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAlertarSobreFechamentoDiarioAtrasado As Boolean
        Get
            Return _icAlertarSobreFechamentoDiarioAtrasado
        End Get
        Set(ByVal value As Boolean)
            If _icAlertarSobreFechamentoDiarioAtrasado <> value Then
                _icAlertarSobreFechamentoDiarioAtrasado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmArquivoRelatorio() As String
        Get
            Return _nmArquivoRelatorio
        End Get
        Set(ByVal value As String)
            If _nmArquivoRelatorio <> value Then
                _nmArquivoRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsLocalRelatorio() As String
        Get
            Return _DsLocalRelatorio
        End Get
        Set(ByVal value As String)
            If _DsLocalRelatorio <> value Then
                _DsLocalRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoExecutarAntesChamadaRelatorio() As Integer
        Get
            Return _noExecutarAntesChamadaRelatorio
        End Get
        Set(ByVal value As Integer)
            If _noExecutarAntesChamadaRelatorio <> value Then
                _noExecutarAntesChamadaRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsFiltroRelatorio As String
        Get
            Return _dsFiltroRelatorio
        End Get
        Set(ByVal value As String)
            If _dsFiltroRelatorio <> value Then
                _dsFiltroRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCamposFiltrosDesabilitar As String
        Get
            Return _dsCamposFiltrosDesabilitar
        End Get
        Set(ByVal value As String)
            If _dsCamposFiltrosDesabilitar <> value Then
                _dsCamposFiltrosDesabilitar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUtilizadoSistema01 As Boolean
        Get
            Return _icUtilizadoSistema01
        End Get
        Set(ByVal value As Boolean)
            If _icUtilizadoSistema01 <> value Then
                _icUtilizadoSistema01 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcUtilizadoSistema05 As Boolean
        Get
            Return _icUtilizadoSistema05
        End Get
        Set(ByVal value As Boolean)
            If _icUtilizadoSistema05 <> value Then
                _icUtilizadoSistema05 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcExigirSincronizacao As Boolean
        Get
            Return _icExigirSincronizacao
        End Get
        Set(ByVal value As Boolean)
            If _icExigirSincronizacao <> value Then
                _icExigirSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCamposFiltrosObrigatorio As String
        Get
            Return _dsCamposFiltrosObrigatorio
        End Get
        Set(ByVal value As String)
            If _dsCamposFiltrosObrigatorio <> value Then
                _dsCamposFiltrosObrigatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCampoFiltroNaoAtribuirParametro As String
        Get
            Return _dsCampoFiltroNaoAtribuirParametro
        End Get
        Set(ByVal value As String)
            If _dsCampoFiltroNaoAtribuirParametro <> value Then
                _dsCampoFiltroNaoAtribuirParametro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the properties above, this setter stores the value unconditionally and does
            ' not set _icFoiAtualizado.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Indica se está baixando o relatorio da central
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only; DefinirBDados is the only way to swap the connection after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields to zero, False or String.Empty by writing the backing fields
    ''' directly. NoEdicaoObjeto, IcSincronizando, the connection and the change flag keep their
    ''' current values.
    ''' </summary>
    Public Sub Limpar()

        _cdFiltroRelatorio = 0
        _cdPessoaUsuaria = 0
        _cdRelatorio = 0
        _dsAgrupamento = String.Empty
        _dsAplicacao = String.Empty
        _dsRelatorio = String.Empty
        _icAtivo = False
        _icSincronizado = False
        _nmArquivoRelatorio = String.Empty
        _DsLocalRelatorio = String.Empty
        _noExecutarAntesChamadaRelatorio = 0
        _dsFiltroRelatorio = String.Empty
        _icIncluirOuExcluirRelatorioDoFavorito = False
        _icAlertarSobreFechamentoDiarioAtrasado = False
        _dsCamposFiltrosDesabilitar = String.Empty
        _icUtilizadoSistema01 = False
        _icUtilizadoSistema05 = False
        _icExigirSincronizacao = False
        _dsCamposFiltrosObrigatorio = String.Empty
        _dsCampoFiltroNaoAtribuirParametro = String.Empty
        _noCheckSum = 0



    End Sub

    ''' <summary>
    ''' True once any flagged setter has changed a value since construction or since the last
    ''' completed _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the connection used by later DAL calls. Clones made afterwards by _clonarObjeto
    ''' receive the new connection.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Both keys are required. A zero in either one, for example CdPessoaUsuaria 5 with
        ' CdRelatorio 0, raises an exception before any DAL call.
        If CdPessoaUsuaria = 0 OrElse CdRelatorio = 0 Then
            Throw New Exception("Erro na consulta da Relatorio, não foi informado o código para pesquisa")
        Else
            Dim _relatorioDAL As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL()

            Dim dr As Common.DbDataReader = Nothing
            Try

                ' Only the two keys carry this object's values; the remaining arguments are fixed
                ' as zero, empty strings, -1 and False.
                dr = _relatorioDAL._consultar(BDados, CdPessoaUsuaria, CdRelatorio, 0, "", "", "", -1, "", "", False, False)

                ' Only the first row is read. When no row comes back, the properties keep their
                ' previous values, yet the flag is still cleared below.
                If dr.Read Then

                    ' Each column is assigned through its property, which raises the flag whenever
                    ' the loaded value differs. A DBNull column becomes 0, String.Empty or False.
                    If dr.Item("Cd_FiltroRelatorio") IsNot DBNull.Value Then
                        ' CType throws if the column holds a value that cannot convert to Integer.
                        ' That exception reaches the caller after Finally closes the reader.
                        CdFiltroRelatorio = (CType(dr.Item("Cd_FiltroRelatorio"), Integer))
                    Else
                        CdFiltroRelatorio = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        CdPessoaUsuaria = (CType(dr.Item("Cd_PessoaUsuaria"), Integer))
                    Else
                        CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Cd_Relatorio") IsNot DBNull.Value Then
                        CdRelatorio = (CType(dr.Item("Cd_Relatorio"), Integer))
                    Else
                        CdRelatorio = 0
                    End If
                    If dr.Item("Ds_Agrupamento") IsNot DBNull.Value Then
                        ' The Object returned by the reader is converted to String implicitly on
                        ' assignment.
                        DsAgrupamento = dr.Item("Ds_Agrupamento")
                    Else
                        DsAgrupamento = String.Empty
                    End If
                    If dr.Item("Ds_Aplicacao") IsNot DBNull.Value Then
                        DsAplicacao = dr.Item("Ds_Aplicacao")
                    Else
                        DsAplicacao = String.Empty
                    End If
                    If dr.Item("Ds_Relatorio") IsNot DBNull.Value Then
                        DsRelatorio = dr.Item("Ds_Relatorio")
                    Else
                        DsRelatorio = String.Empty
                    End If
                    If dr.Item("Ic_Ativo") IsNot DBNull.Value Then
                        IcAtivo = (CType(dr.Item("Ic_Ativo"), Boolean))
                    Else
                        IcAtivo = False
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        IcSincronizado = (CType(dr.Item("Ic_Sincronizado"), Boolean))
                    Else
                        IcSincronizado = False
                    End If
                    If dr.Item("Ic_AlertarSobreFechamentoDiarioAtrasado") IsNot DBNull.Value Then
                        IcAlertarSobreFechamentoDiarioAtrasado = (CType(dr.Item("Ic_AlertarSobreFechamentoDiarioAtrasado"), Boolean))
                    Else
                        IcAlertarSobreFechamentoDiarioAtrasado = False
                    End If
                    If dr.Item("Nm_ArquivoRelatorio") IsNot DBNull.Value Then
                        NmArquivoRelatorio = dr.Item("Nm_ArquivoRelatorio")
                    Else
                        NmArquivoRelatorio = String.Empty
                    End If
                    If dr.Item("Ds_LocalRelatorio") IsNot DBNull.Value Then
                        DsLocalRelatorio = dr.Item("Ds_LocalRelatorio")
                    Else
                        DsLocalRelatorio = String.Empty
                    End If
                    If dr.Item("No_ExecutarAntesChamadaRelatorio") IsNot DBNull.Value Then
                        NoExecutarAntesChamadaRelatorio = (CType(dr.Item("No_ExecutarAntesChamadaRelatorio"), Integer))
                    Else
                        NoExecutarAntesChamadaRelatorio = 0
                    End If
                    If dr.Item("Ds_FiltroRelatorio") IsNot DBNull.Value Then
                        DsFiltroRelatorio = dr.Item("Ds_FiltroRelatorio")
                    Else
                        DsFiltroRelatorio = String.Empty
                    End If
                    If dr.Item("Ic_IncluirOuExcluirRelatorioDoFavorito") IsNot DBNull.Value Then
                        IcIncluirOuExcluirRelatorioDoFavorito = (CType(dr.Item("Ic_IncluirOuExcluirRelatorioDoFavorito"), Boolean))
                    Else
                        IcIncluirOuExcluirRelatorioDoFavorito = False
                    End If
                    If dr.Item("Ds_CamposFiltrosDesabilitar") IsNot DBNull.Value Then
                        DsCamposFiltrosDesabilitar = dr.Item("Ds_CamposFiltrosDesabilitar")
                    Else
                        DsCamposFiltrosDesabilitar = String.Empty
                    End If
                    If dr.Item("Ic_UtilizadoSistema01") IsNot DBNull.Value Then
                        IcUtilizadoSistema01 = (CType(dr.Item("Ic_UtilizadoSistema01"), Boolean))
                    Else
                        IcUtilizadoSistema01 = False
                    End If
                    If dr.Item("Ic_UtilizadoSistema05") IsNot DBNull.Value Then
                        IcUtilizadoSistema05 = (CType(dr.Item("Ic_UtilizadoSistema05"), Boolean))
                    Else
                        IcUtilizadoSistema05 = False
                    End If
                    If dr.Item("Ic_ExigirSincronizacao") IsNot DBNull.Value Then
                        IcExigirSincronizacao = (CType(dr.Item("Ic_ExigirSincronizacao"), Boolean))
                    Else
                        IcExigirSincronizacao = False
                    End If
                    If dr.Item("Ds_CamposFiltrosObrigatorio") IsNot DBNull.Value Then
                        DsCamposFiltrosObrigatorio = dr.Item("Ds_CamposFiltrosObrigatorio")
                    Else
                        DsCamposFiltrosObrigatorio = String.Empty
                    End If
                    If dr.Item("Ds_CampoFiltroNaoAtribuirParametro") IsNot DBNull.Value Then
                        DsCampoFiltroNaoAtribuirParametro = dr.Item("Ds_CampoFiltroNaoAtribuirParametro")
                    Else
                        DsCampoFiltroNaoAtribuirParametro = String.Empty
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        NoCheckSum = (CType(dr.Item("No_CheckSum"), Integer))
                    Else
                        NoCheckSum = 0
                    End If

                End If

                ' Clears the flag raised by the assignments above, so a freshly loaded object
                ' reports FoiAtualizado as False. This line is skipped whenever an exception
                ' occurs earlier.
                _icFoiAtualizado = False

            Catch ex As Exception
                ' Exceptions from the DAL call or from the conversions propagate to the caller.
                Throw ex
            Finally
                ' The reader is closed on success and on failure. If the DAL call itself threw, dr
                ' is still Nothing and nothing is closed.
                If dr IsNot Nothing Then
                    dr.Close()
                End If
            End Try
        End If

    End Sub

    Friend Sub _salvar()
        Try

            ' Inclusao and Alteracao are taken as given. Only other values lead to the existence
            ' check on the two keys.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim _relatorioDAL As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL()
                ' _existe decides by CdPessoaUsuaria and CdRelatorio: a match leads to an update,
                ' and no match leads to an insert.
                If _relatorioDAL._existe(BDados, CdPessoaUsuaria, CdRelatorio) Then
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

            Dim _relatorioDAL As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL()
            ' A zero report code means no code has been assigned yet. The DAL supplies one, and it
            ' is stored before validation and insert so the DAL insert receives this object with
            ' its key filled. A non-zero code, such as 12, is kept as is.
            If CdRelatorio = 0 Then
                CdRelatorio = _consultarIdentificadorRelatorio(_relatorioDAL)
            End If
            _validar()
            _relatorioDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the code that was used, whether it was given by the caller or newly obtained.
        Return CdRelatorio
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs before the change check, so it applies even when nothing is written.
            _validar()
            Dim _relatorioDAL As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL()

            ' Compares this object against a fresh read of the stored row. When no compared field
            ' differs, the update is skipped and the function exits returning Nothing instead of
            ' CdRelatorio.
            If _registroFoiAlterado() Then
                _relatorioDAL._alterar(BDados, Me)
            Else
                Exit Function
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return CdRelatorio
    End Function

    Friend Sub _excluir()
        Try

            Dim _relatorioDAL As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL()
            ' Deletes by the two keys only; the other properties are not consulted.
            _relatorioDAL._excluir(BDados, CdPessoaUsuaria, CdRelatorio)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a clone holding the compared fields and lets the clone reload itself from the
    ''' database with the same keys. A change is reported when the stored values differ from this
    ''' object's values. If no row matches, the clone keeps the copied values, compares equal and
    ''' the result is False. Zero keys make _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' Reloading the clone rather than this object keeps this object's pending values from
        ' being overwritten by the stored ones.
        Dim _relatorioBOAtual As RelatorioBO = _clonarObjeto()

        _relatorioBOAtual._consultar()

        Return Not _objetoEIgual(_relatorioBOAtual)

    End Function

    ''' <summary>
    ''' Copies the keys and the fields that _objetoEIgual compares. DsFiltroRelatorio,
    ''' IcUtilizadoSistema01 and IcUtilizadoSistema05 (read from the joined tables, not columns of
    ''' Relatorio), IcIncluirOuExcluirRelatorioDoFavorito, NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando are not copied. The clone's edit flag ends up True.
    ''' </summary>
    Friend Function _clonarObjeto() As RelatorioBO

        ' The clone shares this object's connection, so its reload reads from the same database.
        Dim relatorio As New RelatorioBO(BDados)

        With relatorio

            .CdFiltroRelatorio = CdFiltroRelatorio
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdRelatorio = CdRelatorio
            .DsAgrupamento = DsAgrupamento
            .DsAplicacao = DsAplicacao
            .DsRelatorio = DsRelatorio
            .IcAtivo = IcAtivo
            .IcSincronizado = IcSincronizado
            .NmArquivoRelatorio = NmArquivoRelatorio
            .NoExecutarAntesChamadaRelatorio = NoExecutarAntesChamadaRelatorio
            .IcAlertarSobreFechamentoDiarioAtrasado = IcAlertarSobreFechamentoDiarioAtrasado
            .DsCamposFiltrosDesabilitar = DsCamposFiltrosDesabilitar
            .DsCamposFiltrosObrigatorio = DsCamposFiltrosObrigatorio
            .DsCampoFiltroNaoAtribuirParametro = DsCampoFiltroNaoAtribuirParametro
            .IcExigirSincronizacao = IcExigirSincronizacao

        End With

        Return relatorio

    End Function

    ''' <summary>
    ''' Returns True when every listed field matches. A change made only to a field missing from
    ''' this list, such as DsFiltroRelatorio or IcIncluirOuExcluirRelatorioDoFavorito, counts as
    ''' equal; those are not columns of Relatorio, which _alterar would not write anyway.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RelatorioBO As RelatorioBO) As Boolean
        ' The parameter shares the class name. Inside the With block, the leading dot refers to
        ' the parameter, while bare names read this instance.
        With RelatorioBO

            If .CdFiltroRelatorio <> CdFiltroRelatorio Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdRelatorio <> CdRelatorio Then Return False
            ' String fields use VB comparison, so Nothing and String.Empty count as equal here. A
            ' DBNull column loaded as String.Empty therefore matches a field still holding
            ' Nothing.
            If .DsAgrupamento <> DsAgrupamento Then Return False
            If .DsAplicacao <> DsAplicacao Then Return False
            If .DsRelatorio <> DsRelatorio Then Return False
            If .IcAtivo <> IcAtivo Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmArquivoRelatorio <> NmArquivoRelatorio Then Return False
            If .NoExecutarAntesChamadaRelatorio <> NoExecutarAntesChamadaRelatorio Then Return False
            If .IcAlertarSobreFechamentoDiarioAtrasado <> IcAlertarSobreFechamentoDiarioAtrasado Then Return False
            If .DsCamposFiltrosDesabilitar <> DsCamposFiltrosDesabilitar Then Return False
            If .DsCamposFiltrosObrigatorio <> DsCamposFiltrosObrigatorio Then Return False
            If .DsCampoFiltroNaoAtribuirParametro <> DsCampoFiltroNaoAtribuirParametro Then Return False
            If .IcExigirSincronizacao <> IcExigirSincronizacao Then Return False

        End With

        ' Reached only when every listed field matched; the first mismatch returns False without
        ' checking the rest.
        Return True

    End Function

    ''' <summary>
    ''' Asks the DAL for a report code using the current connection. It is called only from
    ''' _incluir, when CdRelatorio is zero.
    ''' </summary>
    Private Function _consultarIdentificadorRelatorio(ByRef dal As IRelatorioDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Declared after the methods, but Limpar and _consultar reset and load it like the other
    ''' fields.
    ''' </summary>
    Private _icIncluirOuExcluirRelatorioDoFavorito As Boolean
    Public Property IcIncluirOuExcluirRelatorioDoFavorito As Boolean
        Get
            Return _icIncluirOuExcluirRelatorioDoFavorito
        End Get
        Set(ByVal value As Boolean)
            ' Follows the same compare-then-flag pattern as the other setters, so changing it
            ' affects FoiAtualizado.
            If _icIncluirOuExcluirRelatorioDoFavorito <> value Then
                _icIncluirOuExcluirRelatorioDoFavorito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Called by _incluir and _alterar before any DAL write.
    ''' </summary>
    Private Sub _validar()
        Dim _relatorioDAL As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL()
        Dim _lstExceptionsVO As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False

        ' Durante a sincronização não realizar nenhuma validação
        If IcSincronizando Then
            Exit Sub
        End If

        ' On error, raises ErroValidacaoException with the report code in its message and the
        ' collected ExceptionValidacaoVO list attached.
        If _icErro Then
            Throw New Valor.ErroValidacaoException(String.Format("Erro na validação da {0}", CdRelatorio.ToString), Nothing, _lstExceptionsVO)
        End If
    End Sub

End Class
