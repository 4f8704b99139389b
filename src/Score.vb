' Holds one high-score entry and compares entries by score alone, so Array.Sort puts the highest
' first; name and date play no part in the ordering.
Option Strict On

Public Class Score
    Implements IComparable

    Private _iScore As Int32
    Private _sName As String
    Private _DateOccur As DateTime

    Public Sub New(ByVal iScore As Int32, ByVal dDateOccur As DateTime)
        Score = iScore
        DateOccur = dDateOccur
    End Sub

    Public Property Score() As Int32
        Get
            Return _iScore
        End Get
        Set(ByVal Value As Int32)
            _iScore = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _sName
        End Get
        Set(ByVal Value As String)
            _sName = Value
        End Set
    End Property

    Public Property DateOccur() As DateTime
        Get
            Return _DateOccur
        End Get
        Set(ByVal Value As DateTime)
            _DateOccur = Value
        End Set
    End Property

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If obj.GetType IsNot GetType(Score) Then
            Throw New ArgumentException("type doit être score")
        End If
        ' The arguments are swapped (other compared to this), so with this at 500 and other at 800
        ' the result is positive and 800 sorts ahead.
        Return CType(obj, Score).Score.CompareTo(Score)
    End Function

End Class
