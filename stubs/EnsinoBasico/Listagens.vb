' Stand-in for the suite's report engine (EnsinoBasico) as the program's lists use it: MLR, the list
' of class-reducing candidates, MLC, the list of candidates by offer, and ListaPdf, what they and the
' program's own MLIM share. Print writes the list as a real PDF with PDFsharp (the title, the group
' and the year, then one row per candidate under the list's columns) and raises PodesImprimir once
' the PDF is ready, after Print has returned: the program attaches its handler after the call.
' The text is drawn in DejaVu Sans, from Debian's fonts-dejavu-core.
Imports System.IO
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Shared
Imports InovarSisoDal.CentralCandidaturas
Imports MySqlConnector
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace EnsinoBasico

    Public MustInherit Class ListaPdf

        Public Event PodesImprimir()
        Public Property PDF As Byte()
        Public ReadOnly Property Extensao As String = ".pdf"
        Public ReadOnly Property tipoFicheiro As DownloadContentType = DownloadContentType.Attachment

        Private ReadOnly titulo As String
        Private ReadOnly subtitulo As String
        Private ReadOnly colunas As String()
        Private ReadOnly larguras As Double()
        Private ReadOnly seccoes As New List(Of Tuple(Of String, List(Of String())))

        Shared Sub New()
            GlobalFontSettings.FontResolver = New FontesDejaVu
        End Sub

        ''' <summary>A list of that title for the group (its name from Agrupamentos_MISI) and year, with these columns and widths (points; a landscape A4 page holds 770).</summary>
        Protected Sub New(titulo As String, codAgrupamento As Integer, anoDescricao As String, colunas As String(), larguras As Double())
            Me.titulo = titulo
            Dim nome = SQL.Q(BdItem.Misi, "SELECT Nome_Agrupamento FROM Agrupamentos_MISI WHERE Cod_Agrupamento = @agrupamento",
                             New MySqlParameter("@agrupamento", codAgrupamento)).FirstCell("")
            subtitulo = "Agrupamento " & codAgrupamento & If(String.IsNullOrEmpty(nome), "", " - " & nome) & " | " & anoDescricao
            Me.colunas = colunas
            Me.larguras = larguras
        End Sub

        ''' <summary>A part of the list: its heading ("" for none) and its rows, one text per column.</summary>
        Protected Sub AddSeccao(cabecalho As String, linhas As IEnumerable(Of String()))
            seccoes.Add(Tuple.Create(cabecalho, linhas.ToList()))
        End Sub

        ''' <summary>
        ''' Writes the PDF; PodesImprimir follows from this thread's message loop, once the caller's
        ''' code has run. The program asks for the file (False); with no printer here, True does the same.
        ''' </summary>
        Public Sub Print(imprimirDirecto As Boolean)
            PDF = Escreve()
            Dim aviso As New System.Windows.Forms.Timer With {.Interval = 1}
            AddHandler aviso.Tick, Sub()
                                       aviso.Dispose()
                                       RaiseEvent PodesImprimir()
                                   End Sub
            aviso.Start()
        End Sub

        Private Function Escreve() As Byte()
            Const margem As Double = 36, altura As Double = 14
            Dim normal As New XFont("DejaVu Sans", 8)
            Dim negrito As New XFont("DejaVu Sans", 8, XFontStyleEx.Bold)
            Using documento As New PdfDocument()
                documento.Info.Title = titulo
                Dim pagina As PdfPage = Nothing
                Dim gfx As XGraphics = Nothing
                Dim y As Double
                Dim escreveLinha = Sub(textos As String(), fonte As XFont)
                                       Dim x = margem
                                       For i = 0 To colunas.Length - 1
                                           Dim texto = If(textos(i), "")
                                           While texto.Length > 0 AndAlso gfx.MeasureString(texto, fonte).Width > larguras(i) - 4
                                               texto = texto.Substring(0, texto.Length - 1)
                                           End While
                                           gfx.DrawString(texto, fonte, XBrushes.Black, New XRect(x, y, larguras(i), altura), XStringFormats.TopLeft)
                                           x += larguras(i)
                                       Next
                                       y += altura
                                   End Sub
                Dim novaPagina = Sub()
                                     If gfx IsNot Nothing Then gfx.Dispose()
                                     pagina = documento.AddPage()
                                     pagina.Orientation = PdfSharp.PageOrientation.Landscape
                                     gfx = XGraphics.FromPdfPage(pagina)
                                     y = margem
                                 End Sub
                novaPagina()
                gfx.DrawString(titulo, New XFont("DejaVu Sans", 14, XFontStyleEx.Bold), XBrushes.Black, New XPoint(margem, y + 14))
                gfx.DrawString(subtitulo, New XFont("DejaVu Sans", 10), XBrushes.Black, New XPoint(margem, y + 32))
                y += 48
                For Each seccao In seccoes
                    If y + 3 * altura > pagina.Height.Point - margem Then novaPagina()
                    y += altura / 2
                    If seccao.Item1 <> "" Then
                        gfx.DrawString(seccao.Item1, New XFont("DejaVu Sans", 10, XFontStyleEx.Bold), XBrushes.Black, New XPoint(margem, y + 10))
                        y += altura + 4
                    End If
                    escreveLinha(colunas, negrito)
                    gfx.DrawLine(XPens.Black, margem, y, margem + larguras.Sum(), y)
                    y += 2
                    For Each linha In seccao.Item2
                        If y + altura > pagina.Height.Point - margem Then
                            novaPagina()
                            escreveLinha(colunas, negrito)
                        End If
                        escreveLinha(linha, normal)
                    Next
                Next
                gfx.Dispose()
                Using memoria As New MemoryStream()
                    documento.Save(memoria, False)
                    Return memoria.ToArray()
                End Using
            End Using
        End Function

        ''' <summary>PDFsharp's fonts: DejaVu Sans (bold where asked) for every family.</summary>
        Private Class FontesDejaVu
            Implements IFontResolver

            Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                Return New FontResolverInfo(If(bold, "DejaVuSans-Bold", "DejaVuSans"))
            End Function

            Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
                Return File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/" & faceName & ".ttf")
            End Function
        End Class

    End Class

    ''' <summary>The class-reducing candidates: one row each, with their preferences in this group.</summary>
    Public Class MLR
        Inherits ListaPdf

        Public Sub New(candidaturas As List(Of CandidaturaCab), codAgrupamento As Integer, anoDescricao As String)
            MyBase.New("Lista de candidatos redutores de turma", codAgrupamento, anoDescricao,
                       {"Nome do aluno", "N.º de identificação", "Processo", "Data de nascimento", "CEI", "Opções no agrupamento"},
                       {220, 100, 60, 100, 40, 250})
            AddSeccao("", candidaturas.OrderBy(Function(c) c.NomeAluno).Select(Function(c) New String() {
                c.NomeAluno, c.NumeroDeIdentificacao, If(c.Processo = 0, "", c.Processo.ToString()), c.DataNascimento.ToString("dd-MM-yyyy"),
                If(c.NeeCei, "Sim", "Não"),
                String.Join("; ", c.LinhasCandidatura.Where(Function(l) l.CodigoAgrupamento = codAgrupamento).OrderBy(Function(l) l.OrdemPreferencia).Select(Function(l) l.OrdemPreferencia & ".ª " & l.NomeEscola & " - " & l.NomeCurso))}))
        End Sub
    End Class

    ''' <summary>The candidates by offer of this group (school and course): one part per offer, one row per candidate in it.</summary>
    Public Class MLC
        Inherits ListaPdf

        Public Sub New(candidaturas As List(Of CandidaturaCab), codAgrupamento As Integer, anoDescricao As String, incluirColunaTardia As Boolean)
            MyBase.New("Lista de candidatos por oferta", codAgrupamento, anoDescricao,
                       {"Nome do aluno", "N.º de identificação", "Preferência", "Origem", "Data de nascimento", "Tardia"}.Take(If(incluirColunaTardia, 6, 5)).ToArray(),
                       {250, 110, 70, 90, 100, 60})
            Dim linhas = From c In candidaturas From l In c.LinhasCandidatura Where l.CodigoAgrupamento = codAgrupamento Select c, l
            For Each oferta In linhas.GroupBy(Function(t) t.l.NomeEscola & " - " & t.l.NomeCurso).OrderBy(Function(g) g.Key)
                AddSeccao(oferta.Key, oferta.OrderBy(Function(t) t.l.OrdemPreferencia).ThenBy(Function(t) t.c.NomeAluno).Select(Function(t) New String() {
                    t.c.NomeAluno, t.c.NumeroDeIdentificacao, t.l.OrdemPreferencia & ".ª", If(t.c.ImportadaDoPortal, "Portal", "Continuação"),
                    t.c.DataNascimento.ToString("dd-MM-yyyy"), If(t.c.CandidaturaTardia, "Sim", "Não")}))
            Next
        End Sub
    End Class

End Namespace
