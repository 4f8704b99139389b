''' <summary>
''' One board square: its color index (-1 once emptied), its row, its column and a flag used during
''' group searches.
''' </summary>
Public Class Cell

    Public Color As Int32
    Public Row As Int32
    Public Col As Int32
    Public Checked As Boolean

End Class
