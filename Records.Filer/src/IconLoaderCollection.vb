''' <summary>
''' Plain list of queued IconLoader work items, with no added behaviour.
''' </summary>
Public Class IconLoaderCollection
    Inherits List(Of IconLoaderItem)

End Class
