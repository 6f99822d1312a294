Namespace ValsaTra

    ''' <summary>
    ''' Handlers must match this signature; sender is the object raising the tab-page change.
    ''' </summary>
    Public Delegate Sub SelectedTabPageChangeEventHandler(ByVal sender As Object, ByVal e As TabPageChangeEventArgs)

    ''' <summary>
    ''' Arguments of a tab-page change. Nothing raises that event yet, so it carries no data.
    ''' </summary>
    Public Class TabPageChangeEventArgs
        Inherits EventArgs
    End Class

End Namespace
