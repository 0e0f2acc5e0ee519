' Lists the LanCCPessoaBO entries that the DAL's _ConsultarLancamentoContaCorreteReceita returns
' for one CdPessoaUsuaria and NoReceita. It follows the same pattern as Consultar: open the
' connection, check permission, map each row, then close.
Imports System.Data.Common
Imports System.Transactions

Partial Public Class LanCCPessoaBP

  ''' <summary>
  ''' Maps only five columns, including NoRecebimento, which the other reads do not fill. Every
  ''' other property of each LanCCPessoaBO keeps whatever value its constructor sets.
  ''' </summary>
  Public Function ConsultarLancamentoPorReceita(ByVal CdPessoaUsuaria As Integer, ByVal NoReceita As Integer) As List(Of LanCCPessoaBO)
    Dim lancamentoCCPessoaDAL As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL
    Dim dr As DbDataReader = Nothing
    Dim lancamentos As New List(Of LanCCPessoaBO)
    Try
      BDados.AbrirConexao()
      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      dr = lancamentoCCPessoaDAL._ConsultarLancamentoContaCorreteReceita(BDados, CdPessoaUsuaria, NoReceita)
      While dr.Read
        Dim lancamento As New LanCCPessoaBO(BDados)
        With lancamento
          If dr("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = CType(dr("No_LancamentoCcPessoa"), Integer) Else .NoLancamentoCcPessoa = 0
          If dr("No_Recebimento") IsNot DBNull.Value Then .NoRecebimento = CType(dr("No_Recebimento"), Integer) Else .NoRecebimento = 0
          If dr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = CType(dr("Dt_Lancamento"), DateTime) Else .DtLancamento = Nothing
          If dr("Ds_Historico") IsNot DBNull.Value Then .DsHistorico = CType(dr("Ds_Historico"), String) Else .DsHistorico = String.Empty
          If dr("Vl_Lancamento") IsNot DBNull.Value Then .VlLancamento = CType(dr("Vl_Lancamento"), Decimal) Else .VlLancamento = 0
        End With
        lancamentos.Add(lancamento)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Closes the connection whether the read succeeds or throws; when no row matches, the result
      ' is an empty list.
      BDados.FecharConexao()
      If dr IsNot Nothing Then dr.Close()
    End Try
    Return lancamentos
  End Function

End Class
