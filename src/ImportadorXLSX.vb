' Turns an exported candidature spreadsheet into a list of CandidaturaCab objects, one per portal
' process number that has at least one school preference kept for the requested curricular year.
' LoadCandidaturas drives the work: it trims the sheet to known columns, loads school tables,
' existing hashes and prior enrolment data, and then walks the rows twice, first to collect
' identity documents and then to build or skip each candidature. GetMatriculaInfoIfExists and
' TryToLoadIdsAlunos match students by identity document to earlier enrolments to recover process
' number, repetition, family allowance and previous school. MD5 hashes of the personal data and of
' each preference line are compared with those stored by CentralCandidaturasService, so rows whose
' data has not changed produce nothing. Lines are keyed by preference order 1 to 5, and the shared
' listaDeEscolas collects every school seen for a single UpdateSchools call at the end.
Imports ManageExcel.Extensions
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports InovarDal
Imports InovarSisoDal
Imports InovarDal.DALMISI
Imports InovarMais.Core
Imports InovarMais.Core.Shared
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports System.Text
Imports System.Security.Cryptography
Imports ServiceStack.Text
Imports EnsinoBasico
Imports CentralMatriculas.CentralCandidaturasService
Imports InovarSisoDal.CentralCandidaturas
Imports InovarDal.DALIDENT
Imports InovarDal.DALENSINOBASICO

Public Class ImportadorXLSX

    ''' <summary>
    ''' Keeps only the columns named in listaColunas and removes every other one from the same
    ''' DataTable instance, which is also returned. Names to drop are gathered first and removed
    ''' afterwards, because removing from dt.Columns while it is being enumerated raises an
    ''' InvalidOperationException. The "E E Morada Emprego" names appear twice in the list, which
    ''' does no harm since only Contains is used.
    ''' </summary>
    Private Function CleanUp(dt As DataTable) As DataTable
        Dim listaColunas = {"N Processo", "Estado Atual da Matricula", "Matricula fora de prazo", "Tipo Relacao", "Nome Completo EE",
                       "Endereco Residencia EE", "Postal Residencia EE", "Localidade Residencia EE",
                       "Email EE", "Endereco Emprego EE", "Postal Emprego EE", "Localidade Emprego EE",
                       "Nome Completo Aluno", "Tipo Documento", "Nr de Documento", "Nascimento Aluno", "Endereco Aluno",
                       "Codigo Postal Aluno", "Localidade Aluno", "Codigo Escalao Abono Familia", "Pais Menores Estudantes",
                       "Necessidades Especificas", "PEI",
                       "Codigo Escola DGRHE 1", "Nome Escola 1", "Tem Irmaos 1", "Info Irmao 1", "E E Morada Emprego 1",
                       "Modalidade Ensino 1", "Tipo Curso 1", "Curso 1", "Ano Tipo Grau 1", "Regime Ensino 1", "Nivel Ensino 1", "Disciplinas Opcao 1", "Lingua Estrangeira 1", "Lingua Estrangeira Alternativa 1",
                       "Codigo Escola DGRHE 2", "Nome Escola 2", "Tem Irmaos 2", "Info Irmao 2", "E E Morada Emprego 2",
                       "Modalidade Ensino 2", "Tipo Curso 2", "Curso 2", "Ano Tipo Grau 2", "Regime Ensino 2", "Nivel Ensino 2", "Disciplinas Opcao 2", "Lingua Estrangeira 2", "Lingua Estrangeira Alternativa 2",
                       "Codigo Escola DGRHE 3", "Nome Escola 3", "Tem Irmaos 3", "Info Irmao 3", "E E Morada Emprego 3",
                       "Modalidade Ensino 3", "Tipo Curso 3", "Curso 3", "Ano Tipo Grau 3", "Regime Ensino 3", "Nivel Ensino 3", "Disciplinas Opcao 3", "Lingua Estrangeira 3", "Lingua Estrangeira Alternativa 3",
                       "Codigo Escola DGRHE 4", "Nome Escola 4", "Tem Irmaos 4", "Info Irmao 4", "E E Morada Emprego 4",
                       "Modalidade Ensino 4", "Tipo Curso 4", "Curso 4", "Ano Tipo Grau 4", "Regime Ensino 4", "Nivel Ensino 4", "Disciplinas Opcao 4", "Lingua Estrangeira 4", "Lingua Estrangeira Alternativa 4",
                       "Codigo Escola DGRHE 5", "Nome Escola 5", "Tem Irmaos 5", "Info Irmao 5", "E E Morada Emprego 5",
                       "Modalidade Ensino 5", "Tipo Curso 5", "Curso 5", "Ano Tipo Grau 5", "Regime Ensino 5", "Nivel Ensino 5", "Disciplinas Opcao 5", "Lingua Estrangeira 5", "Lingua Estrangeira Alternativa 5",
                       "Nome Escola Sit Anterior", "Codigo Escola Misi Sit Anterior", "Codigo Agrup Misi Sit Anterior",
                       "E E Morada Emprego 1", "E E Morada Emprego 2", "E E Morada Emprego 3", "E E Morada Emprego 4", "E E Morada Emprego 5"}.ToList()

        Dim columnsToRemove As New List(Of String)

        For Each column As DataColumn In dt.Columns
            If Not listaColunas.Contains(column.ColumnName) Then
                columnsToRemove.Add(column.ColumnName)
            End If
        Next

        columnsToRemove.ForEach(Sub(b) dt.Columns.Remove(b))
        Return dt
    End Function

    ''' <summary>
    ''' Builds the candidatures for one import, where idAnoAImportar selects which preference lines
    ''' survive: 1 or 5 keep lines whose curricular year is 1 or 5, and any other value keeps only
    ''' lines with exactly that year. The result holds one CandidaturaCab per process number; rows
    ''' for the same number merge into the same object.
    ''' </summary>
    Public Function LoadCandidaturas(xlsPath As String, idAnoAImportar As Integer) As List(Of CandidaturaCab)

        ' Only the first worksheet is read; every later step works on column names, so the header
        ' row must use the exact texts listed in CleanUp.
        Dim dt As DataTable = xlsPath.ExportFirstSheetToDataTable()

        dt = CleanUp(dt)

        ' Agrupamento and município codes are read once here and applied to every candidature
        ' built below.
        Dim codAgrup = SharedFunctions.GetCodAgrupamento()

        Dim codMun = SharedFunctions.GetCodMunicipio()

        Dim lst As New Dictionary(Of String, CandidaturaCab)

        Dim InfoLog As New List(Of String)

        ' Table of school code to município code, used further down as a fallback when the
        ' agrupamento gives no município.
        Dim dtMunicipio As DataTable = RetornaMunicipio()

        ' Public and private school tables are fully loaded into memory because each preference
        ' line and each previous school is matched against them with Find, by code or by
        ' accent-insensitive name.
        Dim listaPublicas = DALMISI.DB.Select().From(Escolas_Misi.Schema).ExecuteAsCollection(Of Escolas_MisiCollection)().ToList

        Dim listaPrivadas = DALMISI.DB.Select().From(EscolasPrivado_Misi.Schema).ExecuteAsCollection(Of EscolasPrivado_MisiCollection)().ToList

        Dim listaEscolas = (From x In DALIDENT.DB.Select().From(EscolasAgrupamento.Schema).ExecuteAsCollection(Of EscolasAgrupamentoCollection)() Select x.CodigoEscolaMISI).ToList

        ' Each tuple holds the document number, the name of the previous school, its code and its
        ' agrupamento code, in that order, as GetMatriculaInfoIfExists reads them through Item1 to
        ' Item4.
        Dim lDocIdent As New List(Of Tuple(Of String, String, Integer, Integer))

        Dim idsMatricula As New List(Of String)

        For Each dr As DataRow In dt.Rows 'Todos os alunos

            ' The process numbers are collected on this first pass so the stored hashes for all of
            ' them can be fetched in a single call before the second pass.
            idsMatricula.Add(dr.Try("N Processo"))
            lDocIdent.Add(New Tuple(Of String, String, Integer, Integer)(dr.Try("Nr de Documento"), dr.Try("Nome Escola Sit Anterior"), CInteger(dr.Try("Codigo Escola Misi Sit Anterior")), CInteger(dr.Try("Codigo Agrup Misi Sit Anterior"))))

        Next

        ''Retira as candidaturas em que não existe Doc de identificação do aluno.
        lDocIdent.RemoveAll(Function(x) String.IsNullOrEmpty(x.Item1))

        ' Stored hashes per process number, used below to decide whether a row brings new data.
        Dim listaHashesAtuais = CentralCandidaturasService.GetHashes(idsMatricula)

        ' Maps level text to a curricular-year id; it is looked up first by the raw level text and
        ' then by the text with the year appended, so "Básico" with year "5" becomes "Básico (5º
        ' Ano)" and gives 9.
        Dim arrayAnosCurriculares As New Dictionary(Of String, Integer)

        arrayAnosCurriculares("Pré-Escolar") = 1
        arrayAnosCurriculares("Básico (1º Ano)") = 5
        arrayAnosCurriculares("Básico (5º Ano)") = 9
        arrayAnosCurriculares("Básico (7º Ano)") = 11
        arrayAnosCurriculares("Secundário (10º Ano)") = 14

        ' Accumulates every school named in any row, including rows that are later skipped, and is
        ' sent to UpdateSchools after the loop.
        Dim listaDeEscolas As New List(Of CentralCandidaturasService.School)

        ' Prior enrolment data for every document number, computed once for the whole file and
        ' searched by document number inside the loop.
        Dim listaDadosMatriculasInovarAlAtualizar = GetMatriculaInfoIfExists(lDocIdent, listaPublicas, listaPrivadas)

        For Each dr As DataRow In dt.Rows 'Todos os alunos

            Dim idMatricula = dr.Try("N Processo")

            ' Rows without a process number cannot be keyed in lst or matched to stored hashes, so
            ' they are ignored.
            If String.IsNullOrEmpty(idMatricula) Then Continue For

            Dim matriculaForaDePrazo = dr.Try("Matricula fora de prazo")

            Dim EstadoAtual As String = dr.Try("Estado Atual da Matricula")
            ' A row marked as eliminated deletes the stored candidature with that portal id and
            ' builds nothing for it.
            If EstadoAtual.ToLower.Trim = "eliminado" Then
                CentralCandidaturasService.DeleteByIdPortal(idMatricula)
                Continue For
            End If

            ''Criar uma candidatura.
            Dim tipoRelacao As String = dr.Try("Tipo Relacao")

            Dim nomeEE As String = dr.Try("Nome Completo EE")

            Dim moradaResidenciaEE As String = dr.Try("Endereco Residencia EE")

            Dim codPostalresidenciaEE As String = dr.Try("Postal Residencia EE")

            Dim LocalidadeResidenciaEE As String = dr.Try("Localidade Residencia EE")

            Dim emailEE = dr.Try("Email EE")

            Dim MoradaEmpregoEE As String = dr.Try("Endereco Emprego EE")

            Dim codPostalEmpregoEE As String = dr.Try("Postal Emprego EE")

            Dim LocalidadeEmpregoEE As String = dr.Try("Localidade Emprego EE")

            Dim nomeAluno As String = dr.Try("Nome Completo Aluno")

            Dim TipoDocIdent As String = dr.Try("Tipo Documento")

            Dim numDocIdent As String = dr.Try("Nr de Documento")

            Dim dataNascimento As String = dr.Try("Nascimento Aluno")

            Dim moradaAluno As String = dr.Try("Endereco Aluno")

            Dim codPostalAluno As String = dr.Try("Codigo Postal Aluno")

            Dim LocalidadeAluno = dr.Try("Localidade Aluno")

            Dim abonoFamilia As String = dr.Try("Codigo Escalao Abono Familia")

            Dim paisEstudantesMenores As String = dr.Try("Pais Menores Estudantes")

            Dim alunoNEE As String = dr.Try("Necessidades Especificas")

            Dim alunoPEI As String = dr.Try("PEI")
            'primeiro caso
            Dim codEscola1 As Integer = dr.Try("Codigo Escola DGRHE 1", 0)

            Dim nomeEscola1 As String = dr.Try("Nome Escola 1")

            Dim temIrmaos1 As String = dr.Try("Tem Irmaos 1")

            Dim infoIrmao1 As String = dr.Try("Info Irmao 1")

            Dim ModalidadeEnsino1 As String = dr.Try("Modalidade Ensino 1")

            Dim tipoCurso1 As String = dr.Try("Tipo Curso 1")

            Dim curso1 As String = dr.Try("Curso 1")

            Dim anoTipoGrau1 As String = dr.Try("Ano Tipo Grau 1")

            Dim regimeEnsino1 As String = dr.Try("Regime Ensino 1")

            Dim nivelEnsino1 As String = dr.Try("Nivel Ensino 1")
            ' Option subject and both foreign-language columns are merged into one comma-separated
            ' text, with empty cells dropped first so no stray separators remain, for example
            ' "Geografia, LE II - Francês".
            Dim disciplinas1 As List(Of String) = {dr.Try("Disciplinas Opcao 1"), dr.Try("Lingua Estrangeira 1"), dr.Try("Lingua Estrangeira Alternativa 1")}.ToList()
            disciplinas1.RemoveAll(Function(x) String.IsNullOrEmpty(x))
            Dim strDisciplinas1 = String.Join(", ", disciplinas1)
            'segundo caso

            Dim codEscola2 As Integer = dr.Try("Codigo Escola DGRHE 2", 0)

            Dim nomeEscola2 As String = dr.Try("Nome Escola 2")

            Dim temIrmaos2 As String = dr.Try("Tem Irmaos 2")

            Dim infoIrmao2 As String = dr.Try("Info Irmao 2")

            Dim ModalidadeEnsino2 As String = dr.Try("Modalidade Ensino 2")

            Dim tipoCurso2 As String = dr.Try("Tipo Curso 2")

            Dim curso2 As String = dr.Try("Curso 2")

            Dim anoTipoGrau2 As String = dr.Try("Ano Tipo Grau 2")

            Dim regimeEnsino2 As String = dr.Try("Regime Ensino 2")

            Dim nivelEnsino2 As String = dr.Try("Nivel Ensino 2")

            Dim disciplinas2 As List(Of String) = {dr.Try("Disciplinas Opcao 2"), dr.Try("Lingua Estrangeira 2"), dr.Try("Lingua Estrangeira Alternativa 2")}.ToList()
            disciplinas2.RemoveAll(Function(x) String.IsNullOrEmpty(x))
            Dim strDisciplinas2 = String.Join(", ", disciplinas2)

            'terceiro caso

            Dim codEscola3 As Integer = dr.Try("Codigo Escola DGRHE 3", 0)

            Dim nomeEscola3 As String = dr.Try("Nome Escola 3")

            Dim temIrmaos3 As String = dr.Try("Tem Irmaos 3")

            Dim infoIrmao3 As String = dr.Try("Info Irmao 3")

            Dim ModalidadeEnsino3 As String = dr.Try("Modalidade Ensino 3")

            Dim tipoCurso3 As String = dr.Try("Tipo Curso 3")

            Dim curso3 As String = dr.Try("Curso 3")

            Dim anoTipoGrau3 As String = dr.Try("Ano Tipo Grau 3")

            Dim regimeEnsino3 As String = dr.Try("Regime Ensino 3")


            Dim nivelEnsino3 As String = dr.Try("Nivel Ensino 3")

            Dim disciplinas3 As List(Of String) = {dr.Try("Disciplinas Opcao 3"), dr.Try("Lingua Estrangeira 3"), dr.Try("Lingua Estrangeira Alternativa 3")}.ToList()
            disciplinas3.RemoveAll(Function(x) String.IsNullOrEmpty(x))
            Dim strDisciplinas3 = String.Join(", ", disciplinas3)

            'quarto caso

            Dim codEscola4 As Integer = dr.Try("Codigo Escola DGRHE 4", 0)

            Dim nomeEscola4 As String = dr.Try("Nome Escola 4")

            Dim temIrmaos4 As String = dr.Try("Tem Irmaos 4")

            Dim infoIrmao4 As String = dr.Try("Info Irmao 4")

            Dim ModalidadeEnsino4 As String = dr.Try("Modalidade Ensino 4")

            Dim tipoCurso4 As String = dr.Try("Tipo Curso 4")

            Dim curso4 As String = dr.Try("Curso 4")

            Dim anoTipoGrau4 As String = dr.Try("Ano Tipo Grau 4")

            Dim regimeEnsino4 As String = dr.Try("Regime Ensino 4")


            Dim nivelEnsino4 As String = dr.Try("Nivel Ensino 4")


            Dim disciplinas4 As List(Of String) = {dr.Try("Disciplinas Opcao 4"), dr.Try("Lingua Estrangeira 4"), dr.Try("Lingua Estrangeira Alternativa 4")}.ToList()
            disciplinas4.RemoveAll(Function(x) String.IsNullOrEmpty(x))
            Dim strDisciplinas4 = String.Join(", ", disciplinas4)
            'Quinto caso

            Dim codEscola5 As Integer = dr.Try("Codigo Escola DGRHE 5", 0)

            Dim nomeEscola5 As String = dr.Try("Nome Escola 5")

            Dim temIrmaos5 As String = dr.Try("Tem Irmaos 5")

            Dim infoIrmao5 As String = dr.Try("Info Irmao 5")

            Dim ModalidadeEnsino5 As String = dr.Try("Modalidade Ensino 5")

            Dim tipoCurso5 As String = dr.Try("Tipo Curso 5")

            Dim curso5 As String = dr.Try("Curso 5")

            Dim anoTipoGrau5 As String = dr.Try("Ano Tipo Grau 5")

            Dim regimeEnsino5 As String = dr.Try("Regime Ensino 5")

            Dim nivelEnsino5 As String = dr.Try("Nivel Ensino 5")


            Dim disciplinas5 As List(Of String) = {dr.Try("Disciplinas Opcao 5"), dr.Try("Lingua Estrangeira 5"), dr.Try("Lingua Estrangeira Alternativa 5")}.ToList()
            disciplinas5.RemoveAll(Function(x) String.IsNullOrEmpty(x))
            Dim strDisciplinas5 = String.Join(", ", disciplinas5)


            Dim listaDeEscolhas As New List(Of Escola)
            Dim escola1 As Escola
            Dim escola2 As Escola
            Dim escola3 As Escola
            Dim escola4 As Escola
            Dim escola5 As Escola

            ''se o codigo for 0, é porque o ficheiro não tem código de escola público associada
            If codEscola1 > 0 Then
                ' Only slots with a positive school code become choices; the school is also queued
                ' for UpdateSchools.
                listaDeEscolas.Add(New CentralCandidaturasService.School With {.codigo = codEscola1, .nome = nomeEscola1})
                ' TemIrmaos is True only for the exact text "Sim"; any other value, empty
                ' included, gives False.
                escola1 = New Escola With {.Ordem = 1, .CodigoEscolaGEPE = codEscola1, .NomeEscola = nomeEscola1, .TemIrmaos = temIrmaos1 = "Sim", .InfoIrmao = infoIrmao1, .ModalidadeEnsino = ModalidadeEnsino1, .TipoCurso = tipoCurso1, .Curso = curso1, .AnoTipoGrau = anoTipoGrau1, .RegimeEnsino = regimeEnsino1, .DisciplinasOpcao = strDisciplinas1, .NivelEnsino = nivelEnsino1}
                ' For professional courses the year is given as 1 to 3 and is turned into 10 to
                ' 12, so year "1" later resolves to "Secundário (10º Ano)" and curricular year 14.
                If ModalidadeEnsino1 = "Cursos Profissionais" Then
                    If anoTipoGrau1 = "1" Then escola1.AnoTipoGrau = "10"
                    If anoTipoGrau1 = "2" Then escola1.AnoTipoGrau = "11"
                    If anoTipoGrau1 = "3" Then escola1.AnoTipoGrau = "12"
                End If
                listaDeEscolhas.Add(escola1)

            End If
            If codEscola2 > 0 Then
                listaDeEscolas.Add(New CentralCandidaturasService.School With {.codigo = codEscola2, .nome = nomeEscola2})
                escola2 = New Escola With {.Ordem = 2, .CodigoEscolaGEPE = codEscola2, .NomeEscola = nomeEscola2, .TemIrmaos = temIrmaos2 = "Sim", .InfoIrmao = infoIrmao2, .ModalidadeEnsino = ModalidadeEnsino2, .TipoCurso = tipoCurso2, .Curso = curso2, .AnoTipoGrau = anoTipoGrau2, .RegimeEnsino = regimeEnsino2, .DisciplinasOpcao = strDisciplinas2, .NivelEnsino = nivelEnsino2}
                If ModalidadeEnsino2 = "Cursos Profissionais" Then
                    If anoTipoGrau2 = "1" Then escola2.AnoTipoGrau = "10"
                    If anoTipoGrau2 = "2" Then escola2.AnoTipoGrau = "11"
                    If anoTipoGrau2 = "3" Then escola2.AnoTipoGrau = "12"
                End If
                listaDeEscolhas.Add(escola2)

            End If
            If codEscola3 > 0 Then
                listaDeEscolas.Add(New CentralCandidaturasService.School With {.codigo = codEscola3, .nome = nomeEscola3})
                escola3 = New Escola With {.Ordem = 3, .CodigoEscolaGEPE = codEscola3, .NomeEscola = nomeEscola3, .TemIrmaos = temIrmaos3 = "Sim", .InfoIrmao = infoIrmao3, .ModalidadeEnsino = ModalidadeEnsino3, .TipoCurso = tipoCurso3, .Curso = curso3, .AnoTipoGrau = anoTipoGrau3, .RegimeEnsino = regimeEnsino3, .DisciplinasOpcao = strDisciplinas3, .NivelEnsino = nivelEnsino3}
                If ModalidadeEnsino3 = "Cursos Profissionais" Then
                    If anoTipoGrau3 = "1" Then escola3.AnoTipoGrau = "10"
                    If anoTipoGrau3 = "2" Then escola3.AnoTipoGrau = "11"
                    If anoTipoGrau3 = "3" Then escola3.AnoTipoGrau = "12"
                End If
                listaDeEscolhas.Add(escola3)

            End If
            If codEscola4 > 0 Then
                listaDeEscolas.Add(New CentralCandidaturasService.School With {.codigo = codEscola4, .nome = nomeEscola4})
                escola4 = New Escola With {.Ordem = 4, .CodigoEscolaGEPE = codEscola4, .NomeEscola = nomeEscola4, .TemIrmaos = temIrmaos4 = "Sim", .InfoIrmao = infoIrmao4, .ModalidadeEnsino = ModalidadeEnsino4, .TipoCurso = tipoCurso4, .Curso = curso4, .AnoTipoGrau = anoTipoGrau4, .RegimeEnsino = regimeEnsino4, .DisciplinasOpcao = strDisciplinas4, .NivelEnsino = nivelEnsino4}
                If ModalidadeEnsino4 = "Cursos Profissionais" Then
                    If anoTipoGrau4 = "1" Then escola4.AnoTipoGrau = "10"
                    If anoTipoGrau4 = "2" Then escola4.AnoTipoGrau = "11"
                    If anoTipoGrau4 = "3" Then escola4.AnoTipoGrau = "12"
                End If
                listaDeEscolhas.Add(escola4)

            End If
            If codEscola5 > 0 Then
                listaDeEscolas.Add(New CentralCandidaturasService.School With {.codigo = codEscola5, .nome = nomeEscola5})
                escola5 = New Escola With {.Ordem = 5, .CodigoEscolaGEPE = codEscola5, .NomeEscola = nomeEscola5, .TemIrmaos = temIrmaos5 = "Sim", .InfoIrmao = infoIrmao5, .ModalidadeEnsino = ModalidadeEnsino5, .TipoCurso = tipoCurso5, .Curso = curso5, .AnoTipoGrau = anoTipoGrau5, .RegimeEnsino = regimeEnsino5, .DisciplinasOpcao = strDisciplinas5, .NivelEnsino = nivelEnsino5}
                If ModalidadeEnsino5 = "Cursos Profissionais" Then
                    If anoTipoGrau5 = "1" Then escola5.AnoTipoGrau = "10"
                    If anoTipoGrau5 = "2" Then escola5.AnoTipoGrau = "11"
                    If anoTipoGrau5 = "3" Then escola5.AnoTipoGrau = "12"
                End If
                listaDeEscolhas.Add(escola5)

            End If

            ' A row with no preference that has a positive school code yields no candidature.
            If Not listaDeEscolhas.Any Then
                Continue For
            End If

            ' The main hash covers only these twenty fields in this order; the guardian email and
            ' the document type are not part of it, so a change in them alone does not count as
            ' new data.
            Dim InfoMatriculaAInserir As List(Of String) = {idMatricula, matriculaForaDePrazo, tipoRelacao, nomeEE, moradaResidenciaEE, codPostalresidenciaEE, LocalidadeResidenciaEE, MoradaEmpregoEE, codPostalEmpregoEE,
                                                               LocalidadeEmpregoEE, nomeAluno, numDocIdent, dataNascimento, moradaAluno, codPostalAluno, LocalidadeAluno, abonoFamilia,
                                                               paisEstudantesMenores, alunoNEE, alunoPEI}.ToList()
            ' Serialised as CSV with ServiceStack.Text so that field boundaries enter the hash
            ' input.
            Dim textoAInserirParaHash As String = InfoMatriculaAInserir.ToCsv()

            Dim currentHash As String = ""
            Using hasher As MD5 = MD5.Create
                ' The 16 MD5 bytes are shown as a Guid string; stored hashes are compared against
                ' this same text form, so the formatting must stay as it is.
                currentHash = New Guid(hasher.ComputeHash(Encoding.Default.GetBytes(textoAInserirParaHash))).ToString()
            End Using

            Dim HashLinhas As New Dictionary(Of Integer, String)

            ''Uma hash para cada linha
            For Each escolha In listaDeEscolhas
                Using hasher As MD5 = MD5.Create
                    ' Each line hash covers the main hash plus the JSON of that choice, so any
                    ' change to the personal data also changes every line hash.
                    HashLinhas(escolha.Ordem) = New Guid(hasher.ComputeHash(Encoding.Default.GetBytes(currentHash & escolha.ToJson()))).ToString()
                End Using
            Next

            'se (o processo ja foi importado por esta central?)
            Dim match = listaHashesAtuais.FirstOrDefault(Function(x) x.IdMatricula = idMatricula)
            ' Same personal data and a non-empty allowance value: only the allowance is refreshed,
            ' with "A" giving 1 and "B" giving 2; when both letters appear, B wins because it is
            ' checked last.
            If match IsNot Nothing AndAlso match.Hash = currentHash AndAlso Not String.IsNullOrEmpty(abonoFamilia) Then
                'confirmado que não existe informacao nova, mas pode ter mudado o abono de prioritario para normal,
                'a informacao veio a null na primeira importação e agora a central atualizou o valor,
                Dim valorAbonoFamilia As Integer = 0
                If abonoFamilia.Contains("A") Then valorAbonoFamilia = 1
                If abonoFamilia.Contains("B") Then valorAbonoFamilia = 2
                If valorAbonoFamilia > 0 Then
                    CandidaturasController.UpdateAbono(idMatricula, valorAbonoFamilia)
                End If
            End If


            'certificamos que o processo já foi importado e que a informação nas escolas não mudou
            If match IsNot Nothing AndAlso match.Hash = currentHash AndAlso match.HashLinhas.All(Function(x) HashLinhas.ContainsKey(x.Ordem) AndAlso x.Hash = HashLinhas(x.Ordem)) AndAlso match.HashLinhas.Count = HashLinhas.Count Then

                ' Skips the row when the main hash matches, every stored line hash is present with
                ' the same preference order and value, and the number of lines is the same, so
                ' adding or removing a preference forces a rebuild.
                Continue For
            End If

            ' A fresh candidature is filled with the agrupamento, hash and late flag below, but it
            ' is replaced by the object already in lst when an earlier row had the same process
            ' number.
            Dim CandidaturaEConc As New CandidaturaCab

            ''Calculando a hash conjunta de todos os dados essenciais relativos a uma matrícula.

            CandidaturaEConc.CodigoAgrupamentoMISIEnvio = codAgrup
            CandidaturaEConc.CandidaturaHash = currentHash
            ' Any value other than exactly "Não", an empty cell included, marks the candidature as
            ' late.
            CandidaturaEConc.CandidaturaTardia = (matriculaForaDePrazo <> "Não")

            ' Found by exact document number; a row without a document has no entry, since those
            ' were removed from lDocIdent.
            Dim dadosMatriculaAlunoProcesso = listaDadosMatriculasInovarAlAtualizar.FirstOrDefault(Function(x) x.outroDocIdent = numDocIdent)


            If lst.ContainsKey(idMatricula) Then CandidaturaEConc = lst(idMatricula)

            ' When the student was matched, the process, repetition, previous school and allowance
            ' all come from the earlier enrolment; the allowance may be overwritten further down
            ' only when the process number is 0.
            If dadosMatriculaAlunoProcesso IsNot Nothing Then

                CandidaturaEConc.Processo = dadosMatriculaAlunoProcesso.processo
                CandidaturaEConc.PkAluno = dadosMatriculaAlunoProcesso.pkAluno
                CandidaturaEConc.Repetente = dadosMatriculaAlunoProcesso.reprovado
                CandidaturaEConc.CodigoAgrupamentoAnoAnterior = dadosMatriculaAlunoProcesso.codigoAgrupamentoAnterior
                CandidaturaEConc.CodigoEscolaAnoAnterior = dadosMatriculaAlunoProcesso.codigoEscolaAnterior
                CandidaturaEConc.EscalaoAbonoFamilia = dadosMatriculaAlunoProcesso.abonoFamilia

            End If


            CandidaturaEConc.NomeAluno = nomeAluno
            CandidaturaEConc.CodigoPostalAluno = codPostalAluno
            CandidaturaEConc.LocalidadeAluno = LocalidadeAluno

            CandidaturaEConc.MoaradaAluno = moradaAluno

            CandidaturaEConc.CodigoMunicipio = codMun

            ' The document number is prefixed with a two-letter code for the document type; an
            ' unknown type leaves the identification empty, and that empty value is copied onto
            ' each line.
            Select Case TipoDocIdent
                Case "Cartão de Cidadão"
                    CandidaturaEConc.NumeroDeIdentificacao = ("CC " + numDocIdent)
                Case "Bilhete de Identidade"
                    CandidaturaEConc.NumeroDeIdentificacao = ("BI " + numDocIdent)
                Case "Passaporte"
                    CandidaturaEConc.NumeroDeIdentificacao = ("PA " + numDocIdent)
                Case "Autorização de Residência"
                    CandidaturaEConc.NumeroDeIdentificacao = ("AR " + numDocIdent)
                Case Else
                    CandidaturaEConc.NumeroDeIdentificacao = ""
            End Select

            ' CDate parses the text with the current culture, so the date format in the sheet must
            ' match it.
            CandidaturaEConc.DataNascimento = CDate(dataNascimento)

            ' Declared special needs when either the needs column or the PEI column is exactly
            ' "Sim".
            CandidaturaEConc.NEEDeclarado = (alunoNEE = "Sim" OrElse alunoPEI = "Sim")

            CandidaturaEConc.NomeEncEduc = nomeEE
            CandidaturaEConc.EmailEncEduc = emailEE
            CandidaturaEConc.MoaradaResidenciaEncEduc = moradaResidenciaEE
            CandidaturaEConc.CodigoPostalResidenciaEncEduc = codPostalresidenciaEE
            CandidaturaEConc.LocalidadeResidenciaEncEduc = LocalidadeResidenciaEE
            CandidaturaEConc.MoaradaTrabalhoEncEduc = MoradaEmpregoEE
            CandidaturaEConc.CodigoPostalTrabalhoEncEduc = codPostalEmpregoEE
            CandidaturaEConc.LocalidadeTrabalhoEncEduc = LocalidadeEmpregoEE
            ' For guardians other than father or mother, both addresses are compared with all
            ' spaces removed, and a value under 0.75 marks the guardian as not living with the
            ' student; for father or mother the flag is left as it was.
            If Not tipoRelacao.IsIn("Pai", "Mãe") Then
                ''verificar se a morada do EE não é a mesma que a morada do aluno

                Dim safeEEmorada As String = CandidaturaEConc.MoaradaResidenciaEncEduc.Trim().Replace(" ", "")
                Dim safeAlunomorada As String = CandidaturaEConc.MoaradaAluno.Trim().Replace(" ", "")

                Dim similaridade As Double = TextSimilarity.LevenshteinDistance(safeEEmorada, safeAlunomorada)

                CandidaturaEConc.EncarregadoDelegadoNaoResidente = (similaridade < 0.75)
            End If

            ' Without a known process, the allowance comes from the spreadsheet text; each check
            ' overwrites the previous one, so the last matching character wins, and "A" or "B"
            ' override any digit, so "2B" gives 2 while "3A" gives 1.
            If dadosMatriculaAlunoProcesso Is Nothing OrElse dadosMatriculaAlunoProcesso.processo = 0 Then
                ''Associando um aluno antigo ao processo, este valor de abono ja devia estar dentro da tabela do InovarAlunos
                If abonoFamilia.Contains("1") Then CandidaturaEConc.EscalaoAbonoFamilia = 1
                If abonoFamilia.Contains("2") Then CandidaturaEConc.EscalaoAbonoFamilia = 2
                If abonoFamilia.Contains("3") Then CandidaturaEConc.EscalaoAbonoFamilia = 3
                If abonoFamilia.Contains("4") Then CandidaturaEConc.EscalaoAbonoFamilia = 4
                If abonoFamilia.Contains("5") Then CandidaturaEConc.EscalaoAbonoFamilia = 5
                If abonoFamilia.Contains("6") Then CandidaturaEConc.EscalaoAbonoFamilia = 6
                If abonoFamilia.Contains("A") Then CandidaturaEConc.EscalaoAbonoFamilia = 1
                If abonoFamilia.Contains("B") Then CandidaturaEConc.EscalaoAbonoFamilia = 2
            End If


            ' Only "Sim" sets the flag; any other value leaves it unchanged.
            If paisEstudantesMenores = "Sim" Then CandidaturaEConc.PaisEstudantesMenores = True

            CandidaturaEConc.ImportadaDoPortal = True

            ' The school year comes from the shared central setting, not from the spreadsheet.
            CandidaturaEConc.AnoLetivo = SharedFunctions.GetAnoLetivoCentral

            CandidaturaEConc.IdMatriculaDoPortal = idMatricula
            Dim nEscolhas = 0

            Dim temOfertaDeEscola = False

            ' openedLines and nEscolhas are declared here and not read again in this method.
            Dim openedLines As New List(Of String)

            For Each escolha In listaDeEscolhas

                ' Lines are identified by preference order, so rebuilding an existing candidature
                ' updates the line with the same order in place instead of duplicating it.
                Dim escolaLinhaAIncluir = CandidaturaEConc.LinhasCandidatura.FirstOrDefault(Function(e) e.OrdemPreferencia = escolha.Ordem)
                ' linhaNova is True only when no line with this preference order existed and a new
                ' one was created. Only then is the line added at the end of the loop; an existing
                ' line is updated in place.
                Dim linhaNova = False
                If escolaLinhaAIncluir Is Nothing Then
                    escolaLinhaAIncluir = New CandidaturaLinha
                    linhaNova = True
                End If


                ' A level that matches neither key gives curricular year 0, which is dropped by
                ' the filter below unless idAnoAImportar is 0.
                escolaLinhaAIncluir.AnoCurricular = arrayAnosCurriculares.Try(escolha.NivelEnsino, arrayAnosCurriculares.Try(escolha.NivelEnsino.Trim & " (" & escolha.AnoTipoGrau & "º Ano)", 0))

                ' Pre-school (1) and first year (5) are imported together; for example,
                ' idAnoAImportar 14 keeps only lines resolved to "Secundário (10º Ano)".
                If idAnoAImportar.IsIn(1, 5) Then
                    If Not escolaLinhaAIncluir.AnoCurricular.IsIn(1, 5) Then
                        Continue For
                    End If
                ElseIf Not escolaLinhaAIncluir.AnoCurricular = idAnoAImportar Then
                    Continue For
                End If

                ' HashLinhas always has this key, because it was filled from the same
                ' listaDeEscolhas.
                escolaLinhaAIncluir.Hash = HashLinhas(escolha.Ordem)

                escolaLinhaAIncluir.NumeroDeIdentificacao = CandidaturaEConc.NumeroDeIdentificacao
                escolaLinhaAIncluir.TemIrmaosNaEscola = escolha.TemIrmaos
                escolaLinhaAIncluir.NomeEscola = escolha.NomeEscola
                escolaLinhaAIncluir.CodigoEscola = escolha.CodigoEscolaGEPE
                ' Agrupamento starts at 0 and is replaced only if the school is found in the
                ' public or private tables below.
                escolaLinhaAIncluir.CodigoAgrupamento = 0
                escolaLinhaAIncluir.AnoLetivo = SharedFunctions.GetAnoLetivoCentral
                escolaLinhaAIncluir.Validada = False
                escolaLinhaAIncluir.OrdemPreferencia = escolha.Ordem
                ' Public school lookup by code first and then by lowercase, accent-stripped name;
                ' a new empty Escolas_Misi marks "not found" so IsNew can tell the two cases
                ' apart.
                Dim myEscolaMisi = listaPublicas.Find(Function(x) x.Cod_Escola = escolaLinhaAIncluir.CodigoEscola)

                If myEscolaMisi Is Nothing Then
                    myEscolaMisi = listaPublicas.Find(Function(x) x.Nome.ToLower.StripAccents = escolaLinhaAIncluir.NomeEscola.ToLower.StripAccents)

                    If myEscolaMisi Is Nothing Then
                        myEscolaMisi = New Escolas_Misi
                    End If
                End If

                If Not myEscolaMisi.IsNew Then
                    ' A public school with Agrup_Id 0 counts as its own agrupamento, so its code
                    ' is used in both fields.
                    Dim myAgrupamento = If(myEscolaMisi.Agrup_Id = 0, myEscolaMisi.Cod_Escola, myEscolaMisi.Agrup_Id)
                    escolaLinhaAIncluir.CodigoAgrupamento = myAgrupamento
                    escolaLinhaAIncluir.CodigoEscola = myEscolaMisi.Cod_Escola
                Else
                    ''a oferta pode ser de uma escola Privada
                    Dim escolaPrivada = listaPrivadas.Find(Function(x) x.Designacao.ToLower.StripAccents = escolaLinhaAIncluir.NomeEscola.ToLower.StripAccents)
                    ' Private schools are matched only by name, never by code; their text code is
                    ' parsed, and if it is not numeric the agrupamento stays 0.
                    If escolaPrivada Is Nothing Then
                        escolaPrivada = New EscolasPrivado_Misi
                    End If
                    If Not escolaPrivada.IsNew Then
                        Dim codigoEscolaPrivada = 0
                        Int32.TryParse(escolaPrivada.Codigo, codigoEscolaPrivada)
                        escolaLinhaAIncluir.CodigoAgrupamento = codigoEscolaPrivada
                        escolaLinhaAIncluir.CodigoEscola = CInteger(escolaPrivada.Codigo)
                    Else
                        escolaLinhaAIncluir.CodigoAgrupamento = 0
                        ' With no match in either table, the code from the spreadsheet is kept and
                        ' the agrupamento stays 0.
                        escolaLinhaAIncluir.CodigoEscola = escolaLinhaAIncluir.CodigoEscola
                    End If
                End If

                'descobrir código de município
                Dim codigoMunicipio As Integer = CentralCandidaturas.Listas.DevolveCodigoMunicipioDoAgrupamento(escolaLinhaAIncluir.CodigoAgrupamento)

                ' When the agrupamento gives no município, the fallback takes column 1 of the
                ' first RetornaMunicipio row for this school code, which is the Concelho or the
                ' first four characters of the Freguesia.
                If codigoMunicipio = 0 Then
                    'descobrir codigo de municipio com base no código da escola
                    Dim rows = dtMunicipio.Select("Cod_escola=" & escolaLinhaAIncluir.CodigoEscola)
                    If rows.Length > 0 Then
                        Int32.TryParse(rows(0).Item(1).ToString, codigoMunicipio)
                    End If
                End If


                escolaLinhaAIncluir.CodigoMunicipio = codigoMunicipio

                ' The prefixes "LE I - ", "LE II - " and "LE III - " are removed, so "Geografia,
                ' LE II - Francês" becomes "Geografia, Francês"; the joined text is stored as a
                ' single list element.
                escolaLinhaAIncluir.DisciplinasDesejadas = {escolha.DisciplinasOpcao.Replace("LE I - ", "").Replace("LE II - ", "").Replace("LE III - ", "")}.ToList

                'por enquanto guardo o curso por 2 campos, o nome e o id.
                If escolaLinhaAIncluir.AnoCurricular <> 14 Then
                    ' Outside year 14 the course is simply the first one listed for that
                    ' curricular year, so the course columns of the row are not used.
                    Dim datos = CentralCandidaturas.Listas.CursosPorAno(escolaLinhaAIncluir.AnoCurricular)(0)
                    escolaLinhaAIncluir.CodigoCurso = datos.Item1
                    escolaLinhaAIncluir.NomeCurso = datos.Item2
                Else
                    ' For year 14 the course name comes from Curso, or from TipoCurso when Curso
                    ' is empty, and is resolved by name through GetCurso.
                    Dim nomeCurso = If(String.IsNullOrEmpty(escolha.Curso), escolha.TipoCurso, escolha.Curso)
                    Dim dados = Me.GetCurso(nomeCurso)
                    escolaLinhaAIncluir.NomeCurso = dados.Item2
                    escolaLinhaAIncluir.CodigoCurso = dados.Item1
                    escolaLinhaAIncluir.CursoProfissional = dados.Item3

                End If

                ' Only newly created lines are added; updated ones are already in the collection.
                If linhaNova Then
                    CandidaturaEConc.LinhasCandidatura.Add(escolaLinhaAIncluir)
                End If

            Next

            ' A candidature whose lines were all filtered out by year is not stored, unless it
            ' already had lines from an earlier row with the same process number.
            If CandidaturaEConc.LinhasCandidatura.Any Then
                lst(idMatricula) = CandidaturaEConc
            End If

        Next

        ' Every school collected from the file is sent in one call, whether or not its row
        ' produced a candidature.
        CentralCandidaturasService.UpdateSchools(listaDeEscolas)
        If InfoLog.Count > 0 Then
            InfoLog.Add("")
            InfoLog.Add("Candidaturas que foram atualizadas.")
            InfoLog.AddRange(InfoLog)
        End If


        ' The dictionary keeps one candidature per process number, in the order each number was
        ' first stored.
        Return lst.Values.ToList

    End Function

    ''' <summary>
    ''' Finds the catalogue course whose name, once the prefix "Ensino Secundário, " is removed and
    ''' the text is lowercased, has the same word count and the same letters as nomeCurso; for
    ''' example, "Ciências e Tecnologias" matches "Ensino Secundário, Ciências e Tecnologias". Item3
    ''' is False for the eight listed course codes and True for any other match. With no match the
    ''' result is code 0, the name as given, and False.
    ''' </summary>
    Private Function GetCurso(nomeCurso As String) As Tuple(Of Integer, String, Boolean)
        Dim lCursos = Listas.Cursos.FindAll(Function(x) x.Item2.ToLower.Contains(nomeCurso.ToLower))
        If lCursos IsNot Nothing Then
            Dim currentString As String() = nomeCurso.ToLower.Split(" "c)

            For Each tup In lCursos
                ' Replace runs before ToLower, so the prefix is stripped only when it appears with
                ' this exact capitalisation.
                Dim newCursName As String = tup.Item2.Replace("Ensino Secundário, ", "").ToLower
                Dim cursStringArray As String() = newCursName.Split(" "c)
                If cursStringArray.Length = currentString.Length AndAlso String.Equals(String.Join("", cursStringArray), String.Join("", currentString)) Then
                    Return New Tuple(Of Integer, String, Boolean)(tup.Item1, tup.Item2, Not tup.Item1.IsIn(480, 521, 276, 277, 278, 279, 280, 281))
                End If
            Next
        End If

        Return New Tuple(Of Integer, String, Boolean)(0, nomeCurso, False)
    End Function


    ''' <summary>
    ''' Returns school code and a município key C: the Concelho when it is not null or empty,
    ''' otherwise the first four characters of the Freguesia. The collate clause gives both CASE
    ''' branches the same collation, and the left join keeps schools that have no agrupamento row.
    ''' </summary>
    Private Function RetornaMunicipio() As DataTable
        Dim sSql = " select Cod_Escola,             case isnull(Concelho, '')" &
            "             when '' then  left(Freguesia, 4) collate database_default else Concelho end C" &
            "  from Escolas_MISI" &
            "   left join Agrupamentos_MISI on Cod_Agrupamento = Agrup_ID" &
            "   order by C "
        Return SQL.Q(BdItem.Misi, sSql)
    End Function

    ''' <summary>
    ''' Gives one DadosMatriculaInovarAlunos per tuple in lDocIdent, in the same order, carrying
    ''' earlier enrolment data when the document matches a known student and otherwise the previous
    ''' school taken from the spreadsheet.
    ''' </summary>
    Private Function GetMatriculaInfoIfExists(lDocIdent As List(Of Tuple(Of String, String, Integer, Integer)), escolasPublicas As List(Of Escolas_Misi), escolasPrivadas As List(Of EscolasPrivado_Misi)) As List(Of DadosMatriculaInovarAlunos)

        ' Only the document number is filled; NIF stays 0, and the ids and processes are filled by
        ' TryToLoadIdsAlunos.
        Dim listaNIFeBi As New List(Of NIFeBi)

        For Each tupDocIdent In lDocIdent
            listaNIFeBi.Add(New NIFeBi With {.BI = tupDocIdent.Item1})
        Next

        ' The list returned may hold the same student more than once, from the exact lookup and
        ' the eight-character lookup, hence the Distinct below.
        Dim listaAlunosIdEProcesso = TryToLoadIdsAlunos(listaNIFeBi)

        Dim listaAlunosIds As List(Of Integer) = listaAlunosIdEProcesso.Select(Function(x) x.IdAluno).Distinct.ToList

        ' With no student found, -1 is added so the IN list in the SQL below is never empty.
        If Not listaAlunosIds.Any Then
            listaAlunosIds.Add(-1)
        End If

        ' Enrolments in the current central school year for the matched students, excluding
        ' situations 2 and 3, with the class school, allowance, level, pass text and, through a
        ' left join, the evaluation of the enrolment in that class.
        Dim dt = SQL.Q(BdItem.Basico, DALENSINOBASICO.DB.Select(DALENSINOBASICO.Matricula.Columns.Fk_Aluno, DALENSINOBASICO.Matricula.Columns.Fk_Nivel, DALENSINOBASICO.Turma.Columns.Fk_Escola, DALENSINOBASICO.Matricula.Columns.EscalaoAbonoFamilia, DALENSINOBASICO.Matricula.Columns.EscalaoAse, DALENSINOBASICO.Matricula.Columns.TransitaExtenso, DALENSINOBASICO.AvaliacaoMatriculaTurma.Columns.Fk_AvaliacaoMatricula).From(DALENSINOBASICO.Matricula.Schema).InnerJoin(DALENSINOBASICO.Turma.Pk_TurmaColumn, DALENSINOBASICO.Matricula.Fk_TurmaColumn).BuildSqlStatement() &
                "left join " & InovarDal.DALENSINOBASICO.Tables.AvaliacaoMatriculaTurma & " on " & DALENSINOBASICO.Turma.Columns.Pk_Turma & " = " & DALENSINOBASICO.AvaliacaoMatriculaTurma.Fk_TurmaColumn.QualifiedName & " and " & DALENSINOBASICO.AvaliacaoMatriculaTurma.Columns.Fk_Matricula & " = " & DALENSINOBASICO.Matricula.Columns.Pk_Matricula &
               " Where " & DALENSINOBASICO.Turma.Columns.AnoLectivo & " = " & SharedFunctions.GetAnoLetivoCentral().ToString & " And " & DALENSINOBASICO.Matricula.Columns.Fk_Aluno & " in (" & String.Join(", ", listaAlunosIds) & ") And " & DALENSINOBASICO.Matricula.Columns.Fk_SituacaoDaMatricula & " not in (2, 3)")

        ' Agrupamento schools are loaded once so the enrolment's school id can be turned into a
        ' school code.
        Dim listaEscolasAgrupamento = (New EscolasAgrupamentoCollection()).Load().ToList

        Dim lResult As New List(Of DadosMatriculaInovarAlunos)
        For Each tupDoc In lDocIdent

            Dim InfoMatricula As New DadosMatriculaInovarAlunos
            'aluno
            InfoMatricula.outroDocIdent = tupDoc.Item1

            ' Exact document match; entries from the eight-character lookup carry only eight
            ' characters, so they match here only for documents of at most eight characters.
            Dim alunoIdent = listaAlunosIdEProcesso.FirstOrDefault(Function(x) x.BI = tupDoc.Item1)
            If alunoIdent IsNot Nothing Then
                InfoMatricula.pkAluno = alunoIdent.IdAluno
            End If


            If InfoMatricula.pkAluno <> 0 Then
                ' When a student has several enrolment rows, only the first one is used.
                Dim rows = dt.Select(DALENSINOBASICO.Matricula.Columns.Fk_Aluno & " = " & InfoMatricula.pkAluno.ToString)
                If rows.Length > 0 Then
                    Dim avaliacao As Integer = rows.First().Try(DALENSINOBASICO.AvaliacaoMatriculaTurma.Columns.Fk_AvaliacaoMatricula, 0)
                    Dim fkNivel As Integer = rows.First.Try(DALENSINOBASICO.Matricula.Columns.Fk_Nivel, 0)
                    Dim alunoReprovado = False
                    ' For levels 9 and 11, a student counts as repeating unless the pass text is
                    ' TRANSITA, APROVADO or PROGRIDE; for level 14, unless the evaluation id is 1
                    ' or 3; for any other level the flag stays False.
                    If fkNivel.IsIn(9, 11) Then
                        'REPROVADO
                        alunoReprovado = Not rows.First.Try(DALENSINOBASICO.Matricula.Columns.TransitaExtenso).ToUpper.IsIn("TRANSITA", "APROVADO", "PROGRIDE")
                    ElseIf fkNivel = 14 Then
                        alunoReprovado = Not avaliacao.IsIn(1, 3)
                    End If

                    InfoMatricula.reprovado = alunoReprovado

                    InfoMatricula.matriculadoAnoAnterior = True

                    ' The allowance comes from EscalaoAbonoFamilia; when it is 0, an EscalaoAse
                    ' ending in A gives 1 and one ending in B gives 2.
                    InfoMatricula.abonoFamilia = rows.FirstOrDefault.Try(DALENSINOBASICO.Matricula.Columns.EscalaoAbonoFamilia, 0)

                    If InfoMatricula.abonoFamilia = 0 Then
                        Dim abono As String = rows.FirstOrDefault.Try(DALENSINOBASICO.Matricula.Columns.EscalaoAse)
                        If abono.ToUpper.EndsWith("A") Then InfoMatricula.abonoFamilia = 1
                        If abono.ToUpper.EndsWith("B") Then InfoMatricula.abonoFamilia = 2
                    End If

                    InfoMatricula.processo = alunoIdent.Processo

                    ' The class school id is mapped to its code through the agrupamento school
                    ' list and then to the public school table; if the public school is not found,
                    ' the previous school fields stay 0.
                    Dim codigoEscolaAnterior As Integer = rows.FirstOrDefault.Try(DALENSINOBASICO.Turma.Columns.Fk_Escola, 0)

                    Dim selectedEscAgrup = listaEscolasAgrupamento.FirstOrDefault(Function(x) x.Pk_EscolaAgrupamento = codigoEscolaAnterior)

                    Dim selectedSchoolGepe = escolasPublicas.Find(Function(x) x.Cod_Escola.ToString() = selectedEscAgrup.CodigoEscolaMISI)

                    If selectedSchoolGepe IsNot Nothing Then
                        InfoMatricula.codigoEscolaAnterior = selectedSchoolGepe.Cod_Escola
                        InfoMatricula.codigoAgrupamentoAnterior = selectedSchoolGepe.Agrup_Id
                    End If

                End If

            End If

            'alterar o codigoAgrupamentoAnterior , podemos ter a informacao do portal pois tem um campo com o codigo escola
            If InfoMatricula.processo = 0 Then
                ' Without a process number the match is discarded, so the importer treats the
                ' student as new and uses the previous school given in the spreadsheet instead.
                InfoMatricula.pkAluno = 0

                ' Runs only when the sheet gives a previous school name or a non-zero code.
                If Not String.IsNullOrEmpty(tupDoc.Item2) OrElse tupDoc.Item3 <> 0 Then
                    ' Public school by code, then by accent-insensitive name; the agrupamento is
                    ' Agrup_Id when it has a value, otherwise the school's own code.
                    Dim selectedSchoolGepe = escolasPublicas.Find(Function(x) x.Cod_Escola = tupDoc.Item3)

                    If selectedSchoolGepe Is Nothing Then
                        selectedSchoolGepe = escolasPublicas.Find(Function(x) x.Nome.ToLower.StripAccents = tupDoc.Item2.ToLower.StripAccents)
                        If selectedSchoolGepe Is Nothing Then
                            selectedSchoolGepe = New Escolas_Misi
                        End If
                    End If

                    If Not selectedSchoolGepe.IsNew Then
                        InfoMatricula.codigoAgrupamentoAnterior = If(selectedSchoolGepe.Agrup_IdHasValue, selectedSchoolGepe.Agrup_Id, selectedSchoolGepe.Cod_Escola)
                        InfoMatricula.codigoEscolaAnterior = selectedSchoolGepe.Cod_Escola
                    Else
                        'verificar se é uma escola privada
                        Dim selectedEscolaPrivadaAnterior = escolasPrivadas.Find(Function(x) CInteger(x.Codigo) = tupDoc.Item3)
                        ' Private schools are tried by code and then by name, and their code fills
                        ' both the school and the agrupamento fields.
                        If selectedEscolaPrivadaAnterior Is Nothing Then
                            selectedEscolaPrivadaAnterior = escolasPrivadas.Find(Function(x) x.Designacao.ToLower.StripAccents = tupDoc.Item2.ToLower.StripAccents)
                            If selectedEscolaPrivadaAnterior Is Nothing Then
                                selectedEscolaPrivadaAnterior = New EscolasPrivado_Misi
                            End If
                        End If
                        If Not selectedEscolaPrivadaAnterior.IsNew Then
                            InfoMatricula.codigoAgrupamentoAnterior = CInteger(selectedEscolaPrivadaAnterior.Codigo)
                            InfoMatricula.codigoEscolaAnterior = CInteger(selectedEscolaPrivadaAnterior.Codigo)
                        Else
                            ' With no match in any table, the raw codes from the spreadsheet are
                            ' kept as given.
                            InfoMatricula.codigoAgrupamentoAnterior = tupDoc.Item4
                            InfoMatricula.codigoEscolaAnterior = tupDoc.Item3
                        End If
                    End If

                End If

            End If
            lResult.Add(InfoMatricula)
        Next
        Return lResult

    End Function

#Region "MetodosEsqueciveis"
    ''' <summary>
    ''' Finds students by identity document in two ways: an exact match on the full document, and a
    ''' prefix match on its first eight characters. Both result sets are appended to one list, so a
    ''' student can appear twice, and the entries from the prefix lookup carry only the
    ''' eight-character document.
    ''' </summary>
    Public Shared Function TryToLoadIdsAlunos(listaNIFeBi As List(Of NIFeBi)) As List(Of NIFeBi)
        Dim listaRet As New List(Of NIFeBi)

        ''Query up the Ident
        Dim listaBis = listaNIFeBi.Select(Function(x) x.BI).ToList

        ' Blank documents are removed, and a placeholder value is added when none remain so that
        ' the IN clause always has at least one item.
        listaBis.RemoveAll(Function(x) x.Trim = "")
        If Not listaBis.Any Then
            listaBis.Add("SOPARANAOREBENTAR")
        End If

        ' Exact match of OutroDocIdent against the full document numbers.
        Dim dt = DALIDENT.DB.Select(DALIDENT.IdentAluno.Columns.Pk_IdentAluno, DALIDENT.IdentAluno.Columns.NumeroProcesso, DALIDENT.IdentAluno.Columns.OutroDocIdent).From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.OutroDocIdent).In(listaBis).ExecuteDataSet().Tables(0)

        ' BI8Digitos cuts each document to at most eight characters for the prefix search.
        Dim listaBis8Digitos = listaNIFeBi.Select(Function(x) x.BI8Digitos).ToList

        listaBis8Digitos.RemoveAll(Function(x) x.Trim = "")
        If Not listaBis8Digitos.Any Then
            listaBis8Digitos.Add("SOPARANAOREBENTAR")
        End If

        ' Builds one LIKE 'prefix%' test per document joined with OR, doubling single quotes in
        ' each value so it stays a valid literal; the selected document column is cut to eight
        ' characters.
        Dim dt2 = SQL.Q(BdItem.Ident, DALIDENT.DB.Select(DALIDENT.IdentAluno.Columns.Pk_IdentAluno, DALIDENT.IdentAluno.Columns.NumeroProcesso, "LEFT(" & DALIDENT.IdentAluno.Columns.OutroDocIdent & ", 8) OutroDocIdent").From(DALIDENT.IdentAluno.Schema).BuildSqlStatement & " Where " & String.Join(" or ", listaBis8Digitos.Select(Function(x) DALIDENT.IdentAluno.Columns.OutroDocIdent & " like '" & x.Replace("'", "''") & "%'")))

        For Each row As DataRow In dt.Rows
            Dim InfoMatricula As New NIFeBi() With {.BI = row.Try(DALIDENT.IdentAluno.Columns.OutroDocIdent), .IdAluno = row.Try(DALIDENT.IdentAluno.Columns.Pk_IdentAluno, 0), .Processo = row.Try(DALIDENT.IdentAluno.Columns.NumeroProcesso, 0)}
            listaRet.Add(InfoMatricula)
        Next

        ' Rows from the prefix lookup are added after the exact ones, without removing duplicates.
        For Each row As DataRow In dt2.Rows
            Dim InfoMatricula As New NIFeBi() With {.BI = row.Try("OutroDocIdent"), .IdAluno = row.Try(DALIDENT.IdentAluno.Columns.Pk_IdentAluno, 0), .Processo = row.Try(DALIDENT.IdentAluno.Columns.NumeroProcesso, 0)}
            listaRet.Add(InfoMatricula)
        Next


        Return listaRet

    End Function
#End Region

#Region "classesAuxiliares"
    ''' <summary>
    ''' Per-document result of GetMatriculaInfoIfExists; outroDocIdent is the key LoadCandidaturas
    ''' uses to find it, and a processo of 0 means no earlier enrolment was matched.
    ''' </summary>
    Private Class DadosMatriculaInovarAlunos
        Public pkAluno As Integer
        Public processo As Integer
        Public codigoAgrupamentoAnterior As Integer
        Public codigoEscolaAnterior As Integer
        Public abonoFamilia As Integer
        Public outroDocIdent As String
        Public matriculadoAnoAnterior As Boolean
        Public reprovado As Boolean
    End Class

    ''' <summary>
    ''' Carries a document number together with the student id and process found for it; NIF is
    ''' never filled in this file.
    ''' </summary>
    Public Class NIFeBi
        Public NIF As Integer
        Public BI As String
        Public IdAluno As Integer
        Public Processo As Integer
        ''' <summary>
        ''' Returns the first eight characters of BI, or BI unchanged when it is shorter.
        ''' </summary>
        Public Function BI8Digitos() As String
            If BI.Length > 8 Then
                Return BI.Substring(0, 8)
            Else
                Return BI
            End If
        End Function
    End Class

    ''' <summary>
    ''' One school preference read from a spreadsheet slot; Ordem is the slot number from 1 to 5 and
    ''' is the key used for line hashes and for matching existing candidature lines, and its JSON
    ''' form is part of each line hash, so adding a property changes every line hash.
    ''' </summary>
    Private Class Escola
        Public Property Ordem As Integer
        Public Property CodigoEscolaGEPE As Integer
        Public Property NomeEscola As String
        Public Property TemIrmaos As Boolean
        Public Property InfoIrmao As String
        Public Property ModalidadeEnsino As String
        Public Property TipoCurso As String
        Public Property Curso As String
        Public Property AnoTipoGrau As String
        Public Property RegimeEnsino As String
        Public Property DisciplinasOpcao As String
        Public Property NivelEnsino As String

    End Class
#End Region

End Class
