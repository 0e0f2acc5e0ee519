''' <summary>
''' Release keys, keyed only by the String NoSerie.
''' </summary>
Public Interface IChaveLiberacaoDAL

   ''' <summary>
   ''' _consultarIdentificador takes only the BancoDeDados and returns an Integer, with no NoSerie
   ''' or ChaveLiberacaoBO as input.
   ''' </summary>
   Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

   ''' <summary>
   ''' DtLiberacao defaults to Nothing, which for Date is Date.MinValue (1 January 0001), not a
   ''' null.
   ''' </summary>
   Function _consultar(ByRef BDados As BancoDeDados,
                       Optional ByVal DtLiberacao As Date = Nothing,
                       Optional ByVal NoSerie As String = "") As Common.DbDataReader

   ''' <summary>
   ''' NoSerie is passed ByRef here and in _excluir, _existe and _obterNoCheckSum, so an
   ''' implementation may reassign the caller's String variable.
   ''' </summary>
   Function _obter(ByRef BDados As BancoDeDados,
                   ByRef NoSerie As String) As Common.DbDataReader

   ''' <summary>
   ''' _incluir and _alterar take the whole ChaveLiberacaoBO ByRef instead of a separate NoSerie.
   ''' </summary>
   Sub _incluir(ByRef BDados As BancoDeDados, ByRef ChaveLiberacaoBO As ChaveLiberacaoBO)

   Sub _alterar(ByRef BDados As BancoDeDados, ByRef ChaveLiberacaoBO As ChaveLiberacaoBO)

   Sub _excluir(ByRef BDados As BancoDeDados,
                ByRef NoSerie As String)

   Function _existe(ByRef BDados As BancoDeDados,
                    ByRef NoSerie As String) As Boolean

   Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                             ByRef NoSerie As String) As Integer

   ''' <summary>
   ''' Checksum members form update/validate pairs: the record-level pair takes a ChaveLiberacaoBO,
   ''' the table-level pair only the BancoDeDados.
   ''' </summary>
   Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChaveLiberacaoBO As ChaveLiberacaoBO)
   Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
   Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
   Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChaveLiberacaoBO As ChaveLiberacaoBO) As Boolean
End Interface
