' Wraps a TTNote form behind a simpler interface. The constructor creates the form with its layout
' type and a translator built from a language-specific messages file. The SetValuesToShow
' overloads bring every input down to an extension, an enFileType and an optional collection, then
' forward them to TTNote.SetValuesToShows. The form can then be shown modally or as an MDI child,
' and Result and ListOfNotes are read straight from it. The expected order is: construct, set
' values, show, then read the results, with the form's closing relayed through FormClosed.
Option Explicit On
Option Strict On

Namespace ValsaTra

Public Class Note

#Region " Constants "

    Private Const MSG As String = "MsgJalbeTra"

#End Region

#Region " Enum "

    ''' <summary>
    ''' Read through Result, which returns the inner form's own value.
    ''' </summary>
    Public Enum enResult
        NONE
        CANCEL
        MEMORIZE
    End Enum

    Public Enum enFileType
        DER
        FAR
        FON
        FOT
        GAS
        GOM
        IMM
        OBD
        OPA
        PFR
        SOS
        VEL
        VIS
        OTHERS
    End Enum

    Public Enum enTypeForm
        POP_UP
        FULL_SCREEN
    End Enum

#End Region

#Region " Events "

    ''' <summary>
    ''' Raised with no arguments whenever the inner TTNote closes, whether it was shown modally or
    ''' as an MDI child.
    ''' </summary>
    Public Event FormClosed()

#End Region

#Region " Variables "

#End Region

#Region " Costructors "

    Public Sub New(ByVal FormType As enTypeForm, _
                    ByVal LanguageToUse As String, _
                    ByVal PathMessagesFile As String)

        Me.NotePage = New TTNote
        Me.NotePage.TypeForm = FormType
        ' The messages file is PathMessagesFile joined with "MsgJalbeTra.<language>", so "Msg" and
        ' "ENG" give "Msg\MsgJalbeTra.ENG".
        Me.NotePage.MyTranslator = New ObroLor.RenvoNia(IO.Path.Combine(PathMessagesFile, MSG & "." & LanguageToUse))

    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property Result() As enResult
        Get
            Return Me.NotePage.Result
        End Get
    End Property

    Private WithEvents NotePage As TTNote
    Public ReadOnly Property ListOfNotes() As ListNotes
        Get
            Return Me.NotePage.ListOfNotes
        End Get
    End Property

#End Region

#Region " Methods "

    Public Sub SetValuesToShow(ByVal TypeOfTheFile As enFileType)
        ' Passes Nothing as the collection, and the chain then forwards an empty extension string.
        SetValuesToShow(TypeOfTheFile, Nothing)
    End Sub

    Public Sub SetValuesToShow(ByVal TypeOfTheFile As enFileType, _
                               ByVal ListOfEntryAndManualValue As Specialized.NameValueCollection)
        SetValuesToShow(String.Empty, TypeOfTheFile, ListOfEntryAndManualValue)
    End Sub

    ''' <summary>
    ''' ExtensionFileName must not be Nothing, since ToUpper is called on it. Matching ignores case,
    ''' so "acc" gives VIS and "xyz" gives OTHERS.
    ''' </summary>
    Public Sub SetValuesToShow(ByVal ExtensionFileName As String, ByVal ListOfEntryAndManualValue As Specialized.NameValueCollection)

        Dim TypeOfTheFile As enFileType

        Select Case ExtensionFileName.ToUpper
            Case "DER" : TypeOfTheFile = enFileType.DER
            Case "FAR" : TypeOfTheFile = enFileType.FAR
            Case "FON" : TypeOfTheFile = enFileType.FON
            Case "FOT" : TypeOfTheFile = enFileType.FOT
            Case "GAS" : TypeOfTheFile = enFileType.GAS
            Case "GOM" : TypeOfTheFile = enFileType.GOM
            Case "IMM" : TypeOfTheFile = enFileType.IMM
            Case "OBD" : TypeOfTheFile = enFileType.OBD
            Case "OPA" : TypeOfTheFile = enFileType.OPA
            Case "PFR" : TypeOfTheFile = enFileType.PFR
            Case "SOS" : TypeOfTheFile = enFileType.SOS
            Case "VEL" : TypeOfTheFile = enFileType.VEL
            ' Three different extensions share the VIS type.
            Case "VIS", "ACC", "AC2" : TypeOfTheFile = enFileType.VIS
            Case Else : TypeOfTheFile = enFileType.OTHERS
        End Select
        ' The raw extension is forwarded alongside the derived type, so the form receives both.
        Me.NotePage.SetValuesToShows(ExtensionFileName, TypeOfTheFile, ListOfEntryAndManualValue)

    End Sub

    ''' <summary>
    ''' Nothing checks that the extension and the type agree; both are forwarded exactly as given.
    ''' </summary>
    Public Sub SetValuesToShow(ByVal ExtensionFileName As String, _
                               ByVal TypeOfTheFile As enFileType, _
                               ByVal ListOfEntryAndManualValue As Specialized.NameValueCollection)
        Me.NotePage.SetValuesToShows(ExtensionFileName, TypeOfTheFile, ListOfEntryAndManualValue)
    End Sub

    Public Sub ShowNotePage()
        ' ShowDialog blocks until the form closes, so Result and ListOfNotes can be read as soon
        ' as this returns.
        Me.NotePage.ShowDialog()
    End Sub

    Public Sub ShowNotePageInParent(ByVal ParentForm As Form)
        ' The form is placed at the top-left of the parent's client area. Show returns at once, so
        ' results should be read after FormClosed.
        Me.NotePage.Location = New Point(0, 0)
        Me.NotePage.MdiParent = ParentForm
        Me.NotePage.Show()
    End Sub

#End Region

#Region " Form Events "

    Private Sub NotePage_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles NotePage.FormClosed
        RaiseEvent FormClosed()
    End Sub

#End Region

End Class

End Namespace
