Namespace ValsaTra

    ''' <summary>
    ''' Handlers must match this signature; sender is the object raising the tab-page change.
    ''' </summary>
    Public Delegate Sub SelectedTabPageChangeEventHandler(ByVal sender As Object, ByVal e As TabPageChangeEventArgs)

End Namespace
