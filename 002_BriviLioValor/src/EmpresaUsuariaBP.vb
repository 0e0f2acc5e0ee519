' Holds the database object and the user record that this business object's operations work with,
' and declares a progress event. A caller has to use a constructor that takes arguments, because
' the parameterless one always throws. The public constructor builds a new BancoDeDados for the
' chosen system module. The Friend constructor takes a BancoDeDados that code in the same assembly
' already holds. Both constructors store the user record as given, and the read-only properties
' return the two stored values.
Partial Public Class EmpresaUsuariaBP
    Inherits Object

#Region "Atributos"
    Dim _BDados As BancoDeDados
    Dim _usuarioVO As Comum.UsuarioVO

#End Region

#Region "Construtores"

    Public Sub New()
        MyBase.New()
        ' Throwing here means an instance can never be created without a module.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        ' Each listed module gets a BancoDeDados built for that same module, with an empty second
        ' argument. A module value not listed matches no Case, so _BDados stays Nothing and BDados
        ' later returns Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorPosSitef
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPosSitef, "")
            Case Comum.Enumerador.ModuloSistema.Faturamento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.ValorComercial
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorComercial, "")
            Case Comum.Enumerador.ModuloSistema.ValorFiscal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorFiscal, "")
            Case Comum.Enumerador.ModuloSistema.ValorIndustrial
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorIndustrial, "")
            Case Comum.Enumerador.ModuloSistema.FrenteCaixa
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FrenteCaixa, "")
            Case Comum.Enumerador.ModuloSistema.ValorPostoCombustivel
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPostoCombustivel, "")
            Case Comum.Enumerador.ModuloSistema.CooperativaSaude
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CooperativaSaude, "")
            Case Comum.Enumerador.ModuloSistema.Almoxarifado
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Almoxarifado, "")
            Case Comum.Enumerador.ModuloSistema.Maxima_Agendamento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Maxima_Agendamento, "")
            Case Comum.Enumerador.ModuloSistema.Dietas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Dietas, "")
        End Select
        ' The user record is stored even when no module matched. Neither ByRef parameter is
        ' assigned here, so the caller's variables keep their values.
        Me._usuarioVO = UsuarioVO
    End Sub

    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        ' No new BancoDeDados is built; whatever the caller passes, including Nothing, is stored
        ' and returned by BDados.
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region


#Region "Eventos"

    Public Event AndamentoEmpresaUsuaria As AndamentoEmpresaUsuariaEventHandler

    Dim _idConexaoCarregada As Integer


    Dim _estoqueBP As EstoqueBP
    Dim _kardexBP As KardexBP
    Dim _notaEntradaBP As NotaEntradaBP

    Dim _fechamentoCartaoBP As FechamentoCartaoBP

#End Region


End Class
