Imports System.IO
Imports System.Linq

Public Class TableauTests

    ' Row 0 comes first; "." is an empty (-1) cell.
    Private Shared Function Board(ByVal ParamArray rows() As String) As Tableau
        ' The first argument is the number of colours and the second the board size; the random
        ' deal is then overwritten, so each string must be at least as long as the number of rows.
        Dim oTab As New Tableau(5, rows.Length)
        For r As Int32 = 0 To rows.Length - 1
            For c As Int32 = 0 To rows.Length - 1
                ' Val turns a digit character into its number, so "3" becomes colour 3.
                oTab.Cells(r, c).Color = If(rows(r)(c) = "."c, -1, CInt(Val(rows(r)(c))))
            Next
        Next
        Return oTab
    End Function

    Private Shared Function Text(ByVal oTab As Tableau) As String
        Dim sRows(oTab.Taille - 1) As String
        For r As Int32 = 0 To oTab.Taille - 1
            For c As Int32 = 0 To oTab.Taille - 1
                sRows(r) &= If(oTab.Cells(r, c).Color = -1, ".", oTab.Cells(r, c).Color.ToString)
            Next
        Next
        ' Rows are joined with "/" from row 0 upwards, so "01/.2" means row 0 holds 0 and 1, and
        ' row 1 holds an empty cell and then a 2.
        Return String.Join("/", sRows)
    End Function

    Private Shared Function Places(ByVal oCells As ArrayList) As String
        ' Positions are sorted as strings, so the comparison ignores the order in which cells are
        ' returned.
        Return String.Join(" ", oCells.Cast(Of Cell).Select(Function(o) o.Row & "," & o.Col).OrderBy(Function(s) s))
    End Function

    <Fact>
    Public Sub GetScoreCells_FindsTheFourWayGroup_AndNothingForLoneOffBoardOrEmptyCells()
        Dim oTab As Tableau = Board("0012", "1022", "0131", "3..4")
        Assert.Equal("0,0 0,1 1,1", Places(oTab.getScoreCells(1, 1)))
        ' (2,0) touches the group only diagonally.
        Assert.Empty(oTab.getScoreCells(2, 0))
        Assert.Empty(oTab.getScoreCells(4, 0))
        Assert.Empty(oTab.getScoreCells(0, -1))
        Assert.Empty(oTab.getScoreCells(3, 1))
        ' No search may leave a Checked flag set, or a later search on the same board would skip
        ' those cells.
        Assert.True(oTab.Cells.Cast(Of Cell).All(Function(o) Not o.Checked))
    End Sub

    <Fact>
    Public Sub GetMaxCellScore_GivesTheLargestGroup_TheFirstFoundOnATie()
        Dim oTab As Tableau = Board("0012", "1022", "0131", "3333")
        ' The five cells of colour 3, along row 3 and up to (2,2), beat the group of 2s at (0,3),
        ' (1,2) and (1,3).
        Assert.Equal("2,2 3,0 3,1 3,2 3,3", Places(oTab.getMaxCellScore))
        oTab = Board("0012", "1022", "0141", "3434")
        ' Here the 0s at (0,0), (0,1) and (1,1) tie with the 2s at (0,3), (1,2) and (1,3), and the
        ' colour-0 group is the one expected.
        Assert.Equal("0,0 0,1 1,1", Places(oTab.getMaxCellScore))
    End Sub

    <Fact>
    Public Sub IsMoreToCome_IsFalseWhenNoTwoNeighboursShareAColour()
        Assert.False(Board("012", "1..", "2..").IsMoreToCome())
        ' The two 1s at (1,2) and (2,2) are neighbours, while the first board has only diagonal
        ' matches.
        Assert.True(Board("012", "1.1", "2.1").IsMoreToCome())
    End Sub

    <Fact>
    Public Sub DeleteCells_DropsCellsTowardRowZero_AndClosesEmptyColumnsInOrder()
        Dim oTab As Tableau = Board("01234", "12340", "23401", "34012", "40123")
        oTab.DeleteCells(New ArrayList From {oTab.Cells(1, 0)})
        ' In column 0, the cells above (1,0) each move down one row and row 4 becomes empty; the
        ' other columns stay as they were.
        Assert.Equal("01234/22340/33401/44012/.0123", Text(oTab))
        Dim oColumns As New ArrayList
        For r As Int32 = 0 To 4
            oColumns.Add(oTab.Cells(r, 1))
            oColumns.Add(oTab.Cells(r, 2))
        Next
        oTab.DeleteCells(oColumns)
        ' Once columns 1 and 2 are fully empty, columns 3 and 4 move left into their places, while
        ' column 0 stays even though one of its cells is empty.
        Assert.Equal("034../240../301../412../.23..", Text(oTab))
    End Sub

    <Fact>
    Public Sub DeleteCells_DealsAnEmptiedBoardAgain()
        Dim oTab As Tableau = Board("00", "00")
        oTab.DeleteCells(oTab.getScoreCells(0, 0))
        Assert.DoesNotContain(".", Text(oTab))
    End Sub

    <Fact>
    Public Sub ReInit_DealsEveryColourAtLeastItsShare()
        Dim oTab As New Tableau(3, 10)
        Dim oCounts = oTab.Cells.Cast(Of Cell).GroupBy(Function(o) o.Color).ToDictionary(Function(g) g.Key, Function(g) g.Count)
        Assert.Equal({0, 1, 2}, oCounts.Keys.OrderBy(Function(i) i))
        ' One hundred cells over three colours, and each colour gets at least 33 of them.
        Assert.All(oCounts.Values, Sub(n) Assert.True(n >= 33))
    End Sub

End Class

Public Class HighScoresTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temporary file, which Dispose deletes.
    ''' </summary>
    Private ReadOnly _sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")

    Private Shared Function Scores(ByVal oHS As HighScores) As Int32()
        Return oHS.Items.Cast(Of Score).Select(Function(o) o.Score).ToArray
    End Function

    <Fact>
    Public Sub NewFile_HoldsFiveRowsOf500_AndIsWritten()
        Assert.Equal({500, 500, 500, 500, 500}, Scores(New HighScores(_sFile)))
        Assert.True(File.Exists(_sFile))
    End Sub

    <Fact>
    Public Sub Add_StoresOnlyAboveTheLowest_OverwritingIt_AndTheFileIsReadBackHighestFirstWithNames()
        Dim oHS As New HighScores(_sFile)
        ' 500 equals the lowest row, so it is refused; 600 and 700 each overwrite a row of 500.
        Assert.False(oHS.Add("a", 500))
        Assert.True(oHS.Add("b", 600))
        Assert.True(oHS.Add("c", 700))
        Assert.False(New HighScores(_sFile).Add("d", 400))
        Dim oBack As New HighScores(_sFile)
        Assert.Equal({700, 600, 500, 500, 500}, Scores(oBack))
        ' Rows that were never overwritten read back with the name "Anonymous".
        Assert.Equal({"c", "b", "Anonymous"}, oBack.Items.Cast(Of Score).Take(3).Select(Function(o) o.Name))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(_sFile)
    End Sub

End Class

Public Class ScoreTests

    <Fact>
    Public Sub CompareTo_OrdersHigherScoresFirst_AndRefusesAnotherType()
        Dim oLow As New Score(500, DateTime.Now), oHigh As New Score(900, DateTime.Now)
        ' CompareTo gives a positive result when the other score is higher, so sorting puts the
        ' highest score first.
        Assert.True(oLow.CompareTo(oHigh) > 0)
        Assert.True(oHigh.CompareTo(oLow) < 0)
        Assert.Throws(Of ArgumentException)(Function() oLow.CompareTo(500))
    End Sub

End Class
