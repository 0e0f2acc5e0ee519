''' <summary>
''' Define regras de negócios(validações) e persistência para entidade TipoNF.
''' </summary>
Public Class TipoNFBO

#Region " Construtor "
    ''' <summary>
    ''' Keeps the given BancoDeDados reference, and every DAL call in this class passes it through
    ''' BDados. Clones built by _clonarObjeto share the same reference. ByRef changes nothing here
    ''' because the parameter is only read and stored.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " Atributos "
    ''' <summary>
    ''' Together with _cdTipoNF, forms the key pair handed to the DAL for lookup, existence check,
    ''' checksum read and deletion.
    ''' </summary>
    Private _cdPessoaUsuaria As System.Int32
    Private _cdSubSerie As System.Byte
    Private _cdTipoNF As System.Byte
    ''' <summary>
    ''' Text fields hold Nothing after construction until they are set; Limpar and _consultar put
    ''' String.Empty in them instead.
    ''' </summary>
    Private _dsModeloNF As System.String
    Private _dsSerie As System.String
    Private _dsTipoNF As System.String
    ''' <summary>
    ''' Flags are False after construction, after Limpar, and whenever their column is null on load.
    ''' </summary>
    Private _icDisponivelNaEntrada As System.Boolean
    Private _icDisponivelNaSaida As System.Boolean
    Private _icObrigatorioDigPessoa As System.Boolean
    Private _icPermitirBonificacaoDoacaoBrinde As System.Boolean
    Private _icPermitirCompra As System.Boolean
    Private _icPermitirDevolucaoComodato As System.Boolean
    Private _icPermitirDevolucaoCompra As System.Boolean
    Private _icPermitirDevolucaoDemonstracao As System.Boolean
    Private _icPermitirDevolucaoGarantia As System.Boolean
    Private _icPermitirNotaDeCupom As System.Boolean
    Private _icPermitirOutrasSaida As System.Boolean
    Private _icPermitirPerdaRouboOuDeterioracao As System.Boolean
    Private _icPermitirReclamacaoGarantia As System.Boolean
    Private _icPermitirRemessaConserto As System.Boolean
    Private _icPermitirTransferenciaEntreFiliais As System.Boolean
    Private _icPermitirVendaAntecipada As System.Boolean
    Private _icPermitirVendaComercializacao As System.Boolean
    Private _icPermitirVendaImobilizado As System.Boolean
    Private _icSincronizado As System.Boolean
    Private _icUtilizado As System.Boolean
    Private _noLayOutNF As System.Int32
    Private _noSequencial As System.Int32
    Private _tpEmissao As System.Int32
    Private _tpNumeracao As System.Byte
    Private _dsTipoEmissaoNFE As System.String
    Private _dsTipoControleNumeracaoNF As System.String
    ''' <summary>
    ''' Holds the checksum as last loaded. _clonarObjeto does not copy it and _objetoEIgual does not
    ''' compare it; it is only used by the concurrency check in _validar.
    ''' </summary>
    Private _noCheckSum As System.Int32
    ''' <summary>
    ''' Chooses the persistence path in _salvar and decides whether _validar runs the checksum
    ''' check; setting it never marks the object as changed.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check, so an insert or update reaches the DAL without
    ''' key or checksum validation.
    ''' </summary>
    Private _icSincronizando As System.Boolean
    ''' <summary>
    ''' Shared with every clone made by _clonarObjeto; only the constructor and DefinirBDados assign
    ''' it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: raised by any data property setter whose value actually changes, and cleared
    ''' only at the end of _consultar; Limpar leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Int32
#End Region

#Region " Propriedades "
    ''' <summary>
    ''' CdPessoaUsuaria
    ''' </summary>
    Public Property CdPessoaUsuaria() As System.Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As System.Int32)
            ' The setter pattern shared by the data properties: assigning an equal value (for
            ' example 5 over 5) leaves _icFoiAtualizado untouched, so only real changes count.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' CdSubSerie
    ''' </summary>
    Public Property CdSubSerie() As System.Byte
        Get
            Return _cdSubSerie
        End Get
        Set(ByVal value As System.Byte)
            If _cdSubSerie <> value Then
                _cdSubSerie = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' CdTipoNF
    ''' </summary>
    Public Property CdTipoNF() As System.Byte
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal value As System.Byte)
            ' CdTipoNF is a Byte (0 to 255); 0 is the value _consultar and _validar treat as not
            ' informed, since comparing with Nothing tests for 0.
            If _cdTipoNF <> value Then
                _cdTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' DsModeloNF
    ''' </summary>
    Public Property DsModeloNF() As System.String
        Get
            Return _dsModeloNF
        End Get
        Set(ByVal value As System.String)
            ' VB string comparison treats Nothing and "" as equal, so setting "" on a field that
            ' is still Nothing (a fresh object) does not raise the dirty flag.
            If _dsModeloNF <> value Then
                _dsModeloNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' DsSerie
    ''' </summary>
    Public Property DsSerie() As System.String
        Get
            Return _dsSerie
        End Get
        Set(ByVal value As System.String)
            If _dsSerie <> value Then
                _dsSerie = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' DsTipoNF
    ''' </summary>
    Public Property DsTipoNF() As System.String
        Get
            Return _dsTipoNF
        End Get
        Set(ByVal value As System.String)
            If _dsTipoNF <> value Then
                _dsTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcDisponivelNaEntrada
    ''' </summary>
    Public Property IcDisponivelNaEntrada() As System.Boolean
        Get
            Return _icDisponivelNaEntrada
        End Get
        Set(ByVal value As System.Boolean)
            If _icDisponivelNaEntrada <> value Then
                _icDisponivelNaEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcDisponivelNaSaida
    ''' </summary>
    Public Property IcDisponivelNaSaida() As System.Boolean
        Get
            Return _icDisponivelNaSaida
        End Get
        Set(ByVal value As System.Boolean)
            If _icDisponivelNaSaida <> value Then
                _icDisponivelNaSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcObrigatorioDigPessoa
    ''' </summary>
    Public Property IcObrigatorioDigPessoa() As System.Boolean
        Get
            Return _icObrigatorioDigPessoa
        End Get
        Set(ByVal value As System.Boolean)
            If _icObrigatorioDigPessoa <> value Then
                _icObrigatorioDigPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirBonificacaoDoacaoBrinde
    ''' </summary>
    Public Property IcPermitirBonificacaoDoacaoBrinde() As System.Boolean
        Get
            Return _icPermitirBonificacaoDoacaoBrinde
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirBonificacaoDoacaoBrinde <> value Then
                _icPermitirBonificacaoDoacaoBrinde = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirCompra
    ''' </summary>
    Public Property IcPermitirCompra() As System.Boolean
        Get
            Return _icPermitirCompra
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirCompra <> value Then
                _icPermitirCompra = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirDevolucaoComodato
    ''' </summary>
    Public Property IcPermitirDevolucaoComodato() As System.Boolean
        Get
            Return _icPermitirDevolucaoComodato
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirDevolucaoComodato <> value Then
                _icPermitirDevolucaoComodato = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirDevolucaoCompra
    ''' </summary>
    Public Property IcPermitirDevolucaoCompra() As System.Boolean
        Get
            Return _icPermitirDevolucaoCompra
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirDevolucaoCompra <> value Then
                _icPermitirDevolucaoCompra = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirDevolucaoDemonstracao
    ''' </summary>
    Public Property IcPermitirDevolucaoDemonstracao() As System.Boolean
        Get
            Return _icPermitirDevolucaoDemonstracao
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirDevolucaoDemonstracao <> value Then
                _icPermitirDevolucaoDemonstracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirDevolucaoGarantia
    ''' </summary>
    Public Property IcPermitirDevolucaoGarantia() As System.Boolean
        Get
            Return _icPermitirDevolucaoGarantia
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirDevolucaoGarantia <> value Then
                _icPermitirDevolucaoGarantia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirNotaDeCupom
    ''' </summary>
    Public Property IcPermitirNotaDeCupom() As System.Boolean
        Get
            Return _icPermitirNotaDeCupom
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirNotaDeCupom <> value Then
                _icPermitirNotaDeCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirOutrasSaida
    ''' </summary>
    Public Property IcPermitirOutrasSaida() As System.Boolean
        Get
            Return _icPermitirOutrasSaida
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirOutrasSaida <> value Then
                _icPermitirOutrasSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirPerdaRouboOuDeterioracao
    ''' </summary>
    Public Property IcPermitirPerdaRouboOuDeterioracao() As System.Boolean
        Get
            Return _icPermitirPerdaRouboOuDeterioracao
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirPerdaRouboOuDeterioracao <> value Then
                _icPermitirPerdaRouboOuDeterioracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirReclamacaoGarantia
    ''' </summary>
    Public Property IcPermitirReclamacaoGarantia() As System.Boolean
        Get
            Return _icPermitirReclamacaoGarantia
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirReclamacaoGarantia <> value Then
                _icPermitirReclamacaoGarantia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirRemessaConserto
    ''' </summary>
    Public Property IcPermitirRemessaConserto() As System.Boolean
        Get
            Return _icPermitirRemessaConserto
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirRemessaConserto <> value Then
                _icPermitirRemessaConserto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirTransferenciaEntreFiliais
    ''' </summary>
    Public Property IcPermitirTransferenciaEntreFiliais() As System.Boolean
        Get
            Return _icPermitirTransferenciaEntreFiliais
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirTransferenciaEntreFiliais <> value Then
                _icPermitirTransferenciaEntreFiliais = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirVendaAntecipada
    ''' </summary>
    Public Property IcPermitirVendaAntecipada() As System.Boolean
        Get
            Return _icPermitirVendaAntecipada
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirVendaAntecipada <> value Then
                _icPermitirVendaAntecipada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirVendaComercializacao
    ''' </summary>
    Public Property IcPermitirVendaComercializacao() As System.Boolean
        Get
            Return _icPermitirVendaComercializacao
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirVendaComercializacao <> value Then
                _icPermitirVendaComercializacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcPermitirVendaImobilizado
    ''' </summary>
    Public Property IcPermitirVendaImobilizado() As System.Boolean
        Get
            Return _icPermitirVendaImobilizado
        End Get
        Set(ByVal value As System.Boolean)
            If _icPermitirVendaImobilizado <> value Then
                _icPermitirVendaImobilizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcSincronizado
    ''' </summary>
    Public Property IcSincronizado() As System.Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As System.Boolean)
            ' A stored flag that is loaded, cloned and compared like the other data flags; it is
            ' separate from IcSincronizando, which only steers _validar.
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' IcUtilizado
    ''' </summary>
    Public Property IcUtilizado() As System.Boolean
        Get
            Return _icUtilizado
        End Get
        Set(ByVal value As System.Boolean)
            If _icUtilizado <> value Then
                _icUtilizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoLayOutNF
    ''' </summary>
    Public Property NoLayOutNF() As System.Int32
        Get
            Return _noLayOutNF
        End Get
        Set(ByVal value As System.Int32)
            If _noLayOutNF <> value Then
                _noLayOutNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoSequencial
    ''' </summary>
    Public Property NoSequencial() As System.Int32
        Get
            Return _noSequencial
        End Get
        Set(ByVal value As System.Int32)
            If _noSequencial <> value Then
                _noSequencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' TpEmissao
    ''' </summary>
    Public Property TpEmissao() As System.Int32
        Get
            Return _tpEmissao
        End Get
        Set(ByVal value As System.Int32)
            If _tpEmissao <> value Then
                _tpEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' TpNumeracao
    ''' </summary>
    Public Property TpNumeracao() As System.Byte
        Get
            Return _tpNumeracao
        End Get
        Set(ByVal value As System.Byte)
            If _tpNumeracao <> value Then
                _tpNumeracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' DsTipoEmissaoNFE
    ''' </summary>
    Public Property DsTipoEmissaoNFE() As System.String
        Get
            Return _dsTipoEmissaoNFE
        End Get
        Set(ByVal value As System.String)
            ' Filled by _consultar but neither copied by _clonarObjeto nor compared by
            ' _objetoEIgual, so a change to this property alone is not seen by
            ' _registroFoiAlterado and _alterar sends no update for it.
            If _dsTipoEmissaoNFE <> value Then
                _dsTipoEmissaoNFE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' DsTipoControleNumeracaoNF
    ''' </summary>
    Public Property DsTipoControleNumeracaoNF() As System.String
        Get
            Return _dsTipoControleNumeracaoNF
        End Get
        Set(ByVal value As System.String)
            ' Same as DsTipoEmissaoNFE: loaded, but outside the clone-and-compare set used to
            ' decide whether an update is sent.
            If _dsTipoControleNumeracaoNF <> value Then
                _dsTipoControleNumeracaoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoCheckSum
    ''' </summary>
    ''' <remarks>Usado para controle de concorrência</remarks>
    Public Property NoCheckSum() As System.Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As System.Int32)
            ' Unlike the data properties, this setter never raises the dirty flag. In Alteracao
            ' mode, _validar compares this value with the checksum currently stored, so it must
            ' still hold what the last _consultar read.
            _noCheckSum = value
        End Set
    End Property
    ''' <summary>
    ''' NoEdicaoObjeto
    ''' </summary>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As System.Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As System.Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the reference can only be replaced through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region " Métodos "
    ''' <summary>
    ''' Atribui valores padrões aos atributos do tipo primitivo desta classe
    ''' </summary>
    Public Sub Limpar()
        ' Writes the defaults straight to the fields, bypassing the setters. _icFoiAtualizado,
        ' _noEdicaoObjeto, _icSincronizando and _BDados therefore keep their current values, and
        ' FoiAtualizado answers the same before and after this call.
        _cdPessoaUsuaria = 0
        _cdSubSerie = 0
        _cdTipoNF = 0
        _dsModeloNF = String.Empty
        _dsSerie = String.Empty
        _dsTipoNF = String.Empty
        _icDisponivelNaEntrada = False
        _icDisponivelNaSaida = False
        _icObrigatorioDigPessoa = False
        _icPermitirBonificacaoDoacaoBrinde = False
        _icPermitirCompra = False
        _icPermitirDevolucaoComodato = False
        _icPermitirDevolucaoCompra = False
        _icPermitirDevolucaoDemonstracao = False
        _icPermitirDevolucaoGarantia = False
        _icPermitirNotaDeCupom = False
        _icPermitirOutrasSaida = False
        _icPermitirPerdaRouboOuDeterioracao = False
        _icPermitirReclamacaoGarantia = False
        _icPermitirRemessaConserto = False
        _icPermitirTransferenciaEntreFiliais = False
        _icPermitirVendaAntecipada = False
        _icPermitirVendaComercializacao = False
        _icPermitirVendaImobilizado = False
        _icSincronizado = False
        _icUtilizado = False
        _noLayOutNF = 0
        _noSequencial = 0
        _tpEmissao = 0
        _tpNumeracao = 0
        _dsTipoEmissaoNFE = String.Empty
        _dsTipoControleNumeracaoNF = String.Empty
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' Verifica se o objeto TipoNFBO foi atualizado desde a última consulta no banco de dados
    ''' </summary>
    ''' <returns>Object de retorno</returns>
    Public Function FoiAtualizado() As Boolean
        ' Returns True once any data property setter has changed a value since construction or the
        ' last _consultar. Changes to NoCheckSum, NoEdicaoObjeto and IcSincronizando never affect
        ' it.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database reference used by later _consultar, _salvar, _excluir and validation
    ''' calls; clones made after this call get the new reference.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Comparing a numeric property with Nothing tests for 0, so both key parts must be
        ' non-zero. For example, CdPessoaUsuaria 12 with CdTipoNF 0 throws before any DAL call.
        If Me.CdPessoaUsuaria = nothing OrElse Me.CdTipoNF = nothing Then
            Throw New Exception("Erro na consulta da TipoNF, não foi informado o código para pesquisa")
        End If

        ' The DAL is requested from FabricaDeDados on each call; the object keeps no DAL of its
        ' own.
        Dim _DAL As ITipoNFDAL = FabricaDeDados.FabricarTipoNFDAL
        Dim dtrTipoNF As Common.DbDataReader = Nothing

        Try
            dtrTipoNF = _DAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, -1, -1)
            ' Only the first row is used. With no row, every property keeps its current value, yet
            ' the dirty flag is still cleared below, so the object looks freshly loaded.
            If dtrTipoNF.Read Then
                ' Each column is tested for DBNull before assignment. Values go through the
                ' property setters, which may raise the dirty flag while loading; the flag is
                ' reset after the last column.
                If dtrTipoNF("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    ' The reader returns Object, and the value is converted implicitly to the
                    ' property type on assignment.
                    Me.CdPessoaUsuaria = dtrTipoNF("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If dtrTipoNF("Cd_SubSerie") IsNot DBNull.Value Then
                    ' The column value is converted to Brivilio assignment, so a stored value
                    ' outside 0 to 255 raises an OverflowException and stops the load. The same
                    ' holds for Cd_TipoNF and Tp_Numeracao.
                    Me.CdSubSerie = dtrTipoNF("Cd_SubSerie")
                Else
                    Me.CdSubSerie = Nothing
                End If
                If dtrTipoNF("Cd_TipoNF") IsNot DBNull.Value Then
                    Me.CdTipoNF = dtrTipoNF("Cd_TipoNF")
                Else
                    Me.CdTipoNF = Nothing
                End If
                ' A null text column loads as String.Empty rather than Nothing; under VB string
                ' comparison this still matches an unset Nothing value.
                If dtrTipoNF("Ds_ModeloNF") IsNot DBNull.Value Then
                    Me.DsModeloNF = dtrTipoNF("Ds_ModeloNF")
                Else
                    Me.DsModeloNF = String.Empty
                End If
                If dtrTipoNF("Ds_Serie") IsNot DBNull.Value Then
                    Me.DsSerie = dtrTipoNF("Ds_Serie")
                Else
                    Me.DsSerie = String.Empty
                End If
                If dtrTipoNF("Ds_TipoNF") IsNot DBNull.Value Then
                    Me.DsTipoNF = dtrTipoNF("Ds_TipoNF")
                Else
                    Me.DsTipoNF = String.Empty
                End If
                ' A null flag column loads as False, which cannot be told apart from a stored
                ' False.
                If dtrTipoNF("Ic_DisponivelNaEntrada") IsNot DBNull.Value Then
                    Me.IcDisponivelNaEntrada = dtrTipoNF("Ic_DisponivelNaEntrada")
                Else
                    Me.IcDisponivelNaEntrada = False
                End If
                If dtrTipoNF("Ic_DisponivelNaSaida") IsNot DBNull.Value Then
                    Me.IcDisponivelNaSaida = dtrTipoNF("Ic_DisponivelNaSaida")
                Else
                    Me.IcDisponivelNaSaida = False
                End If
                If dtrTipoNF("Ic_ObrigatorioDigPessoa") IsNot DBNull.Value Then
                    Me.IcObrigatorioDigPessoa = dtrTipoNF("Ic_ObrigatorioDigPessoa")
                Else
                    Me.IcObrigatorioDigPessoa = False
                End If
                If dtrTipoNF("Ic_PermitirBonificacaoDoacaoBrinde") IsNot DBNull.Value Then
                    Me.IcPermitirBonificacaoDoacaoBrinde = dtrTipoNF("Ic_PermitirBonificacaoDoacaoBrinde")
                Else
                    Me.IcPermitirBonificacaoDoacaoBrinde = False
                End If
                If dtrTipoNF("Ic_PermitirCompra") IsNot DBNull.Value Then
                    Me.IcPermitirCompra = dtrTipoNF("Ic_PermitirCompra")
                Else
                    Me.IcPermitirCompra = False
                End If
                If dtrTipoNF("Ic_PermitirDevolucaoComodato") IsNot DBNull.Value Then
                    Me.IcPermitirDevolucaoComodato = dtrTipoNF("Ic_PermitirDevolucaoComodato")
                Else
                    Me.IcPermitirDevolucaoComodato = False
                End If
                If dtrTipoNF("Ic_PermitirDevolucaoCompra") IsNot DBNull.Value Then
                    Me.IcPermitirDevolucaoCompra = dtrTipoNF("Ic_PermitirDevolucaoCompra")
                Else
                    Me.IcPermitirDevolucaoCompra = False
                End If
                If dtrTipoNF("Ic_PermitirDevolucaoDemonstracao") IsNot DBNull.Value Then
                    Me.IcPermitirDevolucaoDemonstracao = dtrTipoNF("Ic_PermitirDevolucaoDemonstracao")
                Else
                    Me.IcPermitirDevolucaoDemonstracao = False
                End If
                If dtrTipoNF("Ic_PermitirDevolucaoGarantia") IsNot DBNull.Value Then
                    Me.IcPermitirDevolucaoGarantia = dtrTipoNF("Ic_PermitirDevolucaoGarantia")
                Else
                    Me.IcPermitirDevolucaoGarantia = False
                End If
                If dtrTipoNF("Ic_PermitirNotaDeCupom") IsNot DBNull.Value Then
                    Me.IcPermitirNotaDeCupom = dtrTipoNF("Ic_PermitirNotaDeCupom")
                Else
                    Me.IcPermitirNotaDeCupom = False
                End If
                If dtrTipoNF("Ic_PermitirOutrasSaida") IsNot DBNull.Value Then
                    Me.IcPermitirOutrasSaida = dtrTipoNF("Ic_PermitirOutrasSaida")
                Else
                    Me.IcPermitirOutrasSaida = False
                End If
                If dtrTipoNF("Ic_PermitirPerdaRouboOuDeterioracao") IsNot DBNull.Value Then
                    Me.IcPermitirPerdaRouboOuDeterioracao = dtrTipoNF("Ic_PermitirPerdaRouboOuDeterioracao")
                Else
                    Me.IcPermitirPerdaRouboOuDeterioracao = False
                End If
                If dtrTipoNF("Ic_PermitirReclamacaoGarantia") IsNot DBNull.Value Then
                    Me.IcPermitirReclamacaoGarantia = dtrTipoNF("Ic_PermitirReclamacaoGarantia")
                Else
                    Me.IcPermitirReclamacaoGarantia = False
                End If
                If dtrTipoNF("Ic_PermitirRemessaConserto") IsNot DBNull.Value Then
                    Me.IcPermitirRemessaConserto = dtrTipoNF("Ic_PermitirRemessaConserto")
                Else
                    Me.IcPermitirRemessaConserto = False
                End If
                If dtrTipoNF("Ic_PermitirTransferenciaEntreFiliais") IsNot DBNull.Value Then
                    Me.IcPermitirTransferenciaEntreFiliais = dtrTipoNF("Ic_PermitirTransferenciaEntreFiliais")
                Else
                    Me.IcPermitirTransferenciaEntreFiliais = False
                End If
                If dtrTipoNF("Ic_PermitirVendaAntecipada") IsNot DBNull.Value Then
                    Me.IcPermitirVendaAntecipada = dtrTipoNF("Ic_PermitirVendaAntecipada")
                Else
                    Me.IcPermitirVendaAntecipada = False
                End If
                If dtrTipoNF("Ic_PermitirVendaComercializacao") IsNot DBNull.Value Then
                    Me.IcPermitirVendaComercializacao = dtrTipoNF("Ic_PermitirVendaComercializacao")
                Else
                    Me.IcPermitirVendaComercializacao = False
                End If
                If dtrTipoNF("Ic_PermitirVendaImobilizado") IsNot DBNull.Value Then
                    Me.IcPermitirVendaImobilizado = dtrTipoNF("Ic_PermitirVendaImobilizado")
                Else
                    Me.IcPermitirVendaImobilizado = False
                End If
                If dtrTipoNF("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dtrTipoNF("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If dtrTipoNF("Ic_Utilizado") IsNot DBNull.Value Then
                    Me.IcUtilizado = dtrTipoNF("Ic_Utilizado")
                Else
                    Me.IcUtilizado = False
                End If
                ' Nothing for an Int32 is 0, so a null No_LayOutNF, No_Sequencial or Tp_Emissao
                ' loads as 0, the same as a stored 0.
                If dtrTipoNF("No_LayOutNF") IsNot DBNull.Value Then
                    Me.NoLayOutNF = dtrTipoNF("No_LayOutNF")
                Else
                    Me.NoLayOutNF = Nothing
                End If
                If dtrTipoNF("No_Sequencial") IsNot DBNull.Value Then
                    Me.NoSequencial = dtrTipoNF("No_Sequencial")
                Else
                    Me.NoSequencial = Nothing
                End If
                If dtrTipoNF("Tp_Emissao") IsNot DBNull.Value Then
                    Me.TpEmissao = dtrTipoNF("Tp_Emissao")
                Else
                    Me.TpEmissao = Nothing
                End If
                If dtrTipoNF("Tp_Numeracao") IsNot DBNull.Value Then
                    Me.TpNumeracao = dtrTipoNF("Tp_Numeracao")
                Else
                    Me.TpNumeracao = Nothing
                End If
                If dtrTipoNF("Ds_TipoEmissaoNFE") IsNot DBNull.Value Then
                    Me.DsTipoEmissaoNFE = dtrTipoNF("Ds_TipoEmissaoNFE")
                Else
                    Me.DsTipoEmissaoNFE = string.Empty
                End If
                If dtrTipoNF("Ds_TipoControleNumeracaoNF") IsNot DBNull.Value Then
                    Me.DsTipoControleNumeracaoNF = dtrTipoNF("Ds_TipoControleNumeracaoNF")
                Else
                    Me.DsTipoControleNumeracaoNF = string.empty
                End If
                ' Assigned through the setter that does not touch the dirty flag. A null column
                ' loads as 0, and _validar later compares that 0 with the stored value when
                ' altering.
                If dtrTipoNF("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dtrTipoNF("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Cleared only after every column was assigned, so the setter activity during loading
            ' does not count as a user change. If a read throws first, this line is skipped and
            ' the flag keeps whatever the partial load left.
            _icFoiAtualizado = False
        Catch _ex As Exception
            Throw _ex
        Finally
            ' Runs on success and on failure. The Nothing check covers a throw from the DAL call,
            ' in which case the reader was never assigned.
            If dtrTipoNF IsNot Nothing Then
                dtrTipoNF.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for persisting. Every path ends in _incluir or _alterar, and both of them
    ''' validate before touching the DAL.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' An explicit Inclusao or Alteracao skips the existence query. Any other
            ' NoEdicaoObjeto value asks the DAL whether the key pair exists, then updates or
            ' inserts.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim _DAL As ITipoNFDAL
                _DAL = FabricaDeDados.FabricarTipoNFDAL
                ' In this branch NoEdicaoObjeto is not Alteracao, so the _validar call inside
                ' _alterar skips the checksum comparison and only the required-key checks apply.
                If _DAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch _ex As Exception
            Throw _ex
        End Try
    End Sub

    ''' <summary>
    ''' Inserts by handing the whole object to the DAL, not just the key.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim _DAL As ITipoNFDAL
            _DAL = FabricaDeDados.FabricarTipoNFDAL
            ' Validation runs before the insert, so a zero key part stops it with
            ' ErroValidacaoException and nothing is written.
            _validar()
            _DAL._incluir(Me.BDados, Me)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum or a missing key aborts before the extra
            ' database read done by _registroFoiAlterado.
            _validar()
            Dim _DAL As ITipoNFDAL
            _DAL = FabricaDeDados.FabricarTipoNFDAL
            ' The update is sent only when the stored row differs from this object in one of the
            ' compared fields. Otherwise nothing is written and no error is raised.
            If _registroFoiAlterado() Then
                _DAL._alterar(Me.BDados, Me)
            End If
        Catch _ex As Exception
            Throw _ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim _DAL As ITipoNFDAL
            _DAL = FabricaDeDados.FabricarTipoNFDAL
            ' Deletes by the key pair alone, with no validation and no checksum check, so
            ' CdPessoaUsuaria and CdTipoNF must be set before the call.
            _DAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Sub

    ''' <summary>
    ''' Decides by a fresh database read rather than by FoiAtualizado, so a value that was changed
    ''' and then restored counts as no change, at the cost of one query per call.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim _TipoNFBO As TipoNFBO
        ' The clone carries the same key and database reference. Its _consultar then overwrites
        ' the clone's fields with the stored row, leaving this object untouched.
        _TipoNFBO = Me._clonarObjeto()
        ' If no stored row exists, the clone keeps the copied values, compares equal, and the
        ' method returns False. A zero key part makes _consultar throw here.
        _TipoNFBO._consultar()
        ' Example: this object has IcPermitirCompra True while the stored row has False. The
        ' reloaded clone holds False, _objetoEIgual returns False, and this returns True.
        Return Not (Me._objetoEIgual(_TipoNFBO))
    End Function

    Friend Function _clonarObjeto() As TipoNFBO
        ' Built through the constructor with the shared BDados. Values are assigned through the
        ' setters, so the clone's dirty flag may rise, but its own _consultar clears it.
        Dim _TipoNFBO As New TipoNFBO(Me.BDados)
        ' Copies the same 30 properties that _objetoEIgual compares. DsTipoEmissaoNFE,
        ' DsTipoControleNumeracaoNF, NoCheckSum, NoEdicaoObjeto and IcSincronizando are not
        ' copied.
        With _TipoNFBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSubSerie = Me.CdSubSerie
            .CdTipoNF = Me.CdTipoNF
            .DsModeloNF = Me.DsModeloNF
            .DsSerie = Me.DsSerie
            .DsTipoNF = Me.DsTipoNF
            .IcDisponivelNaEntrada = Me.IcDisponivelNaEntrada
            .IcDisponivelNaSaida = Me.IcDisponivelNaSaida
            .IcObrigatorioDigPessoa = Me.IcObrigatorioDigPessoa
            .IcPermitirBonificacaoDoacaoBrinde = Me.IcPermitirBonificacaoDoacaoBrinde
            .IcPermitirCompra = Me.IcPermitirCompra
            .IcPermitirDevolucaoComodato = Me.IcPermitirDevolucaoComodato
            .IcPermitirDevolucaoCompra = Me.IcPermitirDevolucaoCompra
            .IcPermitirDevolucaoDemonstracao = Me.IcPermitirDevolucaoDemonstracao
            .IcPermitirDevolucaoGarantia = Me.IcPermitirDevolucaoGarantia
            .IcPermitirNotaDeCupom = Me.IcPermitirNotaDeCupom
            .IcPermitirOutrasSaida = Me.IcPermitirOutrasSaida
            .IcPermitirPerdaRouboOuDeterioracao = Me.IcPermitirPerdaRouboOuDeterioracao
            .IcPermitirReclamacaoGarantia = Me.IcPermitirReclamacaoGarantia
            .IcPermitirRemessaConserto = Me.IcPermitirRemessaConserto
            .IcPermitirTransferenciaEntreFiliais = Me.IcPermitirTransferenciaEntreFiliais
            .IcPermitirVendaAntecipada = Me.IcPermitirVendaAntecipada
            .IcPermitirVendaComercializacao = Me.IcPermitirVendaComercializacao
            .IcPermitirVendaImobilizado = Me.IcPermitirVendaImobilizado
            .IcSincronizado = Me.IcSincronizado
            .IcUtilizado = Me.IcUtilizado
            .NoLayOutNF = Me.NoLayOutNF
            .NoSequencial = Me.NoSequencial
            .TpEmissao = Me.TpEmissao
            .TpNumeracao = Me.TpNumeracao
        End With
        Return _TipoNFBO
    End Function

    Friend Function _objetoEIgual(ByVal TipoNFBO As TipoNFBO) As Boolean
        ' Returns at the first differing property, in declaration order. String comparisons follow
        ' VB rules, where Nothing equals "", so a description loaded from a null column matches an
        ' unset one.
        With TipoNFBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdSubSerie <> Me.CdSubSerie Then Return False
            If .CdTipoNF <> Me.CdTipoNF Then Return False
            If .DsModeloNF <> Me.DsModeloNF Then Return False
            If .DsSerie <> Me.DsSerie Then Return False
            If .DsTipoNF <> Me.DsTipoNF Then Return False
            If .IcDisponivelNaEntrada <> Me.IcDisponivelNaEntrada Then Return False
            If .IcDisponivelNaSaida <> Me.IcDisponivelNaSaida Then Return False
            If .IcObrigatorioDigPessoa <> Me.IcObrigatorioDigPessoa Then Return False
            If .IcPermitirBonificacaoDoacaoBrinde <> Me.IcPermitirBonificacaoDoacaoBrinde Then Return False
            If .IcPermitirCompra <> Me.IcPermitirCompra Then Return False
            If .IcPermitirDevolucaoComodato <> Me.IcPermitirDevolucaoComodato Then Return False
            If .IcPermitirDevolucaoCompra <> Me.IcPermitirDevolucaoCompra Then Return False
            If .IcPermitirDevolucaoDemonstracao <> Me.IcPermitirDevolucaoDemonstracao Then Return False
            If .IcPermitirDevolucaoGarantia <> Me.IcPermitirDevolucaoGarantia Then Return False
            If .IcPermitirNotaDeCupom <> Me.IcPermitirNotaDeCupom Then Return False
            If .IcPermitirOutrasSaida <> Me.IcPermitirOutrasSaida Then Return False
            If .IcPermitirPerdaRouboOuDeterioracao <> Me.IcPermitirPerdaRouboOuDeterioracao Then Return False
            If .IcPermitirReclamacaoGarantia <> Me.IcPermitirReclamacaoGarantia Then Return False
            If .IcPermitirRemessaConserto <> Me.IcPermitirRemessaConserto Then Return False
            If .IcPermitirTransferenciaEntreFiliais <> Me.IcPermitirTransferenciaEntreFiliais Then Return False
            If .IcPermitirVendaAntecipada <> Me.IcPermitirVendaAntecipada Then Return False
            If .IcPermitirVendaComercializacao <> Me.IcPermitirVendaComercializacao Then Return False
            If .IcPermitirVendaImobilizado <> Me.IcPermitirVendaImobilizado Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .IcUtilizado <> Me.IcUtilizado Then Return False
            If .NoLayOutNF <> Me.NoLayOutNF Then Return False
            If .NoSequencial <> Me.NoSequencial Then Return False
            If .TpEmissao <> Me.TpEmissao Then Return False
            If .TpNumeracao <> Me.TpNumeracao Then Return False
        End With
        ' All 30 compared properties matched; the descriptions and the checksum outside this list
        ' may still differ.
        Return True
    End Function

#Region " Validar "
    ''' <summary>
    ''' Asks the DAL for an identifier using only the database reference; no property of this object
    ''' is passed.
    ''' </summary>
    Private Function _consultarIdentificadorTipoNF(ByRef dal As ITipoNFDAL) As System.Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Throws ErroValidacaoException carrying the error list when any check fails. It returns
    ''' silently otherwise, including right away when IcSincronizando is set.
    ''' </summary>
    Private Sub _validar()
        Dim _DAL As ITipoNFDAL
        _DAL = FabricaDeDados.FabricarTipoNFDAL
        ' Errors are collected instead of thrown one at a time, so a single exception reports
        ' every failed check, each tagged with the property it refers to.
        Dim _listaDeErros As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False
        ' The return happens after the DAL is created but before any check or query runs.
        If Me.IcSincronizando Then
            Return
        End If
        ' Optimistic concurrency check, only in Alteracao mode: the checksum stored for this key
        ' is read and compared with NoCheckSum from the last load. A mismatch, such as 1500 loaded
        ' against 1720 stored now, adds an error attributed to CdTipoNF.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            ' This query runs before the key checks below, so with a zero key part it is issued
            ' for that zero key.
            If _DAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF) <> Me.NoCheckSum Then
                _listaDeErros.Add(New ExceptionValidacaoVO("CdTipoNF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icErro = True
            End If
        End If
        ' Nothing on an Int32 means 0, so a zero key part is reported as "Obrigatório".
        If Me.CdPessoaUsuaria = Nothing Then
            _listaDeErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            _icErro = True
        End If
        If Me.CdTipoNF = Nothing Then
            _listaDeErros.Add(New ExceptionValidacaoVO("CdTipoNF", "Obrigatório"))
            _icErro = True
        End If
        ' Example: CdPessoaUsuaria 0 and CdTipoNF 0 in Inclusao mode produce two list entries and
        ' the message "Erro na validação da Tipo NF 0", with Nothing as the inner exception
        ' argument.
        If _icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo NF {0}", Me.CdTipoNF.ToString), Nothing, _listaDeErros)
        End If
    End Sub

#End Region
#End Region
End Class
