Imports System.Linq
Imports System.Reflection

' Drives the game as the program does: frmMain makes its GameUIManager, and taps are raised as
' MouseDown on the form at screen points.
Public Class GameTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new GameTests for each test, so every test gets its own form and its own
    ''' game, and Dispose closes that form afterwards.
    ''' </summary>
    Private ReadOnly _frm As New frmMain
    Private ReadOnly _game As GameUIManager

    Public Sub New()
        _frm.Show()
        _game = CType(Field(_frm, "_oGameUIManager"), GameUIManager)
    End Sub

    ''' <summary>
    ''' Reads a private instance field by name through reflection; GetField returns Nothing for a
    ''' misspelt name, so the GetValue call then throws instead of returning a value.
    ''' </summary>
    Private Shared Function Field(ByVal o As Object, ByVal sName As String) As Object
        Return o.GetType.GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    ''' <summary>
    ''' State is re-read on every access, so each assertion sees the game's current screen rather
    ''' than a value cached earlier.
    ''' </summary>
    Private ReadOnly Property State() As GameUIManager.Display
        Get
            Return CType(Field(_game, "_GameState"), GameUIManager.Display)
        End Get
    End Property

    Private ReadOnly Property Board() As Tableau
        Get
            Return CType(Field(_game, "_Tab"), Tableau)
        End Get
    End Property

    Private Sub Tap(ByVal x As Int32, ByVal y As Int32)
        ' OnMouseDown is protected on Control, so it is invoked through reflection; it raises the
        ' form's MouseDown as one left click at client point (x, y).
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(_frm, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ' The top-left corner of cell (r, c) is at ((14 - c) * 16 + 1, (14 - r) * 16 + 54).
    Private Sub TapCell(ByVal oCell As Cell)
        ' Adding 8 to the corner hits the middle of the 16 px cell, and columns and rows run right
        ' to left and bottom to top: cell (14, 14) is tapped at (9, 62) and cell (0, 0) at (233,
        ' 286).
        Tap((14 - oCell.Col) * 16 + 9, (14 - oCell.Row) * 16 + 62)
    End Sub

    Private Function LineHeight(ByVal oFont As Font) As Single
        Using g As Graphics = _frm.CreateGraphics
            ' The height is measured with the form's own Graphics, so the taps follow the line
            ' height the form itself would get; Using disposes that Graphics.
            Return g.MeasureString("Score", oFont).Height
        End Using
    End Function

    ' Menu items are centred at x=120 from y=130, one line of Verdana 15 bold and 5 px apart.
    Private Sub TapMenu(ByVal iItem As Int32)
        Using oFont As New Font("Verdana", 15, FontStyle.Bold)
            ' The tap lands on the top edge of the item's line: with a line height h, item 2 is
            ' tapped at y = 130 + 2 * (h + 5).
            Tap(120, CInt(130 + iItem * (LineHeight(oFont) + 5)))
        End Using
    End Sub

    Private Sub TapLogo()
        ' Tests use this tap to get back from the game to the menu, where State then reads
        ' Accueil.
        Tap(219, 9)
    End Sub

    ' Tap 0 is "View best score", 1 is "Playsounds": boxes one text line high, from x=5.
    Private Sub TapCheckBox(ByVal iBox As Int32)
        Dim iLine As Int32 = CInt(LineHeight(_frm.Font))
        ' Box i starts at y = iLine * (i + 1) + 4 + 2 * i, and the tap goes half a line into it
        ' both ways; with iLine = 14, box 0 is tapped at (12, 25) and box 1 at (12, 41).
        Tap(5 + iLine \ 2, iLine * (iBox + 1) + 4 + 2 * iBox + iLine \ 2)
    End Sub

    Private Function ClearLargestGroup() As Int32
        ' getMaxCellScore must return at least one cell, or oGroup(0) throws.
        Dim oGroup As ArrayList = Board.getMaxCellScore
        TapCell(CType(oGroup(0), Cell))
        ' The first tap selects the group and the second, on another member of it, clears it;
        ' callers use the returned size n to expect a gain of n * (n - 1).
        TapCell(CType(oGroup(oGroup.Count - 1), Cell))
        Return oGroup.Count
    End Function

    <Fact>
    Public Sub NewGame_DealsTheBoardWithScoreZero()
        TapMenu(0)
        ClearLargestGroup()
        TapLogo()
        TapMenu(0)
        Assert.Equal(GameUIManager.Display.Game, State)
        Assert.Equal(0, _game.Score)
        ' Starting a second new game resets the score to 0 even after a group was cleared, and
        ' every cell is dealt one of the colours 0 to 4.
        Assert.All(Board.Cells.Cast(Of Cell), Sub(o) Assert.InRange(o.Color, 0, 4))
    End Sub

    <Fact>
    Public Sub SelectThenClear_ScoresNTimesNMinusOne_AndALoneCellScoresNothing()
        TapMenu(0)
        Dim oGroup As ArrayList = Board.getMaxCellScore
        Dim n As Int32 = oGroup.Count
        TapCell(CType(oGroup(0), Cell))
        Assert.Equal(0, _game.Score)
        ' After the selecting tap the score is unchanged, but the pending gain for the group is
        ' already held in _iPrevScore.
        Assert.Equal(n * (n - 1), CInt(Field(_game, "_iPrevScore")))
        TapCell(CType(oGroup(n - 1), Cell))
        Assert.Equal(n * (n - 1), _game.Score)
        ' Empty cells (-1) are skipped; First throws if the board has no lone coloured cell.
        Dim oLone As Cell = Board.Cells.Cast(Of Cell).First(Function(o) o.Color <> -1 AndAlso Board.getScoreCells(o.Row, o.Col).Count = 0)
        TapCell(oLone)
        TapCell(oLone)
        Assert.Equal(n * (n - 1), _game.Score)
    End Sub

    <Fact>
    Public Sub GameOver_RecordsTheScoreOnce_RaisesTableauTermine_AndShowsTheHighScores()
        Dim oSenders As New ArrayList
        AddHandler _game.TableauTermine, Sub(sender, e) oSenders.Add(sender)
        Dim iBefore() As Int32 = _game.HighScores.Items.Cast(Of Score).Select(Function(o) o.Score).ToArray
        TapMenu(0)
        Dim iTurns As Int32
        ' The cap of 1000 turns keeps the test finite if the board never runs out of moves.
        While Board.IsMoreToCome() AndAlso iTurns < 1000
            ClearLargestGroup()
            iTurns += 1
        End While
        Assert.Equal(GameUIManager.Display.HighScore, State)
        Assert.Equal(New Object() {_game}, oSenders.ToArray)
        ' A finished score replaces the lowest row only if it is higher: from five rows of 500, a
        ' final 620 raises the sum from 2500 to 2620, and a final 400 leaves it unchanged.
        Dim iGain As Int32 = Math.Max(0, _game.Score - iBefore.Min)
        Assert.Equal(iBefore.Sum + iGain, _game.HighScores.Items.Cast(Of Score).Sum(Function(o) o.Score))
        ' A tap on the high-score list brings the game back to the menu.
        Tap(120, 200)
        Assert.Equal(GameUIManager.Display.Accueil, State)
        ' Back on the finished board, a tap records nothing more.
        TapMenu(2)
        TapCell(Board.Cells(0, 0))
        Assert.Equal(GameUIManager.Display.Game, State)
        Assert.Single(oSenders)
    End Sub

    <Fact>
    Public Sub Menu_LogoReturns_ReturnToGameResumes_HighScoreOpensTheList()
        TapMenu(0)
        Dim n As Int32 = ClearLargestGroup()
        TapLogo()
        Assert.Equal(GameUIManager.Display.Accueil, State)
        TapMenu(2)
        Assert.Equal(GameUIManager.Display.Game, State)
        Assert.Equal(n * (n - 1), _game.Score)
        TapLogo()
        TapMenu(1)
        Assert.Equal(GameUIManager.Display.HighScore, State)
        Assert.Equal(5, _game.HighScores.Items.Length)
    End Sub

    <Fact>
    Public Sub Menu_IgnoresTapsOffItsEntries_OffersNoReturnToGameAtScoreZero_AndQuitCloses()
        TapMenu(0)
        TapLogo()
        ' A group lies under the menu's empty lower part; two taps there must not clear it.
        Board.Cells(0, 1).Color = Board.Cells(0, 0).Color
        TapCell(Board.Cells(0, 0))
        TapCell(Board.Cells(0, 0))
        Assert.Equal(0, _game.Score)
        ' At score 0 the menu offers no "return to game", so item 2 is Quit, and the form ends up
        ' disposed.
        TapMenu(2)
        Assert.True(_frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub CheckBoxes_ToggleOnATap_AndAClearWithSoundsReachesTheStandIn()
        TapMenu(0)
        TapCheckBox(0)
        Assert.True(CBool(Field(_game, "_bViewBestScore")))
        TapCheckBox(0)
        Assert.False(CBool(Field(_game, "_bViewBestScore")))
        TapCheckBox(1)
        Assert.True(CBool(Field(_game, "_bPlaySounds")))
        ' Clearing still scores n * (n - 1) with sounds switched on.
        Dim n As Int32 = ClearLargestGroup()
        Assert.Equal(n * (n - 1), _game.Score)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _frm.Dispose()
    End Sub

End Class
