''' <summary>
''' Holds one sold item as a flat record of forty-three properties. The constructor sets nothing, so
''' unset members keep their defaults: zero for numbers, Nothing for strings and DateTime.MinValue
''' for DtVenda. Many codes and flags, such as NroPedido, Aliquota, Pis, Cancelado and TipoCanc, are
''' kept as String rather than numbers. Quantities, prices, costs, commissions and discounts are
''' Decimal, and identifiers such as NroCupom, CodProduto and IdCupom are Integer. Nothing here
''' validates a value or relates one field to another, so any rule between them is up to the code
''' that fills the record.
''' </summary>
Public Class VendaIntegracaoVO
    Public Property CodVendas As Integer
    Public Property NroPedido As String
    Public Property NroSerie As String
    Public Property NroCupom As Integer
    Public Property CodProduto As Integer
    Public Property IdEmpresa As Integer
    Public Property VrCusto As Decimal
    Public Property VrVenda As Decimal
    Public Property QtDe As Decimal
    Public Property Promocao As String
    Public Property Descricao As String
    Public Property Unidade As String
    Public Property Aliquota As String
    Public Property DtVenda As DateTime
    Public Property Operador As Integer
    Public Property NroItem As Integer
    Public Property CodDpto As Integer
    Public Property CodGrupo As Integer
    Public Property CodSubGrupo As Integer
    Public Property Comissao As Decimal
    Public Property CodVendedor As Integer
    Public Property DescAcre As Decimal
    Public Property Pis As String
    Public Property CodParceiro As Integer
    Public Property State As String
    Public Property Ccf As Integer
    Public Property Cancelado As String
    Public Property TipoCanc As String
    Public Property Razao As String
    Public Property IdPisCofins As Integer
    Public Property MargemComissao As Decimal
    Public Property QtDelibAmbev As Decimal
    Public Property DesclibAmbev As Decimal
    Public Property CnpjCpf As String
    Public Property NroComanda As String
    Public Property IdCupom As Integer
    Public Property IdCupomProd As Integer
    Public Property VrCustoRep As Decimal
    Public Property IAT As String
    Public Property DescAcreMedio As Decimal
    Public Property DescAcreItem As Decimal
    Public Property VendaNFC As String
    Public Property Chave As String

End Class
