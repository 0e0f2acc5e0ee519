''' <summary>
''' Coordinates reading, writing and deleting the records carried by MFDLeiturasX_ReducoesZBO,
''' standing between callers, the data-access object built by FabricaDeDados, and the business
''' objects that persist themselves through _salvar, _incluir, _alterar and _excluir. Each public
''' method opens the shared BancoDeDados connection, runs the permission check, does its work and
''' closes the connection in a Finally block. The Friend methods skip that open and close so they
''' can run on a connection a caller already holds. Reads turn each DbDataReader row into a business
''' object, replace database nulls with fixed defaults, and hand each object the same BancoDeDados.
''' Both Salvar overloads and both Excluir overloads reopen the connection inside a new
''' TransactionScope, so their writes commit together only when the scope is completed. The only
''' state is the one BancoDeDados and the user object set by a constructor, and every call shares
''' them.
''' </summary>
Public Class MFDLeiturasX_ReducoesZBP

#Region "Constantes"
#End Region

#Region "Atributos"
    ''' <summary>
    ''' Connection wrapper that every method opens and closes and that is passed on to each business
    ''' object. It is either built per module in the public constructor or received from a caller
    ''' through the Friend constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User object kept from construction. It is passed with BDados to Contexto._obterUsuario on
    ''' every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Exposes the shared connection wrapper, so code given this instance works on the same
    ''' BancoDeDados rather than building its own.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the user object captured by the constructor. _acessoPermitido reads it
    ''' through this property.
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Métodos Construtores"

    ''' <summary>
    ''' Throws on every call, so an instance can only be made by naming a system module, or by
    ''' handing over an existing BancoDeDados through the Friend constructor.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MFDLeiturasX_ReducoesZBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module and stores the user object. Because both
    ''' parameters are ByRef, the stored user is the caller's own object reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module is passed unchanged to BancoDeDados with the same second argument. A
        ' module value outside these cases matches no branch, and _BDados is left as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CartaDeCorrecao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CartaDeCorrecao, "")
            Case Comum.Enumerador.ModuloSistema.ControleDeEstoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleDeEstoque, "")
            Case Comum.Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade, "")
            Case Comum.Enumerador.ModuloSistema.EstoqueQuantidade
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EstoqueQuantidade, "")
            Case Comum.Enumerador.ModuloSistema.ImportadorDeDados
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ImportadorDeDados, "")
            Case Comum.Enumerador.ModuloSistema.InutilizacaoDeNumeracao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.InutilizacaoDeNumeracao, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscalEletronica
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscalEletronica, "")
            Case Comum.Enumerador.ModuloSistema.PlanoDeContas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PlanoDeContas, "")
            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
        End Select

        ' The user is stored whichever branch ran, including when no branch matched.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one. Code that already holds an open
    ''' connection can then call _consultar, _obter, _incluir or _excluir on the same connection
    ''' without this class opening or closing it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region


#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns every row the data-access query yields for contCOO, one business object per row, or
    ''' an empty list when the reader has no rows. Leaving contCOO out passes Nothing, which for an
    ''' Integer is 0. This method opens and closes the connection itself; _consultar is the variant
    ''' for an already open connection.
    ''' </summary>
    Public Function Consultar(Optional contCOO As Integer = Nothing) As List(Of MFDLeiturasX_ReducoesZBO)
        Dim dal As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim lst As List(Of MFDLeiturasX_ReducoesZBO) = New List(Of MFDLeiturasX_ReducoesZBO)

        Try
            Me.BDados.AbrirConexao()

            ' The check runs after the connection is opened because _acessoPermitido calls
            ' Contexto._obterUsuario with BDados. A refused check throws, and Finally still closes
            ' the connection.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the interface returned by FabricaDeDados. How contCOO narrows
            ' the query is decided there, not here.
            dr = dal._consultar(Me.BDados, contCOO)

            ' Each Read advances one row. The loop ends when Read returns False, so a query with
            ' no rows leaves lst empty rather than Nothing.
            Do While (dr.Read())
                ' Maps one row onto a new object that shares this BancoDeDados. Several column
                ' names differ from the property names (contCCF_CBP, contCFC_BPC, Ic_Sincronizado,
                ' No_CheckSum), so a renamed column must be changed here and in the three other
                ' copies of this mapping. A null counter becomes 0, a null Ic_Sincronizado becomes
                ' False, a null mfdNumSerie becomes String.Empty, and the other nulls become
                ' Nothing, the default of the property's type. For example, a row with contCRZ
                ' NULL and totalGT NULL gives contCRZ = 0 and totalGT at its type default.
                lst.Add(New MFDLeiturasX_ReducoesZBO(Me.BDados) With {
                        .contCCFCBP = If(dr("contCCF_CBP") Is DBNull.Value, 0, dr("contCCF_CBP")),
                        .contCDC = If(dr("contCDC") Is DBNull.Value, 0, dr("contCDC")),
                        .contCFCBPC = If(dr("contCFC_BPC") Is DBNull.Value, 0, dr("contCFC_BPC")),
                        .contCFD = If(dr("contCFD") Is DBNull.Value, 0, dr("contCFD")),
                        .contCOO = If(dr("contCOO") Is DBNull.Value, 0, dr("contCOO")),
                        .contCRO = If(dr("contCRO") Is DBNull.Value, 0, dr("contCRO")),
                        .contCRZ = If(dr("contCRZ") Is DBNull.Value, 0, dr("contCRZ")),
                        .contGNF = If(dr("contGNF") Is DBNull.Value, 0, dr("contGNF")),
                        .contGRG = If(dr("contGRG") Is DBNull.Value, 0, dr("contGRG")),
                        .contNFC = If(dr("contNFC") Is DBNull.Value, 0, dr("contNFC")),
                        .DataReferencia = If(dr("DataReferencia") Is DBNull.Value, Nothing, dr("DataReferencia")),
                        .HoraInicio = If(dr("HoraInicio") Is DBNull.Value, Nothing, dr("HoraInicio")),
                        .IcSincronizado = If(dr("Ic_Sincronizado") Is DBNull.Value, False, dr("Ic_Sincronizado")),
                        .indNCN = If(dr("indNCN") Is DBNull.Value, 0, dr("indNCN")),
                        .mfdNumSerie = If(dr("mfdNumSerie") Is DBNull.Value, String.Empty, dr("mfdNumSerie")),
                        .mfdRestante = If(dr("mfdRestante") Is DBNull.Value, 0, dr("mfdRestante")),
                        .tempoEmitindoFiscal = If(dr("tempoEmitindoFiscal") Is DBNull.Value, Nothing, dr("tempoEmitindoFiscal")),
                        .tempoOperacional = If(dr("tempoOperacional") Is DBNull.Value, Nothing, dr("tempoOperacional")),
                        .TipoImpressora = If(dr("TipoImpressora") Is DBNull.Value, 0, dr("TipoImpressora")),
                        .totalAcresICMS = If(dr("totalAcresICMS") Is DBNull.Value, Nothing, dr("totalAcresICMS")),
                        .totalAcresISSQN = If(dr("totalAcresISSQN") Is DBNull.Value, Nothing, dr("totalAcresISSQN")),
                        .totalAcresNF = If(dr("totalAcresNF") Is DBNull.Value, Nothing, dr("totalAcresNF")),
                        .totalCancICMS = If(dr("totalCancICMS") Is DBNull.Value, Nothing, dr("totalCancICMS")),
                        .totalCancISSQN = If(dr("totalCancISSQN") Is DBNull.Value, Nothing, dr("totalCancISSQN")),
                        .totalCancNF = If(dr("totalCancNF") Is DBNull.Value, Nothing, dr("totalCancNF")),
                        .totalDescICMS = If(dr("totalDescICMS") Is DBNull.Value, Nothing, dr("totalDescICMS")),
                        .totalDescISSQN = If(dr("totalDescISSQN") Is DBNull.Value, Nothing, dr("totalDescISSQN")),
                        .totalDescNF = If(dr("totalDescNF") Is DBNull.Value, Nothing, dr("totalDescNF")),
                        .totalGT = If(dr("totalGT") Is DBNull.Value, Nothing, dr("totalGT")),
                        .totalImpostoICMS = If(dr("totalImpostoICMS") Is DBNull.Value, Nothing, dr("totalImpostoICMS")),
                        .totalImpostoISSQN = If(dr("totalImpostoISSQN") Is DBNull.Value, Nothing, dr("totalImpostoISSQN")),
                        .totalIsencaoICMS = If(dr("totalIsencaoICMS") Is DBNull.Value, Nothing, dr("totalIsencaoICMS")),
                        .totalIsencaoISSQN = If(dr("totalIsencaoISSQN") Is DBNull.Value, Nothing, dr("totalIsencaoISSQN")),
                        .totalISSQN = If(dr("totalISSQN") Is DBNull.Value, Nothing, dr("totalISSQN")),
                        .totalNaoIncidenciaICMS = If(dr("totalNaoIncidenciaICMS") Is DBNull.Value, Nothing, dr("totalNaoIncidenciaICMS")),
                        .totalNaoIncidenciaISSQN = If(dr("totalNaoIncidenciaISSQN") Is DBNull.Value, Nothing, dr("totalNaoIncidenciaISSQN")),
                        .totalParciaisICMS = If(dr("totalParciaisICMS") Is DBNull.Value, Nothing, dr("totalParciaisICMS")),
                        .totalParciaisISSQN = If(dr("totalParciaisISSQN") Is DBNull.Value, Nothing, dr("totalParciaisISSQN")),
                        .totalSubstTributariaICMS = If(dr("totalSubstTributariaICMS") Is DBNull.Value, Nothing, dr("totalSubstTributariaICMS")),
                        .totalSubstTributariaISSQN = If(dr("totalSubstTributariaISSQN") Is DBNull.Value, Nothing, dr("totalSubstTributariaISSQN")),
                        .totalTroco = If(dr("totalTroco") Is DBNull.Value, Nothing, dr("totalTroco")),
                        .totalVB = If(dr("totalVB") Is DBNull.Value, Nothing, dr("totalVB")),
                        .totalVendaLiquida = If(dr("totalVendaLiquida") Is DBNull.Value, Nothing, dr("totalVendaLiquida")),
                        .NoCheckSum = If(dr("No_CheckSum") Is DBNull.Value, 0, dr("No_CheckSum"))
                })
            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Finally runs whether the loop ends normally or throws. It closes the connection and
            ' then the reader, which is only closed if the query got far enough to assign dr.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return lst

    End Function

    ''' <summary>
    ''' Returns the object for the first row the data-access _obter yields for contCOO, or Nothing
    ''' when there is no row. It opens and closes the connection itself, unlike _obter.
    ''' </summary>
    Public Function Obter(ByRef contCOO As Integer) As MFDLeiturasX_ReducoesZBO
        Dim bo As MFDLeiturasX_ReducoesZBO = Nothing

        ' For an Integer, comparing to Nothing means comparing to 0. A contCOO of 0 therefore
        ' throws System.Exception before any connection is opened, while any non-zero value,
        ' negatives included, goes on to the query.
        If contCOO = Nothing Then
            Throw New System.Exception("Erro na consulta da MFDLeiturasX_ReducoesZ, não foi informado o código para pesquisa")
        End If

        Dim dal As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()
        Dim dr As System.Data.Common.DbDataReader


        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The data-access call gets the same BancoDeDados just opened, so the query runs on
            ' this instance's connection.
            dr = dal._obter(Me.BDados, contCOO)

            ' Only the first row is read. Any further rows the query returns are ignored, and an
            ' empty result leaves bo as Nothing.
            If dr.Read() Then

                ' Same column-to-property mapping and null defaults as in Consultar. A change to
                ' one copy has to be repeated in the other three.
                bo = New MFDLeiturasX_ReducoesZBO(Me.BDados) With {
                        .contCCFCBP = If(dr("contCCF_CBP") Is DBNull.Value, 0, dr("contCCF_CBP")),
                        .contCDC = If(dr("contCDC") Is DBNull.Value, 0, dr("contCDC")),
                        .contCFCBPC = If(dr("contCFC_BPC") Is DBNull.Value, 0, dr("contCFC_BPC")),
                        .contCFD = If(dr("contCFD") Is DBNull.Value, 0, dr("contCFD")),
                        .contCOO = If(dr("contCOO") Is DBNull.Value, 0, dr("contCOO")),
                        .contCRO = If(dr("contCRO") Is DBNull.Value, 0, dr("contCRO")),
                        .contCRZ = If(dr("contCRZ") Is DBNull.Value, 0, dr("contCRZ")),
                        .contGNF = If(dr("contGNF") Is DBNull.Value, 0, dr("contGNF")),
                        .contGRG = If(dr("contGRG") Is DBNull.Value, 0, dr("contGRG")),
                        .contNFC = If(dr("contNFC") Is DBNull.Value, 0, dr("contNFC")),
                        .DataReferencia = If(dr("DataReferencia") Is DBNull.Value, Nothing, dr("DataReferencia")),
                        .HoraInicio = If(dr("HoraInicio") Is DBNull.Value, Nothing, dr("HoraInicio")),
                        .IcSincronizado = If(dr("Ic_Sincronizado") Is DBNull.Value, False, dr("Ic_Sincronizado")),
                        .indNCN = If(dr("indNCN") Is DBNull.Value, 0, dr("indNCN")),
                        .mfdNumSerie = If(dr("mfdNumSerie") Is DBNull.Value, String.Empty, dr("mfdNumSerie")),
                        .mfdRestante = If(dr("mfdRestante") Is DBNull.Value, 0, dr("mfdRestante")),
                        .tempoEmitindoFiscal = If(dr("tempoEmitindoFiscal") Is DBNull.Value, Nothing, dr("tempoEmitindoFiscal")),
                        .tempoOperacional = If(dr("tempoOperacional") Is DBNull.Value, Nothing, dr("tempoOperacional")),
                        .TipoImpressora = If(dr("TipoImpressora") Is DBNull.Value, 0, dr("TipoImpressora")),
                        .totalAcresICMS = If(dr("totalAcresICMS") Is DBNull.Value, Nothing, dr("totalAcresICMS")),
                        .totalAcresISSQN = If(dr("totalAcresISSQN") Is DBNull.Value, Nothing, dr("totalAcresISSQN")),
                        .totalAcresNF = If(dr("totalAcresNF") Is DBNull.Value, Nothing, dr("totalAcresNF")),
                        .totalCancICMS = If(dr("totalCancICMS") Is DBNull.Value, Nothing, dr("totalCancICMS")),
                        .totalCancISSQN = If(dr("totalCancISSQN") Is DBNull.Value, Nothing, dr("totalCancISSQN")),
                        .totalCancNF = If(dr("totalCancNF") Is DBNull.Value, Nothing, dr("totalCancNF")),
                        .totalDescICMS = If(dr("totalDescICMS") Is DBNull.Value, Nothing, dr("totalDescICMS")),
                        .totalDescISSQN = If(dr("totalDescISSQN") Is DBNull.Value, Nothing, dr("totalDescISSQN")),
                        .totalDescNF = If(dr("totalDescNF") Is DBNull.Value, Nothing, dr("totalDescNF")),
                        .totalGT = If(dr("totalGT") Is DBNull.Value, Nothing, dr("totalGT")),
                        .totalImpostoICMS = If(dr("totalImpostoICMS") Is DBNull.Value, Nothing, dr("totalImpostoICMS")),
                        .totalImpostoISSQN = If(dr("totalImpostoISSQN") Is DBNull.Value, Nothing, dr("totalImpostoISSQN")),
                        .totalIsencaoICMS = If(dr("totalIsencaoICMS") Is DBNull.Value, Nothing, dr("totalIsencaoICMS")),
                        .totalIsencaoISSQN = If(dr("totalIsencaoISSQN") Is DBNull.Value, Nothing, dr("totalIsencaoISSQN")),
                        .totalISSQN = If(dr("totalISSQN") Is DBNull.Value, Nothing, dr("totalISSQN")),
                        .totalNaoIncidenciaICMS = If(dr("totalNaoIncidenciaICMS") Is DBNull.Value, Nothing, dr("totalNaoIncidenciaICMS")),
                        .totalNaoIncidenciaISSQN = If(dr("totalNaoIncidenciaISSQN") Is DBNull.Value, Nothing, dr("totalNaoIncidenciaISSQN")),
                        .totalParciaisICMS = If(dr("totalParciaisICMS") Is DBNull.Value, Nothing, dr("totalParciaisICMS")),
                        .totalParciaisISSQN = If(dr("totalParciaisISSQN") Is DBNull.Value, Nothing, dr("totalParciaisISSQN")),
                        .totalSubstTributariaICMS = If(dr("totalSubstTributariaICMS") Is DBNull.Value, Nothing, dr("totalSubstTributariaICMS")),
                        .totalSubstTributariaISSQN = If(dr("totalSubstTributariaISSQN") Is DBNull.Value, Nothing, dr("totalSubstTributariaISSQN")),
                        .totalTroco = If(dr("totalTroco") Is DBNull.Value, Nothing, dr("totalTroco")),
                        .totalVB = If(dr("totalVB") Is DBNull.Value, Nothing, dr("totalVB")),
                        .totalVendaLiquida = If(dr("totalVendaLiquida") Is DBNull.Value, Nothing, dr("totalVendaLiquida")),
                        .NoCheckSum = If(dr("No_CheckSum") Is DBNull.Value, 0, dr("No_CheckSum"))
                }

            End If

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return bo

    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but without opening or closing BDados. The caller must
    ''' already hold an open connection on this BancoDeDados, for example one shared through the
    ''' Friend constructor, and keeps ownership of it. The permission check still runs.
    ''' </summary>
    Friend Function _consultar(Optional contCOO As Integer = Nothing) As List(Of MFDLeiturasX_ReducoesZBO)
        Dim dal As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim lst As List(Of MFDLeiturasX_ReducoesZBO) = New List(Of MFDLeiturasX_ReducoesZBO)

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on whatever state the caller left the connection in, since this method never
            ' calls AbrirConexao.
            dr = dal._consultar(Me.BDados, contCOO)

            Do While (dr.Read())
                lst.Add(New MFDLeiturasX_ReducoesZBO(Me.BDados) With {
                        .contCCFCBP = If(dr("contCCF_CBP") Is DBNull.Value, 0, dr("contCCF_CBP")),
                        .contCDC = If(dr("contCDC") Is DBNull.Value, 0, dr("contCDC")),
                        .contCFCBPC = If(dr("contCFC_BPC") Is DBNull.Value, 0, dr("contCFC_BPC")),
                        .contCFD = If(dr("contCFD") Is DBNull.Value, 0, dr("contCFD")),
                        .contCOO = If(dr("contCOO") Is DBNull.Value, 0, dr("contCOO")),
                        .contCRO = If(dr("contCRO") Is DBNull.Value, 0, dr("contCRO")),
                        .contCRZ = If(dr("contCRZ") Is DBNull.Value, 0, dr("contCRZ")),
                        .contGNF = If(dr("contGNF") Is DBNull.Value, 0, dr("contGNF")),
                        .contGRG = If(dr("contGRG") Is DBNull.Value, 0, dr("contGRG")),
                        .contNFC = If(dr("contNFC") Is DBNull.Value, 0, dr("contNFC")),
                        .DataReferencia = If(dr("DataReferencia") Is DBNull.Value, Nothing, dr("DataReferencia")),
                        .HoraInicio = If(dr("HoraInicio") Is DBNull.Value, Nothing, dr("HoraInicio")),
                        .IcSincronizado = If(dr("Ic_Sincronizado") Is DBNull.Value, False, dr("Ic_Sincronizado")),
                        .indNCN = If(dr("indNCN") Is DBNull.Value, 0, dr("indNCN")),
                        .mfdNumSerie = If(dr("mfdNumSerie") Is DBNull.Value, String.Empty, dr("mfdNumSerie")),
                        .mfdRestante = If(dr("mfdRestante") Is DBNull.Value, 0, dr("mfdRestante")),
                        .tempoEmitindoFiscal = If(dr("tempoEmitindoFiscal") Is DBNull.Value, Nothing, dr("tempoEmitindoFiscal")),
                        .tempoOperacional = If(dr("tempoOperacional") Is DBNull.Value, Nothing, dr("tempoOperacional")),
                        .TipoImpressora = If(dr("TipoImpressora") Is DBNull.Value, 0, dr("TipoImpressora")),
                        .totalAcresICMS = If(dr("totalAcresICMS") Is DBNull.Value, Nothing, dr("totalAcresICMS")),
                        .totalAcresISSQN = If(dr("totalAcresISSQN") Is DBNull.Value, Nothing, dr("totalAcresISSQN")),
                        .totalAcresNF = If(dr("totalAcresNF") Is DBNull.Value, Nothing, dr("totalAcresNF")),
                        .totalCancICMS = If(dr("totalCancICMS") Is DBNull.Value, Nothing, dr("totalCancICMS")),
                        .totalCancISSQN = If(dr("totalCancISSQN") Is DBNull.Value, Nothing, dr("totalCancISSQN")),
                        .totalCancNF = If(dr("totalCancNF") Is DBNull.Value, Nothing, dr("totalCancNF")),
                        .totalDescICMS = If(dr("totalDescICMS") Is DBNull.Value, Nothing, dr("totalDescICMS")),
                        .totalDescISSQN = If(dr("totalDescISSQN") Is DBNull.Value, Nothing, dr("totalDescISSQN")),
                        .totalDescNF = If(dr("totalDescNF") Is DBNull.Value, Nothing, dr("totalDescNF")),
                        .totalGT = If(dr("totalGT") Is DBNull.Value, Nothing, dr("totalGT")),
                        .totalImpostoICMS = If(dr("totalImpostoICMS") Is DBNull.Value, Nothing, dr("totalImpostoICMS")),
                        .totalImpostoISSQN = If(dr("totalImpostoISSQN") Is DBNull.Value, Nothing, dr("totalImpostoISSQN")),
                        .totalIsencaoICMS = If(dr("totalIsencaoICMS") Is DBNull.Value, Nothing, dr("totalIsencaoICMS")),
                        .totalIsencaoISSQN = If(dr("totalIsencaoISSQN") Is DBNull.Value, Nothing, dr("totalIsencaoISSQN")),
                        .totalISSQN = If(dr("totalISSQN") Is DBNull.Value, Nothing, dr("totalISSQN")),
                        .totalNaoIncidenciaICMS = If(dr("totalNaoIncidenciaICMS") Is DBNull.Value, Nothing, dr("totalNaoIncidenciaICMS")),
                        .totalNaoIncidenciaISSQN = If(dr("totalNaoIncidenciaISSQN") Is DBNull.Value, Nothing, dr("totalNaoIncidenciaISSQN")),
                        .totalParciaisICMS = If(dr("totalParciaisICMS") Is DBNull.Value, Nothing, dr("totalParciaisICMS")),
                        .totalParciaisISSQN = If(dr("totalParciaisISSQN") Is DBNull.Value, Nothing, dr("totalParciaisISSQN")),
                        .totalSubstTributariaICMS = If(dr("totalSubstTributariaICMS") Is DBNull.Value, Nothing, dr("totalSubstTributariaICMS")),
                        .totalSubstTributariaISSQN = If(dr("totalSubstTributariaISSQN") Is DBNull.Value, Nothing, dr("totalSubstTributariaISSQN")),
                        .totalTroco = If(dr("totalTroco") Is DBNull.Value, Nothing, dr("totalTroco")),
                        .totalVB = If(dr("totalVB") Is DBNull.Value, Nothing, dr("totalVB")),
                        .totalVendaLiquida = If(dr("totalVendaLiquida") Is DBNull.Value, Nothing, dr("totalVendaLiquida")),
                        .NoCheckSum = If(dr("No_CheckSum") Is DBNull.Value, 0, dr("No_CheckSum"))
                })
            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Only the reader is closed here. The connection stays open for the caller to go on
            ' using.
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return lst

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter that leaves the connection to the caller. It keeps the same
    ''' rules: 0 for contCOO throws, only the first row is read, and no row returns Nothing.
    ''' </summary>
    Friend Function _obter(ByRef contCOO As Integer) As MFDLeiturasX_ReducoesZBO
        Dim bo As MFDLeiturasX_ReducoesZBO = Nothing

        ' As in Obter, an Integer equal to Nothing is 0, so 0 is rejected before the data-access
        ' object is even built.
        If contCOO = Nothing Then
            Throw New System.Exception("Erro na consulta da MFDLeiturasX_ReducoesZ, não foi informado o código para pesquisa")
        End If

        Dim dal As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()
        Dim dr As System.Data.Common.DbDataReader


        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dal._obter(Me.BDados, contCOO)

            ' Reading stops after one row, so the reader is closed in Finally with any remaining
            ' rows unread.
            If dr.Read() Then

                bo = New MFDLeiturasX_ReducoesZBO(Me.BDados) With {
                        .contCCFCBP = If(dr("contCCF_CBP") Is DBNull.Value, 0, dr("contCCF_CBP")),
                        .contCDC = If(dr("contCDC") Is DBNull.Value, 0, dr("contCDC")),
                        .contCFCBPC = If(dr("contCFC_BPC") Is DBNull.Value, 0, dr("contCFC_BPC")),
                        .contCFD = If(dr("contCFD") Is DBNull.Value, 0, dr("contCFD")),
                        .contCOO = If(dr("contCOO") Is DBNull.Value, 0, dr("contCOO")),
                        .contCRO = If(dr("contCRO") Is DBNull.Value, 0, dr("contCRO")),
                        .contCRZ = If(dr("contCRZ") Is DBNull.Value, 0, dr("contCRZ")),
                        .contGNF = If(dr("contGNF") Is DBNull.Value, 0, dr("contGNF")),
                        .contGRG = If(dr("contGRG") Is DBNull.Value, 0, dr("contGRG")),
                        .contNFC = If(dr("contNFC") Is DBNull.Value, 0, dr("contNFC")),
                        .DataReferencia = If(dr("DataReferencia") Is DBNull.Value, Nothing, dr("DataReferencia")),
                        .HoraInicio = If(dr("HoraInicio") Is DBNull.Value, Nothing, dr("HoraInicio")),
                        .IcSincronizado = If(dr("Ic_Sincronizado") Is DBNull.Value, False, dr("Ic_Sincronizado")),
                        .indNCN = If(dr("indNCN") Is DBNull.Value, 0, dr("indNCN")),
                        .mfdNumSerie = If(dr("mfdNumSerie") Is DBNull.Value, String.Empty, dr("mfdNumSerie")),
                        .mfdRestante = If(dr("mfdRestante") Is DBNull.Value, 0, dr("mfdRestante")),
                        .tempoEmitindoFiscal = If(dr("tempoEmitindoFiscal") Is DBNull.Value, Nothing, dr("tempoEmitindoFiscal")),
                        .tempoOperacional = If(dr("tempoOperacional") Is DBNull.Value, Nothing, dr("tempoOperacional")),
                        .TipoImpressora = If(dr("TipoImpressora") Is DBNull.Value, 0, dr("TipoImpressora")),
                        .totalAcresICMS = If(dr("totalAcresICMS") Is DBNull.Value, Nothing, dr("totalAcresICMS")),
                        .totalAcresISSQN = If(dr("totalAcresISSQN") Is DBNull.Value, Nothing, dr("totalAcresISSQN")),
                        .totalAcresNF = If(dr("totalAcresNF") Is DBNull.Value, Nothing, dr("totalAcresNF")),
                        .totalCancICMS = If(dr("totalCancICMS") Is DBNull.Value, Nothing, dr("totalCancICMS")),
                        .totalCancISSQN = If(dr("totalCancISSQN") Is DBNull.Value, Nothing, dr("totalCancISSQN")),
                        .totalCancNF = If(dr("totalCancNF") Is DBNull.Value, Nothing, dr("totalCancNF")),
                        .totalDescICMS = If(dr("totalDescICMS") Is DBNull.Value, Nothing, dr("totalDescICMS")),
                        .totalDescISSQN = If(dr("totalDescISSQN") Is DBNull.Value, Nothing, dr("totalDescISSQN")),
                        .totalDescNF = If(dr("totalDescNF") Is DBNull.Value, Nothing, dr("totalDescNF")),
                        .totalGT = If(dr("totalGT") Is DBNull.Value, Nothing, dr("totalGT")),
                        .totalImpostoICMS = If(dr("totalImpostoICMS") Is DBNull.Value, Nothing, dr("totalImpostoICMS")),
                        .totalImpostoISSQN = If(dr("totalImpostoISSQN") Is DBNull.Value, Nothing, dr("totalImpostoISSQN")),
                        .totalIsencaoICMS = If(dr("totalIsencaoICMS") Is DBNull.Value, Nothing, dr("totalIsencaoICMS")),
                        .totalIsencaoISSQN = If(dr("totalIsencaoISSQN") Is DBNull.Value, Nothing, dr("totalIsencaoISSQN")),
                        .totalISSQN = If(dr("totalISSQN") Is DBNull.Value, Nothing, dr("totalISSQN")),
                        .totalNaoIncidenciaICMS = If(dr("totalNaoIncidenciaICMS") Is DBNull.Value, Nothing, dr("totalNaoIncidenciaICMS")),
                        .totalNaoIncidenciaISSQN = If(dr("totalNaoIncidenciaISSQN") Is DBNull.Value, Nothing, dr("totalNaoIncidenciaISSQN")),
                        .totalParciaisICMS = If(dr("totalParciaisICMS") Is DBNull.Value, Nothing, dr("totalParciaisICMS")),
                        .totalParciaisISSQN = If(dr("totalParciaisISSQN") Is DBNull.Value, Nothing, dr("totalParciaisISSQN")),
                        .totalSubstTributariaICMS = If(dr("totalSubstTributariaICMS") Is DBNull.Value, Nothing, dr("totalSubstTributariaICMS")),
                        .totalSubstTributariaISSQN = If(dr("totalSubstTributariaISSQN") Is DBNull.Value, Nothing, dr("totalSubstTributariaISSQN")),
                        .totalTroco = If(dr("totalTroco") Is DBNull.Value, Nothing, dr("totalTroco")),
                        .totalVB = If(dr("totalVB") Is DBNull.Value, Nothing, dr("totalVB")),
                        .totalVendaLiquida = If(dr("totalVendaLiquida") Is DBNull.Value, Nothing, dr("totalVendaLiquida")),
                        .NoCheckSum = If(dr("No_CheckSum") Is DBNull.Value, 0, dr("No_CheckSum"))
                }

            End If

        Catch ex As Exception
            Throw ex

        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return bo

    End Function

    ''' <summary>
    ''' Saves every object in the list whose FoiAtualizado is True, all inside one new transaction.
    ''' For a list whose flags are True, False, True, _salvar runs twice. An empty list or all False
    ''' flags still completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef MFDLeiturasX_ReducoesZBO As List(Of MFDLeiturasX_ReducoesZBO))
        Try
            ' The connection is opened first only so that _acessoPermitido can look up the user.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed before the TransactionScope is created. Reopening it inside
            ' the scope lets it be opened while that scope is the ambient transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller is already inside
            ' one, so this batch commits or rolls back on its own.
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Reopened here, inside the scope, so the saves below run while the new
                ' transaction is ambient.
                Me.BDados.AbrirConexao()

                ' Before each save, DefinirBDados points the object at this instance's
                ' BancoDeDados. Objects created by another instance are then written on this
                ' connection and inside this transaction.
                For Each obj In MFDLeiturasX_ReducoesZBO
                    If obj.FoiAtualizado Then
                        obj.DefinirBDados(Me.BDados)
                        obj._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned without throwing. An exception skips
                ' Complete, and disposing the scope at End Using then rolls the transaction back.
                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            ' Runs after the Using block has disposed the scope, whether the batch committed,
            ' rolled back or failed the permission check.
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. It does not look at FoiAtualizado, so the object is saved even
    ''' if it reports no changes.
    ''' </summary>
    Public Sub Salvar(ByRef MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Rebinding before saving makes the object write through this connection, the one
                ' opened inside the new scope.
                MFDLeiturasX_ReducoesZBO.DefinirBDados(Me.BDados)
                MFDLeiturasX_ReducoesZBO._salvar()

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Hands back a blank object bound to this BancoDeDados, after checking the same "Alterar"
    ''' permission used for saving rather than "Incluir".
    ''' </summary>
    Public Function Novo() As MFDLeiturasX_ReducoesZBO
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Return value is computed first, then Finally closes the connection. The returned
            ' object keeps a reference to a BancoDeDados whose connection is closed at that point.
            Return New MFDLeiturasX_ReducoesZBO(Me.BDados)

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Inserts one object and returns the Integer produced by its _incluir. There is no
    ''' TransactionScope here, so the insert runs on the plain connection opened above.
    ''' </summary>
    Public Function Incluir(ByRef MFDLeiturasX_ReducoesZ As MFDLeiturasX_ReducoesZBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            MFDLeiturasX_ReducoesZ.DefinirBDados(Me.BDados)

            ' The object is rebound to this connection on the line above, so the insert cannot use
            ' a BancoDeDados from another instance.
            Return MFDLeiturasX_ReducoesZ._incluir()

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Updates one object through its _alterar on this instance's connection. Like Incluir it uses
    ''' no TransactionScope, and the connection is closed in Finally.
    ''' </summary>
    Public Sub Alterar(ByRef MFDLeiturasX_ReducoesZ As MFDLeiturasX_ReducoesZBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            MFDLeiturasX_ReducoesZ.DefinirBDados(Me.BDados)
            MFDLeiturasX_ReducoesZ._alterar()

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction. FoiAtualizado is not checked,
    ''' so each item is removed whatever its state.
    ''' </summary>
    Public Sub Excluir(ByRef MFDLeiturasX_ReducoesZBO As List(Of MFDLeiturasX_ReducoesZBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' If any _excluir throws, the loop stops and Complete is skipped. The deletes
                ' already issued in this scope are then rolled back together with the failed one.
                For Each obj In MFDLeiturasX_ReducoesZBO
                    obj.DefinirBDados(Me.BDados)
                    obj._excluir()
                Next

                ' Marks the batch for commit. The commit itself happens when the Using block
                ' disposes the scope.
                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete with the same sequence as the list form: check permission, close, open
    ''' a RequiresNew scope, reopen, rebind the object, delete, then complete.
    ''' </summary>
    Public Sub Excluir(ByRef MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                MFDLeiturasX_ReducoesZBO.DefinirBDados(Me.BDados)
                MFDLeiturasX_ReducoesZBO._excluir()

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' Grants every listed operation name and throws on any other name, so callers must pass
    ''' exactly "Consultar", "Incluir", "Alterar", "Excluir" or "Imprimir". The user is looked up
    ''' through Contexto._obterUsuario before the name is checked. That is why every caller opens
    ''' the connection before calling this.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim boLiberado As Boolean = False
        Dim UsuVO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The match is case-sensitive string comparison under VB's default Option Compare Binary.
        ' "consultar" would therefore fall into Case Else and throw.
        Select Case dsMetodo
            Case "Consultar"
                boLiberado = True
            Case "Incluir"
                boLiberado = True
            Case "Alterar"
                boLiberado = True
            Case "Excluir"
                boLiberado = True
            Case "Imprimir"
                boLiberado = True
            ' An unknown operation name throws ErroGenericoException, with the name placed into
            ' the message text. It never returns False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return boLiberado
    End Function


    ''' <summary>
    ''' Inserts through the object's own _incluir with no permission check, no rebinding and no
    ''' connection handling. The caller must already have bound the object and opened its
    ''' connection.
    ''' </summary>
    Friend Sub _incluir(ByRef MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO)
        MFDLeiturasX_ReducoesZBO._incluir()
    End Sub

    ''' <summary>
    ''' Passes only the shared BancoDeDados to the data-access _excluir. No permission check, object
    ''' or key is involved, and the connection must already be open by the caller.
    ''' </summary>
    Friend Sub _excluir()
        Dim dal As IMFDLeiturasX_ReducoesZDAL = FabricaDeDados.FabricarMFDLeiturasX_ReducoesZDAL()

        dal._excluir(Me.BDados)
    End Sub

#End Region

#Region "Eventos"
    Public Event AndamentoMFDLeiturasX_ReducoesZ(ByVal DsAndamento As String)
#End Region

End Class
