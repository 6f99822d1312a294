Namespace CyreZo

    ''' <summary>
    ''' Classe per la gestione del file AC1
    ''' </summary>
    <CLSCompliant(True)> Public Class TTAc1File

        Inherits TTAccPre1File

        ''' <summary>
        ''' Costruttore della classe
        ''' </summary>
        ''' <param name="FileName">Nome del file AC1</param>
        ''' <param name="CheckFileDir">Percorso del file AC1 (di solito il file si trova in "C:\TT7000\PROC\AC1S\CORSIAX")</param>
        ''' <param name="NumberLane">Contiene il numero della corsia sul quale il file verrà processato, 0 RIF, altrimenti corsia effettiva</param>
        ''' <remarks>La classe apre automaticamente il file in scrittura</remarks>
        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal NumberLane As String)
            ' This is the per-lane form. Use it whenever the file is tied to a specific lane.
            MyBase.New(FileName, CheckFileDir, NumberLane)
        End Sub

        ''' <summary>
        ''' Costruttore della classe
        ''' </summary>
        ''' <param name="FileName">Nome del file AC1</param>
        ''' <param name="CheckFileDir">Percorso del file AC1 (di solito il file si trova in "C:\TT7000\PROC\AC1S\CORSIAX")</param>
        ''' <remarks>La classe apre automaticamente il file in scrittura. Utilizzare questo costruttore solo se il
        ''' file è di tipo UNIFIED (senza distinzione per corsia), altrimenti non sarà possibile catalogarlo giustamente</remarks>
        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String)
            MyBase.New(FileName, CheckFileDir)
        End Sub

        ''' <summary>
        ''' Cancella il file AC1 aperto
        ''' </summary>
        Public Shadows Sub DeleteFile()

            ' Shadows, not Overrides, means a call through a TTAccPre1File variable runs the base
            ' member directly. These members only forward, so the outcome is the same.
            MyBase.DeleteFile()

        End Sub

        ''' <summary>
        ''' Scrive su file e chiude il file AC1
        ''' </summary>
        Public Shadows Sub WriteToFileAndClose()
            ' This resolves to the shadowing WriteToFile of this class.
            WriteToFile()
            ' The file is closed only after the write. Call WriteToFile alone to keep it open for
            ' more output.
            CloseFile()
        End Sub

        ''' <summary>
        ''' Effettua la scrittura su file dei dati impostati
        ''' </summary>
        Public Shadows Sub WriteToFile()
            MyBase.WriteToFile()
        End Sub

    End Class

End Namespace
