' Runs a tile-clearing board game on a form, drawing each page into one off-screen bitmap and
' copying it to the form. It also turns mouse taps into menu choices or board moves. _GameState
' selects both the page PaintOffBitmap draws and the branch frmMouseDown takes, and each state
' change here is followed by a PaintOffBitmap call. The drawing methods record where menu items,
' the logo and the check boxes were drawn, so taps are tested against the last painted layout. The
' board itself lives in a Tableau, while this class keeps the selection, the score and the two
' toggles.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Xml
Imports System.Reflection
Imports System.Runtime.InteropServices
Public Class GameUIManager

    ''' <summary>
    ''' Raised from frmMouseDown through OnTableauTermine after the final score is stored; the page
    ''' is repainted only after handlers return.
    ''' </summary>
    Public Event TableauTermine(ByVal sender As Object, ByVal e As System.EventArgs)

    Protected Sub OnTableauTermine(ByVal e As EventArgs)
        RaiseEvent TableauTermine(Me, e)
    End Sub

    ''' <summary>
    ''' Accueil draws the New/HighScore/Quit menu, Accueil2Game is the sliding transition that
    ''' resets the board, HighScore lists scores, Game shows the board.
    ''' </summary>
    Enum Display
        Accueil
        Accueil2Game
        HighScore
        Game
    End Enum
    ''' <summary>
    ''' Starts False, so sounds stay off until the Playsounds box is ticked; read by the PlaySound
    ''' wrapper.
    ''' </summary>
    Private _bPlaySounds As Boolean
    Private _GameState As Display
    Private _frmParent As System.Windows.Forms.Form
    Private _sCurrentPath As String

    ''' <summary>
    ''' Pixel offsets of the board's left and top edges, fixed once in the constructor from the
    ''' form's client size.
    ''' </summary>
    Private _iMargeGauche, _iMargeHaute As Int32
    ''' <summary>
    ''' Five tile images indexed by a cell's Color value 0 to 4, loaded from 0.gif to 4.gif.
    ''' </summary>
    Private _oBitmaps(4) As Bitmap
    ''' <summary>
    ''' _oBitmapOff is the off-screen page that every drawing method paints into before it reaches
    ''' the form.
    ''' </summary>
    Private _oBitmapOff, _oBitmapFond, _oBitmapScore, _oBitmapLogo As Bitmap
    Private _oBitmapInit, _oBitmapHOF As Bitmap
    Private _oWhiteBrush As SolidBrush
    Private _oWhitePen As Pen
    Private _oFont As Font
    ''' <summary>
    ''' Makes black pixels transparent when tiles are drawn.
    ''' </summary>
    Private _oImgAttrib As ImageAttributes
    Private _Tab As Tableau
    ''' <summary>
    ''' True while a group is selected and waiting for a second tap to clear it; _oCellsChecked then
    ''' holds that group.
    ''' </summary>
    Private bModeSelect As Boolean
    ''' <summary>
    ''' _iPrevScore is what the selected group would earn; _iScore is the running total.
    ''' </summary>
    Private _iPrevScore, _iScore As Int32
    ''' <summary>
    ''' Top-left corner of the score preview bubble, derived from the tapped cell.
    ''' </summary>
    Private _iXClick, _iYClick As Int32
    Private _oHS As HighScores
    ''' <summary>
    ''' When True, the game page outlines in yellow the cells returned by getMaxCellScore.
    ''' </summary>
    Private _bViewBestScore As Boolean

    ''' <summary>
    ''' Hit areas filled in by the drawing methods and read by frmMouseDown; they are only as
    ''' current as the last paint.
    ''' </summary>
    Private oRectFLogo, oRectFViewBestScore, oRectFPlaySound As RectangleF
    Private oRectFNew, oRectFHS, oRectFRTGame, oRectFQuit As RectangleF

    ''' <summary>
    ''' Windows CE PlaySoundW from Coredll; called with flags 0, so the call returns only after the
    ''' sound has finished.
    ''' </summary>
    Private Declare Function PlaySound Lib "Coredll" Alias "PlaySoundW" (ByVal lpszName As String, ByVal hModule As Int32, ByVal dwFlags As Int32) As Int32
    Private Const SND_FILENAME As Integer = &H20000
    Private Const SND_ASYNC As Integer = &H1

    ''' <summary>
    ''' Overload resolution sends the three-argument call inside to the Declare above; nothing plays
    ''' unless the Playsounds box is ticked.
    ''' </summary>
    Private Sub PlaySound(ByVal sName As String)
        If _bPlaySounds Then
            PlaySound(sName, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Order matters: _Tab must exist before the margins read its Taille, and every bitmap must be
    ''' loaded before the first PaintOffBitmap. Images are read from the running assembly's folder.
    ''' </summary>
    Public Sub New(ByVal frmParent As Form)
        Me._frmParent = frmParent
        Me._GameState = Display.Accueil
        AddHandler Me._frmParent.Paint, AddressOf frmPaint
        AddHandler Me._frmParent.MouseDown, AddressOf frmMouseDown
        AddHandler Me._frmParent.Closed, AddressOf frmClosed

        _Tab = New Tableau(5, 15)

        _sCurrentPath = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location) & System.IO.Path.DirectorySeparatorChar
        _oBitmapOff = New Bitmap(246, 302)
        _oBitmapFond = New Bitmap(_sCurrentPath & "fond.gif")
        _oBitmapScore = New Bitmap(_sCurrentPath & "score.gif")
        _oBitmapLogo = New Bitmap(_sCurrentPath & "logo.gif")
        _oBitmapInit = New Bitmap(_sCurrentPath & "init.gif")
        _oBitmapHOF = New Bitmap(_sCurrentPath & "hof.gif")

        For iNum As Int32 = 0 To 4
            _oBitmaps(iNum) = New Bitmap(_sCurrentPath & iNum.ToString & ".gif")
        Next


        _oWhiteBrush = New SolidBrush(Color.White)
        _oWhitePen = New Pen(Color.White)
        _oFont = New Font("Verdana", 8, FontStyle.Regular)
        _oImgAttrib = New ImageAttributes
        _oImgAttrib.SetColorKey(Color.Black, Color.Black)
        ' Centres the board horizontally and pins it to the bottom edge: if Taille were 10 on a
        ' 240 by 268 client, left = floor(80/2)+1 = 41 and top = 268-160 = 108.
        Me._iMargeGauche = Convert.ToInt32(Math.Floor(((Me.FormParent.ClientSize.Width - Me._Tab.Taille * 16) / 2))) + 1
        Me._iMargeHaute = Me.FormParent.ClientSize.Height - Me._Tab.Taille * 16

        Me._oHS = New HighScores(_sCurrentPath & "Scores.xml")
        PaintOffBitmap()
    End Sub

    ''' <summary>
    ''' Releases the images, brush, pen and font when the form closes, so nothing may paint after
    ''' this.
    ''' </summary>
    Protected Sub frmClosed(ByVal sender As Object, ByVal e As System.EventArgs)
        For iNum As Int32 = 0 To 4
            _oBitmaps(iNum).Dispose()
        Next
        _oBitmapFond.Dispose()
        _oBitmapScore.Dispose()
        _oBitmapOff.Dispose()
        _oBitmapLogo.Dispose()
        _oBitmapInit.Dispose()
        _oBitmapHOF.Dispose()

        _oWhiteBrush.Dispose()
        _oWhitePen.Dispose()
        _oFont.Dispose()
    End Sub

    Private ReadOnly Property FormParent() As System.Windows.Forms.Form
        Get
            Return _frmParent
        End Get
    End Property

    Public ReadOnly Property HighScores() As HighScores
        Get
            Return _oHS
        End Get
    End Property

    Public ReadOnly Property Score() As Int32
        Get
            Return Me._iScore
        End Get
    End Property

    ''' <summary>
    ''' Called only when a new game starts, so Score drops to 0 and the menu hides Return to game
    ''' until points are scored.
    ''' </summary>
    Private Sub InitTableau()
        _Tab.ReInit()
        Me._iScore = 0
        Me.bModeSelect = False
    End Sub
    ''' <summary>
    ''' Copies the result straight to the form through CreateGraphics instead of waiting for a
    ''' Paint; frmPaint reuses the same bitmap for system repaints.
    ''' </summary>
    Private Sub PaintOffBitmap()
        Dim grOff As Graphics = Graphics.FromImage(Me._oBitmapOff)
        Select Case _GameState
            Case Display.Accueil2Game
                DrawPageAccueil2Game(grOff)
            Case Display.Accueil
                DrawPageAccueil(grOff)
            Case Display.Game
                DrawPageGame(grOff)
            Case Display.HighScore
                DrawPageHS(grOff)
        End Select
        grOff.Dispose()
        Dim grFrm As Graphics = FormParent.CreateGraphics
        grFrm.DrawImage(Me._oBitmapOff, 0, 0)
        grFrm.Dispose()

    End Sub
    ''' <summary>
    ''' The menu image slides down 5 pixels per frame over the game image, 60 frames from offset 0
    ''' to 295, each pushed to the form at once; frmMouseDown ignores taps in this state. It ends by
    ''' switching to Game and calling PaintOffBitmap, which re-enters once to draw the plain game
    ''' page.
    ''' </summary>
    Private Sub DrawPageAccueil2Game(ByVal g As Graphics)
        ' Reset first so the lower image shows the fresh board.
        Me.InitTableau()
        Dim bmpInitHaut As New Bitmap(240, 320)
        Dim g1 As Graphics = Graphics.FromImage(bmpInitHaut)
        DrawPageAccueil(g1)
        g1.Dispose()
        Dim bmpGameBas As New Bitmap(240, 320)
        Dim g2 As Graphics = Graphics.FromImage(bmpGameBas)
        DrawPageGame(g2)
        g2.Dispose()

        Dim grAnimOff As Graphics = Graphics.FromImage(_oBitmapOff)
        Dim grAnimFrm As Graphics = FormParent.CreateGraphics

        Dim iYDebut As Int32 = 0
        While iYDebut < 300
            grAnimOff.DrawImage(bmpGameBas, 0, 0)
            grAnimOff.DrawImage(bmpInitHaut, 0, iYDebut)
            grAnimFrm.DrawImage(Me._oBitmapOff, 0, 0)
            iYDebut += 5
        End While
        grAnimFrm.Dispose()
        grAnimOff.Dispose()
        bmpInitHaut.Dispose()
        bmpGameBas.Dispose()
        Me._GameState = Display.Game
        Me.PaintOffBitmap()
    End Sub

    ''' <summary>
    ''' Row 0 is drawn at the bottom and column 0 at the right: x = (Taille-col-1)*16 + left margin,
    ''' so with margin 41 and Taille 10, column 0 lands at x = 185 and column 9 at x = 41. A Color
    ''' of -1 marks an empty cell and is skipped.
    ''' </summary>
    Private Sub DrawPageGame(ByVal g As Graphics)
        Dim iPosX, iPosY As Int32
        g.DrawImage(Me._oBitmapFond, 0, 0)
        For iRow As Int32 = 0 To _Tab.Taille - 1
            For iCol As Int32 = 0 To _Tab.Taille - 1
                If _Tab.Cells(iRow, iCol).Color <> -1 Then
                    iPosX = (_Tab.Taille - iCol - 1) * 16 + Me._iMargeGauche
                    iPosY = (_Tab.Taille - iRow - 1) * 16 + Me._iMargeHaute
                    g.DrawImage(_oBitmaps(_Tab.Cells(iRow, iCol).Color), New Rectangle(iPosX, iPosY, 16, 16), 0, 0, 16, 16, GraphicsUnit.Pixel, _oImgAttrib)
                End If
            Next
        Next
        ' Outlines are 16 by 16, starting 2 pixels up and left of the tile.
        If bModeSelect Then
            Dim iX, iY As Int32
            Dim oCell As Cell
            For Each oCell In Me._oCellsChecked
                iX = (_Tab.Taille - oCell.Col - 1) * 16 + Me._iMargeGauche - 2
                iY = (_Tab.Taille - oCell.Row - 1) * 16 + Me._iMargeHaute - 2
                g.DrawRectangle(_oWhitePen, iX, iY, 16, 16)
            Next
        End If
        If _bViewBestScore Then
            Dim oCells As ArrayList = _Tab.getMaxCellScore
            Dim iX, iY As Int32
            Dim oCell As Cell
            Dim oPen As Pen = New Pen(Color.Yellow)
            For Each oCell In oCells
                iX = (_Tab.Taille - oCell.Col - 1) * 16 + Me._iMargeGauche - 2
                iY = (_Tab.Taille - oCell.Row - 1) * 16 + Me._iMargeHaute - 2
                g.DrawRectangle(oPen, iX, iY, 16, 16)
            Next
            oPen.Dispose()
        End If
        ' Overlays come last so they sit above the tiles; DrawScore and DrawBestScore also refresh
        ' the logo and check-box hit rectangles.
        Me.DrawPrevScore(g)
        Me.DrawScore(g)
        Me.DrawBestScore(g)
    End Sub

    Private Sub DrawPrevScore(ByVal g As Graphics)
        ' Skipped when nothing is selected or the group would score 0, as a one-cell group does
        ' (1*0).
        If Not Me.bModeSelect Or Me._iPrevScore = 0 Then Exit Sub
        ' Keeps the bubble inside the right edge: on a 240-wide client, an X of 230 becomes 222.
        If Me._iXClick + 18 > Me.FormParent.ClientSize.Width Then
            Me._iXClick = Me.FormParent.ClientSize.Width - 18
        End If
        Dim oIA As New ImageAttributes
        ' Here white, not black, is made transparent in score.gif.
        oIA.SetColorKey(Color.White, Color.White)
        g.DrawImage(Me._oBitmapScore, New Rectangle(Me._iXClick, Me._iYClick, 16, 16), 0, 0, 16, 16, GraphicsUnit.Pixel, oIA)
        Dim oSize As SizeF = g.MeasureString(Me._iPrevScore.ToString, Me._oFont)
        ' Centres the number on the bubble's middle, 8 pixels in from its corner.
        g.DrawString(Me._iPrevScore.ToString, Me._oFont, Me._oWhiteBrush, Me._iXClick - oSize.Width / 2 + 8, Me._iYClick - oSize.Height / 2 + 8)

    End Sub
    ''' <summary>
    ''' Also records the logo's bounds; tapping the logo during a game returns to the menu.
    ''' </summary>
    Private Sub DrawScore(ByVal g As Graphics)
        g.DrawString("Score : " & Me._iScore.ToString, FormParent.Font, Me._oWhiteBrush, 5, 2)
        g.DrawImage(Me._oBitmapLogo, FormParent.ClientSize.Width - 1 - _oBitmapLogo.Width, 2)
        oRectFLogo.X = FormParent.ClientSize.Width - 1 - _oBitmapLogo.Width
        oRectFLogo.Y = 2
        oRectFLogo.Width = Me._oBitmapLogo.Width
        oRectFLogo.Height = Me._oBitmapLogo.Height
    End Sub
    ''' <summary>
    ''' Two check boxes sized to the font's line height h, at y = h+4 and y = 2h+6; only the boxes,
    ''' not their labels, are stored as hit areas.
    ''' </summary>
    Private Sub DrawBestScore(ByVal g As Graphics)
        Dim iSmallSize As Int32 = g.MeasureString("Score", FormParent.Font).Height

        DrawCheckBox(g, New Rectangle(5, iSmallSize + 2 + 2, iSmallSize, iSmallSize), Color.White, Me._bViewBestScore)
        g.DrawString("View best score", FormParent.Font, Me._oWhiteBrush, 5 + iSmallSize + 2, iSmallSize + 2 + 2)
        Me.oRectFViewBestScore.X = 5
        Me.oRectFViewBestScore.Y = iSmallSize + 2 + 2
        Me.oRectFViewBestScore.Width = iSmallSize
        Me.oRectFViewBestScore.Height = iSmallSize

        DrawCheckBox(g, New Rectangle(5, iSmallSize * 2 + 6, iSmallSize, iSmallSize), Color.White, Me._bPlaySounds)
        g.DrawString("Playsounds", FormParent.Font, Me._oWhiteBrush, 5 + iSmallSize + 2, iSmallSize * 2 + 6)
        Me.oRectFPlaySound.X = 5
        Me.oRectFPlaySound.Y = iSmallSize * 2 + 6
        Me.oRectFPlaySound.Width = iSmallSize
        Me.oRectFPlaySound.Height = iSmallSize
    End Sub

    ''' <summary>
    ''' Items are centred on x = 120, each centre placed at yPos, which then advances by that item's
    ''' height plus 5.
    ''' </summary>
    Private Sub DrawPageAccueil(ByVal g As Graphics)
        Dim oFont As Font = New Font("Verdana", 15, FontStyle.Bold)
        Dim oBrush As SolidBrush = New SolidBrush(Color.Red)
        g.DrawImage(Me._oBitmapInit, 0, 0)
        Dim yPos As Single = 130
        Dim ySpace As Int32 = 5
        yPos += DrawTextCentered("New", g, oFont, oBrush, 120, yPos, oRectFNew).Height + ySpace
        yPos += DrawTextCentered("HighScore", g, oFont, oBrush, 120, yPos, oRectFHS).Height + ySpace
        ' An empty rectangle can never pass IsInRectangle's strict bounds, so the hidden item
        ' cannot be tapped.
        Me.oRectFRTGame = RectangleF.Empty
        If Me.Score <> 0 Then
            yPos += DrawTextCentered("Return to game", g, oFont, oBrush, 120, yPos, oRectFRTGame).Height + ySpace
        End If
        yPos += DrawTextCentered("Quit", g, oFont, oBrush, 120, yPos, oRectFQuit).Height + ySpace
        oFont.Dispose()
        oBrush.Dispose()
    End Sub
    ''' <summary>
    ''' Lists each stored score with day/month and time from y = 55, then the current Score in dark
    ''' blue when it is not 0. No hit rectangle is kept, since any tap on this page returns to the
    ''' menu.
    ''' </summary>
    Private Sub DrawPageHS(ByVal g As Graphics)
        g.DrawImage(Me._oBitmapHOF, 0, 0)
        Dim yPos As Single = 55
        Dim ySpace As Int32 = 5
        Dim oFont As Font = New Font("Verdana", 12, FontStyle.Bold)
        Dim oBrush As SolidBrush = New SolidBrush(Color.Red)
        Dim sBuf As String
        For Each oScore As Score In Me.HighScores.Items
            sBuf = oScore.Score.ToString
            sBuf = sBuf & " : " & oScore.DateOccur.ToString("dd/MM HH:mm")
            yPos += (DrawTextCentered(sBuf, g, oFont, oBrush, 120, yPos, Nothing).Height + ySpace)
        Next
        If Me.Score <> 0 Then
            Dim oBrushBlue As New SolidBrush(Color.DarkBlue)
            yPos += ySpace
            DrawTextCentered("Your score : " & Me.Score.ToString, g, oFont, oBrushBlue, 120, yPos, Nothing)
            oBrushBlue.Dispose()
        End If
        oFont.Dispose()
        oBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Repaints from the last rendered page without redrawing it.
    ''' </summary>
    Protected Sub frmPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.DrawImage(Me._oBitmapOff, 0, 0)
    End Sub

    ''' <summary>
    ''' The current selection as returned by getScoreCells; cleared once its cells are deleted.
    ''' </summary>
    Private _oCellsChecked As New ArrayList

    ''' <summary>
    ''' In Accueil only the four menu rectangles act; in HighScore any tap goes back to the menu. In
    ''' Game the logo and check boxes are tested before the board, so a tap on them never reaches a
    ''' cell.
    ''' </summary>
    Protected Sub frmMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me._GameState = Display.Accueil2Game Then Exit Sub

        Dim oPoint As New Point(e.X, e.Y)

        If Me._GameState = Display.Accueil Then
            If Me.IsInRectangle(oPoint, oRectFNew) Then
                Me._GameState = Display.Accueil2Game
                PaintOffBitmap()
                Exit Sub
            End If
            If Me.IsInRectangle(oPoint, oRectFHS) Then
                Me._GameState = Display.HighScore
                PaintOffBitmap()
                Exit Sub
            End If
            If Me.IsInRectangle(oPoint, oRectFRTGame) Then
                Me._GameState = Display.Game
                PaintOffBitmap()
                Exit Sub
            End If
            If Me.IsInRectangle(oPoint, oRectFQuit) Then
                Me._frmParent.Close()
                Exit Sub
            End If
            Exit Sub
        End If

        If Me._GameState = Display.HighScore Then
            Me._GameState = Display.Accueil
            PaintOffBitmap()
            Exit Sub
        End If


        If Me.IsInRectangle(oPoint, oRectFLogo) Then
            Me._GameState = Display.Accueil
            PaintOffBitmap()
            Exit Sub
        End If

        If Me.IsInRectangle(oPoint, oRectFViewBestScore) Then
            Me._bViewBestScore = Not Me._bViewBestScore
            PaintOffBitmap()
            Exit Sub
        End If

        If Me.IsInRectangle(oPoint, oRectFPlaySound) Then
            Me._bPlaySounds = Not Me._bPlaySounds
            PaintOffBitmap()
            Exit Sub
        End If


        Dim iRow, iCol As Int32
        ' Inverse of the drawing formula: with top margin 108 and Taille 10, a tap at y = 110
        ' gives floor(2/16) = 0, so row 9, the top row. Taps off the board give indices left to
        ' IsValidPoint.
        iRow = Me._Tab.Taille - 1 - Convert.ToInt32(Math.Floor((e.Y - Me._iMargeHaute) / 16))
        iCol = Me._Tab.Taille - 1 - Convert.ToInt32(Math.Floor((e.X - Me._iMargeGauche) / 16))
        ' The bubble sits 6 pixels right of and 10 above the tapped tile; this is computed even
        ' when the tap misses the board.
        Me._iXClick = (Me._Tab.Taille - iCol - 1) * 16 + Me._iMargeGauche - 2 + 8
        Me._iYClick = (Me._Tab.Taille - iRow - 1) * 16 + Me._iMargeHaute - 2 - 8
        If Me._Tab.IsValidPoint(iRow, iCol) Then
            Dim oCCell As Cell
            oCCell = Me._Tab.Cells(iRow, iCol)
            Me.bModeSelect = True
            Dim oCell As Cell
            ' Tapping any cell of the current selection clears it: a group of n scores n*(n-1), so
            ' 4 cells add 12, and the sound plays once per cell.
            For Each oCell In Me._oCellsChecked
                If oCell Is oCCell Then
                    Me._iScore += Me._oCellsChecked.Count * (Me._oCellsChecked.Count - 1)
                    For iNum As Int32 = 0 To Me._oCellsChecked.Count - 1
                        Me.PlaySound("default.wav")
                    Next
                    Me._Tab.DeleteCells(Me._oCellsChecked)
                    Me.bModeSelect = False
                    Me._oCellsChecked.Clear()
                    Exit For
                End If
            Next
            ' Otherwise the tapped cell's group becomes the new selection, and its would-be score
            ' is kept for the bubble.
            If Me.bModeSelect Then
                Me._oCellsChecked = Me._Tab.getScoreCells(iRow, iCol)
                Me._iPrevScore = (Me._oCellsChecked.Count * (Me._oCellsChecked.Count - 1))
            End If
            ' When a clear leaves the board with no more moves, the score is recorded and the
            ' high-score page is shown. The next tap then returns to the menu.
            If Not Me.bModeSelect AndAlso Not _Tab.IsMoreToCome() Then
                Me.PlaySound("notify.wav")
                Me.HighScores.Add("Anonymous", Me.Score)
                Me._GameState = Display.HighScore
                OnTableauTermine(EventArgs.Empty)
            End If
            PaintOffBitmap()
        End If
    End Sub

    ''' <summary>
    ''' Strict comparisons, so a tap exactly on an edge misses.
    ''' </summary>
    Private Function IsInRectangle(ByVal oPoint As Point, ByVal oRectF As RectangleF) As Boolean
        If oPoint.X > oRectF.X AndAlso _
            oPoint.X < (oRectF.X + oRectF.Width) AndAlso _
            oPoint.Y > oRectF.Y AndAlso _
            oPoint.Y < (oRectF.Y + oRectF.Height) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Centres text on (xCenter, yCenter) and writes the drawn bounds into oRectF for later hit
    ''' tests. It returns the measured size so callers can advance their layout.
    ''' </summary>
    Private Function DrawTextCentered(ByVal sText As String, ByVal g As Graphics, _
        ByVal oFont As Font, ByVal oBrush As Brush, _
        ByVal xCenter As Single, ByVal yCenter As Single, _
        ByRef oRectF As RectangleF) As SizeF
        Dim oSize As SizeF = g.MeasureString(sText, oFont)
        Dim xPos As Single = xCenter - oSize.Width / 2
        Dim yPos As Single = yCenter - oSize.Height / 2
        oRectF.X = xPos
        oRectF.Y = yPos
        oRectF.Width = oSize.Width
        oRectF.Height = oSize.Height
        g.DrawString(sText, oFont, oBrush, xPos, yPos)
        Return oSize
    End Function

    ''' <summary>
    ''' Draws an empty square, crossed corner to corner when checked.
    ''' </summary>
    Private Sub DrawCheckBox(ByVal g As Graphics, ByVal oRect As Rectangle, ByVal oColor As Color, ByVal bChecked As Boolean)
        Dim oPen As New Pen(oColor)
        g.DrawRectangle(oPen, oRect)
        If bChecked Then
            g.DrawLine(oPen, oRect.X, oRect.Y, oRect.X + oRect.Width, oRect.Y + oRect.Height)
            g.DrawLine(oPen, oRect.X, oRect.Y + oRect.Height, oRect.X + oRect.Width, oRect.Y)
        End If
        oPen.Dispose()
    End Sub
End Class
