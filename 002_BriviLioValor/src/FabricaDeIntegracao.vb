Imports FirebirdSql.Data.FirebirdClient

''' <summary>
''' Fábrica para criar objetos DAL para o Valor Integração
''' </summary>
Public Class FabricaDeIntegracao

    ''' <summary>
    ''' Obtem uma conexão de acordo com o tipo de integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <param name="DsConexao">String de conexão</param>
    ''' <returns>Conexão</returns>
    Public Shared Function ObterConexao(ByVal CdTipoIntegracao As Integer, ByVal DsConexao As String) As FbConnection

        ' Only integration code 1 is supported and gives a Firebird connection. The connection is
        ' created but not opened, and the caller owns and disposes it. Any other code returns
        ' Nothing.
        Select Case CdTipoIntegracao

            Case 1

                Return New FbConnection(DsConexao)

        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de Venda para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de Venda</returns>
    Public Shared Function FabricarVendaDAL(ByVal CdTipoIntegracao As Integer) As IVenda

        ' Every factory in this class maps code 1 to its Firebird implementation and returns
        ' Nothing for other codes. Codes must stay in step with ObterConexao so each DAL is used
        ' with a connection of its own kind.
        Select Case CdTipoIntegracao

            Case 1

                Return New VendaDALFirebird()

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de Remessa para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de Remessa</returns>
    Public Shared Function FabricarRemessaDAL(ByVal CdTipoIntegracao As Integer) As IRemessa

        ' A new instance is created on every call and nothing is cached, so each caller gets its
        ' own object.
        Select Case CdTipoIntegracao

            Case 1

                Return New RemessaDALFirebird()

        End Select

        Return Nothing

    End Function


    ''' <summary>
    ''' Obtém uma nova instância de um DAL de CaixaVenda para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de CaixaVenda</returns>
    Public Shared Function FabricarCaixaVendaDAL(ByVal CdTipoIntegracao As Integer) As ICaixaVenda

        Select Case CdTipoIntegracao

            Case 1
                Return New CaixaVendaDALFirebird()

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de Cartão para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de Cartão</returns>
    Public Shared Function FabricarCartaoDAL(ByVal CdTipoIntegracao As Integer) As ICartao

        Select Case CdTipoIntegracao

            Case 1

                Return New CartaoDALFirebird()

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de Contas a Receber Envia para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de Contas a Receber Envia</returns>
    Public Shared Function FabricarAReceberEnviaDAL(ByVal CdTipoIntegracao As Integer) As IAReceberEnvia

        Select Case CdTipoIntegracao

            Case 1

                Return New AReceberEnviaDALFirebird()

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de ReducaoZ para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de ReducaoZ</returns>
    Public Shared Function FabricarReducaoZDAL(ByVal CdTipoIntegracao As Integer) As IReducaoZ

        Select Case CdTipoIntegracao

            Case 1

                Return New ReducaoZDALFirebird()

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de ReducaoZAliq para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de ReducaoZAliq</returns>
    Public Shared Function FabricarReducaoZAliqDAL(ByVal CdTipoIntegracao As Integer) As IReducaoZAliq

        Select Case CdTipoIntegracao

            Case 1

                Return New ReducaoZAliqDALFirebird()

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de ReducaoZPgtos para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de ReducaoZPgtos</returns>
    Public Shared Function FabricarReducaoZPgtosDAL(ByVal CdTipoIntegracao As Integer) As IReducaoZPgtos

        Select Case CdTipoIntegracao

            Case 1

                Return New ReducaoZPgtosDALFirebird()

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de NFC para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de NFC</returns>
    Public Shared Function FabricarINFCDAL(ByVal CdTipoIntegracao As Integer) As INFC
        Select Case CdTipoIntegracao
            Case 1
                Return New NFCDALFirebird()
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de NFCancelamento para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de NFCancelamento</returns>
    Public Shared Function FabricarINFCancelamentoDAL(ByVal CdTipoIntegracao As Integer) As INFCCancelamento
        Select Case CdTipoIntegracao
            Case 1
                Return New NFCCancelamentoDALFirebird()
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Obtém uma nova instância de um DAL de INFCEInutilizada para o Valor Integração
    ''' </summary>
    ''' <param name="CdTipoIntegracao">Código do tipo de integração</param>
    ''' <returns>Interface de DAL de INFCEInutilizada</returns>
    Public Shared Function FabricarINFEInutilizadaDAL(ByVal CdTipoIntegracao As Integer) As INFCEInutilizada
        ' A new integration code needs its own Case in each factory here. Otherwise that DAL comes
        ' back as Nothing while the others work.
        Select Case CdTipoIntegracao
            Case 1
                Return New NFCEInutilizadaDALFirebird()
        End Select

        Return Nothing
    End Function
End Class
