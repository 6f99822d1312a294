Namespace LorraNix

    ' *************************************************************
    '   Struttura dei devices del file Params.ini
    '
    '   Questa struct è utilizzata per, al termine della rescale 
    '   di tutti dispositivi, caricare le informazioni automatiche 
    '   (Link with) del dispositivo scelto dall'operatore
    ' *************************************************************
    <CLSCompliant(True)> _
    Public Structure Device

        'Tipo del device
        Public DeviceType As String

        'Base Address
        Public DeviceAddress As String

    End Structure

End Namespace
