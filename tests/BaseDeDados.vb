Imports InovarMais.Core
Imports InovarMais.Core.Shared
Imports InovarDal.SubSonicHelper.ConnString

''' <summary>
''' The tests' access to the MariaDB that scripts/test.sh starts: the connection strings as the
''' program registers them, and rows that each test puts there itself.
''' </summary>
Public Module BaseDeDados

    Private ReadOnly tabelas As String() = {"I_IdentAluno", "D_EscolasAgrupamento", "D_NomeAnoEscolar", "D_EncarregadoEducacao",
        "M_Matricula", "M_Turma", "M_AvaliacaoMatriculaTurma", "Escolas_MISI", "EscolasPrivado_MISI", "Agrupamentos_MISI",
        "Concelhos_MISI", "CentralCursos", "M_Curso", "T_Codigos_Postais", "Q_MatriculaDadosExtraEE"}

    ''' <summary>Registers the connection strings and empties the tables the tests fill.</summary>
    Public Sub Prepara()
        For Each bd As BdItem In [Enum].GetValues(GetType(BdItem))
            SQL.SetConnectionString(bd, SubsonicProviderHelpers.Read(bd.ToString()))
        Next
        For Each tabela In tabelas
            SQL.Q(BdItem.Basico, "delete from " & tabela)
        Next
    End Sub

    ''' <summary>Inserts one row; values go as parameters.</summary>
    Public Sub Insere(tabela As String, ParamArray colunasEValores As Object())
        Dim colunas As New List(Of String)
        Dim parametros As New List(Of MySqlConnector.MySqlParameter)
        For i = 0 To colunasEValores.Length - 1 Step 2
            colunas.Add(CStr(colunasEValores(i)))
            parametros.Add(New MySqlConnector.MySqlParameter("@p" & i, colunasEValores(i + 1)))
        Next
        SQL.Q(BdItem.Basico, $"insert into {tabela} ({String.Join(", ", colunas)}) values ({String.Join(", ", parametros.Select(Function(p) p.ParameterName))})", parametros.ToArray())
    End Sub

End Module
