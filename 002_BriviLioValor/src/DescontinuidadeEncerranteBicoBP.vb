''' <summary>
''' Business layer for bico encerrante discontinuity records: it reads them through a DAL from
''' FabricaDeDados, turns each reader row into a DescontinuidadeEncerranteBicoBO, and has each BO
''' save, change or delete itself against the shared BancoDeDados. Public methods open the
''' connection, run _acessoPermitido and close the connection in Finally, while the Friend
''' _consultar and _obter leave the connection to a caller that already opened it. List saves and
''' deletes close the connection used for the permission check, then open it again inside a new
''' TransactionScope so all the work runs in that transaction. IncluirDescontinuidadeEncerranteBico
''' runs several steps inside one transaction: bico sequence, insert, abastecimento correction,
''' optional lacre swap and bico update, with values passed between steps through the CdBomba and
''' sequence fields.
''' </summary>
Public Class DescontinuidadeEncerranteBicoBP

    ''' <summary>
    ''' Database handle chosen by the module constructor or handed in by the Friend constructor;
    ''' every BO and DAL call made by this class gets this same instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check, so it must be set before
    ''' any public method runs.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


#Region " Construtor "
    ''' <summary>
    ''' Creating the object without a module always throws, so every instance has gone through one
    ''' of the constructors below.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DescontinuidadeEncerranteBicoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed ModuloSistema gets a BancoDeDados built for that same module; a value not listed
    ''' in the Select leaves _BDados as Nothing, and the first method that uses BDados then throws.
    ''' Both arguments are ByRef but neither is reassigned, so the caller's variables are not
    ''' changed.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Abastecimento
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Abastecimento)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contabilidade)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frota
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frota)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GerenciarCadastrosBasicos
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GerenciarCadastrosBasicos)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Seguranca
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Seguranca)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Sincronizador
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Sincronizador)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Medicao
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Medicao)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ConfiguracaoSistema
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ConfiguracaoSistema)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe)
            End Select

        ' Stored for every module, including one not matched above.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one, so this object works on the same
    ''' connection as the caller; that is what the Friend _consultar and _obter rely on.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Eventos"
    Public Event AndamentoDescontinuidadeEncerranteBico(ByVal DsAndamento As String)
#End Region

    ''' <summary>
    ''' Both filters go to the DAL unchanged; the default of 0 is passed through as 0, and how the
    ''' DAL treats it decides which rows come back. No rows gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdDescontinuidadeEncerranteBico As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As Generic.List(Of DescontinuidadeEncerranteBicoBO)

        Dim oDescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO
        Dim ListaDescontinuidadeEncerranteBicoBO As New Generic.List(Of DescontinuidadeEncerranteBicoBO)
        Try


            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the UsuarioBO through BDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes back from the DAL open on the connection of BDados, so it has to be
            ' read before the Finally closes that connection.
            dr = oDescontinuidadeEncerranteBicoDAL._consultar(Me.BDados, CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)

            Do While dr.Read
                ' Each BO is built with this class's BDados, so later _salvar or _excluir calls on
                ' it go to the same database unless DefinirBDados rebinds it.
                DescontinuidadeEncerranteBicoBO = New DescontinuidadeEncerranteBicoBO(Me.BDados)

                With DescontinuidadeEncerranteBicoBO

                    ' Each column is tested for DBNull before assignment because putting DBNull
                    ' into a typed property would fail; codes, counts and checksums become 0 and
                    ' text becomes String.Empty.
                    If Not dr("Cd_Bico") Is DBNull.Value Then .CdBico = dr("Cd_Bico") Else .CdBico = 0
                    If Not dr("Cd_CnpjEmpresaFezManutencaoBomba") Is DBNull.Value Then .CdCnpjEmpresaFezManutencaoBomba = dr("Cd_CnpjEmpresaFezManutencaoBomba") Else .CdCnpjEmpresaFezManutencaoBomba = String.Empty
                    If Not dr("Cd_CpfTecnicoFezManutencaoBomba") Is DBNull.Value Then .CdCpfTecnicoFezManutencaoBomba = dr("Cd_CpfTecnicoFezManutencaoBomba") Else .CdCpfTecnicoFezManutencaoBomba = String.Empty
                    If Not dr("Cd_DescontinuidadeEncerranteBico") Is DBNull.Value Then .CdDescontinuidadeEncerranteBico = dr("Cd_DescontinuidadeEncerranteBico") Else .CdDescontinuidadeEncerranteBico = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Ds_Justificativa") Is DBNull.Value Then .DsJustificativa = dr("Ds_Justificativa") Else .DsJustificativa = String.Empty
                    If Not dr("Ds_LacreBombaAplicado") Is DBNull.Value Then .DsLacreBombaAplicado = dr("Ds_LacreBombaAplicado") Else .DsLacreBombaAplicado = String.Empty
                    If Not dr("Ds_LacreBombaRemovido") Is DBNull.Value Then .DsLacreBombaRemovido = dr("Ds_LacreBombaRemovido") Else .DsLacreBombaRemovido = String.Empty
                    If Not dr("Ds_MedidaAdotadaParaCorrecao") Is DBNull.Value Then .DsMedidaAdotadaParaCorrecao = dr("Ds_MedidaAdotadaParaCorrecao") Else .DsMedidaAdotadaParaCorrecao = String.Empty
                    If Not dr("Ds_Motivo") Is DBNull.Value Then .DsMotivo = dr("Ds_Motivo") Else .DsMotivo = String.Empty
                    ' CDate(Nothing) is the Date default, DateTime.MinValue, so a NULL date can be
                    ' detected by comparing with that value.
                    If Not dr("Dt_DescontinuidadeEncerranteBico") Is DBNull.Value Then .DtDescontinuidadeEncerranteBico = dr("Dt_DescontinuidadeEncerranteBico") Else .DtDescontinuidadeEncerranteBico = CDate(Nothing)
                    ' NULL flags are read as False, so a missing value looks the same as an
                    ' explicit No.
                    If Not dr("Ic_HouveSubstituicaoDaCPU") Is DBNull.Value Then .IcHouveSubstituicaoDaCPU = dr("Ic_HouveSubstituicaoDaCPU") Else .IcHouveSubstituicaoDaCPU = False
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("Nm_EmpresaFezManutencaoBomba") Is DBNull.Value Then .NmEmpresaFezManutencaoBomba = dr("Nm_EmpresaFezManutencaoBomba") Else .NmEmpresaFezManutencaoBomba = String.Empty
                    If Not dr("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    ' Assigning Nothing gives the default value of the property's type, which for
                    ' a numeric encerrante is zero.
                    If Not dr("No_EncerranteAntesDescontinuidade") Is DBNull.Value Then .NoEncerranteAntesDescontinuidade = dr("No_EncerranteAntesDescontinuidade") Else .NoEncerranteAntesDescontinuidade = Nothing
                    If Not dr("No_EncerranteAposDescontinuidade") Is DBNull.Value Then .NoEncerranteAposDescontinuidade = dr("No_EncerranteAposDescontinuidade") Else .NoEncerranteAposDescontinuidade = Nothing
                    If Not dr("No_SequenciaDeEncerranteAnterior") Is DBNull.Value Then .NoSequenciaDeEncerranteAnterior = dr("No_SequenciaDeEncerranteAnterior") Else .NoSequenciaDeEncerranteAnterior = 0
                    If Not dr("No_SequenciaDeEncerrantePosterior") Is DBNull.Value Then .NoSequenciaDeEncerrantePosterior = dr("No_SequenciaDeEncerrantePosterior") Else .NoSequenciaDeEncerrantePosterior = 0
                    If Not dr("Qt_VariacaoEncerrante") Is DBNull.Value Then .QtVariacaoEncerrante = dr("Qt_VariacaoEncerrante") Else .QtVariacaoEncerrante = 0
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0



                End With

                ' Rows are added in the order the DAL reader returns them; no sorting or duplicate
                ' check is done here.
                ListaDescontinuidadeEncerranteBicoBO.Add(DescontinuidadeEncerranteBicoBO)
            Loop

        Catch ex As Exception
            ' Rethrows the caught exception, so the Finally block still runs before the caller
            ' sees the error.
            Throw ex
        Finally
            ' The connection is closed first and the reader is closed after it; the Nothing test
            ' covers failures that happen before the DAL returns a reader.
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try

        Return ListaDescontinuidadeEncerranteBicoBO

    End Function

    ''' <summary>
    ''' Finds one record by its code or by user; passing 0 for both is refused before any database
    ''' work. Only the first row the DAL returns is used, and Nothing is returned when there is
    ''' none.
    ''' </summary>
    Public Function Obter(ByRef CdDescontinuidadeEncerranteBico As Int32, ByRef CdPessoaUsuaria As Int32) As DescontinuidadeEncerranteBicoBO

        ' Uses the non-short-circuit And; both operands are plain comparisons, so the result is
        ' the same as AndAlso. For example, (0, 5) passes this check and (0, 0) throws.
        If CdDescontinuidadeEncerranteBico = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DescontinuidadeEncerranteBico, não foi informado o código para pesquisa")
        End If

        Dim odDescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
        Dim drDescontinuidadeEncerranteBico As Common.DbDataReader
        Dim DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drDescontinuidadeEncerranteBico = odDescontinuidadeEncerranteBicoDAL._obter(Me.BDados, CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)

            ' Read is called once, so any extra rows are ignored; with no rows the BO stays
            ' Nothing and is returned as Nothing.
            If drDescontinuidadeEncerranteBico.Read Then
                DescontinuidadeEncerranteBicoBO = New DescontinuidadeEncerranteBicoBO(Me.BDados)


                With DescontinuidadeEncerranteBicoBO

                    ' Same DBNull-to-default mapping as Consultar; a column added there has to be
                    ' added here as well.
                    If Not drDescontinuidadeEncerranteBico("Cd_Bico") Is DBNull.Value Then .CdBico = drDescontinuidadeEncerranteBico("Cd_Bico") Else .CdBico = 0
                    If Not drDescontinuidadeEncerranteBico("Cd_CnpjEmpresaFezManutencaoBomba") Is DBNull.Value Then .CdCnpjEmpresaFezManutencaoBomba = drDescontinuidadeEncerranteBico("Cd_CnpjEmpresaFezManutencaoBomba") Else .CdCnpjEmpresaFezManutencaoBomba = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Cd_CpfTecnicoFezManutencaoBomba") Is DBNull.Value Then .CdCpfTecnicoFezManutencaoBomba = drDescontinuidadeEncerranteBico("Cd_CpfTecnicoFezManutencaoBomba") Else .CdCpfTecnicoFezManutencaoBomba = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Cd_DescontinuidadeEncerranteBico") Is DBNull.Value Then .CdDescontinuidadeEncerranteBico = drDescontinuidadeEncerranteBico("Cd_DescontinuidadeEncerranteBico") Else .CdDescontinuidadeEncerranteBico = 0
                    If Not drDescontinuidadeEncerranteBico("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drDescontinuidadeEncerranteBico("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not drDescontinuidadeEncerranteBico("Ds_Justificativa") Is DBNull.Value Then .DsJustificativa = drDescontinuidadeEncerranteBico("Ds_Justificativa") Else .DsJustificativa = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Ds_LacreBombaAplicado") Is DBNull.Value Then .DsLacreBombaAplicado = drDescontinuidadeEncerranteBico("Ds_LacreBombaAplicado") Else .DsLacreBombaAplicado = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Ds_LacreBombaRemovido") Is DBNull.Value Then .DsLacreBombaRemovido = drDescontinuidadeEncerranteBico("Ds_LacreBombaRemovido") Else .DsLacreBombaRemovido = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Ds_MedidaAdotadaParaCorrecao") Is DBNull.Value Then .DsMedidaAdotadaParaCorrecao = drDescontinuidadeEncerranteBico("Ds_MedidaAdotadaParaCorrecao") Else .DsMedidaAdotadaParaCorrecao = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Ds_Motivo") Is DBNull.Value Then .DsMotivo = drDescontinuidadeEncerranteBico("Ds_Motivo") Else .DsMotivo = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Dt_DescontinuidadeEncerranteBico") Is DBNull.Value Then .DtDescontinuidadeEncerranteBico = drDescontinuidadeEncerranteBico("Dt_DescontinuidadeEncerranteBico") Else .DtDescontinuidadeEncerranteBico = CDate(Nothing)
                    If Not drDescontinuidadeEncerranteBico("Ic_HouveSubstituicaoDaCPU") Is DBNull.Value Then .IcHouveSubstituicaoDaCPU = drDescontinuidadeEncerranteBico("Ic_HouveSubstituicaoDaCPU") Else .IcHouveSubstituicaoDaCPU = False
                    If Not drDescontinuidadeEncerranteBico("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drDescontinuidadeEncerranteBico("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drDescontinuidadeEncerranteBico("Nm_EmpresaFezManutencaoBomba") Is DBNull.Value Then .NmEmpresaFezManutencaoBomba = drDescontinuidadeEncerranteBico("Nm_EmpresaFezManutencaoBomba") Else .NmEmpresaFezManutencaoBomba = String.Empty
                    If Not drDescontinuidadeEncerranteBico("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drDescontinuidadeEncerranteBico("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drDescontinuidadeEncerranteBico("No_EncerranteAntesDescontinuidade") Is DBNull.Value Then .NoEncerranteAntesDescontinuidade = drDescontinuidadeEncerranteBico("No_EncerranteAntesDescontinuidade") Else .NoEncerranteAntesDescontinuidade = Nothing
                    If Not drDescontinuidadeEncerranteBico("No_EncerranteAposDescontinuidade") Is DBNull.Value Then .NoEncerranteAposDescontinuidade = drDescontinuidadeEncerranteBico("No_EncerranteAposDescontinuidade") Else .NoEncerranteAposDescontinuidade = Nothing
                    If Not drDescontinuidadeEncerranteBico("No_SequenciaDeEncerranteAnterior") Is DBNull.Value Then .NoSequenciaDeEncerranteAnterior = drDescontinuidadeEncerranteBico("No_SequenciaDeEncerranteAnterior") Else .NoSequenciaDeEncerranteAnterior = 0
                    If Not drDescontinuidadeEncerranteBico("No_SequenciaDeEncerrantePosterior") Is DBNull.Value Then .NoSequenciaDeEncerrantePosterior = drDescontinuidadeEncerranteBico("No_SequenciaDeEncerrantePosterior") Else .NoSequenciaDeEncerrantePosterior = 0
                    If Not drDescontinuidadeEncerranteBico("Qt_VariacaoEncerrante") Is DBNull.Value Then .QtVariacaoEncerrante = drDescontinuidadeEncerranteBico("Qt_VariacaoEncerrante") Else .QtVariacaoEncerrante = 0
                    If Not drDescontinuidadeEncerranteBico("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drDescontinuidadeEncerranteBico("No_CheckSum") Else .NoCheckSum = 0

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            ' The Nothing test covers the case where the permission check or the DAL call throws
            ' before a reader is assigned.
            If Not drDescontinuidadeEncerranteBico Is Nothing Then drDescontinuidadeEncerranteBico.Close()
        End Try

        Return DescontinuidadeEncerranteBicoBO

    End Function

    ''' <summary>
    ''' Same as Consultar but does not open or close the connection, so the caller must already have
    ''' BDados open, for example after using the Friend constructor. The permission check still runs
    ''' and needs that open connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdDescontinuidadeEncerranteBico As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As Generic.List(Of DescontinuidadeEncerranteBicoBO)

        Dim oDescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO
        Dim ListaDescontinuidadeEncerranteBicoBO As New Generic.List(Of DescontinuidadeEncerranteBicoBO)
        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on whatever connection and ambient transaction the caller has open.
            dr = oDescontinuidadeEncerranteBicoDAL._consultar(Me.BDados, CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)

            Do While dr.Read
                DescontinuidadeEncerranteBicoBO = New DescontinuidadeEncerranteBicoBO(Me.BDados)

                With DescontinuidadeEncerranteBicoBO

                    ' Column mapping copied from Consultar; keep the two in step.
                    If Not dr("Cd_Bico") Is DBNull.Value Then .CdBico = dr("Cd_Bico") Else .CdBico = 0
                    If Not dr("Cd_CnpjEmpresaFezManutencaoBomba") Is DBNull.Value Then .CdCnpjEmpresaFezManutencaoBomba = dr("Cd_CnpjEmpresaFezManutencaoBomba") Else .CdCnpjEmpresaFezManutencaoBomba = String.Empty
                    If Not dr("Cd_CpfTecnicoFezManutencaoBomba") Is DBNull.Value Then .CdCpfTecnicoFezManutencaoBomba = dr("Cd_CpfTecnicoFezManutencaoBomba") Else .CdCpfTecnicoFezManutencaoBomba = String.Empty
                    If Not dr("Cd_DescontinuidadeEncerranteBico") Is DBNull.Value Then .CdDescontinuidadeEncerranteBico = dr("Cd_DescontinuidadeEncerranteBico") Else .CdDescontinuidadeEncerranteBico = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Ds_Justificativa") Is DBNull.Value Then .DsJustificativa = dr("Ds_Justificativa") Else .DsJustificativa = String.Empty
                    If Not dr("Ds_LacreBombaAplicado") Is DBNull.Value Then .DsLacreBombaAplicado = dr("Ds_LacreBombaAplicado") Else .DsLacreBombaAplicado = String.Empty
                    If Not dr("Ds_LacreBombaRemovido") Is DBNull.Value Then .DsLacreBombaRemovido = dr("Ds_LacreBombaRemovido") Else .DsLacreBombaRemovido = String.Empty
                    If Not dr("Ds_MedidaAdotadaParaCorrecao") Is DBNull.Value Then .DsMedidaAdotadaParaCorrecao = dr("Ds_MedidaAdotadaParaCorrecao") Else .DsMedidaAdotadaParaCorrecao = String.Empty
                    If Not dr("Ds_Motivo") Is DBNull.Value Then .DsMotivo = dr("Ds_Motivo") Else .DsMotivo = String.Empty
                    If Not dr("Dt_DescontinuidadeEncerranteBico") Is DBNull.Value Then .DtDescontinuidadeEncerranteBico = dr("Dt_DescontinuidadeEncerranteBico") Else .DtDescontinuidadeEncerranteBico = CDate(Nothing)
                    If Not dr("Ic_HouveSubstituicaoDaCPU") Is DBNull.Value Then .IcHouveSubstituicaoDaCPU = dr("Ic_HouveSubstituicaoDaCPU") Else .IcHouveSubstituicaoDaCPU = False
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("Nm_EmpresaFezManutencaoBomba") Is DBNull.Value Then .NmEmpresaFezManutencaoBomba = dr("Nm_EmpresaFezManutencaoBomba") Else .NmEmpresaFezManutencaoBomba = String.Empty
                    If Not dr("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not dr("No_EncerranteAntesDescontinuidade") Is DBNull.Value Then .NoEncerranteAntesDescontinuidade = dr("No_EncerranteAntesDescontinuidade") Else .NoEncerranteAntesDescontinuidade = Nothing
                    If Not dr("No_EncerranteAposDescontinuidade") Is DBNull.Value Then .NoEncerranteAposDescontinuidade = dr("No_EncerranteAposDescontinuidade") Else .NoEncerranteAposDescontinuidade = Nothing
                    If Not dr("No_SequenciaDeEncerranteAnterior") Is DBNull.Value Then .NoSequenciaDeEncerranteAnterior = dr("No_SequenciaDeEncerranteAnterior") Else .NoSequenciaDeEncerranteAnterior = 0
                    If Not dr("No_SequenciaDeEncerrantePosterior") Is DBNull.Value Then .NoSequenciaDeEncerrantePosterior = dr("No_SequenciaDeEncerrantePosterior") Else .NoSequenciaDeEncerrantePosterior = 0
                    If Not dr("Qt_VariacaoEncerrante") Is DBNull.Value Then .QtVariacaoEncerrante = dr("Qt_VariacaoEncerrante") Else .QtVariacaoEncerrante = 0
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With

                ListaDescontinuidadeEncerranteBicoBO.Add(DescontinuidadeEncerranteBicoBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller.
            If Not dr Is Nothing Then dr.Close()
        End Try

        Return ListaDescontinuidadeEncerranteBicoBO

    End Function

    ''' <summary>
    ''' Connection-free counterpart of Obter with the same rule that both codes cannot be 0; the
    ''' caller owns the open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdDescontinuidadeEncerranteBico As Int32, ByRef CdPessoaUsuaria As Int32) As DescontinuidadeEncerranteBicoBO

        If CdDescontinuidadeEncerranteBico = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DescontinuidadeEncerranteBico, não foi informado o código para pesquisa")
        End If

        Dim odDescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
        Dim drDescontinuidadeEncerranteBico As Common.DbDataReader
        Dim DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drDescontinuidadeEncerranteBico = odDescontinuidadeEncerranteBicoDAL._obter(Me.BDados, CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)

            If drDescontinuidadeEncerranteBico.Read Then
                DescontinuidadeEncerranteBicoBO = New DescontinuidadeEncerranteBicoBO(Me.BDados)
                With DescontinuidadeEncerranteBicoBO

                    ' Same DBNull-to-default mapping as Obter.
                    If Not drDescontinuidadeEncerranteBico("Cd_Bico") Is DBNull.Value Then .CdBico = drDescontinuidadeEncerranteBico("Cd_Bico") Else .CdBico = 0
                    If Not drDescontinuidadeEncerranteBico("Cd_CnpjEmpresaFezManutencaoBomba") Is DBNull.Value Then .CdCnpjEmpresaFezManutencaoBomba = drDescontinuidadeEncerranteBico("Cd_CnpjEmpresaFezManutencaoBomba") Else .CdCnpjEmpresaFezManutencaoBomba = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Cd_CpfTecnicoFezManutencaoBomba") Is DBNull.Value Then .CdCpfTecnicoFezManutencaoBomba = drDescontinuidadeEncerranteBico("Cd_CpfTecnicoFezManutencaoBomba") Else .CdCpfTecnicoFezManutencaoBomba = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Cd_DescontinuidadeEncerranteBico") Is DBNull.Value Then .CdDescontinuidadeEncerranteBico = drDescontinuidadeEncerranteBico("Cd_DescontinuidadeEncerranteBico") Else .CdDescontinuidadeEncerranteBico = 0
                    If Not drDescontinuidadeEncerranteBico("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drDescontinuidadeEncerranteBico("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not drDescontinuidadeEncerranteBico("Ds_Justificativa") Is DBNull.Value Then .DsJustificativa = drDescontinuidadeEncerranteBico("Ds_Justificativa") Else .DsJustificativa = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Ds_LacreBombaAplicado") Is DBNull.Value Then .DsLacreBombaAplicado = drDescontinuidadeEncerranteBico("Ds_LacreBombaAplicado") Else .DsLacreBombaAplicado = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Ds_LacreBombaRemovido") Is DBNull.Value Then .DsLacreBombaRemovido = drDescontinuidadeEncerranteBico("Ds_LacreBombaRemovido") Else .DsLacreBombaRemovido = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Ds_MedidaAdotadaParaCorrecao") Is DBNull.Value Then .DsMedidaAdotadaParaCorrecao = drDescontinuidadeEncerranteBico("Ds_MedidaAdotadaParaCorrecao") Else .DsMedidaAdotadaParaCorrecao = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Ds_Motivo") Is DBNull.Value Then .DsMotivo = drDescontinuidadeEncerranteBico("Ds_Motivo") Else .DsMotivo = String.Empty
                    If Not drDescontinuidadeEncerranteBico("Dt_DescontinuidadeEncerranteBico") Is DBNull.Value Then .DtDescontinuidadeEncerranteBico = drDescontinuidadeEncerranteBico("Dt_DescontinuidadeEncerranteBico") Else .DtDescontinuidadeEncerranteBico = CDate(Nothing)
                    If Not drDescontinuidadeEncerranteBico("Ic_HouveSubstituicaoDaCPU") Is DBNull.Value Then .IcHouveSubstituicaoDaCPU = drDescontinuidadeEncerranteBico("Ic_HouveSubstituicaoDaCPU") Else .IcHouveSubstituicaoDaCPU = False
                    If Not drDescontinuidadeEncerranteBico("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drDescontinuidadeEncerranteBico("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drDescontinuidadeEncerranteBico("Nm_EmpresaFezManutencaoBomba") Is DBNull.Value Then .NmEmpresaFezManutencaoBomba = drDescontinuidadeEncerranteBico("Nm_EmpresaFezManutencaoBomba") Else .NmEmpresaFezManutencaoBomba = String.Empty
                    If Not drDescontinuidadeEncerranteBico("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drDescontinuidadeEncerranteBico("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drDescontinuidadeEncerranteBico("No_EncerranteAntesDescontinuidade") Is DBNull.Value Then .NoEncerranteAntesDescontinuidade = drDescontinuidadeEncerranteBico("No_EncerranteAntesDescontinuidade") Else .NoEncerranteAntesDescontinuidade = Nothing
                    If Not drDescontinuidadeEncerranteBico("No_EncerranteAposDescontinuidade") Is DBNull.Value Then .NoEncerranteAposDescontinuidade = drDescontinuidadeEncerranteBico("No_EncerranteAposDescontinuidade") Else .NoEncerranteAposDescontinuidade = Nothing
                    If Not drDescontinuidadeEncerranteBico("No_SequenciaDeEncerranteAnterior") Is DBNull.Value Then .NoSequenciaDeEncerranteAnterior = drDescontinuidadeEncerranteBico("No_SequenciaDeEncerranteAnterior") Else .NoSequenciaDeEncerranteAnterior = 0
                    If Not drDescontinuidadeEncerranteBico("No_SequenciaDeEncerrantePosterior") Is DBNull.Value Then .NoSequenciaDeEncerrantePosterior = drDescontinuidadeEncerranteBico("No_SequenciaDeEncerrantePosterior") Else .NoSequenciaDeEncerrantePosterior = 0
                    If Not drDescontinuidadeEncerranteBico("Qt_VariacaoEncerrante") Is DBNull.Value Then .QtVariacaoEncerrante = drDescontinuidadeEncerranteBico("Qt_VariacaoEncerrante") Else .QtVariacaoEncerrante = 0
                    If Not drDescontinuidadeEncerranteBico("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drDescontinuidadeEncerranteBico("No_CheckSum") Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader; the caller's connection is left open.
            If Not drDescontinuidadeEncerranteBico Is Nothing Then drDescontinuidadeEncerranteBico.Close()
        End Try

        Return DescontinuidadeEncerranteBicoBO

    End Function

    ''' <summary>
    ''' Saves a batch as a unit: the permission check runs on its own connection, that connection is
    ''' closed, and it is opened again inside a RequiresNew TransactionScope so every _salvar runs
    ''' in one new transaction. An empty list commits an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef DescontinuidadeEncerranteBicoBO As Generic.List(Of DescontinuidadeEncerranteBicoBO))

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing here means the next AbrirConexao happens inside the TransactionScope created
            ' below.
            Me.BDados.FecharConexao()

            Using oContextoDeTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Opened after the scope is created, so the database work is done inside that
                ' transaction.
                Me.BDados.AbrirConexao()

                For Each _descontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO In DescontinuidadeEncerranteBicoBO
                    ' Only BOs that report FoiAtualizado are written; unchanged items are skipped
                    ' and not rebound.
                    If _descontinuidadeEncerranteBicoBO.FoiAtualizado() Then
                        ' Rebinds each BO to this class's BDados so that _salvar uses the
                        ' connection opened inside the scope and not the one the BO was created
                        ' with.
                        _descontinuidadeEncerranteBicoBO.DefinirBDados(Me.BDados)
                        _descontinuidadeEncerranteBicoBO._salvar()
                    End If
                Next

                ' Complete is reached only after every item has been saved; if any _salvar throws,
                ' the scope is disposed without Complete and the whole batch rolls back.
                oContextoDeTransacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the Using block has disposed the scope, on success and
            ' on failure alike.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item version of the batch save; unlike the list version it calls _salvar without
    ''' checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO)
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using oContextoDeTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' Rebinding is needed so that _salvar runs on the connection opened inside the
                ' scope.
                DescontinuidadeEncerranteBicoBO.DefinirBDados(Me.BDados)
                DescontinuidadeEncerranteBicoBO._salvar()

                oContextoDeTransacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to BDados after the Incluir permission check. The connection is
    ''' opened only for that check and is closed by Finally once the Return value is computed, so
    ''' the caller gets the BO with the connection closed.
    ''' </summary>
    Public Function Novo() As DescontinuidadeEncerranteBicoBO

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New DescontinuidadeEncerranteBicoBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one BO and returns the Int32 that its _incluir gives back. No TransactionScope is
    ''' created here, so the insert runs on a plain connection, or in the caller's ambient
    ''' transaction if one exists.
    ''' </summary>
    Public Function Incluir(ByRef DescontinuidadeEncerranteBico As DescontinuidadeEncerranteBicoBO) As Int32

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Rebinding ties the insert to this class's connection, which was opened just above.
            DescontinuidadeEncerranteBico.DefinirBDados(Me.BDados)
            Return DescontinuidadeEncerranteBico._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one BO with _alterar on this class's connection, without a TransactionScope of its
    ''' own.
    ''' </summary>
    Public Sub Alterar(ByRef DescontinuidadeEncerranteBico As DescontinuidadeEncerranteBicoBO)
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            DescontinuidadeEncerranteBico.DefinirBDados(Me.BDados)
            DescontinuidadeEncerranteBico._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one RequiresNew transaction; there is no FoiAtualizado
    ''' filter, so every item is deleted. One failed _excluir rolls back all the deletions done
    ''' before it.
    ''' </summary>
    Public Sub Excluir(ByRef DescontinuidadeEncerranteBicoBO As Generic.List(Of DescontinuidadeEncerranteBicoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using oContextoDeTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ' Each item is rebound before _excluir so the delete runs inside the scope's
                ' connection.
                For Each _DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO In DescontinuidadeEncerranteBicoBO
                    _DescontinuidadeEncerranteBicoBO.DefinirBDados(Me.BDados)
                    _DescontinuidadeEncerranteBicoBO._excluir()
                Next

                ' Reached only after every item has been deleted without an exception.
                oContextoDeTransacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete in its own RequiresNew transaction, with the same close-then-reopen
    ''' sequence as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using oContextoDeTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                DescontinuidadeEncerranteBicoBO.DefinirBDados(Me.BDados)
                DescontinuidadeEncerranteBicoBO._excluir()

                oContextoDeTransacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#Region " Métodos de Acesso Externo "
    ''' <summary>
    ''' Holds the BicoBO most recently created by _bico; each call replaces it.
    ''' </summary>
    Private _BicoBO As BicoBO
    ''' <summary>
    ''' Returns a new BicoBO bound to BDados on every call, so no state carries over from an earlier
    ''' call.
    ''' </summary>
    Private Function _bico() As BicoBO
        Me._BicoBO = New BicoBO(Me.BDados)
        Return Me._BicoBO
    End Function
    Private _AbastecimentoBO As AbastecimentoBO
    ''' <summary>
    ''' Returns a new AbastecimentoBO on this class's BDados on every call.
    ''' </summary>
    Private Function _abastecimento() As AbastecimentoBO
        Me._AbastecimentoBO = New AbastecimentoBO(Me.BDados)
        Return Me._AbastecimentoBO
    End Function
    Private _LacreBombaBO As LacreBombaBO
    ''' <summary>
    ''' Returns a new LacreBombaBO bound to BDados on every call; _alterarLacres calls it once for
    ''' each removed lacre.
    ''' </summary>
    Private Function LacreBomba() As LacreBombaBO
        Me._LacreBombaBO = New LacreBombaBO(Me.BDados)
        Return Me._LacreBombaBO
    End Function
#End Region

#Region " Métodos Internos "

    ''' <summary>
    ''' Checks a method name against a fixed list. It first loads the UsuarioBO through
    ''' Contexto._obterUsuario, which needs BDados, so callers open the connection before calling
    ''' it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim AcessoPermitido As Boolean = False

        'Retona True caso o usuário tenha permissão para acessar o Metodo em questão
        Dim UsuarioMetodo As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The match is on exact, case-sensitive text, so callers must pass the names exactly as
        ' written in these Case lines.
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True 'caso a interface(vb,web) já tenha o acesso liberado para os usuários

            Case "Incluir"
                AcessoPermitido = True 'caso a interface(vb,web) já tenha o acesso liberado para os usuários

            Case "Alterar"
                AcessoPermitido = True 'caso a interface(vb,web) já tenha o acesso liberado para os usuários

            Case "Excluir"
                AcessoPermitido = True 'caso a interface(vb,web) já tenha o acesso liberado para os usuários

            Case "Impremir"
                AcessoPermitido = True 'caso a interface(vb,web) já tenha o acesso liberado para os usuários

            Case Else
                ' An unknown name throws ErroGenericoException with that name in the message
                ' instead of returning False.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select


        ' The value that reaches here is the one set by the matching Case.
        Return AcessoPermitido

    End Function

#End Region

#Region "Outros Métodos"
    ''' <summary>
    ''' Records a discontinuity and applies its effects in one RequiresNew transaction: the bico
    ''' sequence is fetched, the record is inserted, the abastecimento encerrantes are corrected,
    ''' lacres are swapped if the CPU was replaced, and the bico is updated. There is no
    ''' _acessoPermitido call. The return value is the bomba code found for the bico, not a code for
    ''' the new record.
    ''' </summary>
    Public Function IncluirDescontinuidadeEncerranteBico(ByRef DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO) As Int32
        Try
            Using oContextoDeTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Opened inside the scope so that every step below runs in the same transaction;
                ' the Finally closes it after the scope is disposed.
                Me.BDados.AbrirConexao()

                ' Must run first because it fills CdBomba and both sequence fields, which the
                ' lines after it read.
                Me._atribuirSequenciaDeEncerranteAoBico(DescontinuidadeEncerranteBicoBO.CdPessoaUsuaria, DescontinuidadeEncerranteBicoBO.CdBico)
                ' Both sequence numbers are copied onto the BO before _incluir so that they are
                ' stored with the new record.
                DescontinuidadeEncerranteBicoBO.NoSequenciaDeEncerranteAnterior = Me.NoSequenciaDeEncerranteAnterior
                DescontinuidadeEncerranteBicoBO.NoSequenciaDeEncerrantePosterior = Me.NoSequenciaDeEncerrantePosterior
                ' The value returned by _incluir is not used here.
                DescontinuidadeEncerranteBicoBO._incluir()
                ' Uses the new posterior sequence together with the before and after encerrante
                ' readings to correct the abastecimentos on this bico at the discontinuity date.
                Me._alterarSequenciaDeEncerranteNoAbastecimento(DescontinuidadeEncerranteBicoBO.CdPessoaUsuaria, DescontinuidadeEncerranteBicoBO.CdBico, DescontinuidadeEncerranteBicoBO.DtDescontinuidadeEncerranteBico, Me.NoSequenciaDeEncerrantePosterior, DescontinuidadeEncerranteBicoBO.NoEncerranteAntesDescontinuidade, DescontinuidadeEncerranteBicoBO.NoEncerranteAposDescontinuidade)
                ' Lacres are only swapped when the CPU was replaced; CdBomba comes from the bico
                ' lookup above.
                If DescontinuidadeEncerranteBicoBO.IcHouveSubstituicaoDaCPU Then
                    Me._alterarLacres(DescontinuidadeEncerranteBicoBO.CdPessoaUsuaria, Me.CdBomba, DescontinuidadeEncerranteBicoBO.DtDescontinuidadeEncerranteBico, DescontinuidadeEncerranteBicoBO.DsLacreBombaRemovido, DescontinuidadeEncerranteBicoBO.DsLacreBombaAplicado)
                End If
                ' Runs last, after the record and the abastecimento changes are in place inside
                ' the transaction.
                Me._atualizarBicoComQuebraContinuidadeEncerrantes(DescontinuidadeEncerranteBicoBO.CdPessoaUsuaria)

                ' If any step above throws, Complete is skipped and every change made in this
                ' method rolls back.
                oContextoDeTransacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

        ' Read after the Finally; it holds the value set by the bico lookup during this call.
        Return Me.CdBomba
    End Function

    ''' <summary>
    ''' Bomba of the bico, set by _atribuirSequenciaDeEncerranteAoBico and read for the lacre swap
    ''' and the return value; it stays on the instance after the call ends.
    ''' </summary>
    Private CdBomba As Int32

    ''' <summary>
    ''' Sequence number the bico had before the discontinuity, copied onto the new record.
    ''' </summary>
    Private NoSequenciaDeEncerranteAnterior As Int32

    ''' <summary>
    ''' Sequence number returned by BicoBO for after the discontinuity; it goes onto the record and
    ''' into the abastecimento correction.
    ''' </summary>
    Private NoSequenciaDeEncerrantePosterior As Int32

    ''' <summary>
    ''' Loads the bico for the user and bico code, keeps its bomba and current sequence, then asks
    ''' the same BicoBO instance to assign a new sequence, whose return value becomes the posterior
    ''' number.
    ''' </summary>
    Private Sub _atribuirSequenciaDeEncerranteAoBico(ByVal CdPessoaUsuaria As Int32, ByVal CdBico As Int32)
        With Me._bico()
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdBico = CdBico
            ' Called before the reads below so that CdBomba and NoSequenciaDeEncerrante hold the
            ' loaded bico's values.
            ._consultar()
            Me.CdBomba = .CdBomba
            ' Read before the call below, so this is the sequence the bico had before the new one
            ' is assigned.
            Me.NoSequenciaDeEncerranteAnterior = .NoSequenciaDeEncerrante
            Me.NoSequenciaDeEncerrantePosterior = ._atribuirSequenciaDeEncerranteAoBico()
        End With
    End Sub

    ''' <summary>
    ''' Sets the filter and encerrante values on a new AbastecimentoBO, then checks that an
    ''' abastecimento exists before the discontinuity, then checks the one after it, then corrects
    ''' the litres and the sequence.
    ''' </summary>
    Private Sub _alterarSequenciaDeEncerranteNoAbastecimento(ByVal CdPessoaUsuaria As Int32, ByVal CdBico As Int32, ByVal DtReferencia As Date, ByVal NoSequenciaDeEncerrante As Int32, ByVal NoEncerranteAntesDescontinuidade As Decimal, ByVal NoEncerranteAposDescontinuidade As Decimal)
        With Me._abastecimento()
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdBico = CdBico
            .DtReferencia = DtReferencia
            .NoSequenciaDeEncerrante = NoSequenciaDeEncerrante
            .NoEncerranteAntesDescontinuidade = NoEncerranteAntesDescontinuidade
            .NoEncerranteAposDescontinuidade = NoEncerranteAposDescontinuidade
            ' DateTime.MinValue is the result when no abastecimento time was found; throwing here
            ' aborts the surrounding transaction before any correction is made.
            If ._obterHorarioAbastecimento() = DateTime.MinValue Then
                Throw New Exception("Não foi possivel encontrar a data do abastecimento antes da discontinuidade")
            End If
            ' Runs before the correction because the correction follows the check, in the same
            ' order as in this method.
            ._conferirEncerranteAbastecimentoAposDescontinuidade()
            ._corrigirQtLitrosESequenciaDeEncerrante()
        End With
    End Sub

    ''' <summary>
    ''' Replaces each removed lacre of the bomba with the applied lacre in the same position. For
    ''' example, removed "A,B" and applied "C,D" deletes A and inserts C, then deletes B and inserts
    ''' D, both dated DtReferencia.
    ''' </summary>
    Private Sub _alterarLacres(ByVal CdPessoaUsuaria As Int32, ByVal CdBomba As Int32, ByVal DtReferencia As Date, ByVal DsLacreBombaRemovido As String, ByVal DsLacreBombaAplicado As String)

        ' With no removed lacres nothing happens, even if applied lacres were given.
        If DsLacreBombaRemovido = String.Empty Then
            Exit Sub
        End If

        ' Split on commas keeps any spaces, so "A, B" gives "A" and " B", and " B" is then looked
        ' up with the leading space.
        Dim LacresRemovidos As String() = DsLacreBombaRemovido.Split(",")
        Dim QtLacresRemovidos As Int32 = LacresRemovidos.Count

        ' An empty applied string still splits into one empty element, so one removed lacre paired
        ' with no applied text passes the count check.
        Dim LacresAplicados As String() = DsLacreBombaAplicado.Split(",")
        Dim QtLacresAplicados As Int16 = LacresAplicados.Count

        ' The two lists are paired by position, so their lengths must be equal; for example, two
        ' removed and three applied throws.
        If QtLacresRemovidos <> QtLacresAplicados Then
            Throw New Exception("A quantidade de lacres aplicados está diferente da quantidade de lacre removido")
        End If

        ' The removal of one lacre and the insertion of its replacement happen in the same
        ' iteration.
        For x As Int32 = 0 To LacresRemovidos.Count - 1
            With Me.LacreBomba()
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdBomba = CdBomba
                .DsLacreBomba = LacresRemovidos(x)
                ' The lookup is by bomba and lacre text; CdLacreBomba stays 0 when no match is
                ' found.
                ._consultarLacreBomba()
                ' A missing lacre throws, which rolls back the whole inclusion, including lacres
                ' already swapped in earlier iterations.
                If .CdLacreBomba = 0 Then
                    Throw New Exception("Não encontrado lacre:" & LacresRemovidos(x) & " para o bomba:" & .CdBomba.ToString)
                End If
                ._excluir()
            End With
            ' A new BO is used for the insert so that nothing from the lacre just deleted carries
            ' over.
            Me._LacreBombaBO = New LacreBombaBO(Me.BDados)
            With Me._LacreBombaBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdBomba = CdBomba
                .DsLacreBomba = LacresAplicados(x)
                ' The applied lacre gets the discontinuity date as its application date.
                .DtAplicacaoLacreBomba = DtReferencia
                ._incluir()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Passes only the user code to the bico DAL, so the update covers that user's bicos as the DAL
    ''' defines it, not just the bico of this record. It runs on the connection and transaction
    ''' already open.
    ''' </summary>
    Private Sub _atualizarBicoComQuebraContinuidadeEncerrantes(ByVal CdPessoaUsuaria As Int32)
        Dim oBicoDAL As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            oBicoDAL._atualizarBicoComQuebraContinuidadeEncerrantes(Me.BDados, CdPessoaUsuaria)
        Catch ex As Exception
            ' Rethrows to the caller, whose scope then rolls back.
            Throw ex
        End Try
    End Sub

#End Region

End Class
