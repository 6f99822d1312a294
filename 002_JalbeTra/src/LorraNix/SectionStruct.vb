Namespace LorraNix

    ''' <summary>
    ''' CLSCompliant(True) makes the compiler warn when a public member of this structure uses a
    ''' non-CLS type.
    ''' </summary>
    <CLSCompliant(True)> _
    Public Structure SectionStruct

        ' *************************************************************
        '   Definizione dell'enumerazione che determina il tipo di 
        '   controllo per l'inserimento del valore
        '
        '   <summary>
        '   Tipo di controllo per l'inserimento del valore
        '   </summary>
        ' *************************************************************
        Public Enum enCheckType
            ''' <summary>
            ''' UGUALE is 0, so a new or default SectionStruct has CheckType UGUALE until it is set
            ''' explicitly.
            ''' </summary>
            UGUALE = 0
            FILE = 1
        End Enum

        ' *************************************************************
        '   Nome della sezione da gestire
        ' *************************************************************
        Friend Section As String

        ' *************************************************************
        '   Estensione del file contenente le informazioni
        '   del parametro 
        '
        '   L'estensione è condizione necessaria per la gestione
        '   del parametro qualora il tipo di controllo sia
        '   equivalente a CHECKTYPE = FILE
        ' *************************************************************
        Friend FileExtension As String

        ' *************************************************************
        '   Tipo di controllo per la gestione della sezione
        ' *************************************************************
        Friend CheckType As enCheckType

    End Structure

End Namespace
