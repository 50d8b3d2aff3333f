' Stands in for the municipal enrolment central: its settings (central.json) and the state it keeps
' of everything it is sent (central-data.json in its data folder), with the JSON conventions shared
' with the program's client (RestSharp 106).

''' <summary>The central's settings, read from central.json at start.</summary>
Public Class Definicoes
    Public Property Porta As Integer = 5080
    Public Property ApiKey As String = ""
    Public Property AnoLetivo As Integer
    Public Property CodigoMunicipio As Integer
    Public Property NomeMunicipio As String = ""
    Public Property Agrupamentos As New List(Of Integer)
    Public Property Periodos As New List(Of Periodo)
End Class

''' <summary>When the central takes new applications (envio) and edits (edição) for one curricular year.</summary>
Public Class Periodo
    Public Property AnoCurricular As Integer
    Public Property InicioEnvio As Date
    Public Property FimEnvio As Date
    Public Property InicioEdicao As Date
    Public Property FimEdicao As Date
End Class

''' <summary>What GET api/configuracao answers: the settings less the port and the key.</summary>
Public Class Configuracao
    Public Property AnoLetivo As Integer
    Public Property CodigoMunicipio As Integer
    Public Property NomeMunicipio As String
    Public Property Agrupamentos As List(Of Integer)
    Public Property Periodos As List(Of Periodo)
End Class

''' <summary>An import log entry, with the time the central received it.</summary>
Public Class LogRecebido
    Public Property Recebido As Date
    Public Property Log As LogCandidaturas
End Class

''' <summary>A file: an application's attachment (Id is the application's) or a published list.</summary>
Public Class Ficheiro
    Public Property Id As Integer
    Public Property CodigoAgrupamento As Integer
    Public Property AnoLetivo As Integer
    Public Property Nome As String
    Public Property Data As Date
    ' Base64.
    Public Property Conteudo As String
End Class

''' <summary>A school's name by its code, as the program sends them (api/escolas/UpdateSchools).</summary>
Public Class Escola
    Public Property codigo As Integer
    Public Property nome As String
End Class

''' <summary>Body of api/candidaturas/GetAlunosParaFora.</summary>
Public Class PedidoAlunosParaFora
    Public Property anoLetivo As Integer
    Public Property codigoAgrupamento As Integer
    Public Property anoCurricular As Integer
    Public Property lNifs As New List(Of String)
End Class

''' <summary>Answer of api/candidaturas/GetHashes, one per application.</summary>
Public Class HashCandidatura
    Public Property IdMatricula As String
    Public Property Hash As String
    Public Property HashLinhas As New List(Of HashLinha)
End Class

Public Class HashLinha
    Public Property Ordem As Integer
    Public Property Hash As String
End Class

''' <summary>One entry of api/ficheiros/GetLista.</summary>
Public Class ItemLista
    Public Property Id As Integer
    Public Property Nome As String
    Public Property Data As Date
End Class

''' <summary>Answer of api/candidaturas/GetRTP and api/ficheiros/GetFicheiro.</summary>
Public Class ConteudoFicheiro
    Public Property Nome As String
    Public Property Conteudo As String
End Class

''' <summary>Everything the central was sent; saved whole after every change.</summary>
Public Class EstadoCentral
    Public Property UltimoIdCandidatura As Integer
    Public Property UltimoIdLinha As Integer
    Public Property UltimoIdFicheiro As Integer
    Public Property Candidaturas As New List(Of CandidaturaCab)
    Public Property Logs As New List(Of LogRecebido)
    Public Property Anexos As New List(Of Ficheiro)
    Public Property Escolas As New List(Of Escola)
    Public Property Listas As New List(Of Ficheiro)
End Class

Public Module Json

    ''' <summary>
    ''' ServiceStack.Text as RestSharp 106 reads and writes: property names as declared, dates in
    ''' ISO 8601, enums as numbers (names are read too), unknown members ignored.
    ''' </summary>
    Public Sub Configura()
        JsConfig.Init(New Config With {
            .DateHandler = DateHandler.ISO8601,
            .TreatEnumAsInteger = True,
            .TextCase = TextCase.Default,
            .PropertyConvention = PropertyConvention.Lenient,
            .IncludeNullValues = False,
            .ExcludeTypeInfo = True
        })
        JsConfig(Of Date).SerializeFn = AddressOf EscreveData
        JsConfig(Of Date).DeSerializeFn = AddressOf LeData
    End Sub

    ''' <summary>
    ''' A date as ISO 8601 in this machine's time, without an offset ("2012-05-03T00:00:00"): the
    ''' program (on this machine) reads it back as the same day and hour.
    ''' </summary>
    Public Function EscreveData(d As Date) As String
        Return ParaHoraLocal(d).ToString("yyyy-MM-dd'T'HH:mm:ss.FFFFFFF", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' An ISO 8601 date. One in UTC or with an offset (RestSharp sends every date in UTC, "…Z") is
    ''' turned into this machine's time; kept without a kind.
    ''' </summary>
    Public Function LeData(texto As String) As Date
        Dim d As Date
        If Not Date.TryParse(texto, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind, d) Then
            d = Common.DateTimeSerializer.ParseShortestXsdDateTime(texto)
        End If
        Return ParaHoraLocal(d)
    End Function

    Public Function ParaHoraLocal(d As Date) As Date
        If d.Kind = DateTimeKind.Utc AndAlso d <> Date.MinValue AndAlso d <> Date.MaxValue Then d = d.ToLocalTime()
        Return Date.SpecifyKind(d, DateTimeKind.Unspecified)
    End Function

    Public Function Escreve(valor As Object) As String
        If valor Is Nothing Then Return "null"
        Return JsonSerializer.SerializeToString(valor, valor.GetType())
    End Function

    Public Function Le(Of T)(texto As String) As T
        Return JsonSerializer.DeserializeFromString(Of T)(texto)
    End Function

End Module
