Namespace CyreZo

    ''' <summary>
    ''' Classe per la gestione del file AC2
    ''' </summary>
    <CLSCompliant(True)> Public Class TTAc2File
        Inherits TTAccPre2File

        ''' <summary>
        ''' Costruttore della classe
        ''' </summary>
        ''' <param name="FileName">Nome del file AC2</param>
        ''' <param name="CheckFileDir">Percorso del file AC2 (di solito il file si trova in "C:\TT7000\PROC\AC2S\CORSIAX")</param>
        ''' <param name="NumberLane">Numero della corsia sul quale il file verrà processato, 0 RIF, altrimenti corsia effettiva</param>
        ''' <param name="MctcIniFile">Nome completo del file MCTC.INI</param>
        ''' <remarks>La classe apre automaticamente il file in scrittura</remarks>
        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal NumberLane As String, ByVal MctcIniFile As String)
            ' The MCTC.INI path is passed to the base class unchanged, together with the lane.
            MyBase.New(FileName, CheckFileDir, NumberLane, MctcIniFile)
        End Sub

        ''' <summary>
        ''' Costruttore della classe
        ''' </summary>
        ''' <param name="FileName">Nome del file AC2</param>
        ''' <param name="CheckFileDir">Percorso del file AC2 (di solito il file si trova in "C:\TT7000\PROC\AC2S\CORSIAX")</param>
        ''' <param name="MctcIniFile">Nome completo del file MCTC.INI</param>
        ''' <remarks>La classe apre automaticamente il file in scrittura. Utilizzare questo costruttore solo se il
        ''' file è di tipo UNIFIED (senza distinzione per corsia), altrimenti non sarà possibile catalogarlo giustamente</remarks>
        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal MctcIniFile As String)
            ' Without a lane the file cannot be catalogued per lane, so use this only for unified
            ' files.
            MyBase.New(FileName, CheckFileDir, MctcIniFile)
        End Sub

        ''' <summary>
        ''' Scrive su file e chiude il file AC2
        ''' </summary>
        ''' <remarks>I dati scritti su file diventano irrecuperabili. Per memorizzare in un'altro file AC2 chiamare solo la funzione WriteToFile</remarks>
        Public Shadows Sub WriteToFileAndClose()
            ' Shadows hides the base member only through a TTAc2File reference. A TTAccPre2File
            ' variable calls the base version directly.
            WriteToFile()
            ' The file is closed after the write and not before. Reverse the two calls and the
            ' data would not reach this file.
            CloseFile()
        End Sub

        '''<summary>
        ''' Scrive i risultati su file
        '''</summary>
        '''<remarks>Chiamare questa funzione se si desidera scrivere i dati su un altro file AC2, in caso contrario usare la funzione: WriteToFileAndClose</remarks>
        Public Shadows Sub WriteToFile()
            MyBase.WriteToFile()
        End Sub

        ''' <summary>
        ''' Cancella il file AC2 aperto
        ''' </summary>
        Public Shadows Sub DeleteFile()

            ' This forwards unchanged, so deleting behaves the same whether it is called through
            ' this class or through its base.
            MyBase.DeleteFile()

        End Sub

    End Class

End Namespace
