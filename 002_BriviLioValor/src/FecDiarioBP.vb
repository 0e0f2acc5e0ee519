' Reads daily closing records from the database into FecDiarioBO objects and drives their save,
' insert, update and delete operations. It reads through a DAL obtained from FabricaDeDados. Every
' method works on the one BancoDeDados held in _BDados, which is chosen from the module passed to
' the public constructor or handed in by a Friend caller, and passes that same connection object
' to each FecDiarioBO it creates or saves. Public methods open the connection, check the operation
' name with _acessoPermitido, do their work and close the connection in Finally. The Friend
' _consultar and _obter neither open nor close it, so their caller must already hold an open
' connection. Save and delete methods reopen the connection inside a new TransactionScope and
' complete it only after all records have been processed.
Imports Npgsql
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.ExtensaoDados
Imports System.Transactions


Public Class FecDiarioBP
   ''' <summary>
   ''' Connection object shared by every method of this class and passed on to each FecDiarioBO
   ''' through its constructor or DefinirBDados, so the business objects work on the same connection
   ''' the class opened.
   ''' </summary>
   Private _BDados As BancoDeDados
   ''' <summary>
   ''' Validating user given at construction; it is stored here and returned by the usuarioVO
   ''' property.
   ''' </summary>
   Private _usuarioVO As UsuarioVO
    'Andamento do processo
    Public Event AndamentoFecDiario(ByVal DsAndamento As String)

   ''' <summary>
   ''' Construtor da classe
   ''' </summary>
   Public Sub New()
      'Caso a classe tenha sido instanciada sem informar Usuário Validador (versão Web) 
      'lanço a exceção que a instanciação deve ser feita informando o Usuário Validador
      Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FecDiarioBP sem informar o módulo do Sistema")
   End Sub

   ''' <summary>
   ''' Construtor da classe
   ''' </summary>
   Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema,
                  ByRef UsuarioVO As UsuarioVO)

      ' Each listed module builds a BancoDeDados for that same module with an empty second
      ' argument. A module value not listed here leaves _BDados as Nothing, and any later method
      ' will then fail when it calls AbrirConexao.
      Select Case NoModuloSistema
                
         Case Enumerador.ModuloSistema.Fechamento_Diário
            Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fechamento_Diário, "")
                
         Case Enumerador.ModuloSistema.Lancamento_Diário
            Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Lancamento_Diário, "")
                
         Case Enumerador.ModuloSistema.Nota_Fiscal_de_Serviço
            Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Nota_Fiscal_de_Serviço, "")
                
         Case Enumerador.ModuloSistema.Ordem_de_Serviço
            Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ordem_de_Serviço, "")
                
         Case Enumerador.ModuloSistema.Financeiro
            Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
                
         Case Enumerador.ModuloSistema.Caixa__Ponto_de_Venda
             Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Caixa__Ponto_de_Venda, "")
             
         Case Enumerador.ModuloSistema.Controle_de_Estoque
            Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Controle_de_Estoque, "")
                
         Case Enumerador.ModuloSistema.Ativo_Fixo
            Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ativo_Fixo, "")
                
         Case Enumerador.ModuloSistema.ImportadorOFX
             Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportadorOFX, "")
                
         Case Enumerador.ModuloSistema.ContasEmAberto
             Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasEmAberto, "")
                
         Case Enumerador.ModuloSistema.Folha_de_Pagamento
             Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Folha_de_Pagamento, "")
      End Select

        ' The user is stored whichever branch of the Select ran, including when no branch matched.
        Me._usuarioVO = UsuarioVO

   End Sub

   ''' <summary>
   ''' Construtor da classe
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados,
                  ByRef UsuarioVO As UsuarioVO)
      ' Reuses a connection object the caller already owns instead of building one from a module.
      ' This lets code elsewhere in the assembly run _consultar or _obter on a connection it has
      ' already opened, possibly inside its own transaction.
      Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
   End Sub

   ''' <summary>
   ''' Exposes the shared connection object; all methods below reach it through this property
   ''' instead of the field.
   ''' </summary>
   Public ReadOnly Property BDados() As BancoDeDados
      Get
         Return Me._BDados
      End Get
   End Property

    ''' <summary>
    ''' Usuário que está realizando a operação
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property


    ''' <summary>
    ''' Seleciona registros de acordo com o filtro informado
    ''' </summary>
    ''' <returns>Coleção de objetos FecDiarioBO</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtFecDiario As Date = Nothing) As List(Of FecDiarioBO)
                        
      ' A new DAL instance is obtained on each call, so nothing carries over between queries apart
      ' from the shared BDados.
      Dim FecDiarioDAL As IFecDiarioDAL = FabricaDeDados.FabricarFecDiarioDAL
      ' Initialised to Nothing so the Finally block can tell whether the DAL call ever returned a
      ' reader before it tries to close one.
      Dim Rst As Common.DbDataReader = Nothing
      Dim FecDiarioBOCol As New List(Of FecDiarioBO)
                

      ' Opening the connection happens inside the Try, so the Finally closes it even when the
      ' permission check or the query throws.
      Try
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         ' The filter arguments reach the DAL unchanged; their defaults are 0 and the default
         ' Date, and how those defaults are treated is up to the DAL query.
         Rst = FecDiarioDAL._consultar(Me.BDados, CdPessoaUsuaria, DtFecDiario)
         ' Each row read becomes one FecDiarioBO; an empty result gives an empty list, never
         ' Nothing.
         Do While Rst.Read
            ' Each object is built with the shared BDados, so later saves through it use this same
            ' connection object.
            Dim FecDiarioBO As New FecDiarioBO(Me.BDados)
                        
            With FecDiarioBO
                            
               ' Every column follows the same rule: copy the value when it is not DBNull,
               ' otherwise store a type default (0 for numbers, String.Empty for text,
               ' Date.MinValue for the date, False for the flag). For example, a row whose
               ' Vl_JurosRec is NULL yields VlJurosRec = 0, so a stored zero and a missing value
               ' look the same afterwards.
               If Not IsDBNull(Rst.Item("Cd_PessoaUsuaria")) Then
                  .CdPessoaUsuaria = Rst.Item("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Ds_Resultado")) Then
                  .DsResultado = Rst.Item("Ds_Resultado")
               Else
                  .DsResultado = String.Empty
               End If
                                
               ' Date.MinValue equals the Date that Nothing gives in Visual Basic, so a record
               ' read with a NULL date carries the same date value that Obter treats as "not
               ' informed".
               If Not IsDBNull(Rst.Item("Dt_FecDiario")) Then
                  .DtFecDiario = Rst.Item("Dt_FecDiario")
               Else
                  .DtFecDiario = Date.MinValue
               End If
                                
               If Not IsDBNull(Rst.Item("Ic_Sincronizado")) Then
                  .IcSincronizado = Rst.Item("Ic_Sincronizado")
               Else
                  .IcSincronizado = False
               End If
                                
               ' Values from the reader are assigned as Object and converted implicitly to the
               ' property type, so a column type the property cannot hold raises an exception
               ' inside the loop.
               If Not IsDBNull(Rst.Item("Vl_AcrFat")) Then
                  .VlAcrFat = Rst.Item("Vl_AcrFat")
               Else
                  .VlAcrFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CobDig")) Then
                  .VlCobDig = Rst.Item("Vl_CobDig")
               Else
                  .VlCobDig = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CobFat")) Then
                  .VlCobFat = Rst.Item("Vl_CobFat")
               Else
                  .VlCobFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CupomDig")) Then
                  .VlCupomDig = Rst.Item("Vl_CupomDig")
               Else
                  .VlCupomDig = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CupomFat")) Then
                  .VlCupomFat = Rst.Item("Vl_CupomFat")
               Else
                  .VlCupomFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_DesFat")) Then
                  .VlDesFat = Rst.Item("Vl_DesFat")
               Else
                  .VlDesFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_InsRecDia")) Then
                  .VlInsRecDia = Rst.Item("Vl_InsRecDia")
               Else
                  .VlInsRecDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_JurosRec")) Then
                  .VlJurosRec = Rst.Item("Vl_JurosRec")
               Else
                  .VlJurosRec = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_NovInsDia")) Then
                  .VlNovInsDia = Rst.Item("Vl_NovInsDia")
               Else
                  .VlNovInsDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_PagCob")) Then
                  .VlPagCob = Rst.Item("Vl_PagCob")
               Else
                  .VlPagCob = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_ProvInsDia")) Then
                  .VlProvInsDia = Rst.Item("Vl_ProvInsDia")
               Else
                  .VlProvInsDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntCob")) Then
                  .VlSalAntCob = Rst.Item("Vl_SalAntCob")
               Else
                  .VlSalAntCob = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntCupom")) Then
                  .VlSalAntCupom = Rst.Item("Vl_SalAntCupom")
               Else
                  .VlSalAntCupom = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntProIns")) Then
                  .VlSalAntProIns = Rst.Item("Vl_SalAntProIns")
               Else
                  .VlSalAntProIns = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAtuProIns")) Then
                  .VlSalAtuProIns = Rst.Item("Vl_SalAtuProIns")
               Else
                  .VlSalAtuProIns = 0
               End If
                                
               ' No_CheckSum is copied like the other columns; a NULL becomes 0.
               If Not IsDBNull(Rst.Item("No_CheckSum")) Then
                  .NoCheckSum = Rst.Item("No_CheckSum")
               Else
                  .NoCheckSum = 0
               End If
                            
            End With
                        
            ' The object is added only after all of its columns were copied, so an exception
            ' partway through a row leaves that row out of the list and the error propagates.
            FecDiarioBOCol.Add(FecDiarioBO)
         Loop
      Catch ex As Exception
         Throw ex
      Finally
         ' The connection is closed first and the reader afterwards; both steps run whether or not
         ' the loop finished.
         Me.BDados.FecharConexao()
         If Not Rst Is Nothing Then Rst.Close()
      End Try

      ' Reached only when no exception was thrown; the list holds one object per row in the order
      ' the reader returned them.
      Return FecDiarioBOCol

   End Function

   ''' <summary>
   ''' Popula uma classe de negócios FecDiarioBO que corresponda a chave primária informada
   ''' </summary>
   Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                         ByRef DtFecDiario As Date) As FecDiarioBO

      ' The guard throws only when both keys hold their defaults: code 0 and the default Date. For
      ' example, code 0 with a real date, or code 5 with the default Date, both go on to the
      ' query.
      If CdPessoaUsuaria = Nothing And
         DtFecDiario = Nothing Then Throw New Exception("Erro na consulta da FecDiario, não foi informado o código para pesquisa")

      Dim FecDiarioDAL As IFecDiarioDAL = FabricaDeDados.FabricarFecDiarioDAL
      ' Unlike Consultar this reader is not initialised to Nothing, so the Finally check depends
      ' on the variable's default value when the DAL call never returned.
      Dim Rst As Common.DbDataReader
      Dim FecDiarioBO As FecDiarioBO = Nothing

      Try
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         ' Both keys go to the DAL as they were received; they are passed ByRef here but the
         ' method itself never reassigns them.
         Rst = FecDiarioDAL._obter(Me.BDados, CdPessoaUsuaria, DtFecDiario)
         ' Only the first row is read; any further rows the DAL returns are ignored.
         If Rst.Read Then
            ' The object is created only when a row exists, so a missing record makes the method
            ' return Nothing instead of an empty object.
            FecDiarioBO = New FecDiarioBO(Me.BDados)
                        
            With FecDiarioBO

               ' The same null-to-default mapping as in Consultar is applied to every column of
               ' this single row.
               If Not IsDBNull(Rst.Item("Cd_PessoaUsuaria")) Then
                  .CdPessoaUsuaria = Rst.Item("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Ds_Resultado")) Then
                  .DsResultado = Rst.Item("Ds_Resultado")
               Else
                  .DsResultado = String.Empty
               End If
                                
               If Not IsDBNull(Rst.Item("Dt_FecDiario")) Then
                  .DtFecDiario = Rst.Item("Dt_FecDiario")
               Else
                  .DtFecDiario = Date.MinValue
               End If
                                
               If Not IsDBNull(Rst.Item("Ic_Sincronizado")) Then
                  .IcSincronizado = Rst.Item("Ic_Sincronizado")
               Else
                  .IcSincronizado = False
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_AcrFat")) Then
                  .VlAcrFat = Rst.Item("Vl_AcrFat")
               Else
                  .VlAcrFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CobDig")) Then
                  .VlCobDig = Rst.Item("Vl_CobDig")
               Else
                  .VlCobDig = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CobFat")) Then
                  .VlCobFat = Rst.Item("Vl_CobFat")
               Else
                  .VlCobFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CupomDig")) Then
                  .VlCupomDig = Rst.Item("Vl_CupomDig")
               Else
                  .VlCupomDig = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CupomFat")) Then
                  .VlCupomFat = Rst.Item("Vl_CupomFat")
               Else
                  .VlCupomFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_DesFat")) Then
                  .VlDesFat = Rst.Item("Vl_DesFat")
               Else
                  .VlDesFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_InsRecDia")) Then
                  .VlInsRecDia = Rst.Item("Vl_InsRecDia")
               Else
                  .VlInsRecDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_JurosRec")) Then
                  .VlJurosRec = Rst.Item("Vl_JurosRec")
               Else
                  .VlJurosRec = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_NovInsDia")) Then
                  .VlNovInsDia = Rst.Item("Vl_NovInsDia")
               Else
                  .VlNovInsDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_PagCob")) Then
                  .VlPagCob = Rst.Item("Vl_PagCob")
               Else
                  .VlPagCob = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_ProvInsDia")) Then
                  .VlProvInsDia = Rst.Item("Vl_ProvInsDia")
               Else
                  .VlProvInsDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntCob")) Then
                  .VlSalAntCob = Rst.Item("Vl_SalAntCob")
               Else
                  .VlSalAntCob = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntCupom")) Then
                  .VlSalAntCupom = Rst.Item("Vl_SalAntCupom")
               Else
                  .VlSalAntCupom = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntProIns")) Then
                  .VlSalAntProIns = Rst.Item("Vl_SalAntProIns")
               Else
                  .VlSalAntProIns = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAtuProIns")) Then
                  .VlSalAtuProIns = Rst.Item("Vl_SalAtuProIns")
               Else
                  .VlSalAtuProIns = 0
               End If
                                
               If Not IsDBNull(Rst.Item("No_CheckSum")) Then
                  .NoCheckSum = Rst.Item("No_CheckSum")
               Else
                  .NoCheckSum = 0
               End If
                            
            End With
                        
         End If

      Catch ex As Exception
         Throw ex
      Finally
         Me.BDados.FecharConexao()
         If Not Rst Is Nothing Then Rst.Close()
      End Try

      ' Returns Nothing when the key matched no row, so callers must check the result before using
      ' it.
      Return FecDiarioBO

   End Function

   ''' <summary>
   ''' Seleciona registros de acordo com o filtro informado
   ''' </summary>
   ''' <returns>Coleção de objetos FecDiarioBO</returns>
   Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtFecDiario As Date = Nothing) As List(Of FecDiarioBO)
                        
      ' Same mapping as Consultar, but this Friend version leaves opening and closing the
      ' connection to its caller, for use on a connection already open through the Friend
      ' constructor.
      Dim FecDiarioDAL As IFecDiarioDAL = FabricaDeDados.FabricarFecDiarioDAL
      Dim Rst As Common.DbDataReader = Nothing
      Dim FecDiarioBOCol As New List(Of FecDiarioBO)
                

      ' No AbrirConexao here: if BDados is not already open, the DAL call has no open connection
      ' to use.
      Try
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         ' The query runs on whatever connection state and ambient transaction the caller
         ' established.
         Rst = FecDiarioDAL._consultar(Me.BDados, CdPessoaUsuaria, DtFecDiario)
         Do While Rst.Read
            Dim FecDiarioBO As New FecDiarioBO(Me.BDados)
                        
            With FecDiarioBO
                            
               If Not IsDBNull(Rst.Item("Cd_PessoaUsuaria")) Then
                  .CdPessoaUsuaria = Rst.Item("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Ds_Resultado")) Then
                  .DsResultado = Rst.Item("Ds_Resultado")
               Else
                  .DsResultado = String.Empty
               End If
                                
               If Not IsDBNull(Rst.Item("Dt_FecDiario")) Then
                  .DtFecDiario = Rst.Item("Dt_FecDiario")
               Else
                  .DtFecDiario = Date.MinValue
               End If
                                
               If Not IsDBNull(Rst.Item("Ic_Sincronizado")) Then
                  .IcSincronizado = Rst.Item("Ic_Sincronizado")
               Else
                  .IcSincronizado = False
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_AcrFat")) Then
                  .VlAcrFat = Rst.Item("Vl_AcrFat")
               Else
                  .VlAcrFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CobDig")) Then
                  .VlCobDig = Rst.Item("Vl_CobDig")
               Else
                  .VlCobDig = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CobFat")) Then
                  .VlCobFat = Rst.Item("Vl_CobFat")
               Else
                  .VlCobFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CupomDig")) Then
                  .VlCupomDig = Rst.Item("Vl_CupomDig")
               Else
                  .VlCupomDig = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CupomFat")) Then
                  .VlCupomFat = Rst.Item("Vl_CupomFat")
               Else
                  .VlCupomFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_DesFat")) Then
                  .VlDesFat = Rst.Item("Vl_DesFat")
               Else
                  .VlDesFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_InsRecDia")) Then
                  .VlInsRecDia = Rst.Item("Vl_InsRecDia")
               Else
                  .VlInsRecDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_JurosRec")) Then
                  .VlJurosRec = Rst.Item("Vl_JurosRec")
               Else
                  .VlJurosRec = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_NovInsDia")) Then
                  .VlNovInsDia = Rst.Item("Vl_NovInsDia")
               Else
                  .VlNovInsDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_PagCob")) Then
                  .VlPagCob = Rst.Item("Vl_PagCob")
               Else
                  .VlPagCob = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_ProvInsDia")) Then
                  .VlProvInsDia = Rst.Item("Vl_ProvInsDia")
               Else
                  .VlProvInsDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntCob")) Then
                  .VlSalAntCob = Rst.Item("Vl_SalAntCob")
               Else
                  .VlSalAntCob = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntCupom")) Then
                  .VlSalAntCupom = Rst.Item("Vl_SalAntCupom")
               Else
                  .VlSalAntCupom = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntProIns")) Then
                  .VlSalAntProIns = Rst.Item("Vl_SalAntProIns")
               Else
                  .VlSalAntProIns = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAtuProIns")) Then
                  .VlSalAtuProIns = Rst.Item("Vl_SalAtuProIns")
               Else
                  .VlSalAtuProIns = 0
               End If
                                
               If Not IsDBNull(Rst.Item("No_CheckSum")) Then
                  .NoCheckSum = Rst.Item("No_CheckSum")
               Else
                  .NoCheckSum = 0
               End If
                            
            End With
                        
            FecDiarioBOCol.Add(FecDiarioBO)
                    
         Loop
      Catch ex As Exception
         Throw ex
      Finally
         ' Only the reader is closed here; the connection stays open because the caller owns it.
         If Not Rst Is Nothing Then Rst.Close()
      End Try

      ' An empty result gives an empty list, as in Consultar.
      Return FecDiarioBOCol

   End Function

   ''' <summary>
   ''' Popula uma classe de negócios FecDiarioBO que corresponda a chave primária informada
   ''' </summary>
   Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef DtFecDiario As Date) As FecDiarioBO

      ' Same key rule as Obter: it throws only when both the code is 0 and the date is the default
      ' Date.
      If CdPessoaUsuaria = Nothing And
         DtFecDiario = Nothing Then Throw New Exception("Erro na consulta da FecDiario, não foi informado o código para pesquisa")

      Dim FecDiarioDAL As IFecDiarioDAL = FabricaDeDados.FabricarFecDiarioDAL
      Dim Rst As Common.DbDataReader
      Dim FecDiarioBO As FecDiarioBO = Nothing

      Try
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         ' The lookup runs on the caller's already opened connection; this method never opens it.
         Rst = FecDiarioDAL._obter(Me.BDados, CdPessoaUsuaria, DtFecDiario)
         ' As in Obter, only the first row is used and no row leaves the result as Nothing.
         If Rst.Read Then
            FecDiarioBO = New FecDiarioBO(Me.BDados)
                        
            With FecDiarioBO

               If Not IsDBNull(Rst.Item("Cd_PessoaUsuaria")) Then
                  .CdPessoaUsuaria = Rst.Item("Cd_PessoaUsuaria")
               Else
                  .CdPessoaUsuaria = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Ds_Resultado")) Then
                  .DsResultado = Rst.Item("Ds_Resultado")
               Else
                  .DsResultado = String.Empty
               End If
                                
               If Not IsDBNull(Rst.Item("Dt_FecDiario")) Then
                  .DtFecDiario = Rst.Item("Dt_FecDiario")
               Else
                  .DtFecDiario = Date.MinValue
               End If
                                
               If Not IsDBNull(Rst.Item("Ic_Sincronizado")) Then
                  .IcSincronizado = Rst.Item("Ic_Sincronizado")
               Else
                  .IcSincronizado = False
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_AcrFat")) Then
                  .VlAcrFat = Rst.Item("Vl_AcrFat")
               Else
                  .VlAcrFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CobDig")) Then
                  .VlCobDig = Rst.Item("Vl_CobDig")
               Else
                  .VlCobDig = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CobFat")) Then
                  .VlCobFat = Rst.Item("Vl_CobFat")
               Else
                  .VlCobFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CupomDig")) Then
                  .VlCupomDig = Rst.Item("Vl_CupomDig")
               Else
                  .VlCupomDig = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_CupomFat")) Then
                  .VlCupomFat = Rst.Item("Vl_CupomFat")
               Else
                  .VlCupomFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_DesFat")) Then
                  .VlDesFat = Rst.Item("Vl_DesFat")
               Else
                  .VlDesFat = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_InsRecDia")) Then
                  .VlInsRecDia = Rst.Item("Vl_InsRecDia")
               Else
                  .VlInsRecDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_JurosRec")) Then
                  .VlJurosRec = Rst.Item("Vl_JurosRec")
               Else
                  .VlJurosRec = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_NovInsDia")) Then
                  .VlNovInsDia = Rst.Item("Vl_NovInsDia")
               Else
                  .VlNovInsDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_PagCob")) Then
                  .VlPagCob = Rst.Item("Vl_PagCob")
               Else
                  .VlPagCob = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_ProvInsDia")) Then
                  .VlProvInsDia = Rst.Item("Vl_ProvInsDia")
               Else
                  .VlProvInsDia = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntCob")) Then
                  .VlSalAntCob = Rst.Item("Vl_SalAntCob")
               Else
                  .VlSalAntCob = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntCupom")) Then
                  .VlSalAntCupom = Rst.Item("Vl_SalAntCupom")
               Else
                  .VlSalAntCupom = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAntProIns")) Then
                  .VlSalAntProIns = Rst.Item("Vl_SalAntProIns")
               Else
                  .VlSalAntProIns = 0
               End If
                                
               If Not IsDBNull(Rst.Item("Vl_SalAtuProIns")) Then
                  .VlSalAtuProIns = Rst.Item("Vl_SalAtuProIns")
               Else
                  .VlSalAtuProIns = 0
               End If
                                
               If Not IsDBNull(Rst.Item("No_CheckSum")) Then
                  .NoCheckSum = Rst.Item("No_CheckSum")
               Else
                  .NoCheckSum = 0
               End If
                            
            End With
                        
         End If

      Catch ex As Exception
         Throw ex
      Finally
         If Not Rst Is Nothing Then Rst.Close()
      End Try

      ' The connection is left open for the caller, who must close it after finishing its own
      ' work.
      Return FecDiarioBO

   End Function

   ''' <summary>
   ''' Salva um lista de objetos FecDiarioBO pertencente à classe de negócios no banco de dados.
   ''' </summary>
   Public Sub Salvar(ByRef FecDiarioBO As List(Of FecDiarioBO))

      Dim dsErro As String
            
      Try
         ' The connection is opened only around the permission check and closed again right after.
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         ' Closing before the TransactionScope is created means the connection used for saving is
         ' opened again while the new transaction is current.
         Me.BDados.FecharConexao()

         'Inicia a controlar a transação
         Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
            ' Reopened inside the scope so that every _salvar call below runs while this new
            ' ambient transaction is current; RequiresNew keeps it apart from any transaction the
            ' caller already has.
            Me.BDados.AbrirConexao()
                        
            ' Percorre toda a coleção e Salva-os
            For Each Registro In FecDiarioBO
                            
               ' Only records flagged FoiAtualizado are written; unchanged ones are skipped, so an
               ' empty list or one with no changed records saves nothing but still completes the
               ' scope.
               If Registro.FoiAtualizado Then
                  ' Each record is pointed at this class's connection before saving, so every save
                  ' uses the connection opened inside the scope.
                  Registro.DefinirBDados(Me.BDados)
                  Registro._salvar()
               End If
            Next
                        
            ' Complete is reached only if every save returned without throwing; if any save
            ' throws, the scope is disposed without Complete and the transaction is rolled back,
            ' so either all changed records are written or none are.
            Transacao.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         ' Runs after the Using block has disposed the scope, closing the connection both on
         ' success and on failure.
         Me.BDados.FecharConexao()
      End Try
   End Sub


   ''' <summary>
   ''' Salva um objeto FecDiarioBO no banco de dados.
   ''' </summary>
   Public Sub Salvar(ByRef FecDiarioBO As FecDiarioBO)

      Dim dsErro As String
            
      Try
         ' The single-record save follows the same order as the list save: check on a short-lived
         ' connection, then reopen inside a new scope.
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         Me.BDados.FecharConexao()

         'Inicia a controlar a transação
         Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
            ' Opened after the scope exists so the save runs while the new transaction is current.
            Me.BDados.AbrirConexao()
            FecDiarioBO.DefinirBDados(Me.BDados)
            FecDiarioBO._salvar()
            ' Unlike the list version, the record is saved whether or not FoiAtualizado is set.
            Transacao.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         Me.BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Busca uma instância do objeto de negócios que corresponda ao registro vazio da tabela.
   ''' <returns>Instância de um objeto FecDiarioBO</returns>
   ''' </summary>
   Public Function Novo() As FecDiarioBO

      Try
         ' The connection is opened only so the permission check runs with the same open and close
         ' pattern as the other methods; no query is made.
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
         ' The new object is bound to the shared BDados but not read from the database; the
         ' Finally still closes the connection after this return value has been produced.
         Return New FecDiarioBO(Me.BDados)
      Catch ex As Exception
         Throw ex
      Finally
         ' After this close, the returned object holds a connection object that is no longer open.
         Me.BDados.FecharConexao()
      End Try

   End Function

   ''' <summary>
   ''' Inclui um objeto FecDiarioBO no banco de dados.
   ''' </summary>
   Public Function Incluir(ByRef FecDiario As FecDiarioBO) As Integer

      Try
         ' Inserts run on a plain open connection, with no TransactionScope created here.
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
                
         ' Binding the record to this connection must happen before _incluir so the insert uses
         ' the connection just opened.
         FecDiario.DefinirBDados(Me.BDados)
         ' The Integer returned by _incluir is passed straight back to the caller; the connection
         ' is closed afterwards by the Finally.
         Return FecDiario._incluir()
      Catch ex As Exception
         Throw ex
      Finally
         Me.BDados.FecharConexao()
      End Try

   End Function

   ''' <summary>
   ''' Altera um objeto FecDiarioBO no banco de dados.
   ''' </summary>
   Public Sub Alterar(ByRef FecDiario As FecDiarioBO)

      Try
         ' Updates, like inserts, run without a TransactionScope, so any transaction handling is
         ' left to the business object or the caller.
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
         FecDiario.DefinirBDados(Me.BDados)
         ' Unlike Salvar, the update runs whatever the value of FoiAtualizado.
         FecDiario._alterar()
      Catch ex As Exception
         Throw ex
      Finally
         Me.BDados.FecharConexao()
      End Try

   End Sub


   ''' <summary>
   ''' Exclui um lista de objetos FecDiarioBO armazenados no banco de dados.
   ''' </summary>
   Public Sub Excluir(ByRef FecDiarioBO As List(Of FecDiarioBO),
                      Optional ByVal IcSincronizando As Boolean = False)

      Dim dsErro As String

      Try
         ' The permission check uses its own short-lived connection, closed right after, as in
         ' Salvar.
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         Me.BDados.FecharConexao()

         'Inicia a controlar a transação
         Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
            ' Reopened inside the new scope so every deletion below runs while this transaction is
            ' current.
            Me.BDados.AbrirConexao()

            'Percorre toda a colencao e exclui os registros
            For Each Registro In FecDiarioBO
               ' Every record in the list is deleted, with no FoiAtualizado filter; each is first
               ' bound to this connection.
               Registro.DefinirBDados(Me.BDados)
               Registro._excluir()
            Next

            ' Reached only if every deletion succeeded; a failure on any record leaves the scope
            ' uncompleted, so none of the deletions is committed.
            Transacao.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         Me.BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Exclui um objeto FecDiarioBO armazenado no banco de dados.
   ''' </summary>
   Public Sub Excluir(ByRef FecDiarioBO As FecDiarioBO,
                      Optional ByVal IcSincronizando As Boolean = False)

      Dim dsErro As String

      Try
         ' The single-record delete uses the same check, close, reopen-in-scope order as the list
         ' version.
         Me.BDados.AbrirConexao()
         'Valida se o acesso ao método está OK
         If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         Me.BDados.FecharConexao()

         'Inicia a controlar a transação
         Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
            ' Opened inside the scope so the deletion runs while the new transaction is current.
            Me.BDados.AbrirConexao()
            FecDiarioBO.DefinirBDados(Me.BDados)
            FecDiarioBO._excluir()
            ' Completes the scope only after _excluir returned; an exception skips this line and
            ' the deletion is rolled back.
            Transacao.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         Me.BDados.FecharConexao()
      End Try
   End Sub

   ''' <summary>
   ''' Verifica a existência de Acesso para o Método da BP
   ''' </summary>
   ''' <param name="dsMetodo">Descrição do Método</param>
   ''' <returns>True ou False</returns>
   Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
      'Definição do retorno da função
      Dim RetornoAcesso As Boolean = False

      ' The operation name is compared against a fixed set of string literals; the user stored in
      ' _usuarioVO is not consulted.
      Select Case dsMetodo

         ' Each recognised name returns True. For example, "Consultar", "Incluir", "Alterar" and
         ' "Excluir" all pass, which are the names the methods above send.
         Case "Consultar"
            RetornoAcesso = True

         Case "Incluir"
            RetornoAcesso = True

         Case "Alterar"
            RetornoAcesso = True

         Case "Excluir"
            RetornoAcesso = True

         ' Only this exact literal matches; any other spelling falls through to Case Else.
         Case "Impremir"
            RetornoAcesso = True

         ' An unrecognised name does not return False: it throws ErroGenericoException with the
         ' name in the message. For example, _acessoPermitido("Listar") throws here, before the
         ' caller's own Not check is ever evaluated.
         Case Else
            Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
      End Select

      ' Reached only for the five recognised names, so the value returned here is always True.
      Return RetornoAcesso

   End Function

End Class
