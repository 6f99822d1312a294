Namespace CyreZo

    ''' <summary>
    ''' Searches for files with the ".ACC" extension.
    ''' </summary>
    <CLSCompliant(True)> _
   Public Class TTSearchAc1File
        Inherits TTSearchAccPre1File

        ''' <summary>
        ''' file extension
        ''' </summary>
        ''' <remarks></remarks>
        Private Const EXTENSION As String = ".ACC"

        ''' <summary>
        ''' Acsess to configuration files following 
        ''' in particular path specifications
        ''' </summary>
        ''' <param name="FilePathValue"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal FilePathValue As String)
            MyBase.New(FilePathValue, System.String.Empty, EXTENSION)

            'the file is given sure by the system; no check on it
            PredefinedValues = Nothing
            ' The one-argument form checks nothing: there are no predefined values and no
            ' check-file path.
            PathFileCheckVar = System.String.Empty

        End Sub

        ''' <summary>
        ''' Acsess to configuration files following 
        ''' in particular path specifications
        ''' </summary>
        ''' <param name="FilePathValue"></param>
        ''' <param name="PathFileCheck"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal FilePathValue As String, ByVal PathFileCheck As String)
            ' This form passes a check-file path on to the base search.
            MyBase.New(FilePathValue, PathFileCheck, EXTENSION)
        End Sub

    End Class

End Namespace
