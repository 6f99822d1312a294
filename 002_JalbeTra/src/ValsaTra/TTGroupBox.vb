Namespace ValsaTra

    ''' <summary>
    ''' The library's group box, the base of TTDeviceConfig. The plain GroupBox already holds what
    ''' TTDeviceConfig uses: Text, Font, ForeColor, Controls, Click, OnPaint and Dispose(Boolean).
    ''' </summary>
    Public Class TTGroupBox
        Inherits System.Windows.Forms.GroupBox
    End Class

End Namespace
