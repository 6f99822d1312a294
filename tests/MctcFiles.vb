Imports JalbeTra.CyreZo

''' <summary>
''' A workshop folder for the MCTC tests: check files Check_a.acc/.ac2/.pre/.pr2 in "chk", an
''' mctc.ini, and booking (PRE/PR2) or acceptance (ACC/AC2) files of a light vehicle on lane 1,
''' named with this year's eight-digit stem.
''' </summary>
Public Class MctcFiles
    ''' <summary>
    ''' A GUID in the name gives each instance its own folder under the temp path.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "mctc-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly CheckDir As String = Path.Combine(Root, "chk")
    Public ReadOnly MctcIni As String = Path.Combine(Root, "mctc.ini")
    ''' <summary>
    ''' The last two digits of the current year followed by 000001, eight characters in all. Being
    ''' Shared, it gives every file of the run the same stem.
    ''' </summary>
    Public Shared ReadOnly Stem As String = Date.Now.ToString("yy") & "000001"
    ''' <summary>
    ''' Today is written in the same ddMMyyyy form as DataPrenotazione, so the TODAY special check
    ''' accepts the good files.
    ''' </summary>
    Public Shared ReadOnly Today As String = Date.Now.ToString("ddMMyyyy")

    ''' <summary>
    ''' "|" marks line breaks, which Save turns into CRLF. The tests rely on the OptionalEntry,
    ''' PredefinedValues and SpecialChecks sections and rewrite parts of this text in the copied
    ''' check files.
    ''' </summary>
    Private Const BookingRules As String = "[Prenotazione]|Linea=1,N,0,2,0|DataPrenotazione=1,D,0,8,0|DataAccettazione=0,D,0,8,0|" &
        "[DatiLibrettoVeicolo]|Targa=1,F,0,10,0|TipoVeicolo=1,F,0,20,0|DescrizioneVeicolo=1,F,0,20,0|Colore=0,P,0,10,0|Anno=0,A,0,4,0|Note=0,F,0,30,0|Alimentazione_1=0,F,0,40,0|Alimentazione_2=0,F,0,40,0|" &
        "[OptionalEntry]|1=DatiLibrettoVeicolo-Note|2=Prenotazione-DataAccettazione|[PredefinedValues]|DescrizioneVeicolo=AUTOVETTURA|TipoVeicolo=AUTOVETTURA|Colore=ROSSO-BLU|" &
        "[SpecialChecks]|1=Prenotazione-DataPrenotazione-TODAY|"
    Private Const ResultRules As String = "[Vis_IdentificazioneVeicolo]|OraInizioControlli=1,H,0,6,0|Operatore=1,F,0,20,0|[Vis_Freni]|Freno=0,F,0,2,0|[EsitoComplessivo]|Esito=0,F,0,1,0|"

    Public Sub New()
        Directory.CreateDirectory(CheckDir)
        Save(Path.Combine(CheckDir, "Check_a.pre"), BookingRules)
        Save(Path.Combine(CheckDir, "Check_a.pr2"), BookingRules)
        Save(Path.Combine(CheckDir, "Check_a.acc"), BookingRules & ResultRules)
        ' The acceptance kinds add the result sections to the booking rules, and the AC2 rules
        ' also carry a SpecialPositionEntry for Checksum.
        Save(Path.Combine(CheckDir, "Check_a.ac2"), BookingRules & ResultRules & "[SpecialPositionEntry]|Checksum=K,LAST|")
        Save(MctcIni, "[IdentificazioneProtocollo]|Data=01012020|")
    End Sub

    ''' <summary>Writes "|"-separated lines with CRLF.</summary>
    Public Shared Function Save(file As String, lines As String) As String
        IO.File.WriteAllText(file, lines.Replace("|", vbCrLf))
        ' The path is returned so that a call can be used inline.
        Return file
    End Function

    ''' <summary>
    ''' The text of a good file of this extension. Each change "Entry=value" replaces that entry's
    ''' line and "-Entry" drops it.
    ''' </summary>
    Public Shared Function Text(extension As String, ParamArray changes() As String) As String
        ' An extension ending in 2 (.AC2, .pr2) gives LEGGERO, and any other gives AUTOVETTURA.
        Dim type As String = If(extension.EndsWith("2"), "LEGGERO", "AUTOVETTURA")
        Dim lines As New List(Of String) From {"[Prenotazione]", "Linea=1", "DataPrenotazione=" & Today, "DataAccettazione=",
            "[DatiLibrettoVeicolo]", "Targa=AB123CD", "TipoVeicolo=" & type, "DescrizioneVeicolo=AUTOVETTURA", "Colore=BLU", "Anno=2001", "Alimentazione_1=METANO", "Alimentazione_2=BENZINA"}
        ' ToUpper makes .acc and .ACC alike, and only the acceptance kinds get the three result
        ' sections.
        If extension.ToUpper().StartsWith(".AC") Then lines.AddRange({"[Vis_IdentificazioneVeicolo]", "OraInizioControlli=101500", "Operatore=ROSSI", "[Vis_Freni]", "Freno=R", "[EsitoComplessivo]", "Esito=P"})
        For Each change As String In changes
            Dim name As String = change.TrimStart("-"c).Split("="c)(0)
            ' The first line starting with the name and "=" is taken. A name with no such line
            ' gives -1, and the removal or replacement then throws ArgumentOutOfRangeException.
            Dim at As Integer = lines.FindIndex(Function(l) l.StartsWith(name & "="))
            ' A replacement holding "|" stays one list item here and becomes several lines once
            ' written.
            If change.StartsWith("-") Then lines.RemoveAt(at) Else lines(at) = change
        Next
        ' The trailing "|" makes the written file end with CRLF.
        Return String.Join("|", lines) & "|"
    End Function

    ''' <summary>Writes a file named stem + extension, signed with keys for an AC2.</summary>
    Public Function Write(extension As String, ParamArray changes() As String) As String
        Dim body As String = Text(extension, changes).Replace("|", vbCrLf)
        ' The Checksum line is computed over the whole body before it and appended last.
        If extension.ToUpper() = ".AC2" Then body &= "Checksum=" & New LorvoTor().CalulateSPXCheckSum(body, TTResult2File.Collegamento.RETE) & vbCrLf
        Dim file As String = Path.Combine(Root, Stem & extension)
        IO.File.WriteAllText(file, body)
        Return file
    End Function

    Public Shared Function Codes(file As CyreZo) As TTErrorClass.enErrorCode()
        Return Codes(file.ErrorsList)
    End Function

    Public Shared Function Codes(errors As TTListErrors) As TTErrorClass.enErrorCode()
        ' The codes keep the order of the error list.
        Return errors.Cast(Of TTErrorClass).Select(Function(e) e.ErrorCode).ToArray()
    End Function
End Class
