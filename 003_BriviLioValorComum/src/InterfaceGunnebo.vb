Imports System.Runtime.InteropServices

Public Class InterfaceGunnebo

#Region "GC_PDV - Funções de Uso interno"

    ''' <summary>
    ''' Com supervisão, Inicializa a utilização do GC_PDV. Accepta o parâmetro Supervisor. Função utilizada para PDV com Sistema de Automação WEB
    ''' </summary>
    ''' <param name="CaminhoBase">Caminho do Banco de dados de suporte</param>
    ''' <param name="Servidor">Alias do servidor da Base de dados a ser utilizado</param>
    ''' <param name="Pdv">Número do ECF que está realizando o procedimento</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_InicializaEx")>
    Public Shared Function GATECASH_InicializaEx(ByVal CaminhoBase As String, ByVal Servidor As String, ByVal Pdv As Integer) As Integer
    End Function
    ''' <summary>
    ''' Com supervisão, Inicializa a utilização do GC_PDV. Accepta o parâmetro Supervisor. Função utilizada para PDV com Sistema de Automação WEB
    ''' </summary>
    ''' <param name="CaminhoBase">Caminho do Banco de dados de suporte</param>
    ''' <param name="Servidor">Alias do servidor da Base de dados a ser utilizado</param>
    ''' <param name="Pdv">Número do ECF que está realizando o procedimento</param>
    ''' <param name="CaminhoLog">Caminho do log de Erros</param>
    ''' <returns></returns>
    ''' <remarks>Retorna Integer</remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_InicializaEx2")>
    Public Shared Function GATECASH_InicializaEx2(ByVal CaminhoBase As String, ByVal Servidor As String, ByVal Pdv As Integer, ByVal CaminhoLog As String) As Integer
    End Function
    ''' <summary>
    ''' Inicializa a utilização do GC_PDV. Função utilizada para PDV com Sistema de Automação
    ''' </summary>
    ''' <param name="CaminhoBase">Caminho do Banco de dados de suporte</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_Inicializa")>
    Public Shared Function GATECASH_Inicializa(ByVal CaminhoBase As String) As Integer
    End Function
    ''' <summary>
    ''' Finaliza a utilização do GC_PDV. Desativando a disponibilidade do componente
    ''' </summary>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_Finaliza")>
    Public Shared Function GATECASH_Finaliza() As Integer
    End Function
    ''' <summary>
    ''' Abre um PDV. Utilizado por aplicativos sem supervisão (PBV e ECW atual)
    ''' </summary>
    ''' <param name="Funcionario">Código do funcionário (Alterado para String)</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_AbrePdv")>
    Public Shared Function GATECASH_AbrePdv(ByVal Funcionario As String) As Integer
    End Function
    ''' <summary>
    ''' Abre um PDV com Supervisão. Utilizada por aplicativos com supervisão
    ''' </summary>
    ''' <param name="Funcionario">Código do funcionário(Alterado para String)</param>
    ''' <param name="Codigo">Código do PDV</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_AbrePdvEx")>
    Public Shared Function GATECASH_AbrePdvEx(ByVal Funcionario As String, ByVal Codigo As String) As Integer
    End Function
    ''' <summary>
    ''' Fecha um PDV
    ''' </summary>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_FechaPdv")>
    Public Shared Function GATECASH_FechaPdv() As Integer
    End Function
    ''' <summary>
    ''' Realiza um suprimento no caixa
    ''' </summary>
    ''' <param name="FormaPagamento">Forma de pagamento</param>
    ''' <param name="Complemento">Complemento</param>
    ''' <param name="Valor">Valor</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_Suprimento")>
    Public Shared Function GATECASH_Suprimento(ByVal FormaPagamento As String, ByVal Complemento As String, ByVal Valor As Double) As Integer
    End Function
    ''' <summary>
    ''' Realiza uma sangria no caixa
    ''' </summary>
    ''' <param name="Complemento">Complemento</param>
    ''' <param name="Valor">Valor da sangria</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_Sangria")>
    Public Shared Function GATECASH_Sangria(ByVal Complemento As String, ByVal Valor As Double) As Integer
    End Function
    ''' <summary>
    ''' Realiza uma operação
    ''' </summary>
    ''' <param name="Operacao">Nome da Operação</param>
    ''' <param name="Complemento">Complemento</param>
    ''' <param name="Valor">Valor</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_Operacao")>
    Public Shared Function GATECASH_Operacao(ByVal Operacao As String, ByVal Complemento As String, ByVal Valor As Double) As Integer
    End Function
    ''' <summary>
    ''' Abre ou Fecha a gaveta
    ''' </summary>
    ''' <param name="Aberta">Status atual da gaveta / 1 = Abre, 0 = Fecha.</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_Gaveta")>
    Public Shared Function GATECASH_Gaveta(ByVal Aberta As Integer) As Integer
    End Function
#End Region

#Region "GC_Supervisor - Abertura de Documentos"
    ''' <summary>
    ''' Abre um Cupom Fiscal.
    ''' </summary>
    ''' <returns>Retorna Integer</returns>
    ''' <param name="Codigo">Código da pré venda</param>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_AbreCupom")>
    Public Shared Function GATECASH_AbreCupom(ByVal Codigo As Integer) As Integer
    End Function

    ''' <summary>
    ''' Abre um documento não fiscal
    ''' </summary>
    ''' <param name="Nome">Nome de identificação do documento</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_AbreDocumento")>
    Public Shared Function GATECASH_AbreDocumento(ByVal Nome As String) As Integer
    End Function

    ''' <summary>
    ''' Fecha um Cupom Fiscal ou Documento Não Fiscal
    ''' </summary>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_FechaDocumento")>
    Public Shared Function GATECASH_FechaDocumento() As Integer
    End Function

    ''' <summary>
    ''' Fecha um Cupom Fiscal ou Documento Não Fiscal
    ''' </summary>
    ''' <param name="Codigo">Código da pré-venda a ser baixado AutoSystem as</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_FechaDocumentoCod")>
    Public Shared Function GATECASH_FechaDocumentoCod(ByVal Codigo As Integer) As Integer
    End Function

    ''' <summary>
    ''' Cancela o Cupom Fiscal em aberto
    ''' </summary>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_CancelaCupom")>
    Public Shared Function GATECASH_CancelaCupom() As Integer
    End Function

    ''' <summary>
    ''' Cancela uma pré venda. Se o código for igual a Zero o parâmetro é ignorado
    ''' </summary>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_CancelaCupomEx")>
    Public Shared Function GATECASH_CancelaCupomEx(ByVal Codigo As Integer) As Integer
    End Function
#End Region

#Region "GC_Cliente - Informação do Cliente"

    ''' <summary>
    ''' Informa o cliente (Alterações 14/03/2016 Alterado p/ Variant)
    ''' </summary>
    ''' <param name="Cliente">Dados do cliente</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_InformaCliente")>
    Public Shared Function GATECASH_InformaCliente(ByVal Cliente As String) As Integer
    End Function
    ''' <summary>
    ''' Informa o cliente (Alterações 14/03/2016 Alterado p/ Variant)
    ''' </summary>
    ''' <param name="Cliente">Dados do cliente</param>
    ''' <param name="Codigo">Código da Pré-venda</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_InformaClienteEx")>
    Public Shared Function GATECASH_InformaClienteEx(ByVal Cliente As String, ByVal Codigo As String) As Integer
    End Function
#End Region

#Region "GC_VendeItem - Uso restrito"

    ''' <summary>
    ''' Aplica um valor de diferença para o último item informado (acréscimo)
    ''' </summary>
    ''' <param name="Diferenca">Valor da diferença, Positivo = Acréscimo, Negativo = Desconto</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_DiferencaCupom")>
    Public Shared Function GATECASH_DiferencaCupom(ByVal Diferenca As Double) As Integer
    End Function


    ''' <summary>
    ''' Vende um item - PBV
    ''' </summary>
    ''' <param name="Sequencia">Sequencia do item desejado, no caso dos produtos fracionados é o 0 (zero)</param>
    ''' <param name="Codigo">Código do produto</param>
    ''' <param name="Descricao">Descrição do produto</param>
    ''' <param name="Quantidade">Quantidade vendida, Para kit é sempre 1 (um)</param>
    ''' <param name="ValorUnitario">Valor unitário do produto</param>
    ''' <param name="Indice">Índice de tributação</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_VendeItem")>
    Public Shared Function GATECASH_VendeItem(ByVal Sequencia As Integer, ByVal Codigo As String, ByVal Descricao As String, ByVal Quantidade As Double, ByVal ValorUnitario As Double, ByVal Indice As Integer) As Integer
    End Function

    ''' <summary>
    ''' Vende um item - Automação Web
    ''' </summary>
    ''' <param name="Sequencia">Sequencia do item desejado, no caso dos produtos fracionados é o 0 (zero)</param>
    ''' <param name="Codigo">Código do produto</param>
    ''' <param name="Descricao">Descrição do produto</param>
    ''' <param name="Quantidade">Quantidade vendida, Para kit é sempre 1 (um)</param>
    ''' <param name="ValorUnitario">Valor unitário do produto</param>
    ''' <param name="Unitario">Define se a venda é Unitaria, True = Sim, False = Não</param>
    ''' <param name="Escaneado">Define se a venda é scanner ou SAT, True = Sim, False = Não</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_VendeItemEx")>
    Public Shared Function GATECASH_VendeItemEx(ByVal Sequencia As Integer, ByVal Codigo As String, ByVal Descricao As String, ByVal Quantidade As Double, ByVal ValorUnitario As Double, ByVal Unitario As Boolean, ByVal Escaneado As Boolean) As Integer
    End Function

    ''' <summary>
    ''' Vende um item - Automação Web - Sem consistência
    ''' </summary>
    ''' <param name="Sequencia">Sequencia do item desejado, no caso dos produtos fracionados é o 0 (zero)</param>
    ''' <param name="Codigo">Código do produto</param>
    ''' <param name="Descricao">Descrição do produto</param>
    ''' <param name="Quantidade">Quantidade vendida, Para kit é sempre 1 (um)</param>
    ''' <param name="ValorUnitario">Valor Unitário do produto </param>
    ''' <param name="Unitario">Define se a venda é Unitaria, True = Sim, False = Não</param>
    ''' <param name="Escaneado">Define se a venda é scanner ou SAT, True = Sim, False = Não</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_VendeItemFp")>
    Public Shared Function GATECASH_VendeItemFp(ByVal Sequencia As Integer, ByVal Codigo As String, ByVal Descricao As String, ByVal Quantidade As Double, ByVal ValorUnitario As Double, ByVal Unitario As Boolean, ByVal Escaneado As Boolean) As Integer
    End Function
#End Region

#Region "GC_Supervisor - Supervisão"

    ''' <summary>
    ''' Deste ponto em diante todos os procedimentos serão supervisionados pelo 
    ''' usuário informado any leitor de cupom magnético
    ''' </summary>
    ''' <param name="Supervisor">Login do supervisor (Operador)</param>
    ''' <param name="Codigo">Senha do supervisor (Operador)</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_InformaSupervisor")>
    Public Shared Function GATECASH_InformaSupervisor(ByVal Supervisor As String, ByVal Codigo As String) As Integer
    End Function

#End Region

#Region "GC_PDV - Ferramentas"
    ''' <summary>
    ''' Desmagnetizar os cartões de Cupom na cabine de decodificação
    ''' </summary>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_Desmagnetizacao")>
    Public Shared Function GATECASH_Desmagnetizacao() As Integer
    End Function

    ''' <summary>
    ''' Recebe um item do spool de impressão e adiciona a pré-venda
    ''' </summary>
    ''' <param name="Sequencia">Sequencia do item desejado, no caso dos produtos fracionados é o 0 (zero)</param>
    ''' <param name="Codigo">Código do produto</param>
    ''' <param name="Descricao">Descrição do produto</param>
    ''' <param name="Quantidade">Quantidade vendida, Para kit é sempre 1 (um)</param>
    ''' <param name="ValorUnitario">Valor unitário do produto</param>
    ''' <param name="Indice">Índice de tributação</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_RecebeItem")>
    Public Shared Function GATECASH_RecebeItem(ByVal Sequencia As Integer, ByVal Codigo As String, ByVal Descricao As String, ByVal Quantidade As Double, ByVal ValorUnitario As Double, ByVal Indice As Integer) As Integer
    End Function

    ''' <summary>
    ''' Informa um item da pré-venda de uso geral
    ''' </summary>
    ''' <param name="Nome">Nome do item</param>
    ''' <param name="Complemento">Complemento</param>
    ''' <param name="Valor">Valor do complemento</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_InformaDetalhe")>
    Public Shared Function GATECASH_InformaDetalhe(ByVal Nome As String, ByVal Complemento As String, ByVal Valor As Double) As Integer
    End Function
#End Region

#Region "GC_Consulta - Verificação de Produtos"

    ''' <summary>
    ''' Envia a descrição do produto para o leitor
    ''' </summary>
    ''' <param name="Codigo">Código do produto</param>
    ''' <param name="Descricao">Decrição do produto</param>
    ''' <param name="ValorUnitario">Valor do produto</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_ConsultaProduto")>
    Public Shared Function GATECASH_ConsultaProduto(ByVal Codigo As String, ByVal Descricao As String, ByVal ValorUnitario As Double) As Integer
    End Function
#End Region

#Region "GC_Diferenca - Tratamento de diferenças"

    ''' <summary>
    ''' Cancela um item 
    ''' </summary>
    ''' <param name="Sequencia">Sequencia do item desejado, no caso dos produtos fracionados é o 0 (zero)</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_CancelaItem")>
    Public Shared Function GATECASH_CancelaItem(ByVal Sequencia As Integer) As Integer
    End Function

    ''' <summary>
    ''' Aplica uma diferença em um item
    ''' </summary>
    ''' <param name="Sequencia">Sequencia do item desejado, no caso dos produtos fracionados é o 0 (zero)</param>
    ''' <param name="Diferenca">Valor da diferença</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_DiferencaItem")>
    Public Shared Function GATECASH_DiferencaItem(ByVal Sequencia As Integer, ByVal Diferenca As Double) As Integer
    End Function

    ''' <summary>
    ''' Aplica uma diferença em um item, informando o motivo do cancelamento
    ''' </summary>
    ''' <param name="Sequencia">Sequencia do item desejado, no caso dos produtos fracionados é o 0 (zero)</param>
    ''' <param name="Diferenca">Valor da diferença</param>
    ''' <param name="Motivo">Motivo da Diferença</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_DiferencaItemEx")>
    Public Shared Function GATECASH_DiferencaItemEx(ByVal Sequencia As Integer, ByVal Diferenca As Double, ByVal Motivo As String) As Integer
    End Function
#End Region

#Region "GC_Pagamento - Operações de Pagamento"

    ''' <summary>
    ''' Informa uma forma de pagamento
    ''' </summary>
    ''' <param name="FormaPagamento">Forma de pagamento</param>
    ''' <param name="Complemento">Complemento</param>
    ''' <param name="Valor">Valor</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_FormaPagamento")>
    Public Shared Function GATECASH_FormaPagamento(ByVal FormaPagamento As String, ByVal Complemento As String, ByVal Valor As Double) As Integer
    End Function

    ''' <summary>
    ''' Cancela um pagamento
    ''' </summary>
    ''' <param name="FormaPagamento">Forma de pagamento</param>
    ''' <param name="Complemento">Complemento</param>
    ''' <param name="Valor">Valor</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_CancelaPagamento")>
    Public Shared Function GATECASH_CancelaPagamento(ByVal FormaPagamento As String, ByVal Complemento As String, ByVal Valor As Double) As Integer
    End Function

    ''' <summary>
    ''' Informa um error ocorrido, bloqueando as operações de caixa até que seja saneada a situação 
    ''' </summary>
    ''' <param name="CodigoErro">Caso o código do error seja igual a Zero</param>
    ''' <param name="NomeErro">uma descrição de Erro genérico será apresentado</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_ErroGenerico")>
    Public Shared Function GATECASH_ErroGenerico(ByVal CodigoErro As String, ByVal NomeErro As String) As Integer
    End Function

    ''' <summary>
    ''' Informa um alerta ocorrido durante as operações do PDV. Um alerta tem prescidência (ordem de apresentação) sobre outro alerta menos importante.
    ''' Caso o código do ocorrência seja igual a Zero, um alerta genérico será apresentado.
    ''' </summary>
    ''' <param name="CodigoAlerta">Código do ocorrência</param>
    ''' <param name="NomeAlerta">Nome de uma mensagem de alerta PERSONALIZADA.
    ''' Para que seja apresentada ao lado do código informado</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_AlertaGenerico")>
    Public Shared Function GATECASH_AlertaGenerico(ByVal CodigoAlerta As String, ByVal NomeAlerta As String) As Integer
    End Function

    ''' <summary>
    ''' Informa uma ocorrência durante as operações do PDV. Uma ocorrência é apenas exibida como informação mas não bloqueia o PDV.
    ''' Caso o código do ocorrência seja igual a Zero, um aviso de ocorrência genérica de sistema será apresentado.
    ''' </summary>
    ''' <param name="CodigoOcorrencia">Código do error</param>
    ''' <param name="NomeOcorrencia">Descrição de uma ocorrência PERSONALIZADA
    ''' Para que seja apresentada ao lado do código informado)</param>
    ''' <returns>Retorna Integer</returns>
    ''' <remarks></remarks>
    <DllImport("C:\Valor5\Gunnebo\GCPlug.dll", EntryPoint:="GATECASH_OcorrenciaGenerico")>
    Public Shared Function GATECASH_OcorrenciaGenerico(ByVal CodigoOcorrencia As String, ByVal NomeOcorrencia As String) As Integer
    End Function
#End Region

End Class
