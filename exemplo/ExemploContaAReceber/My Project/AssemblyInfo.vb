Imports System.Reflection

' A program of the suite carries the database version it works with: ParametroBP.AtualizarEstruturaDoBanco
' brings the database up to the revision of the running program (My.Application.Info, the entry assembly).
<Assembly: AssemblyTitle("ExemploContaAReceber")>
<Assembly: AssemblyVersion("5.0.0.1674")>
<Assembly: AssemblyFileVersion("5.0.0.1674")>
