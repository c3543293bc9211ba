''' <summary>
''' Plain list of LocalHistoryItem entries with no added behaviour.
''' </summary>
Public Class LocalHistoryItemCollection
    Inherits List(Of LocalHistoryItem)
End Class
