Option Explicit On
Option Strict On

Imports System
Imports JalbeTra.CyreZo

Namespace CyreZo

  ''' <summary>
  ''' Checks inspection data passed in as a string against a model file and stores any format errors
  ''' in the inherited error list.
  ''' </summary>
  Public Class TTPartialMCTCFile : Inherits TTMCTCFile

#Region "Costanti "
    Private Const AC2 As String = ".ac2"
#End Region

#Region "Costruttore/Distruttore "

    Public Sub New( _
               ByVal StringForFile As String, _
               ByVal checkFileName As String, _
               ByVal PathMCTCFile As String, _
               ByVal OtherFileForCheckPath As String)

      ' The base gets no file name, because the content comes from StringForFile through
      ' ReadAllFileVar instead of being read from disk.
      MyBase.New(String.Empty, checkFileName, PathMCTCFile)

      Me.SpecialFileCheckPath = OtherFileForCheckPath
      MyBase.isPartialFile = True
      MyBase.ReadAllFileVar = StringForFile

    End Sub
#End Region

#Region "Metodi Pubblici/Privati "

    ''' <summary>
    ''' Aggiunge una sezione a quelle già esistenti con i propri valori.
    ''' </summary>
    ''' <param name="SectionName">Nome da attribuire alla sezione da aggiungere.</param>
    ''' <param name="EntriesValues">Dizionario con tutte le entries appartenenti alla sezione e con i propri valori, codificati in base
    ''' al tipo di entry.</param>
    ''' <remarks></remarks>
    Private Sub Add(ByVal SectionName As String, ByVal EntriesValues As Dictionary(Of String, String))
      ' Non esiste
    End Sub

    Private Sub ReadFromFile()
      ' Non esiste
    End Sub

    ''' <summary>
    ''' Controlla la conformità del file MCTC
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReadAndCheck()
      Me.ReadAndCheckFile(True)

      ' Each stage stops at the first errors found, so one bad input yields one root error rather
      ' than a cascade.
      If Me.ContainsErrorsOrWarnings() Then
        Return
      End If

      ' Content must end with CRLF; otherwise exactly one ERR_FILE_FORMAT error is recorded and
      ' checking stops.
      If Not Me.ReadAllFile.EndsWith(vbCrLf) Then
        Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_FILE_FORMAT, TTErrorClass.enErrorType.ERROR_TYPE)
        Return
      End If

      ' A missing leading "[" only sets a flag and checking goes on.
      If Not Me.ReadAllFile.StartsWith("[") Then
        Me.ErrorStartChar = True
      End If

      Me.CheckFile = New TTConfigurationFile(Me.CheckFileNameVar)
      If Me.CheckFile.ContainsErrorsOrWarnings() Then
        ' Only the first error of the check file is reported, as ERR_CHECK_FILE with the full path
        ' of that file.
        Me.AddErrorToList(Me.CheckFile.ErrorsList(0).SectionName, Me.CheckFile.ErrorsList(0).EntryName, Me.CheckFile.ErrorsList(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(Me.CheckFile.FileName))
        Return
      End If

      ' Both construction and reading of the check file must be error free before the model
      ' comparison runs.
      Me.CheckFile.ReadFromFile()
      If Me.CheckFile.ContainsErrorsOrWarnings() Then
        Me.AddErrorToList(Me.CheckFile.ErrorsList(0).SectionName, Me.CheckFile.ErrorsList(0).EntryName, Me.CheckFile.ErrorsList(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(Me.CheckFile.FileName))
        Return
      End If

      ' IMPORTANTE Ottengo un file che rispecchia la struttura del file di modello
      ' Se questo è corretto posso procedere con il controllo con il file di modello.
      Me.VerifyFileWithModel(True, TTMCTCFile.enMctcType.NONE)
      Me.CheckFile.CloseFile()
    End Sub

    ''' <summary>
    ''' Operazioni di chiusura del file: Eliminazione delle liste interne, distruzione di eventuali TTSerialFileReader e RenvoNia
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub CloseFile()
      MyBase.CloseFile()
    End Sub

#End Region

  End Class

End Namespace
