' Stand-in for the suite's InovarSisoDal.CentralCandidaturas: the data classes that the municipal enrolment central exchanges (JSON), with the members the program uses.
' (Listas, the central's lists of curricular years and courses, is in a file of its own.)
Namespace InovarSisoDal.CentralCandidaturas

    ''' <summary>
    ''' Situation of one preference line in an influence area (the pupil's home, the guardian's
    ''' home or the guardian's work). Set: 1, complained about: 2, removed: 0.
    ''' </summary>
    Public Enum SITUACAOINFLUENCIA
        NAO = 0
        INFLUENTE = 1
        RECLAMADA = 2
    End Enum

    ''' <summary>
    ''' One application ("candidatura"): the pupil, the guardian and the flags of the header, with
    ''' its preference lines.
    ''' </summary>
    Public Class CandidaturaCab
        Public Property Id As Integer
        Public Property AnoLetivo As Integer
        Public Property CodigoMunicipio As Integer
        Public Property CodigoAgrupamentoMISIEnvio As Integer
        Public Property IdMatriculaDoPortal As String
        Public Property CandidaturaHash As String
        Public Property ImportadaDoPortal As Boolean
        Public Property CandidaturaManual As Boolean
        Public Property CorrigidaPeloInovarAlunos As Boolean
        Public Property CandidaturaTardia As Boolean

        ' Pupil
        Public Property PkAluno As Integer
        Public Property Processo As Integer
        Public Property NumeroDeIdentificacao As String
        Public Property NomeAluno As String
        Public Property DataNascimento As Date
        Public Property MoaradaAluno As String
        Public Property CodigoPostalAluno As String
        Public Property LocalidadeAluno As String
        Public Property Proveniencia As String
        Public Property CodigoAgrupamentoAnoAnterior As Integer
        Public Property CodigoEscolaAnoAnterior As Integer
        Public Property Repetente As Boolean
        Public Property NEEDeclarado As Boolean
        Public Property NeeCei As Boolean
        Public Property NeeReduzTurma As Boolean
        Public Property EscalaoAbonoFamilia As Integer
        Public Property PaisEstudantesMenores As Boolean

        ' Guardian ("encarregado de educação")
        Public Property NomeEncEduc As String
        Public Property EmailEncEduc As String
        Public Property TipoDocIDEncEduc As Integer
        Public Property DocumentoIDEncEduc As String
        Public Property MoaradaResidenciaEncEduc As String
        Public Property CodigoPostalResidenciaEncEduc As String
        Public Property LocalidadeResidenciaEncEduc As String
        Public Property MoaradaTrabalhoEncEduc As String
        Public Property CodigoPostalTrabalhoEncEduc As String
        Public Property LocalidadeTrabalhoEncEduc As String
        Public Property EncarregadoDelegadoNaoResidente As Boolean

        ' Exclusion from the ranking ("seriação")
        Public Property ExcluidaDaSeriacao As Boolean
        Public Property JustificacaoDaExclusao As String

        Public Property LinhasCandidatura As List(Of CandidaturaLinha) = New List(Of CandidaturaLinha)
    End Class

    ''' <summary>
    ''' One preference of an application: a school and a course for a curricular year, with the
    ''' criteria the central ranks it by.
    ''' </summary>
    Public Class CandidaturaLinha
        ' Assigned by the central, unique among all lines (MarcaColucacaoNaLinha names a line by it).
        Public Property Id As Integer
        Public Property NumeroDeIdentificacao As String
        Public Property AnoLetivo As Integer
        Public Property OrdemPreferencia As Integer
        Public Property AnoCurricular As Integer
        Public Property AnoDescricao As String
        Public Property CodigoMunicipio As Integer
        Public Property CodigoAgrupamento As Integer
        Public Property CodigoEscola As Integer
        Public Property NomeEscola As String
        Public Property CodigoCurso As Integer
        Public Property NomeCurso As String
        Public Property CursoProfissional As Boolean
        Public Property EhSuperior As Boolean
        Public Property DisciplinasDesejadas As List(Of String) = New List(Of String)
        Public Property Hash As String
        Public Property Validada As Boolean

        ' Criteria
        Public Property TemIrmaosNaEscola As Boolean
        Public Property NomesIrmaos As String
        Public Property AnosFreqIrmaos As String
        Public Property FrequentouIpssDaArea As Boolean
        Public Property AreaInfluenciaCasaAluno As Boolean
        Public Property AreaInfluenciaCasaEncEdu As Boolean
        Public Property AreaInfluenciaTrabalhoAluno As Boolean
        Public Property AreaInfluenciaTrabalhoEncEdu As Boolean
        Public Property SitInfluenciaMoradaAluno As SITUACAOINFLUENCIA
        Public Property SitInfluenciaMoradaResidenciaEncEduc As SITUACAOINFLUENCIA
        Public Property SitInfluenciaMoradaTrabalhoEncEduc As SITUACAOINFLUENCIA

        ' Placement
        Public Property NumeroAlunosAdmissao As Integer
        Public Property ColocadaPorForcaMaior As Boolean
        Public Property InvalidadaPorForcaMaior As Boolean
        Public Property JustificacaoForcaMaior As String
        Public Property Colocada As Boolean

        ''' <summary>
        ''' The wanted subjects as one text, joined with ", " (empty when there are none).
        ''' </summary>
        Public ReadOnly Property Disciplinas As String
            Get
                If DisciplinasDesejadas Is Nothing Then Return ""
                Return String.Join(", ", DisciplinasDesejadas.Where(Function(d) Not String.IsNullOrEmpty(d)))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Header data of an application sent to the central to update or correct it.
    ''' </summary>
    Public Class DadosDoCabecalho
        Public Property NumeroDeIdentificacao As String
        Public Property AnoLetivo As Integer
        Public Property CodigoMunicipio As Integer
        Public Property CodigoAgrupamentoMISIEnvio As Integer
        Public Property Processo As Integer
        Public Property DataNascimento As Date
        Public Property Proveniencia As String
        ' Previous year's group and school.
        Public Property CodigoAgrupamento As Integer
        Public Property CodigoEscola As Integer
        Public Property NEECEI As Boolean
        Public Property ReduzTurma As Boolean
        Public Property PaisMenoresEEstudantes As Boolean
        Public Property Repetente As Boolean
        Public Property EscalaoAbonoFamilia As Integer
        Public Property CandidaturaTardia As Boolean
        Public Property EEDelegadoNaoResidente As Boolean
        Public Property ExcluidaDaSeriacao As Boolean
        Public Property JustificacaoDaExclusao As String
        Public Property MoradaAlunos As String
        Public Property codPostalAluno As String
        Public Property LocalidadeAluno As String
        Public Property MoradaEncEdu As String
        Public Property codPostalMoradaEncEdu As String
        Public Property LocalidadeMoradaEncEdu As String
        Public Property MoradaTrabalhoEncEdu As String
        Public Property codPostalTrabalhoEncEdu As String
        Public Property LocalidadeTrabalhoEncEdu As String
    End Class

    ''' <summary>
    ''' An entry of the central's import log.
    ''' </summary>
    Public Class LogCandidaturas
        Public Property CodigoMunicipio As Integer
        Public Property CodigoAgrupamento As Integer
        Public Property AnoLetivo As String
        Public Property CodAnoCurricular As Integer
        Public Property AnoCurricular As String
        Public Property Tipo As Integer
        Public Property DescricaoDoLog As String
        Public Property LoginInovar As String
    End Class

    ''' <summary>
    ''' An offer (school and course) of the group, as the central's comparator lists it.
    ''' </summary>
    Public Class OfertasCentral
        Public Property CodigoEscola As Integer
        Public Property NomeEscola As String
        Public Property CodigoCurso As Integer
        Public Property NomeCurso As String
        Public Property AnoCurricular As Integer
    End Class

End Namespace
