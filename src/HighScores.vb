''' <summary>
''' Keeps a small table of high scores in a DataSet that is saved as an XML file. The constructor
''' loads the file if it exists. Otherwise it builds a Name/Score/DateOccur table with five entries
''' of 500 and saves it at once. Add overwrites the lowest row and rewrites the file, and Items
''' turns the rows into Score objects sorted highest first.
''' </summary>
Public Class HighScores

    Private _oDS As DataSet
    Private _sFileName As String

    Public Sub New(ByVal sFileName As String)
        _sFileName = sFileName

        _oDS = New DataSet("ixroTia")
        If System.IO.File.Exists(sFileName) Then
            _oDS.ReadXml(sFileName)
        Else
            _oDS.Tables.Add("HighScores")
            With _oDS.Tables(0)
                .Columns.Add("Name", GetType(String))
                .Columns.Add("Score", GetType(Int32))
                .Columns.Add("DateOccur", GetType(DateTime))
            End With

            For i = 0 To 4
                Dim oRow As DataRow = _oDS.Tables(0).NewRow()
                With oRow
                    .Item("Name") = "Anonymous"
                    .Item("Score") = 500
                    .Item("DateOccur") = DateTime.Now
                End With
                _oDS.Tables(0).Rows.Add(oRow)
            Next

            _oDS.WriteXml(_sFileName)
        End If

    End Sub

    Public ReadOnly Property Items() As System.Array
        Get
            ' An empty table gives an upper bound of -1, so the array is empty.
            Dim list(_oDS.Tables(0).Rows.Count - 1) As Score

            For i = 0 To _oDS.Tables(0).Rows.Count - 1
                Dim oRow As DataRow = _oDS.Tables(0).Rows(i)
                Dim sc As New Score(CType(oRow.Item("Score"), Int32), CType(oRow.Item("DateOccur"), DateTime))
                sc.Name = CType(oRow.Item("Name"), String)
                list(i) = sc
            Next

            ' Score.CompareTo reverses the comparison, so this sort puts the highest score first.
            Array.Sort(list)

            Return list
        End Get
    End Property

    Private Function getMinRow() As DataRow
        ' A linear scan; the strict less-than keeps the first of several equal minima, so with the
        ' five seeded 500s row 0 is replaced first.
        Dim oRowMin As DataRow = _oDS.Tables(0).Rows(0)

        For Each oRow As DataRow In _oDS.Tables(0).Rows
            If CType(oRow.Item("Score"), Int32) < CType(oRowMin.Item("Score"), Int32) Then
                oRowMin = oRow
            End If
        Next

        Return oRowMin
    End Function

    Public Function Add(ByVal sName As String, ByVal iScore As Int32) As Boolean

        Dim oMinRow As DataRow = getMinRow()

        ' The new score must strictly beat the current minimum: with a lowest score of 500, adding
        ' 500 returns False and leaves the file untouched.
        If iScore > CType(oMinRow.Item("Score"), Int32) Then

            With oMinRow
                .Item("Name") = sName
                .Item("Score") = iScore
                .Item("DateOccur") = DateTime.Now
            End With
            _oDS.WriteXml(_sFileName)

            Add = True
        Else
            Add = False
        End If

    End Function

End Class
