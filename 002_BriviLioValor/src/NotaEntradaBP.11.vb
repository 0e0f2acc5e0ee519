' Loads and deletes the discharge records (DescargaBO) linked to an incoming note. It works
' through the IDescargaDAL that FabricaDeDados builds and the class's BDados. _consultarDescarga
' reads every row for a user and note into a list. _excluirDescarga takes that list and has each
' object reload and then delete itself. _obterDescarga reads a single row for a user, note and
' tank. Both readers map the same columns in the same way and close their DbDataReader in Finally.
Imports BriviLio.ValorNFe
Imports NFe.Classes
Imports System.Data.Common

Partial Public Class NotaEntradaBP


   ' Evento para avisar atualização de processamento
   Public Delegate Sub AndamentoNotaEntradaEventHandler(ByVal DsAndamento As String)
   ''' <summary>
   ''' Takes no arguments, unlike the delegate above it, which carries a text.
   ''' </summary>
   Public Delegate Sub ProcessandoNotaDeEntradaEventHandler()


#Region "Descarga"

   ''' <summary>
   ''' Exclui as descargas da Nota
   ''' </summary>
   ''' <param name="CdPessoaUsuaria">Usuario que está processando as descargas</param>
   ''' <param name="NoEntrada">Nota para a qual deseja excluir as descargas</param>
   Friend Sub _excluirDescarga(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)
      ' The whole list is built, and its reader is closed, before any delete runs. This way no
      ' DbDataReader stays open while _excluir works on the same BDados. An empty list deletes
      ' nothing.
      Dim ListDescarga As List(Of DescargaBO) = _consultarDescarga(CdPessoaUsuaria, NoEntrada)
      For Each Descarga As DescargaBO In ListDescarga
         With Descarga
            ' Each object is given this instance's BDados again before _consultar reloads it, so
            ' the reload and the delete both run on the same database.
            .DefinirBDados(BDados)
            .[_consultar]()
            .[_excluir]()
         End With
      Next
   End Sub

   ''' <summary>
   ''' Obtem todas as descargas cadastradas para essa nota
   ''' </summary>
   ''' <param name="CdPessoaUsuaria">Usuario que está processando as descargas</param>
   ''' <param name="NoEntrada">Nota para a qual deseja consultar as descargas</param>
   Friend Function _consultarDescarga(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As List(Of DescargaBO)

      Dim DescargaDAL As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL()
      Dim Reader As DbDataReader = Nothing
      Dim Retorno = New List(Of DescargaBO)
      Try
         ' Only the user and the note narrow the query; the three remaining arguments are passed
         ' as 0.
         Reader = DescargaDAL._consultar(BDados, CdPessoaUsuaria, 0, NoEntrada, 0, 0)
         ' Each row becomes one new DescargaBO. With no rows the method returns an empty list,
         ' never Nothing.
         While Reader.Read()
            Dim NewDescargaBO As New DescargaBO(BDados)
            With NewDescargaBO

               If Reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                  .CdPessoaUsuaria = CType(Reader("Cd_PessoaUsuaria"), Integer)
               Else
                  ' Assigning Nothing gives the property its type's default value, for example 0
                  ' for a plain Integer. The product name and checksum further down get
                  ' String.Empty and 0 explicitly instead.
                  .CdPessoaUsuaria = Nothing
               End If

               If Reader("Cd_ProdutoDescarga") IsNot DBNull.Value Then
                  .CdProdutoDescarga = CType(Reader("Cd_ProdutoDescarga"), Integer)
               Else
                  .CdProdutoDescarga = Nothing
               End If

               If Reader("Cd_SisTubulacao") IsNot DBNull.Value Then
                  .CdSisTubulacao = CType(Reader("Cd_SisTubulacao"), Byte)
               Else
                  .CdSisTubulacao = Nothing
               End If

               If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                  .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
               Else
                  .IcSincronizado = Nothing
               End If

               If Reader("No_Entrada") IsNot DBNull.Value Then
                  .NoEntrada = CType(Reader("No_Entrada"), Integer)
               Else
                  .NoEntrada = Nothing
               End If

               If Reader("No_Tanque") IsNot DBNull.Value Then
                  .NoTanque = CType(Reader("No_Tanque"), Byte)
               Else
                  .NoTanque = Nothing
               End If

               If Reader("Qt_UnidadeDescarga") IsNot DBNull.Value Then
                  .QtUnidadeDescarga = CType(Reader("Qt_UnidadeDescarga"), Decimal)
               Else
                  .QtUnidadeDescarga = Nothing
               End If

               If Reader("Nm_ProdutoDescarga") IsNot DBNull.Value Then
                  .NmProdutoDescarga = CType(Reader("Nm_ProdutoDescarga"), String)
               Else
                  .NmProdutoDescarga = String.Empty
               End If

               If Reader("No_CheckSum") IsNot DBNull.Value Then
                  .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
               Else
                  .NoCheckSum = 0
               End If

            End With
            Retorno.Add(NewDescargaBO)
         End While

      Catch ex As Exception
         Throw ex
      Finally
         ' Runs on success and on error, so the reader is closed before the list is returned or
         ' the exception propagates.
         If Reader IsNot Nothing Then Reader.Close()
      End Try

      Return Retorno

   End Function

   ''' <summary>
   ''' Obtem descarga cadastradas para essa nota e tanque
   ''' </summary>
   ''' <param name="CdPessoaUsuaria">Usuario que está processando as descargas</param>
   ''' <param name="NoEntrada">Nota para a qual deseja consultar as descargas</param>
   ''' <param name="NoTanque">Tanque para o qual deseja consultar as descargas</param>
   Friend Function _obterDescarga(ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer, ByVal NoTanque As Byte) As DescargaBO
      ' A 0 in any key counts as not supplied and stops the lookup before the database is touched.
      ' NoTanque is a Byte, so the accepted tank numbers are 1 to 255.
      If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da Descarga, não foi informado o código CdPessoaUsuaria para pesquisa")
      If NoEntrada = 0 Then Throw New Exception("Erro na consulta da Descarga, não foi informado o código NoEntrada para pesquisa")
      If NoTanque = 0 Then Throw New Exception("Erro na consulta da Descarga, não foi informado o código NoTanque para pesquisa")
      Dim DescargaDAL As IDescargaDAL = FabricaDeDados.FabricarDescargaDAL()
      Dim Reader As DbDataReader
      Dim Retorno As DescargaBO = Nothing
      Try
         Reader = DescargaDAL._obter(BDados, CdPessoaUsuaria, NoEntrada, NoTanque)
         ' Only the first row is mapped and any later rows are ignored. If there is no row, the
         ' result stays Nothing, which callers must check for.
         If Reader.Read() Then
            Dim NewDescargaBO As New DescargaBO(BDados)
            With NewDescargaBO

               ' Uses the same column mapping and null defaults as _consultarDescarga. A change to
               ' one should be mirrored in the other.
               If Reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                  .CdPessoaUsuaria = CType(Reader("Cd_PessoaUsuaria"), Integer)
               Else
                  .CdPessoaUsuaria = Nothing
               End If

               If Reader("Cd_ProdutoDescarga") IsNot DBNull.Value Then
                  .CdProdutoDescarga = CType(Reader("Cd_ProdutoDescarga"), Integer)
               Else
                  .CdProdutoDescarga = Nothing
               End If

               If Reader("Cd_SisTubulacao") IsNot DBNull.Value Then
                  .CdSisTubulacao = CType(Reader("Cd_SisTubulacao"), Byte)
               Else
                  .CdSisTubulacao = Nothing
               End If

               If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                  .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
               Else
                  .IcSincronizado = Nothing
               End If

               If Reader("No_Entrada") IsNot DBNull.Value Then
                  .NoEntrada = CType(Reader("No_Entrada"), Integer)
               Else
                  .NoEntrada = Nothing
               End If

               If Reader("No_Tanque") IsNot DBNull.Value Then
                  .NoTanque = CType(Reader("No_Tanque"), Byte)
               Else
                  .NoTanque = Nothing
               End If

               If Reader("Qt_UnidadeDescarga") IsNot DBNull.Value Then
                  .QtUnidadeDescarga = CType(Reader("Qt_UnidadeDescarga"), Decimal)
               Else
                  .QtUnidadeDescarga = Nothing
               End If

               If Reader("Nm_ProdutoDescarga") IsNot DBNull.Value Then
                  .NmProdutoDescarga = CType(Reader("Nm_ProdutoDescarga"), String)
               Else
                  .NmProdutoDescarga = String.Empty
               End If

               If Reader("No_CheckSum") IsNot DBNull.Value Then
                  .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
               Else
                  .NoCheckSum = 0
               End If

            End With
            Retorno = NewDescargaBO
         End If

      Catch ex As Exception
         Throw ex
      Finally
         ' Reader is still Nothing here only when _obter itself failed before returning, hence the
         ' check.
         If Reader IsNot Nothing Then Reader.Close()
      End Try

      Return Retorno

   End Function

#End Region

End Class
