' Models a square board of colored cells. ReInit fills it at random, getScoreCells finds the
' same-colored group that touches a cell, and DeleteCells empties a group and compacts the board.
' Colors run from 0 to nColor-1, and -1 marks an empty cell. Compaction packs each column toward
' row 0 and then shifts columns left over empty ones. When every column is empty, it starts a new
' board.
Imports System.Collections

Public Class Tableau

    Private _oTab(,) As Cell
    Private _oTabInitial(,) As Cell
    Private _inColor As Int32
    Private _iTaille As Int32

    Public ReadOnly Property nColor() As Int32
        Get
            Return _inColor
        End Get
    End Property

    Public ReadOnly Property Taille() As Int32
        Get
            Return _iTaille
        End Get
    End Property

    ''' <summary>
    ''' Returns the live array, so callers read and change the board directly.
    ''' </summary>
    Public ReadOnly Property Cells() As Cell(,)
        Get
            Return _oTab
        End Get
    End Property

    Public Sub New(ByVal inColor As Int32, ByVal iTaille As Int32)

        _inColor = inColor
        _iTaille = iTaille

        ReInit()

    End Sub

    Public Sub ReInit()

        Dim random As New Random()

        ReDim _oTab(Taille - 1, Taille - 1)

        ' Integer division: with Taille 10 and nColor 3, each color gets 33 cells, and the one
        ' remaining cell is colored at random below.
        Dim iAvCase As Int32 = (Taille * Taille) \ nColor
        Dim iTotCase As Int32 = (Taille * Taille)

        Dim list As New ArrayList(iTotCase)

        For r As Int32 = 0 To Taille - 1
            For c As Int32 = 0 To Taille - 1
                Dim oCell As New Cell
                _oTab(r, c) = oCell
                oCell.Row = r
                oCell.Col = c
                list.Add(oCell)
            Next
        Next

        For iColor As Int32 = 0 To nColor - 1
            For j As Int32 = 0 To iAvCase - 1
                Dim r As Int32 = random.Next(0, list.Count)

                CType(list.Item(r), Cell).Color = iColor
                list.RemoveAt(r)

            Next
        Next

        ' The cells left over from the division remainder each get a random color.
        While list.Count <> 0
            Dim r As Int32 = random.Next(0, list.Count)

            CType(list(r), Cell).Color = random.Next(0, nColor)
            list.RemoveAt(r)
        End While

        _oTabInitial = CType(Me.Cells.Clone(), Cell(,))

    End Sub

    Public Function IsMoreToCome() As Boolean

        For r As Int32 = 0 To Taille - 1
            For c As Int32 = 0 To Taille - 1
                ' A group size is nonzero only for two or more cells, so any removable group means
                ' play can continue.
                If Me.getScoreCells(r, c).Count <> 0 Then
                    Return True
                End If
            Next
        Next

        Return False
    End Function

    Public Function getMaxCellScore() As ArrayList
        Dim oRetMax As New ArrayList()
        Dim iScoreMax As Int32 = 0

        For r As Int32 = 0 To Taille - 1
            For c As Int32 = 0 To Taille - 1
                Dim oScore As ArrayList = getScoreCells(r, c)
                Dim iScore As Int32 = oScore.Count
                ' The strict comparison keeps the first group found in row-major order on ties; an
                ' empty list is returned when no group exists.
                If iScore > iScoreMax Then
                    iScoreMax = iScore
                    oRetMax = oScore
                End If
            Next
        Next

        Return oRetMax

    End Function

    Public Function getScoreCells(ByVal iRow As Int32, ByVal iCol As Int32) As ArrayList

        Dim oRet As New ArrayList()

        If Not IsValidPoint(iRow, iCol) Then
            Return oRet
        End If

        ' The flood fill sets Checked on every cell it adds. Resetting the flags below is
        ' required, or later searches would stop at those cells.
        CheckNextCells(iRow, iCol, Me.Cells(iRow, iCol).Color, oRet)

        For Each oCell As Cell In oRet
            oCell.Checked = False
        Next

        ' A lone cell does not count as a group, so it is reported as empty.
        If oRet.Count = 1 Then
            oRet.Clear()
            Return oRet
        End If

        Return oRet

    End Function

    Private Sub CheckNextCells(ByVal iRow As Integer, ByVal iCol As Integer, ByVal iColor As Int32, ByVal oArrayList As ArrayList)

        ' The search stops on a different color and on cells already visited. It also stops on
        ' empty cells, so empty cells never form groups.
        If Me.Cells(iRow, iCol).Color <> iColor Then
            Exit Sub
        End If

        If Me.Cells(iRow, iCol).Color = -1 Then
            Exit Sub
        End If

        If Me.Cells(iRow, iCol).Checked Then
            Exit Sub
        End If

        Me.Cells(iRow, iCol).Checked = True
        oArrayList.Add(Me.Cells(iRow, iCol))

        ' Only up, down, left and right neighbors are explored; diagonal cells never join a group.
        If IsValidPoint(iRow - 1, iCol) Then
            CheckNextCells(iRow - 1, iCol, iColor, oArrayList)
        End If

        If IsValidPoint(iRow + 1, iCol) Then
            CheckNextCells(iRow + 1, iCol, iColor, oArrayList)
        End If

        If IsValidPoint(iRow, iCol - 1) Then
            CheckNextCells(iRow, iCol - 1, iColor, oArrayList)
        End If

        If IsValidPoint(iRow, iCol + 1) Then
            CheckNextCells(iRow, iCol + 1, iColor, oArrayList)
        End If

    End Sub

    ''' <summary>
    ''' Only the colors change to -1; the Cell objects stay in the array, and ReorganizeTableau
    ''' moves colors between them.
    ''' </summary>
    Public Sub DeleteCells(ByVal oArrayList As ArrayList)

        For Each oCell As Cell In oArrayList
            oCell.Color = -1
        Next

        ReorganizeTableau()

    End Sub

    Private Sub ReorganizeTableau()

        Dim oQ As New Queue()

        For c As Int32 = 0 To Taille - 1
            oQ.Clear()
            Dim r As Int32
            For r = 0 To Taille - 1
                If Me.Cells(r, c).Color <> -1 Then
                    oQ.Enqueue(Me.Cells(r, c))
                End If
            Next
            r = 0
            ' Packs each column toward row 0: a column colored [-1, 2, -1, 1] from row 0 becomes
            ' [2, 1, -1, -1], keeping the order of the colors.
            While oQ.Count <> 0
                Dim oCell As Cell = CType(oQ.Dequeue(), Cell)
                Me.Cells(r, c).Color = oCell.Color
                Me.Cells(r, c).Row = r
                r += 1
            End While
            While r < Taille
                Me.Cells(r, c).Color = -1
                Me.Cells(r, c).Row = r
                r += 1
            End While
        Next

        ' After packing, row 0 is empty only when the whole column is empty, so counting empty
        ' row-0 cells counts empty columns.
        Dim iCount As Int32
        For c As Int32 = 0 To Taille - 1
            If Me.Cells(0, c).Color = -1 Then
                iCount += 1
            End If
        Next

        ' A fully cleared board is replaced by a new random one.
        If iCount = Taille Then
            ReInit()
            Exit Sub
        End If

        Dim ii As Int32
        ' Each empty column takes the colors of the next non-empty column to its right. That
        ' column is then empty and is filled in a later iteration.
        For c As Int32 = 0 To Taille - 1
            If Me.Cells(0, c).Color = -1 Then
                For ii = c + 1 To Taille - 1
                    If Me.Cells(0, ii).Color <> -1 Then
                        MoveColonne(ii, c)
                        Exit For
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies colors row by row and empties the source column; the Row and Col fields are left
    ''' unchanged.
    ''' </summary>
    Private Sub MoveColonne(ByVal iSrc As Int32, ByVal iDest As Int32)

        For r As Int32 = 0 To Taille - 1
            If IsValidPoint(0, iSrc) Then
                Me.Cells(r, iDest).Color = Me.Cells(r, iSrc).Color
                Me.Cells(r, iSrc).Color = -1
            End If
        Next

    End Sub

    Public Function IsValidPoint(ByVal iRow As Int32, ByVal iCol As Int32) As Boolean

        If iRow > Taille - 1 OrElse iRow < 0 Then
            Return False
        End If

        If iCol > Taille - 1 OrElse iCol < 0 Then
            Return False
        End If

        Return True

    End Function


End Class
