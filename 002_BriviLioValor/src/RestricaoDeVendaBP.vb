' Holds the BancoDeDados and UsuarioVO that every operation of this class reaches through the
' BDados and usuarioVO properties. The parameterless constructor always throws
' ContrutorBPSemModuloException, so an instance can only be made from a system module or from an
' existing BancoDeDados. The public constructor builds a new BancoDeDados for each listed
' ModuloSistema value, always passing an empty second argument; a value missing from the Select
' leaves _BDados as Nothing, and any later call that uses BDados would then fail. The Friend
' constructor reuses a BancoDeDados the caller already holds, so this BP and the caller share one
' database object. Although both constructors take their arguments ByRef, they only read them, so
' the caller's variables are left unchanged.
Partial Public Class RestricaoDeVendaBP
   Private _BDados As BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RestricaoDeVendaBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CreditoDeCarbono
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CreditoDeCarbono, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Comercializacao
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Comercializacao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ECommerce
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ECommerce, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.IntegracaoBancaria
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.IntegracaoBancaria, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RondoniaCompras
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.RondoniaCompras, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorAgenda
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorAgenda, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorEncomenda
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorEncomenda, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFCe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorNFCe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorCTe
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorCTe, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    Public Event AndamentoRestricaoDeVenda(DsAndamento As String)
End Class
