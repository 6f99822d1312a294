' ****************************************************
'<summary> 
' Enumerazione che identifica lo stato del range del valore
'</summary>
' ****************************************************
Public Enum eValueRange
    ''' <summary>
    ''' Explicit values keep BELOW &lt; IN &lt; OVER in numeric order; renumbering changes any
    ''' result that compares or persists these as integers.
    ''' </summary>
    BELOW = 0
    ''' <summary>
    ''' Brackets are required because In is a Visual Basic keyword; qualified use as
    ''' eValueRange.IN needs none.
    ''' </summary>
    [IN] = 1
    OVER = 2
End Enum

' ****************************************************
'<summary> 
'   Identifica lo stato di validazione del valore nella griglia relative
'   al TEST GRIND DI PARAMETRI
'</summary>
' ****************************************************
Friend Enum TemperatureValue
    ''' <summary>
    ''' NEUTRAL is a third state, so a value that is not OK is not necessarily NOK; test for the
    ''' state actually meant.
    ''' </summary>
    OK = 0
    NOK = 1
    NEUTRAL = 2
End Enum

''' <summary>
''' Identifica le modalità con il quale viene definito un limite
''' </summary>
''' <remarks></remarks>
Public Enum enLimitType

    ''' <summary>
    ''' Minore o Maggiore 
    ''' </summary>
    ''' <remarks> &lt; x &gt; </remarks>
    LESS_OR_MAJOR

    ''' <summary>
    ''' Minore Uguale o Maggiore 
    ''' </summary>
    ''' <remarks> &lt;= x &gt; </remarks>
    LESS_EQUAL_OR_MAJOR

    ''' <summary>
    ''' Minore o Maggiore Uguale 
    ''' </summary>
    ''' <remarks> &lt; x &gt;= </remarks>
    LESS_OR_MAJOR_EQUAL

    ''' <summary>
    ''' Minore Uguale o Maggiore Uguale 
    ''' </summary>
    ''' <remarks> &lt;= x &gt;= </remarks>
    LESS_EQUAL_OR_MAJOR_EQUAL
End Enum

''' <summary>
''' identifica il tipo del limite definito
''' </summary>
''' <remarks></remarks>
Public Enum enOneLimitType

    ''' <summary>
    ''' min
    ''' </summary>
    ''' <remarks></remarks>
    LESS

    ''' <summary>
    ''' min uguale
    ''' </summary>
    ''' <remarks></remarks>
    LESS_EQUAL

    ''' <summary>
    ''' magg
    ''' </summary>
    ''' <remarks></remarks>
    MAJOR


    ''' <summary>
    ''' magg uguale
    ''' </summary>
    ''' <remarks></remarks>
    MAJOR_EQUAL

End Enum
