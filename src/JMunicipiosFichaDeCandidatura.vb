' Declares the controls and state of a candidature form built on the Gizmox web forms library and
' the shared FormBase class. The constructor runs InitializeComponent to build the controls, and
' Dispose releases the components container before handing off to the base class.
Imports InovarDal
Imports InovarDal.dblNaveDataContext
Imports InovarMais.Core
Imports System.Collections.Generic
Imports InovarMais.Core.Web
Imports Telerik.Reporting.DataVisualization
Imports Relatorios.Alunos.FinalAno

Imports InovarSisoDal

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class JMunicipiosFichaDeCandidatura

    Inherits InovarMais.Core.Web.FormBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dgtREE As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtEEE As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtRA As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgtPS As Gizmox.WebGUI.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label18 As Gizmox.WebGUI.Forms.Label
    Friend WithEvents txtIDMatricula As Gizmox.WebGUI.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As Gizmox.WebGUI.Forms.OpenFileDialog
    Friend WithEvents lblRTP As Gizmox.WebGUI.Forms.LinkLabel
    Friend WithEvents OpenFileDialog3 As Gizmox.WebGUI.Forms.OpenFileDialog

    Private dirtyWarning As New EnsinoBasico.WarningOnDirty()

    Public Event AtualizaCandidatura As AtualizaCandidaturaEventHandler

    Public CentralPermiteEdicao As Boolean = False
    Dim EditaCamposExtra As Boolean = False
    ''' <summary>
    ''' The RTP file name starts empty, and its bytes stay Nothing until a file is assigned.
    ''' </summary>
    Private nomeFicheiroRTP As String = ""
    Private ficheiroRTP As Byte() = Nothing
    Private Utilizador As String

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' This skips the container when disposing is False, as when called from a finalizer, or
        ' when no components were created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs in both cases, so FormBase can release its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
