Namespace CyreZo

#Region "Class TTSearchPr2File"
    ''' <summary>
    ''' Classe che consente di ricercare i veicoli nei PR2
    ''' </summary>
    ''' <remarks></remarks>
    <CLSCompliant(True)> Public Class TTSearchPr2File
        Inherits TTSearchAccPre2File

#Region "Costanti"

        ''' <summary>
        ''' Only files with this extension are scanned and kept.
        ''' </summary>
        Private Const EXTENSION As String = ".PR2"

#End Region

#Region "Metodi"

        ''' <summary>
        ''' Without a check file, searches only scan the folder.
        ''' </summary>
        Public Sub New(ByVal FilePathValue As String)
            MyBase.New(FilePathValue, String.Empty, EXTENSION)
            PredefinedValues = Nothing
            PathFileCheckVar = String.Empty
        End Sub

        Public Sub New(ByVal FilePathValue As String, ByVal PathFileCheck As String)
            MyBase.New(FilePathValue, PathFileCheck, EXTENSION)
        End Sub

        ''' <summary>
        ''' Overload Funzione per la ricerca dei dati dei veicoli in base ad un numero
        ''' di corsia
        ''' </summary>
        ''' <param name="LaneNumber">Numero di corsia per cui effettuare
        ''' la ricerca</param>
        ''' <returns>L'elenco dei veicoli trovati</returns>
        ''' <remarks></remarks>
        Public Overloads Function SearchFiles(ByVal LaneNumber As String) _
          As TTListInfoVehicles

            ' Overloads hides the base public method with the same behaviour, so callers typed as
            ' TTSearchPr2File and as TTSearchAccPre2File get the same search.
            Return MyBase.SearchFiles(LaneNumber)

        End Function


        ''' <summary>
        ''' Funzione per la ricerca dei dati di tutti i veicoli contenuti
        ''' nei PR2
        ''' </summary>
        ''' <returns>L'elenco dei veicoli trovati</returns>
        ''' <remarks></remarks>
        Public Overloads Function SearchFiles() As TTListInfoVehicles
            Return MyBase.SearchFiles()
        End Function

#End Region


    End Class
#End Region


End Namespace
