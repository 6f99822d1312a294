'-------------------------------------------------------------------------------------
'TTMCTCFile
'-------------------------------------------------------------------------------------


Namespace CyreZo

    Partial Public Class TTMCTCFile
        Inherits CyreZo

        ''' <summary>
        ''' Members are numbered from zero in declaration order, with NONE as zero, which is also
        ''' the value of an unset field. Inserting or reordering a member shifts the number of every
        ''' member after it.
        ''' </summary>
        Private Enum enOperationSymbol
            [NONE]
            VUOTO
            UGUALE
            MAGGIORE
            MAGGIORE_UGUALE
            MINORE
            MINORE_UGUALE
            DIVERSO
            STRUMENTALE
            MANUALE
            [_AND]
            [NOT_AND]
            LUNGHEZZA_MAGGIORE
            LUNGHEZZA_MINORE
            LUNGHEZZA_UGUALE
            LUNGHEZZA_DIVERSA
            SUBSTRING
            INIZIO_UGUALE
            INIZIO_DIVERSO
        End Enum

        ''' <summary>
        ''' Being a Structure, it is copied on assignment and on ByVal passing, so a field changed
        ''' on the copy leaves the original unchanged.
        ''' </summary>
        Private Structure strSpecialCheckValues
            Dim isExternFile As Boolean
            Dim ExternFileNameExtension As String
            Dim SectionName As String
            Dim EntryName As String
            Dim TypeValue As Char
            Dim OperationSymbol As enOperationSymbol
            Dim OperationValue As String
            Dim Value As String
        End Structure

        Private Enum enTypeSpecialCheck
            [NONE]
            SECTION
            ENTRY
        End Enum

        ''' <summary>
        ''' This enum is public, so callers may hold its numbers. Keep NONE first and add new
        ''' members at the end.
        ''' </summary>
        Public Enum enTypeValue
            [NONE]
            OBBLIGATORIO
            VUOTO
            UGUALE
            SUBSTRING_UGUALE
            SUBSTRING
            DIVERSO
            MAGGIORE
            MAGGIORE_UGUALE
            MINORE
            MINORE_UGUALE
            PRESENTE
            ASSENTE
            DATA_MINORE
            DATA_MAGGIORE
            OBB_ASSECON1RUOTA
            OBB_ASSECON2RUOTE
            VUOTO_ASSECON1RUOTA
            VUOTO_ASSECON2RUOTE
            CONFRONTO
            CONFRONTO_OUT
            CONFRONTO_TRA
            DIVERSO_CON_CHAR_SPECIALE
            UGUALE_CON_CHAR_SPECIALE
            DIVERSO_CON_CHAR_SPECIALE_2
            UGUALE_CON_CHAR_SPECIALE_2
        End Enum


    End Class

End Namespace
