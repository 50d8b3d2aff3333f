' Stand-in for the suite's InovarSisoDal.CentralCandidaturas.Listas: the lists the enrolment
' central works with. The curricular years are the central's fixed codes; the courses come from
' the central's course catalogue (table CentralCursos: code, name and the curricular years it is
' offered for); the municipality of a school group from Agrupamentos_MISI and Escolas_MISI.
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Shared
Imports MySqlConnector

Namespace InovarSisoDal.CentralCandidaturas

    Public Class Listas

        ''' <summary>
        ''' The central's curricular years as (code, name): 1–4 pre-school (ages 3 to 6), 5–8 the
        ''' 1st to 4th year, 9–10 the 5th and 6th, 11–13 the 7th to 9th, 14–16 the 10th to 12th.
        ''' </summary>
        Public Shared Function AnosCurricularesV2() As List(Of Tuple(Of Integer, String))
            Dim anos As New List(Of Tuple(Of Integer, String))
            For idade = 3 To 6
                anos.Add(Tuple.Create(idade - 2, $"Pré-Escolar ({idade} anos)"))
            Next
            For ano = 1 To 12
                anos.Add(Tuple.Create(ano + 4, $"{ano}.º Ano"))
            Next
            Return anos
        End Function

        ''' <summary>Every course of the catalogue as (code, name), by code.</summary>
        Public Shared Function Cursos() As List(Of Tuple(Of Integer, String))
            Return ComoLista(SQL.Q(BdItem.Basico, "SELECT Codigo, Nome FROM CentralCursos ORDER BY Codigo"))
        End Function

        ''' <summary>The courses offered for this curricular year as (code, name), by code; empty for none.</summary>
        Public Shared Function CursosPorAno(anoCurricular As Integer) As List(Of Tuple(Of Integer, String))
            Return ComoLista(SQL.Q(BdItem.Basico,
                                   "SELECT Codigo, Nome FROM CentralCursos " &
                                   "WHERE @ano BETWEEN AnoCurricularInicial AND AnoCurricularFinal ORDER BY Codigo",
                                   New MySqlParameter("@ano", anoCurricular)))
        End Function

        ''' <summary>
        ''' The municipality code of a school group: the group's own (Agrupamentos_MISI.Concelho),
        ''' else the one its schools' parish codes start with (the first four digits of
        ''' Escolas_MISI.Freguesia); 0 when neither is known.
        ''' </summary>
        Public Shared Function DevolveCodigoMunicipioDoAgrupamento(codigoAgrupamento As Integer) As Integer
            Dim codigo = SQL.Q(BdItem.Misi,
                               "SELECT Concelho FROM Agrupamentos_MISI WHERE Cod_Agrupamento = @agrupamento",
                               New MySqlParameter("@agrupamento", codigoAgrupamento)).FirstCell("")
            If String.IsNullOrWhiteSpace(codigo) Then
                codigo = SQL.Q(BdItem.Misi,
                               "SELECT LEFT(Freguesia, 4) FROM Escolas_MISI " &
                               "WHERE Agrup_Id = @agrupamento AND IFNULL(Freguesia, '') <> '' ORDER BY Cod_Escola LIMIT 1",
                               New MySqlParameter("@agrupamento", codigoAgrupamento)).FirstCell("")
            End If
            Dim municipio As Integer
            Integer.TryParse(codigo.Trim(), municipio)
            Return municipio
        End Function

        Private Shared Function ComoLista(tabela As DataTable) As List(Of Tuple(Of Integer, String))
            Return tabela.Rows.Cast(Of DataRow).Select(Function(r) Tuple.Create(r.Try("Codigo", 0), r.Try("Nome"))).ToList()
        End Function

    End Class

End Namespace
