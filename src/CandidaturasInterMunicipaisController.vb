' Splits applications by where their out-of-municipality choices sit in the preference order
' relative to a given grouping. The constructor keeps only applications with at least one line in
' another municipality. It then loads grouping and municipality name lookups from the database and
' checks the neighbouring preferences of each such line. A line whose next preference belongs to
' the grouping goes to CandidaturasDeFora, and one whose previous preference belongs to it goes to
' CandidaturasParaFora. The lookups must be loaded before Processar runs, because CriaObjecto
' reads them to name the outside grouping and municipality.
Imports InovarDal
Imports InovarMais.Core.Extensions.Data

Public Class CandidaturasInterMunicipaisController

    ''' <summary>
    ''' Working set filtered by the constructor and emptied once both result lists are built.
    ''' </summary>
    Private Property Candidaturas As List(Of InovarSisoDal.CentralCandidaturas.CandidaturaCab)
    Public Property CandidaturasParaFora As List(Of CandidaturasInterMunicipais)
    Public Property CandidaturasDeFora As List(Of CandidaturasInterMunicipais)
    ''' <summary>
    ''' Grouping or school code to display name, filled from three tables; see CarregarAgrupamentos
    ''' for which source wins when two share a code.
    ''' </summary>
    Dim Agrupamentos As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Keys are the municipality code strings as read from the table; CriaObjecto pads codes to
    ''' four digits before looking them up.
    ''' </summary>
    Dim Municipios As Dictionary(Of String, String)
    Dim CodigoMunicipio As Integer
    Dim CodigoAgrupamento As Integer

    Public Sub New(_candidaturas As List(Of InovarSisoDal.CentralCandidaturas.CandidaturaCab), _codigoMunicipio As Integer, _codigoAgrupamento As Integer)
        Me.CodigoMunicipio = _codigoMunicipio
        Me.CodigoAgrupamento = _codigoAgrupamento

        Me.Candidaturas = (From candidatura In _candidaturas Where candidatura.LinhasCandidatura.Any(Function(x) x.CodigoMunicipio <> Me.CodigoMunicipio) Select candidatura).ToList

        ' When no application leaves the municipality, neither lookup is loaded and both result
        ' lists stay Nothing, so callers must check for Nothing rather than for an empty list.
        If Me.Candidaturas.Count = 0 Then
            Exit Sub
        End If

        CarregarAgrupamentos()
        CarregarMunicipios()

        Processar()

        ' Only the filtered copy made by ToList is cleared; the caller's list and the application
        ' objects themselves are untouched.
        Me.Candidaturas.Clear()
    End Sub

    Private Sub CarregarAgrupamentos()
        Agrupamentos = New Dictionary(Of Integer, String)

        ' Schools with no grouping id are keyed by their own school code, so they act as their own
        ' grouping.
        Dim dt As DataTable = DALMISI.DB.Select(DALMISI.Escolas_Misi.Columns.Cod_Escola & " Codigo", DALMISI.Escolas_Misi.Columns.Nome & " Nome").From(DALMISI.Escolas_Misi.Schema).Where(DALMISI.Escolas_Misi.Columns.Agrup_Id).IsNull.ExecuteDataSet.Tables(0)
        CarregaDicionarioAgrupamento(dt, Agrupamentos)

        dt.Rows.Clear()

        dt = DALMISI.DB.Select(DALMISI.EscolasPrivado_Misi.Columns.Codigo, DALMISI.EscolasPrivado_Misi.Columns.Designacao & " Nome").From(DALMISI.EscolasPrivado_Misi.Schema).ExecuteDataSet.Tables(0)
        CarregaDicionarioAgrupamento(dt, Agrupamentos)

        dt.Rows.Clear()

        ' Loaded last, so when a code is shared with a school entry, the grouping name overwrites
        ' it.
        dt = DALMISI.DB.Select(DALMISI.Agrupamentos_Misi.Columns.Cod_Agrupamento & " Codigo", DALMISI.Agrupamentos_Misi.Columns.Nome_Agrupamento & " Nome").From(DALMISI.Agrupamentos_Misi.Schema).ExecuteDataSet.Tables(0)
        CarregaDicionarioAgrupamento(dt, Agrupamentos)
    End Sub

    Private Sub CarregaDicionarioAgrupamento(dt As DataTable, ByRef dic As Dictionary(Of Integer, String))
        For Each dr As DataRow In dt.Rows
            Dim codigo As Integer = 0
            ' A code that fails to parse becomes 0, so such rows all land on key 0 and the last
            ' one read keeps it.
            Integer.TryParse(dr.Try("Codigo"), codigo)
            dic(codigo) = dr.Try("Nome")
        Next
    End Sub

    Private Sub CarregarMunicipios()
        Municipios = New Dictionary(Of String, String)

        Dim dt As DataTable = DALMISI.DB.Select(DALMISI.Concelhos_Misi.Columns.CodConc, DALMISI.Concelhos_Misi.Columns.Concelho).From(DALMISI.Concelhos_Misi.Schema).ExecuteDataSet.Tables(0)
        For Each dr As DataRow In dt.Rows
            Municipios.Add(dr.Try(DALMISI.Concelhos_Misi.Columns.CodConc), dr.Try(DALMISI.Concelhos_Misi.Columns.Concelho))
        Next

    End Sub

    Private Sub Processar()
        CandidaturasParaFora = New List(Of CandidaturasInterMunicipais)
        CandidaturasDeFora = New List(Of CandidaturasInterMunicipais)

        For Each candidatura In Candidaturas

            'Linhas de candidaturas de uma escola fora do municipio
            Dim linhasExtraMunicipais = candidatura.LinhasCandidatura.FindAll(Function(x) x.CodigoMunicipio <> Me.CodigoMunicipio)

            If linhasExtraMunicipais Is Nothing OrElse linhasExtraMunicipais.Count = 0 Then
                Continue For
            End If

            ProcessarLinhas(candidatura, linhasExtraMunicipais)
        Next

    End Sub

    Private Sub ProcessarLinhas(candidatura As InovarSisoDal.CentralCandidaturas.CandidaturaCab, linhasExtraMunicipais As List(Of InovarSisoDal.CentralCandidaturas.CandidaturaLinha))

        For Each linhaExtraMunicipal In linhasExtraMunicipais
            ' Both checks run for every line, so a line lying between two preferences of this
            ' grouping (preferences 1 and 3 here, 2 outside) is added to both lists.
            ProcessaEntrada(candidatura, linhaExtraMunicipal)
            ProcessaSaida(candidatura, linhaExtraMunicipal)
        Next
    End Sub
    Private Sub ProcessaEntrada(candidatura As InovarSisoDal.CentralCandidaturas.CandidaturaCab, linhaExtraMunicipal As InovarSisoDal.CentralCandidaturas.CandidaturaLinha)
        ' Find returns Nothing when no line has the next preference number, as for the last
        ' choice. Example: an outside line at preference 2 and this grouping at preference 3 give
        ' a CandidaturasDeFora entry.
        Dim linhaInferior = candidatura.LinhasCandidatura.Find(Function(x) x.OrdemPreferencia = linhaExtraMunicipal.OrdemPreferencia + 1)

        If linhaInferior Is Nothing Then
            Exit Sub
        End If

        If linhaInferior.CodigoAgrupamento = Me.CodigoAgrupamento Then
            CandidaturasDeFora.Add(CriaObjecto(candidatura, linhaExtraMunicipal))
        End If
    End Sub

    Private Sub ProcessaSaida(candidatura As InovarSisoDal.CentralCandidaturas.CandidaturaCab, linhaExtraMunicipal As InovarSisoDal.CentralCandidaturas.CandidaturaLinha)
        ' Example: this grouping at preference 1 and an outside line at preference 2 give a
        ' CandidaturasParaFora entry; a first-choice line has no preference 0 above it and is
        ' skipped.
        Dim linhaSuperior = candidatura.LinhasCandidatura.Find(Function(x) x.OrdemPreferencia = linhaExtraMunicipal.OrdemPreferencia - 1)

        If linhaSuperior Is Nothing Then
            Exit Sub
        End If

        If linhaSuperior.CodigoAgrupamento = Me.CodigoAgrupamento Then
            CandidaturasParaFora.Add(CriaObjecto(candidatura, linhaExtraMunicipal))
        End If
    End Sub

    Private Function CriaObjecto(candidatura As InovarSisoDal.CentralCandidaturas.CandidaturaCab, linha As InovarSisoDal.CentralCandidaturas.CandidaturaLinha)

        Dim inter As New CandidaturasInterMunicipais
        inter.NomeAluno = candidatura.NomeAluno
        inter.NomeEncarregado = candidatura.NomeEncEduc
        inter.NrsIdetificacao = candidatura.NumeroDeIdentificacao
        inter.OrdemPreferencia = CStr(linha.OrdemPreferencia)

        Dim nomeMun As String = ""
        ' Code 0 is labelled Indeterminado, but a hit on the padded key still replaces that label;
        ' any other unknown code leaves the name empty.
        If linha.CodigoMunicipio = 0 Then
            nomeMun = "Indeterminado"
        End If

        Dim nrMun As String = CorrigeCodigoMunicipio(linha.CodigoMunicipio.ToString)
        If Municipios.ContainsKey(nrMun) Then
            nomeMun = Municipios(nrMun)
        End If
        ' Unknown groupings fall back to the raw code, e.g. Agrupamento: 1234.
        inter.AgrupamentoFora = If(Agrupamentos.ContainsKey(linha.CodigoAgrupamento), Agrupamentos(linha.CodigoAgrupamento), "Agrupamento: " & linha.CodigoAgrupamento)
        inter.MunicipioFora = nomeMun
        Return inter
    End Function

    ''' <summary>
    ''' Left-pads with zeros by recursion until the string has four characters, e.g. 0 becomes 0000
    ''' and 305 becomes 0305; longer strings are returned unchanged.
    ''' </summary>
    Private Function CorrigeCodigoMunicipio(codigoMunicipio As String) As String
        If codigoMunicipio.Length < 4 Then
            Return CorrigeCodigoMunicipio("0" & codigoMunicipio)
        End If
        Return codigoMunicipio
    End Function

End Class
