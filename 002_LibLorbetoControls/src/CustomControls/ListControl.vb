' Implements an owner-drawn list that holds rows in a keyed, zero-based collection, sizes columns
' from measured text or fixed widths, and renders a header strip into one bitmap and the visible
' rows into another. Both bitmaps are then composited onto the display picture box's background
' image, shifted left by the horizontal scrollbar. A full redraw runs DrawGrid (measure, header,
' body, paint), while RedrawBody skips measuring and the header; body drawing re-sorts first
' whenever a sort has been set up. Mouse and key handlers on the picture box change selection,
' focus, sort order, splitter widths and drag state, then redraw. TopRowIndex, VisibleRows,
' BitmapY and CanvasXLoc are written while drawing and read by hit-testing, so pointer-to-row and
' pointer-to-column mapping follows the last paint.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Reflection
Imports LibLorbeto
Imports LibLorbeto.cColours
Imports LibLorbeto.Globals

Namespace CustomControls

    Partial Public Class ListControl
        Implements IEnumerable(Of clsRow)
        Private Const UseNewCode As Boolean = True

        ''' <summary>
        ''' Built in the Load handler with a single Autosize item and shown by a right-click inside
        ''' the header strip.
        ''' </summary>
        Private ctxHeader As ContextMenuStrip
        ''' <summary>
        ''' Raised with the row index after a click selects or toggles a row, either immediately on
        ''' mouse-down or deferred to mouse-up.
        ''' </summary>
        Public Event SelectedIndexChanged(ByVal NewIndex As Integer)
        ''' <summary>
        ''' These drag events shadow the base ones; the picture box's drag events are re-raised
        ''' under the control's own name with the picture box as sender.
        ''' </summary>
        Public Shadows Event DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Public Shadows Event DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        Public Shadows Event DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        Public Shadows Event DragLeave(ByVal sender As Object, ByVal e As DragEventArgs)
        ''' <summary>
        ''' The sender passed with this event is the clsRow under the pointer, not the control.
        ''' </summary>
        Public Event MouseDoubleclick(ByVal sender As Object, ByVal e As MouseEventArgs)
        ''' <summary>
        ''' Raised just before DoDragDrop starts, once the pointer has moved far enough with the
        ''' left button held.
        ''' </summary>
        Public Event ItemDrag(ByVal sender As Object, ByVal e As EventArgs)
        'Used when updates are not required

        Private _SuppressUpdates As Boolean

        ''' <summary>
        ''' Drag events are handled on PicDisplay, so the picture box has to accept drops as well as
        ''' the control itself.
        ''' </summary>
        Public Overrides Property AllowDrop As Boolean
            Get
                Return MyBase.AllowDrop
            End Get
            Set(value As Boolean)
                PicDisplay.AllowDrop = value
                MyBase.AllowDrop = value
            End Set
        End Property

        ''' <summary>
        ''' Callers can set this around bulk adds to skip the scrollbar update that each AddRow and
        ''' delete would otherwise make.
        ''' </summary>
        Public Property SuppressUpdates As Boolean
            Get
                Return _SuppressUpdates
            End Get
            Set(value As Boolean)
                _SuppressUpdates = value
            End Set
        End Property

        ''' <summary>
        ''' Colours for selected rows and the dotted focus frame; DrawRow reads them directly, so
        ''' setting them takes effect only at the next body redraw.
        ''' </summary>
        Private mvarHLColor As Color = SystemColors.Highlight
        Private mvarHLFG As Color = SystemColors.HighlightText
        Private mvarFocusColor As Color = SystemColors.GrayText


        Public Event FrameFit(ByVal Height As Integer, ByVal Width As Integer)

        ''' <summary>
        ''' When rows cannot be selected, any left press raises StartMove; with selectable rows,
        ''' only a header press that misses both splitters and sortable columns does.
        ''' </summary>
        Public AllowMoving As Boolean = True
        ''' <summary>
        ''' Press position recorded on a left press in the body when AllowDrop is on; a drag starts
        ''' once the pointer moves more than 3 px away from it.
        ''' </summary>
        Private DragFromPoint As Point = Point.Empty
        ''' <summary>
        ''' Armed by that press and cleared when the drag starts or when a move arrives without the
        ''' left button held.
        ''' </summary>
        Private StartingDrag As Boolean = False
        ''' <summary>
        ''' Set when a plain left press lands while something is already selected; the single-row
        ''' selection is then made on mouse-up, so pressing on a selection to drag it does not clear
        ''' it.
        ''' </summary>
        Private DeselectIfNotDragging As Boolean = False
        Public Event StartMove()

        Private mvarFontSize As Single = 10
        ''' <summary>
        ''' Y position at which the body bitmap was last composited (header height + 1, or 0 without
        ''' a header); RowIndexAt uses it to convert pointer Y into a row.
        ''' </summary>
        Private BitmapY As Integer = 0
        ''' <summary>
        ''' Index into GridRows of the row with the dotted focus frame, or -1 for none; FocusRow
        ''' stores any value, so readers check the range.
        ''' </summary>
        Private mvarFocusedRow As Integer = -1
        Private DragDropIndex As Integer = -1
        Private DragDropPrevX As Integer = 0
        Private DragDropPrevY As Integer = 0
        ''' <summary>
        ''' Horizontal offset (zero or negative) at which PaintGrid last drew the body and header;
        ''' ColIndexAt and the splitter tests start from it so column edges follow horizontal
        ''' scrolling.
        ''' </summary>
        Private CanvasXLoc As Integer = 0


        ''' <summary>
        ''' In DrawRow this only chooses the width of the focus frame: the control's Width when
        ''' True, the body bitmap's width when False.
        ''' </summary>
        Public FullRowSelect As Boolean = True 'Might set to false if user can click on cells inside a row

        ''' <summary>
        ''' These colour setters only store the value; nothing is redrawn until the next body draw.
        ''' </summary>
        Public Property HighlightBG As Color
            Get
                Return mvarHLColor
            End Get
            Set(ByVal value As Color)
                mvarHLColor = value
            End Set
        End Property

        Public Property HighlightFG As Color
            Get
                Return mvarHLFG
            End Get
            Set(ByVal value As Color)
                mvarHLFG = value
            End Set
        End Property

        Public Property FocusFrameColor As Color
            Get
                Return mvarFocusColor
            End Get
            Set(ByVal value As Color)
                mvarFocusColor = value
            End Set
        End Property

        Public Function FocusedItem() As clsRow

            'old name should deprecate

            Return FocusedRow

        End Function

        ''' <summary>
        ''' Returns Nothing both for -1 and for a stored index that is now past the end, as can
        ''' happen after rows are removed, because the deletes leave mvarFocusedRow unchanged.
        ''' </summary>
        Public ReadOnly Property FocusedRow() As clsRow
            Get
                If mvarFocusedRow > -1 And mvarFocusedRow < GridRows.Count Then

                    Return GridRows(mvarFocusedRow)

                Else

                    Return Nothing

                End If
            End Get
        End Property

        ''' <summary>
        ''' Row pitch is the font height, but DrawRow fills each row 2 px taller, so every row's
        ''' fill runs into the top of the next row and is painted over by it.
        ''' </summary>
        Private Function RowHeight() As Integer

            Return MyFont.Height

        End Function

        ''' <summary>
        ''' Builds a new collection on every call by scanning all rows, returning selected rows in
        ''' display order; callers that test Count repeatedly pay the full scan each time.
        ''' </summary>
        Public Function SelectedRows() As clsCollectionZB(Of clsRow)

            SelectedRows = New clsCollectionZB(Of clsRow)

            For Each R As clsRow In GridRows
                If R.Selected Then SelectedRows.Add(R)
            Next

        End Function

        Public Function SelectedItems() As clsCollectionZB(Of clsRow)

            Return SelectedRows()

        End Function

        ''' <summary>
        ''' Index of the column whose right edge is being dragged, or -1; InSplittermove stays True
        ''' from a press on a splitter until the left button is released.
        ''' </summary>
        Private CurrentSplitter As Integer = -1
        Private InSplittermove As Boolean = False
        Public Property AutoFitCols As Boolean = True
        ''' <summary>
        ''' When True, column widths only grow to fit the widest measured text; when False they come
        ''' from cells' FixedWidth. Ending a splitter drag sets it False and the Autosize menu item
        ''' sets it back to True.
        ''' </summary>
        Public AutoColumnWidths As Boolean = True
        ''' <summary>
        ''' Anchor for Shift-click range selection, set on each left mouse-up without Shift to the
        ''' row under the pointer; it may be negative or past the end, and only values above -1 act
        ''' as an anchor.
        ''' </summary>
        Private TempFirstSelected As Integer = -1
        Public AllowMultiSelect As Boolean = False
        Public AllowSelectableRows As Boolean = True


        ''' <summary>
        ''' First row drawn at the top of the body, and how many whole rows fit below the header;
        ''' VisibleRows is recomputed by ResizeBody.
        ''' </summary>
        Private TopRowIndex As Integer = 0
        Private VisibleRows As Integer = 0

        ''' <summary>
        ''' HB holds the header image and B the body image; both start at 50 x 50 and are replaced
        ''' whenever their required size changes. B also serves as the measuring surface in
        ''' MeasureColumns.
        ''' </summary>
        Private HB As New Bitmap(50, 50)
        Private B As New Bitmap(50, 50)
        'Cosmetics

        Private WidthPadding As Integer = 12

        'Design Parameters
        Private UseHeaderRow As Boolean = False

        Private mvarHeaderRow As New clsRow
        ''' <summary>
        ''' When True, the background getters answer magenta and text is drawn with single-bit
        ''' rendering, so glyph edges are not blended with the magenta fill.
        ''' </summary>
        Private Transparent As Boolean

        ''' <summary>
        ''' Row order here is display order; each row's Index is kept equal to its position by
        ''' AddRow for appends and by RenumberRows after inserts, deletes and sorts.
        ''' </summary>
        Private GridRows As New clsCollectionZB(Of clsRow)
        ''' <summary>
        ''' One entry per column; only Width is used for layout, and it excludes WidthPadding.
        ''' </summary>
        Private ColWidths As New List(Of SizeF)
        ''' <summary>
        ''' Used both to measure and to draw; its Height sets the row pitch and the header height.
        ''' </summary>
        Private MyFont As New Font("Segoe UI", 10, FontStyle.Bold)
        Private HeaderFGBrush As New SolidBrush(modGridGlobals.clr_DefaultHeaderFG)
        Private mvarHeaderBGBrush As New SolidBrush(modGridGlobals.clr_DefaultHeaderBG)
        Private GridFGBrush As New SolidBrush(modGridGlobals.clr_GridFG)
        Private mvarGridBGBrush As New SolidBrush(modGridGlobals.clr_GridBG)

#Region "Getters & Setters"

        Private Property HeaderFG As Color
            Get
                Return mvarHeaderFG
            End Get
            Set(value As Color)
                mvarHeaderFG = value
            End Set
        End Property

        Private Property BodyFG As Color
            Get
                Return mvarBodyFG
            End Get
            Set(value As Color)
                mvarBodyFG = value
            End Set
        End Property

        ''' <summary>
        ''' While transparent, each read returns a new magenta brush rather than the stored one.
        ''' </summary>
        Private Property HeaderBGBrush As SolidBrush
            Get
                If Transparent Then
                    Return New SolidBrush(Color.Magenta)
                Else
                    Return mvarHeaderBGBrush
                End If
            End Get
            Set(value As SolidBrush)
                mvarHeaderBGBrush = value
            End Set
        End Property

        Private Property GridBGBrush As SolidBrush
            Get
                If Transparent Then
                    Return New SolidBrush(Color.Magenta)
                Else
                    Return mvarGridBGBrush
                End If
            End Get
            Set(value As SolidBrush)
                mvarGridBGBrush = value
            End Set
        End Property

        Private Property HeaderBG As Color
            Get
                If Transparent Then
                    Return Color.Magenta
                Else
                    Return mvarHeaderBG
                End If
            End Get
            Set(value As Color)
                mvarHeaderBG = value
            End Set
        End Property

        Private Property BodyBG As Color
            Get
                If Transparent Then
                    Return Color.Magenta
                Else
                    Return mvarBodyBG
                End If
            End Get
            Set(value As Color)
                mvarBodyBG = value
            End Set
        End Property

        Private mvarBodyFG As Color = modGridGlobals.clr_GridFG
        Private mvarBodyBG As Color = modGridGlobals.clr_GridBG

        ''' <summary>
        ''' Stores the colour without calling the base property, then rebuilds the derived header
        ''' colour, brushes and scrollbar bar colours. The header and bars use
        ''' modColours.DimOrBrighten of this colour with 40.
        ''' </summary>
        Public Overrides Property BackColor() As Color
            Get
                Return mvarBodyBG
            End Get
            Set(value As Color)
                mvarBodyBG = value
                CreateBGBrushes()
                UpdateScrollbarBG()
            End Set
        End Property

        ''' <summary>
        ''' The header text colour is derived from this one through the same DimOrBrighten call with
        ''' 40.
        ''' </summary>
        Public Overrides Property ForeColor() As Color
            Get
                Return mvarBodyFG
            End Get
            Set(ByVal value As Color)

                mvarBodyFG = value
                CreateFGBrushes()

            End Set
        End Property


        Private mvarHeaderBG As Color = modGridGlobals.clr_DefaultHeaderBG
        Private mvarHeaderFG As Color = modGridGlobals.clr_DefaultHeaderBG

        Private BorderLess As Boolean = False

        Public ReadOnly Property Header() As clsRow
            Get
                Return mvarHeaderRow
            End Get
        End Property

        ''' <summary>
        ''' Counts header cells, so it is 0 until a header is set, whatever the rows contain.
        ''' </summary>
        Public ReadOnly Property ColCount() As Integer
            Get
                Return Header.Cells.Count
            End Get
        End Property

        Private CurrentSort As SortOrder = SortOrder.None
        Private CurrentSortCol As Integer = 0
        Private KeepSorted As Boolean = False
        Public AllowUserSorting As Boolean = False

        ''' <summary>
        ''' Default property, so list(i) reads or writes column i's width. SizeF is a structure, so
        ''' the setter copies the entry, changes it and stores it back. A value set here lasts only
        ''' until the next DrawGrid: with auto widths a narrower value is grown back to the text
        ''' width, and with fixed widths it is replaced by the cell's FixedWidth.
        ''' </summary>
        Default Public Property ColWidth(ByVal Index As Integer) As Integer

            Get
                Return ColWidths(Index).Width
            End Get
            Set(ByVal value As Integer)

                Dim Temp As SizeF = ColWidths(Index)
                Temp.Width = value
                ColWidths(Index) = Temp

            End Set
        End Property

        Public Function Count() As Integer

            Return GridRows.Count

        End Function

        ''' <summary>
        ''' Only stores the padding; the layout changes at the next full redraw.
        ''' </summary>
        Public Sub ChangeWidthPadding(NewPadding As Integer)

            WidthPadding = NewPadding

        End Sub

#End Region

        ''' <summary>
        ''' BackColor is assigned while Transparent is still False, so the stored body colour,
        ''' header colour and scrollbar bars are all derived from magenta itself before the flag
        ''' makes the getters answer magenta.
        ''' </summary>
        Public Sub MakeTransparent()


            BackColor = Color.Magenta
            Transparent = True


        End Sub

        Public Sub MakeOpaque(BGColor As Color)


            ' The flag is cleared first, so the brushes and scrollbars are rebuilt from BGColor.
            Transparent = False
            BackColor = BGColor


        End Sub

        ''' <summary>
        ''' Any failure from the collection lookup, such as a missing key, yields Nothing.
        ''' </summary>
        Public Function Items(ByVal Key As String) As clsRow

            Try

                Return GridRows(Key)

            Catch ex As Exception

                Return Nothing

            End Try

        End Function

        ''' <summary>
        ''' An out-of-range index yields a new, unattached clsRow instead of Nothing, so callers
        ''' cannot test the result for Nothing.
        ''' </summary>
        Public Function Items(ByVal Index As Integer) As clsRow

            Try

                Return GridRows(Index)


            Catch ex As Exception

                Return New clsRow

            End Try

        End Function

        ''' <summary>
        ''' Returns the live collection; rows added or removed through it skip the scrollbar update
        ''' and renumbering done by AddRow and DeleteRow.
        ''' </summary>
        Public Function Items() As clsCollectionZB(Of clsRow)


            Return GridRows

        End Function

        ''' <summary>
        ''' Besides hiding the vertical scrollbar, BorderLess makes ResizeBody raise FrameFit with
        ''' the size the content needs.
        ''' </summary>
        Public Sub HideBorder()

            BorderLess = True
            CustomScrollbar1.Visible = False

        End Sub

        Public Sub ShowBorder()

            BorderLess = False
            CustomScrollbar1.Visible = True

        End Sub

        ''' <summary>
        ''' Stores a copy of the font; rows and header change at the next DrawGrid. With auto widths
        ''' the columns never shrink, so a smaller font keeps the old widths until Autosize clears
        ''' them.
        ''' </summary>
        Public Sub SetFont(ByVal NewFont As Font)

            MyFont = New Font(NewFont, NewFont.Style)

        End Sub

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Rebuilds the header from the strings and resets every column width to 50; MeasureColumns
        ''' later grows these to the text (auto) or replaces them with each cell's FixedWidth.
        ''' </summary>
        Public Sub SetHeader(ByVal HeaderRow() As String)

            UseHeaderRow = True

            'HeaderRow should be implicitly sized to match the body

            'However for now we will start with fixed columns

            Dim C As clsCell

            Header.Cells.Clear()
            ColWidths.Clear()

            For Each Head As String In HeaderRow


                C = New clsCell
                C.Text = Head
                Header.Cells.Add(C)
                ColWidths.Add(New SizeF(50, 10))


            Next

        End Sub

        ''' <summary>
        ''' Adopts the caller's row object as the header and leaves ColWidths alone; MeasureColumns
        ''' appends widths for any columns beyond those already known.
        ''' </summary>
        Public Sub SetHeader(ByVal HeaderRow As clsRow)

            UseHeaderRow = True

            mvarHeaderRow = HeaderRow

        End Sub

        Public Sub RecalcHeader()

            MeasureColumns()

        End Sub

        ''' <summary>
        ''' Brings ColWidths up to date by measuring the header and then every row. Example with
        ''' auto widths: a header "Name" measuring 40 and a body cell measuring 75 leave column 0 at
        ''' 75. With a header and fixed widths, the header cells' FixedWidth decides and body cells
        ''' only add widths for extra columns; without a header, body cells' FixedWidth decides.
        ''' </summary>
        Private Sub MeasureColumns()

            Dim G As Graphics = Graphics.FromImage(B)

            Dim C As Integer = 0

            Dim ColSize As SizeF

            If UseHeaderRow Then


                For Each Cell As clsCell In Header.Cells

                    ColSize = G.MeasureString(Cell.Text, MyFont)
                    ' A column not seen before is appended, taking the measured width with auto
                    ' widths or the cell's FixedWidth otherwise.
                    If C >= ColWidths.Count Then


                        If AutoColumnWidths = False Then

                            ColSize.Width = Cell.FixedWidth

                        End If

                        ColWidths.Add(ColSize)

                    Else

                        If AutoColumnWidths Then


                            ' Records the header text width as the cell's FixedWidth, which
                            ' becomes the column width if auto widths are later turned off without
                            ' a splitter drag.
                            Cell.FixedWidth = ColSize.Width

                            ' Widths only grow here, so shrinking text keeps a wide column until
                            ' Autosize clears ColWidths.
                            If ColSize.Width > ColWidths(C).Width Then ColWidths(C) = ColSize

                        Else


                            ColSize.Width = Cell.FixedWidth

                            ColWidths(C) = ColSize

                        End If

                    End If

                    C += 1

                Next

            End If

            ' C also advances past Nothing cells, so later cells stay aligned with their columns.
            For Each R As clsRow In GridRows

                C = 0
                For Each Cell As clsCell In R.Cells

                    If Cell IsNot Nothing Then

                        ColSize = G.MeasureString(Cell.Text, MyFont)


                        If C >= ColWidths.Count Then

                            If AutoColumnWidths = False Then

                                ColSize.Width = Cell.FixedWidth

                            End If

                            ColWidths.Add(ColSize)

                        Else

                            If AutoColumnWidths Then

                                ' With a header and fixed widths, none of the branches fire, so
                                ' body cells leave existing widths alone.
                                If ColSize.Width > ColWidths(C).Width Then ColWidths(C) = ColSize

                            ElseIf Not UseHeaderRow Then
                                'No header to copy the width from, so copy it from the body

                                ColSize.Width = Cell.FixedWidth
                                ColWidths(C) = ColSize

                            End If

                        End If

                    End If
                    C += 1

                Next

            Next


            G.Dispose()

        End Sub

        ''' <summary>
        ''' Inserts after another row, then renumbers because every later row's position shifts by
        ''' one. Any failure from the collection, such as a repeated key, makes it return False.
        ''' </summary>
        Public Function AddRowAfter(ByVal Row As clsRow, AfterRow As clsRow) As Boolean

            Try

                If Row.Key.Length > 0 Then

                    GridRows.Add(Row, Row.Key, , AfterRow)

                Else

                    GridRows.Add(Row, , , AfterRow)

                End If

                UpdateScrollbarMax()
                RenumberRows()

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        Public Function Add(Text As String) As clsRow

            Return Add(Text, "")

        End Function

        ''' <summary>
        ''' Wraps the text in a one-cell row; the key is set only when non-empty. Returns Nothing if
        ''' AddRow fails.
        ''' </summary>
        Public Function Add(Text As String, Key As String) As clsRow

            Dim RowAdded As New clsRow
            RowAdded.AddCell(Text)
            If Key.Length > 0 Then
                RowAdded.Key = Key

            End If

            If Me.AddRow(RowAdded) Then

                Return RowAdded

            Else

                Return Nothing

            End If

        End Function

        Public Function AddRow(ByVal Row As clsRow) As Boolean

            'No added alignment

            Return AddRow(Row, modGridGlobals.CellAlignment.None)

        End Function

        ''' <summary>
        ''' Appends a row and sets its default alignment. A row still carrying the default grid
        ''' background is given the current BodyBG, so rows follow a BackColor set before they were
        ''' added. Index is set to the last position, which holds because this overload only
        ''' appends; nothing is drawn until the next redraw.
        ''' </summary>
        Public Function AddRow(ByVal Row As clsRow, ByVal Alignment As modGridGlobals.CellAlignment) As Boolean

            Try

                Row.DefaultAlignment = Alignment

                If Row.BG = modGridGlobals.clr_GridBG Then Row.BG = BodyBG

                If Row.Key.Length > 0 Then

                    GridRows.Add(Row, Row.Key)

                Else

                    GridRows.Add(Row)

                End If

                Row.Index = GridRows.Count - 1
                UpdateScrollbarMax()

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Removes the first row for which Equals is True and returns True even when no row
        ''' matched; False only means an exception was raised.
        ''' </summary>
        Public Function DeleteRow(ByVal R As clsRow) As Boolean

            Try

                DeleteRow = True

                For i As Integer = 0 To RowCount - 1

                    If GridRows(i).Equals(R) Then

                        DeleteRow(i)
                        Exit For

                    End If

                Next

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' An out-of-range index removes nothing, but the scrollbar and numbering are still
        ''' refreshed. The focused index is left as it was.
        ''' </summary>
        Public Sub DeleteRow(ByVal RowNum As Integer)

            If RowNum >= 0 And RowNum < GridRows.Count Then

                GridRows.Remove(RowNum)

            End If

            UpdateScrollbarMax()
            RenumberRows()

        End Sub

        Public Sub DeleteRowByKey(ByVal Key As String)

            If GridRows.Contains(Key) Then

                GridRows.Remove(Key)
                UpdateScrollbarMax()
                RenumberRows()

            End If

        End Sub

        ''' <summary>
        ''' Makes every row's Index equal its position; run after any change that shifts rows.
        ''' </summary>
        Private Sub RenumberRows()

            For i As Integer = 0 To GridRows.Count - 1

                GridRows(i).Index = i

            Next

        End Sub

        ''' <summary>
        ''' Sets the vertical maximum to Count - (VisibleRows - LargeChange) + 1. Example: 30 rows,
        ''' 10 visible and a LargeChange of 10 give 30 - 0 + 1 = 31; a negative result is clamped to
        ''' 0. Errors from the scrollbar are ignored.
        ''' </summary>
        Private Sub UpdateScrollbarMax()

            If SuppressUpdates = False Then

                Try


                    Dim M As Integer = (GridRows.Count - (VisibleRows - CustomScrollbar1.LargeChange)) + 1

                    If M <= 0 Then M = 0

                    CustomScrollbar1.Maximum = M
                    CustomScrollbar1.Invalidate()

                Catch ex As Exception


                End Try

            End If

        End Sub

        ''' <summary>
        ''' Leaves TopRowIndex and the scrollbar value alone; the next DrawBody resets TopRowIndex
        ''' to 0 once the rows fit.
        ''' </summary>
        Public Sub ClearRows()

            GridRows.Clear()
            mvarFocusedRow = -1
            CanvasXLoc = 0

            UpdateScrollbarMax()

        End Sub

        ''' <summary>
        ''' Sizes the header bitmap to the header height and the required width, but never narrower
        ''' than the client area, so the header fill reaches the right edge. If the bitmap cannot be
        ''' created, such as for a zero height, HB is left unchanged.
        ''' </summary>
        Private Sub ResizeHeader()

            Try

                Dim MyHeight As Integer = GetRequiredHeaderHeight()
                Dim MyWidth As Integer = GetRequiredWidth()

                If MyWidth < ClientRectangle.Width Then
                    MyWidth = ClientRectangle.Width
                End If

                HB = New Bitmap(MyWidth, MyHeight)

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Recomputes VisibleRows and rebuilds the body bitmap at the required width by the display
        ''' height less the header, falling back to 50 x 50 if creation fails. The horizontal
        ''' scrollbar is shown only when the columns are wider than the background image.
        ''' </summary>
        Private Sub ResizeBody()

            Try


                Dim MyHeight As Integer = GetRequiredBodyHeight()
                Dim MyWidth As Integer = GetRequiredWidth()

                VisibleRows = CalcVisibleRows()

                Try

                    B = New Bitmap(MyWidth, MyHeight)


                Catch ex As Exception

                    B = New Bitmap(50, 50)


                End Try

                If PicDisplay.BackgroundImage.Width < GetRequiredWidth() Then

                    CustomScrollbarH1.Visible = True

                Else

                    CustomScrollbarH1.Visible = False

                End If

                ' In borderless mode the owner is told the height and width the content needs,
                ' never less than one row of body.
                If BorderLess Then

                    If B.Height < RowHeight() Then

                        RaiseEvent FrameFit(HeaderHeight() + RowHeight, B.Width)

                    Else

                        RaiseEvent FrameFit(HeaderHeight() + B.Height, B.Width)

                    End If

                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Integer division drops a partial last row. Example: a 200 px display, a 19 px header and
        ''' a 17 px font give 181 \ 17 = 10 rows; a zero row height falls to the Catch and gives 1.
        ''' </summary>
        Private Function CalcVisibleRows() As Integer

            Dim MyHeight As Integer = PicDisplay.Height

            If UseHeaderRow = True Then

                'Minus the header

                MyHeight = MyHeight - HeaderHeight()

            End If

            Try

                Return MyHeight \ RowHeight()

            Catch ex As Exception

                Return 1

            End Try

        End Function

        ''' <summary>
        ''' Order matters: the bitmap is resized, the top row is taken from the scrollbar, the
        ''' scrollbar maximum is refreshed, and only then are rows sorted and drawn. Sorting runs on
        ''' every body redraw while a sort is set up, and it can move the focused row.
        ''' </summary>
        Private Sub DrawBody()

            If BodyResizeRequired Then

                ResizeBody()

            End If

            CalcTopRowIndex(CustomScrollbar1.Value)

            UpdateScrollbarMax()

            Try

                Sort()

                Dim GraphicsObj As Graphics = Graphics.FromImage(B)

                GraphicsObj.Clear(BodyBG)

                If Count() = 0 Then

                    GraphicsObj.Dispose()
                    Exit Sub

                End If

                ' When every row fits, drawing starts from row 0; otherwise TopRowIndex is pulled
                ' back so the window stays near the end of the list.
                Dim MaxRowsToDraw As Integer = VisibleRows 'Bitmap cannot be taller than control allows

                If MaxRowsToDraw >= GridRows.Count Then

                    MaxRowsToDraw = GridRows.Count
                    TopRowIndex = 0

                ElseIf TopRowIndex + MaxRowsToDraw >= GridRows.Count Then

                    TopRowIndex = GridRows.Count - MaxRowsToDraw + 1

                End If

                'Draw by Page size

                For i As Integer = 0 To MaxRowsToDraw - 1

                    ' Each row is drawn inside its own Try, so a failure in one row leaves that
                    ' slot blank and the rest are still drawn.
                    Try

                        DrawRow(GraphicsObj, i, GridRows(i + TopRowIndex))

                    Catch ex As Exception


                    End Try

                Next

                GraphicsObj.Dispose()

            Catch ex As Exception


                modGlobals.cLog.AddAction(ex, MethodBase.GetCurrentMethod)

            End Try

        End Sub


        ''' <summary>
        ''' Sums the column widths, without WidthPadding, and never returns less than the background
        ''' image width.
        ''' </summary>
        Private Function GetRequiredWidth() As Integer

            Dim MyWidth As Integer

            If ColWidths.Count > 0 Then

                For i As Integer = 0 To ColWidths.Count - 1

                    MyWidth += ColWidths(i).Width

                Next

                If MyWidth < PicDisplay.BackgroundImage.Width Then

                    MyWidth = PicDisplay.BackgroundImage.Width

                End If

                Return MyWidth

            Else

                Return PicDisplay.BackgroundImage.Width

            End If

        End Function

        Private Function GetRequiredBodyHeight() As Integer


            Dim MyHeight As Integer

            MyHeight = PicDisplay.Height

            If UseHeaderRow = True Then

                'Minus the header

                MyHeight = MyHeight - HeaderHeight()

            End If

            Return MyHeight

        End Function

        ''' <summary>
        ''' Toggles the row's selection; with WithDeselect everything is cleared first, so the
        ''' clicked row ends up as the only selected row. Focus moves to it and the event fires
        ''' before the redraw.
        ''' </summary>
        Private Sub RowWasClicked(ByVal RowIndex As Integer, ByVal WithDeselect As Boolean)

            If RowIndex >= 0 And RowIndex < GridRows.Count Then


                Try

                    If WithDeselect Then


                        DeselectAll()

                    End If

                    GridRows(RowIndex).Selected = Not (GridRows(RowIndex).Selected)

                    mvarFocusedRow = RowIndex

                    RaiseEvent SelectedIndexChanged(RowIndex)

                    RedrawBody()

                Catch ex As Exception

                End Try

            End If

        End Sub

        Public Function GetItemAt(ByVal Y As Integer) As clsRow
            Return GetItemAt(0, Y)
        End Function

        ''' <summary>
        ''' X is not used; the row depends only on Y, and any position outside the rows gives
        ''' Nothing.
        ''' </summary>
        Public Function GetItemAt(ByVal X As Integer, ByVal Y As Integer) As clsRow

            Dim Index As Integer = RowIndexAt(Y)

            Index = RestrictToValid(Index)

            If Index >= 0 Then

                Return GridRows(Index)


            Else

                Return Nothing

            End If


        End Function

        ''' <summary>
        ''' VB's / yields a Double, and converting it to Integer rounds to nearest, so subtracting
        ''' half a row makes it act like floor. Example: font 17, header 19, BitmapY 20, Y = 50: (50
        ''' - 19 - 8.5 - 2) / 17 = 1.2 becomes 1, Offset (20 - 19) / 17 becomes 0, giving row 1 +
        ''' TopRowIndex. The result can be negative or past the end, so callers check it.
        ''' </summary>
        Public Function RowIndexAt(ByVal Y As Integer) As Integer

            Dim LGridRowAt As Integer = ((Y - HeaderHeight() - (MyFont.Height / 2) - 2) / MyFont.Height)

            Dim Offset As Integer = (BitmapY - HeaderHeight()) / MyFont.Height

            Return LGridRowAt - Offset + TopRowIndex


        End Function

        ''' <summary>
        ''' Composites onto the picture box background: it clears to the body colour, draws the body
        ''' bitmap below the header, then draws the header bitmap at the top with the same
        ''' horizontal offset. With horizontal scrollbar values 1 to 100, the offset is -(overflow /
        ''' 100) x value; an 800 px body in a 500 px display at value 50 is shifted -150.
        ''' </summary>
        Private Sub PaintGrid()

            Try

                If PicDisplay.BackgroundImage Is Nothing Then CreateBackground()

                Dim G As Graphics = Graphics.FromImage(PicDisplay.BackgroundImage)

                G.Clear(BodyBG)

                Dim StartY As Integer = 0

                'Default client row 1

                If UseHeaderRow Then StartY = HeaderHeight() + 1

                Dim StartXScrollBar As Integer = 0

                If B.Width > PicDisplay.Width Then

                    Dim ScrollCols As Integer = B.Width - PicDisplay.Width

                    'Get Value of scrollbar

                    StartXScrollBar = -(ScrollCols / 100) * CustomScrollbarH1.Value

                Else

                    'Ensure align to left
                    StartXScrollBar = 0
                    ' Without the flag, setting the value would raise ValueChanged, whose handler
                    ' calls PaintGrid again from inside this paint.
                    SuppressUpdates = True
                    CustomScrollbarH1.Value = 1
                    SuppressUpdates = False


                End If

                ' Stored for ColIndexAt, MouseOnSplitter and GetSplitterLoc, so column hit tests
                ' use the offset actually painted.
                CanvasXLoc = StartXScrollBar

                G.DrawImage(B, CanvasXLoc, StartY)

                BitmapY = StartY

                'Draw Header

                If UseHeaderRow = True Then

                    G.DrawImage(HB, StartXScrollBar, 0)

                End If

                G.Dispose()
                PicDisplay.Refresh()


                CustomScrollbar1.Refresh()
                CustomScrollbarH1.Refresh()
            Catch ex As Exception


            End Try

        End Sub

        ''' <summary>
        ''' Paints one row into the body bitmap at ListIndex x font height. Colours resolve in
        ''' order: empty row colours fall back to the control's, and selection overrides both with
        ''' the highlight colours. Each cell inherits alignment from its header column, or from the
        ''' row when there is no header, and that choice is written back into the cell. A cell
        ''' background fills its column unless transparent, and the focus frame is a dotted
        ''' rectangle.
        ''' </summary>
        Private Sub DrawRow(ByVal G As Graphics, ByVal ListIndex As Integer, ByVal Row As clsRow)

            Try

                Dim MyText As String = ""

                If Transparent Then

                    G.TextRenderingHint = TextRenderingHint.SingleBitPerPixelGridFit

                Else

                    G.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

                End If

                G.SmoothingMode = SmoothingMode.AntiAlias

                Dim MoveX As Single = 0
                Dim StartY As Single = MyFont.Height * ListIndex

                Dim ShiftX As Integer = 0

                Dim ColIndex As Integer = 0

                'Sort out custom colour rules
                Dim DrawRowBG As Color = Row.BG
                Dim DrawRowFG As Color = Row.FG

                ' Comparing a Color to Nothing tests for the default Color value, that is, no
                ' colour set.
                If DrawRowBG = Nothing Then DrawRowBG = BackColor
                If DrawRowFG = Nothing Then DrawRowFG = ForeColor

                If Row.Selected Then

                    DrawRowBG = mvarHLColor
                    DrawRowFG = mvarHLFG

                Else

                    If DrawRowBG = Nothing Then DrawRowBG = BodyBG
                    If DrawRowFG = Nothing Then DrawRowFG = BodyFG

                End If

                Dim BodyBGBrush As New SolidBrush(DrawRowBG)
                Dim GridFGBrush As New SolidBrush(DrawRowFG)
                Dim BarBGBrush As New SolidBrush(DrawRowBG)

                Dim RowLeft1 As New SolidBrush(Color.FromArgb(100, DrawRowBG))

                Dim RowLeft2 As New SolidBrush(Color.FromArgb(170, DrawRowBG))

                Dim RowRightBrush As New SolidBrush(Color.FromArgb(230, DrawRowBG))

                Dim FGBrush As New SolidBrush(DrawRowFG)

                Dim colLeft1 As SolidBrush = RowLeft1
                Dim colLeft2 As SolidBrush = RowLeft2
                Dim colRightBrush As SolidBrush = RowRightBrush

                Dim DashPen As New Pen(mvarFocusColor, 1)

                DashPen.DashStyle = Drawing2D.DashStyle.Dot

                ' Bounds is in body bitmap coordinates and is saved on the row for callers that
                ' need its area.
                Dim Bounds As New Rectangle(0, StartY, B.Width - 1, MyFont.Height + 2)

                G.FillRectangle(BodyBGBrush, Bounds)

                Row.Bounds = Bounds

                Dim MyColWidth As Single = 0
                Dim ColWidth As Single = 0

                For Each Cell As clsCell In Row.Cells

                    If Cell IsNot Nothing Then 'Keep getting empty cells

                        If Cell.Alignment = 0 Then

                            'No alignment set in cell, get from header if it exists

                            If UseHeaderRow = True And Header.Cells.Count > 0 Then

                                Cell.Alignment = Header.Cells(ColIndex).Alignment

                            Else

                                Cell.Alignment = Row.DefaultAlignment

                            End If


                        End If

                        MyText = Cell.Text

                        ' Half the padding is added before each cell and the column width plus the
                        ' other half after. Example with padding 12 and widths 60 and 80: text at
                        ' 6, then 78; MoveX ends at 164.
                        MoveX = MoveX + WidthPadding / 2

                        ColWidth = G.MeasureString(MyText, MyFont).Width

                        ' Cells beyond the measured columns draw nothing.
                        If ColIndex < ColWidths.Count Then

                            MyColWidth = ColWidths(ColIndex).Width

                            ' Selected rows keep the highlight text colour, so a cell's own
                            ' foreground is ignored while its row is selected.
                            If Row.Selected Then

                                'Keep FG Same

                                FGBrush = GridFGBrush

                            ElseIf Cell.FG = Nothing Then

                                FGBrush = GridFGBrush

                            Else

                                FGBrush = New SolidBrush(Cell.FG)

                            End If

                            If Cell.BG <> Nothing Then

                                colLeft1 = New SolidBrush(Color.FromArgb(100, Cell.BG))
                                colLeft2 = New SolidBrush(Color.FromArgb(170, Cell.BG))
                                colRightBrush = New SolidBrush(Color.FromArgb(230, Cell.BG))

                                If Transparent = False Then

                                    BarBGBrush = New SolidBrush(Cell.BG)
                                    G.FillRectangle(BarBGBrush, MoveX, StartY, MyColWidth, MyFont.Height + 2)

                                End If


                            Else

                                'Fill with Grid default

                                G.FillRectangle(BodyBGBrush, CSng(MoveX - WidthPadding / 2), StartY, CSng(B.Width - (MoveX + WidthPadding / 2)), MyFont.Height + 2)
                                colLeft1 = RowLeft1
                                colLeft2 = RowLeft2
                                colRightBrush = RowRightBrush


                            End If

                            ' Alignment shifts text only when it is narrower than the column;
                            ' wider text starts at the column's left edge.
                            If ColWidth < MyColWidth Then


                                ShiftX = GetOffset(ColIndex, ColWidth, Cell.Alignment)

                            Else

                                ShiftX = 0

                            End If

                            G.DrawString(MyText, MyFont, FGBrush, MoveX + ShiftX, StartY)

                            ' With fixed widths, text wider than its column gets three 3 px strips
                            ' of the background at alpha 100, 170 and 230 at the column's right
                            ' edge, fading the text out toward the next column.
                            If AutoColumnWidths = False Then

                                If ColWidth > MyColWidth Then

                                    G.FillRectangle(colLeft1, MoveX + MyColWidth + WidthPadding - 9, StartY, 3, MyFont.Height + 2)
                                    G.FillRectangle(colLeft2, MoveX + MyColWidth + WidthPadding - 6, StartY, 3, MyFont.Height + 2)
                                    G.FillRectangle(colRightBrush, MoveX + MyColWidth + WidthPadding - 3, StartY, 3, MyFont.Height + 2)

                                End If

                            End If

                        End If

                        MoveX = MoveX + (MyColWidth + WidthPadding / 2)

                    End If

                    ColIndex += 1

                Next

                ' Fills from the end of the last cell to the right edge of the bitmap, clearing
                ' any text that ran past the columns.
                If Transparent = False Then G.FillRectangle(BodyBGBrush, CSng(MoveX - WidthPadding / 2), StartY, CSng(B.Width - (MoveX + WidthPadding / 2)), MyFont.Height + 2)

                If AllowSelectableRows Then


                    ' The frame is drawn on the row whose absolute index (slot plus TopRowIndex)
                    ' equals the focused index.
                    If (ListIndex + TopRowIndex) = mvarFocusedRow Then

                        If FullRowSelect Then

                            G.DrawRectangle(DashPen, 0, StartY + 1, Width - 1, (MyFont.Height - 1))

                        Else

                            G.DrawRectangle(DashPen, 0, StartY + 1, B.Width - 1, (MyFont.Height - 1))

                        End If

                    End If

                End If

            Catch ex As Exception

                modGlobals.cLog.AddAction(ex, MethodBase.GetCurrentMethod)

            End Try

        End Sub

        Private Function GetRequiredHeaderHeight() As Integer

            Dim Y As Integer = 0

            If UseHeaderRow Then

                Y = Y + MyFont.Height + 2

            End If

            Return Y

        End Function

        ''' <summary>
        ''' Only marks the row: other rows keep their selection, and neither an event nor a redraw
        ''' follows. It is ignored when rows are not selectable or the index is out of range.
        ''' </summary>
        Public Sub SelectRow(ByVal RowIndex As Integer)

            Try

                If AllowSelectableRows = False Then Exit Sub

                If RowIndex >= 0 And RowIndex < GridRows.Count Then

                    GridRows(RowIndex).Selected = True

                End If

            Catch ex As Exception


            End Try

        End Sub

        ''' <summary>
        ''' Stores the index unchecked and does not redraw.
        ''' </summary>
        Public Sub FocusRow(ByVal RowIndex As Integer)

            mvarFocusedRow = RowIndex

        End Sub

        ''' <summary>
        ''' Widths are measured first because both bitmaps are sized from ColWidths; the header is
        ''' drawn before the body because PaintGrid composites them together.
        ''' </summary>
        Public Sub DrawGrid()

            MeasureColumns()

            If UseHeaderRow = True Then DrawHeader()

            DrawBody()

            PaintGrid()

        End Sub

        ''' <summary>
        ''' The header bitmap is replaced whenever its size differs from the required header height
        ''' or width.
        ''' </summary>
        Private Function HeaderResizeRequired() As Boolean

            If HB Is Nothing Then

                Return True

            ElseIf HB.Height <> GetRequiredHeaderHeight() Or HB.Width <> GetRequiredWidth() Then

                Return True

            Else

                Return False

            End If

        End Function

        Private Function BodyResizeRequired() As Boolean


            If B Is Nothing Then

                Return True

            ElseIf B.Height <> GetRequiredBodyHeight() Or B.Width <> GetRequiredWidth() Then

                Return True

            Else

                Return False

            End If

        End Function

        ''' <summary>
        ''' Draws each header cell: it fills from the current X to the right edge, draws the aligned
        ''' text, advances by width plus padding and draws a grey line with a light-grey line beside
        ''' it. Those lines sit where MouseOnSplitter and GetSplitterLoc place splitters, at running
        ''' sums of width + padding (for widths 60 and 80 with padding 12: 72 and 164).
        ''' </summary>
        Private Sub DrawHeader()

            If HeaderResizeRequired Then

                ResizeHeader()

            End If

            Try

                Dim HeaderString As String

                Dim G As Graphics = Graphics.FromImage(HB)

                Dim GridPen As Pen = New Pen(Color.Gray, 1)

                Dim GridHighlightPen As Pen = New Pen(Color.LightGray, 1)

                If Transparent Then

                    G.TextRenderingHint = TextRenderingHint.SingleBitPerPixelGridFit

                Else

                    G.TextRenderingHint = TextRenderingHint.AntiAliasGridFit

                End If

                G.SmoothingMode = SmoothingMode.HighQuality

                G.Clear(HeaderBG)

                Dim MoveX As Single = 0

                Dim StartY As Single = 1

                Dim ShiftX As Integer

                Dim ColIndex As Integer = 0

                For Each Cell As clsCell In Header.Cells

                    ' An unset header cell alignment is replaced by the header row's default and
                    ' written back into the cell.
                    If Cell.Alignment = 0 Then


                        Cell.Alignment = Header.DefaultAlignment

                    End If

                    HeaderString = Cell.Text

                    G.FillRectangle(HeaderBGBrush, MoveX, StartY, HB.Width - MoveX, HeaderHeight())

                    ShiftX = GetOffset(ColIndex, G.MeasureString(HeaderString, MyFont).Width, Cell.Alignment)

                    MoveX = MoveX + (WidthPadding / 2)

                    G.DrawString(HeaderString, MyFont, HeaderFGBrush, MoveX + ShiftX, StartY)

                    MoveX = MoveX + (ColWidths(ColIndex).Width + (WidthPadding / 2))

                    G.DrawLine(GridPen, MoveX, StartY, MoveX, StartY + MyFont.Height)
                    G.DrawLine(GridHighlightPen, MoveX + 1, StartY, MoveX + 1, StartY + MyFont.Height)

                    ColIndex += 1

                Next

                G.FillRectangle(HeaderBGBrush, MoveX, StartY, HB.Width - MoveX, HeaderHeight())

                G.Dispose()

            Catch ex As Exception

                modGlobals.cLog.AddAction(ex, MethodBase.GetCurrentMethod)

            End Try


        End Sub

        ''' <summary>
        ''' Returns the X shift that aligns text inside column Col. Example for an 80 px column and
        ''' 50 px text: Left or None gives 0, Right gives 30, anything else centres it at 15.
        ''' TextWidth is an Integer, so the measured width is rounded on the way in.
        ''' </summary>
        Private Function GetOffset(ByVal Col As Integer, TextWidth As Integer, ByVal Align As modGridGlobals.CellAlignment) As Integer

            If Align = modGridGlobals.CellAlignment.Left Or Align = modGridGlobals.CellAlignment.None Then

                Return 0

            ElseIf Align = modGridGlobals.CellAlignment.Right Then

                Return ColWidths(Col).Width - TextWidth

            Else

                Return (ColWidths(Col).Width - TextWidth) / 2

            End If

        End Function

        ''' <summary>
        ''' Clears both bitmaps to the header and body colours without resizing them.
        ''' </summary>
        Private Sub ClearBGandHG()

            'Keep sizes same since imagery is scaled automatically anyway

            Try

                Dim G As Graphics = Graphics.FromImage(HB)
                G.Clear(HeaderBG)
                G.Dispose()


                Dim G2 As Graphics = Graphics.FromImage(B)
                G2.Clear(BodyBG)
                G2.Dispose()


            Catch ex As Exception


                modGlobals.cLog.AddAction(ex, MethodBase.GetCurrentMethod)

            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds the display's background at the client size, falling back to 50 x 50 when a
        ''' bitmap cannot be created, for example at zero size.
        ''' </summary>
        Private Sub CreateBackground()

            Dim OldBackground As Image = PicDisplay.BackgroundImage

            Try

                PicDisplay.BackgroundImage = New Bitmap(ClientSize.Width, ClientSize.Height)

            Catch ex As Exception

                PicDisplay.BackgroundImage = New Bitmap(50, 50)

            End Try

            ' The replaced bitmap is released now rather than left to the finaliser.
            If OldBackground IsNot Nothing Then OldBackground.Dispose()

        End Sub

        ''' <summary>
        ''' Only records the column and order; once called, every DrawBody sorts the rows again.
        ''' </summary>
        Public Sub SetupSort(ColNum As Integer, Order As SortOrder)

            'Sort occurs at start of draw body

            CurrentSortCol = ColNum
            CurrentSort = Order
            KeepSorted = True


        End Sub

        ''' <summary>
        ''' Copies the rows to an array, sorts it with clsRowComparer and rebuilds the collection in
        ''' that order. Focus is carried across only by key, so a focused row without a key loses
        ''' focus. Array.Sort is not stable, so rows that compare equal may swap places between
        ''' redraws. A failed comparison is swallowed, and the rows are re-added in whatever order
        ''' the array then holds.
        ''' </summary>
        Private Sub SortRowsOnColumn(ColNum As Integer, ByVal Order As SortOrder)

            Dim FocusRowKey As String = ""

            'Remove a dependency on key being set

            Try

                If mvarFocusedRow >= 0 Then FocusRowKey = GridRows(mvarFocusedRow).Key

            Catch ex As Exception

            End Try

            mvarFocusedRow = -1

            Dim MyArray(GridRows.Count - 1) As clsRow

            For i As Integer = 0 To GridRows.Count - 1

                MyArray(i) = GridRows(i)

            Next

            Dim R As New clsRowComparer

            R.SortOrder = Order
            R.SortCol = ColNum

            Try

                Array.Sort(MyArray, R)

            Catch ex As Exception

            End Try

            GridRows.Clear()

            For Each Row As clsRow In MyArray

                If Row.Key.Length > 0 Then

                    GridRows.Add(Row, Row.Key)

                Else

                    GridRows.Add(Row)

                End If

            Next

            ' Numbered in the new order, so the focused row's index below is its new place.
            RenumberRows()

            'Find the focused item

            If FocusRowKey.Length > 0 Then

                If GridRows.Contains(FocusRowKey) Then

                    FocusRow(GridRows(FocusRowKey).Index)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Does nothing until SetupSort or a header click has turned sorting on.
        ''' </summary>
        Public Sub Sort()

            If KeepSorted = True Then

                SortRowsOnColumn(CurrentSortCol, CurrentSort)

            End If

        End Sub

        ''' <summary>
        ''' Handles presses. A right press selects the row under the pointer when at most one row is
        ''' selected. A left press raises StartMove if rows are not selectable; in the header it
        ''' starts a splitter drag, toggles sorting or raises StartMove; in the body it does Shift
        ''' range selection, defers the selection to mouse-up, or selects at once, and arms a drag.
        ''' </summary>
        Private Sub PicDisplay_MouseDown(sender As Object, e As MouseEventArgs) Handles PicDisplay.MouseDown

            DeselectIfNotDragging = False

            If e.Button = Windows.Forms.MouseButtons.Right Then

                Try

                    If AllowSelectableRows Then

                        If SelectedRows.Count <= 1 Then 'Seems best if we only select the one item under the cursor if we are right clicking with multiple already selected

                            ' A press above the first row gives a negative index, which SelectRow
                            ' ignores, so the selection is only cleared.
                            Dim Row As Integer = RowIndexAt(e.Y)

                            If Row < GridRows.Count Then

                                DeselectAll()
                                SelectRow(Row)
                                RedrawBody()

                            End If

                        End If

                    End If

                Catch ex As Exception

                End Try

            ElseIf AllowMoving And AllowSelectableRows = False And e.Button = Windows.Forms.MouseButtons.Left Then

                RaiseEvent StartMove()

            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

                'Is it in Header or body?

                If e.Y < HeaderHeight() Then

                    'Is it on a splitter

                    CurrentSplitter = MouseOnSplitter(e.Location)

                    If CurrentSplitter >= 0 Then

                        InSplittermove = True

                    Else

                        If AllowUserSorting = False Then

                            If AllowMoving Then RaiseEvent StartMove()

                        Else


                            ' Clicking the current sort column flips ascending and descending; any
                            ' other column, or a None order, starts ascending.
                            Dim Col As Integer = ColIndexAt(e.X)

                            If Col >= 0 Then

                                If Col = CurrentSortCol Then

                                    If CurrentSort = SortOrder.Ascending Then

                                        CurrentSort = SortOrder.Descending

                                    Else

                                        CurrentSort = SortOrder.Ascending

                                    End If

                                Else

                                    CurrentSort = SortOrder.Ascending

                                End If

                                SetupSort(Col, CurrentSort)
                                RedrawBody()

                            Else

                                If AllowMoving Then RaiseEvent StartMove()

                            End If

                        End If

                    End If

                Else


                    If AllowSelectableRows Then

                        If My.Computer.Keyboard.ShiftKeyDown Then

                            'Handle Shift Key

                            If AllowMultiSelect And TempFirstSelected > -1 Then

                                'Unselect all then select everything between

                                DeselectAll()
                                SelectRow(TempFirstSelected)

                                Dim Last As Integer = RowIndexAt(e.Y)

                                Dim Step1 As Integer = 1

                                If Last >= GridRows.Count Then Last = GridRows.Count - 1

                                If Last < TempFirstSelected Then

                                    Step1 = -1

                                Else

                                    Step1 = 1

                                End If

                                ' Selects every row from the anchor to the clicked row in either
                                ' direction. Example: anchor 5 and a click on row 2 give Step1 =
                                ' -1 and select rows 5, 4, 3 and 2.
                                For i As Integer = TempFirstSelected To Last Step Step1

                                    GridRows(i).Selected = True

                                Next

                            End If

                        Else

                            ' A selection already exists, so the click is deferred: mouse-up
                            ' replaces the selection only if no drag has begun.
                            If SelectedRows.Count >= 1 Then

                                DeselectIfNotDragging = True

                            Else

                                Dim RowIndex As Integer = RowIndexAt(e.Y)

                                RowWasClicked(RowIndex, True)

                            End If

                        End If

                    End If

                    ' Arms a possible drag from this point; PicDisplay_MouseMove starts it after a
                    ' 3 px move.
                    If AllowDrop Then

                        DragFromPoint = e.Location
                        StartingDrag = True

                    End If

                    RedrawBody()

                End If

            End If

        End Sub

        ''' <summary>
        ''' Returns the column whose right edge lies within 3 px of the pointer, or -1. ColIndexAt
        ''' picks the first column whose edge is at or right of X, so a point just right of an edge
        ''' finds the next column and the loop still reaches the edge. Example with edges at 72 and
        ''' 164: X = 74 gives column 1, and edge 0 at 72 matches, giving splitter 0.
        ''' </summary>
        Private Function MouseOnSplitter(ByVal MouseLoc As Point) As Integer

            If MouseLoc.Y > HeaderHeight() Then

                Return -1

            End If

            Dim SplitterIndex As Integer = -1

            'Get splitter location from stored column data
            Dim Col As Integer = ColIndexAt(MouseLoc.X)

            If Col >= 0 Then

                Dim MyX As Integer = CanvasXLoc

                For i As Integer = 0 To Col

                    MyX = MyX + (ColWidths(i).Width + WidthPadding)

                    If MouseLoc.X >= MyX - 3 And MouseLoc.X <= (MyX + 3) Then

                        SplitterIndex = i

                        Exit For

                    End If

                Next

            End If

            Return SplitterIndex

        End Function

        ''' <summary>
        ''' The same running sum used to draw splitters, offset by the current horizontal scroll.
        ''' </summary>
        Private Function GetSplitterLoc(SplitterNumber As Integer) As Integer

            Dim MyX As Integer = CanvasXLoc

            For i As Integer = 0 To SplitterNumber

                MyX = MyX + (ColWidths(i).Width + WidthPadding)

            Next

            Return MyX

        End Function

        ''' <summary>
        ''' Moving the vertical scrollbar recalculates the top row and redraws only the body.
        ''' </summary>
        Private Sub ScrollBar1_ValueChanged(sender As Object, e As EventArgs) Handles CustomScrollbar1.ValueChanged

            CalcTopRowIndex(CustomScrollbar1.Value)

            RedrawBody()

        End Sub

        ''' <summary>
        ''' Takes the scrollbar value as the top row, pulled back near the end and kept at or above
        ''' 0. Example: 25 rows, 10 visible and a value of 20 give 25 - 10 + 1 = 16.
        ''' </summary>
        Private Sub CalcTopRowIndex(ScrollValue As Integer)

            If GridRows.Count < VisibleRows Then

                TopRowIndex = 0

            Else

                TopRowIndex = ScrollValue

                If TopRowIndex + VisibleRows >= GridRows.Count Then

                    TopRowIndex = GridRows.Count - VisibleRows + 1

                End If

                If TopRowIndex < 0 Then TopRowIndex = 0

            End If

        End Sub


        ''' <summary>
        ''' Reads the header bitmap's current height, so it follows the last ResizeHeader rather
        ''' than the font directly.
        ''' </summary>
        Private Function HeaderHeight() As Integer

            If UseHeaderRow Then

                Return HB.Height

            Else

                Return 0

            End If


        End Function

        ''' <summary>
        ''' A resize needs a new background at the new client size before the full redraw.
        ''' </summary>
        Private Sub ListControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
            CreateBackground()
            DrawGrid()
        End Sub

        ''' <summary>
        ''' Returns the first column whose right edge (scroll offset plus running width + padding)
        ''' is at or right of MouseX, or -1 past the last column.
        ''' </summary>
        Private Function ColIndexAt(ByVal MouseX As Integer) As Integer


            Dim X As Integer = CanvasXLoc
            Dim Index As Integer = 0

            For Each Col As SizeF In ColWidths

                X = X + CInt(Col.Width + WidthPadding)

                If MouseX <= X Then

                    Return Index

                End If

                Index = Index + 1

            Next

            Return -1

        End Function

#Region "Hook methods to clsform"

        Public ReadOnly Property RowCount() As Integer

            Get

                Return GridRows.Count

            End Get

        End Property

        ''' <summary>
        ''' Unlike Items(Index), it passes the index straight to the collection with no fallback.
        ''' </summary>
        Public ReadOnly Property Row(RowIndex As Integer) As clsRow

            Get

                Return Me.GridRows(RowIndex)

            End Get

        End Property

        ''' <summary>
        ''' Clears every selection flag without redrawing or raising an event.
        ''' </summary>
        Public Sub DeselectAll()

            'Unselect all items
            For Each R As clsRow In GridRows

                R.Selected = False

            Next

        End Sub

        ''' <summary>
        ''' Every invalidation of the control rebuilds the background and redraws everything, so
        ''' Invalidate or Refresh on the control forces a full remeasure and repaint.
        ''' </summary>
        Private Sub ListControl_Invalidated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles MyBase.Invalidated

            CreateBackground()
            DrawGrid()

        End Sub

        ''' <summary>
        ''' Up and Down move only the focus frame, not the selection. Home and End call
        ''' EnsureFocusedVisible, which redraws by itself; on an empty list End sets the focus to
        ''' -1.
        ''' </summary>
        Private Sub PicDisplay_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PicDisplay.KeyDown

            Dim MyRedraw As Boolean

            If e.KeyCode = Keys.Down Then

                IncrementFocused(1) 'only focus, not set listindex

                MyRedraw = True

            ElseIf e.KeyCode = Keys.Up Then

                DecrementFocused(1)

                MyRedraw = True

            ElseIf e.KeyCode = Keys.Home Then

                mvarFocusedRow = 0

                EnsureFocusedVisible()

            ElseIf e.KeyCode = Keys.End Then

                mvarFocusedRow = GridRows.Count - 1

                EnsureFocusedVisible()

            End If

            If MyRedraw = True Then RedrawBody()

        End Sub

        ''' <summary>
        ''' Clamps only at the end, so moving down from no focus (-1) lands on row 0.
        ''' </summary>
        Private Sub IncrementFocused(ByVal HowMuch As Integer)


            mvarFocusedRow += HowMuch

            If mvarFocusedRow >= GridRows.Count Then mvarFocusedRow = GridRows.Count - 1
            EnsureFocusedVisible()

        End Sub

        ''' <summary>
        ''' RestrictToValid turns any index below 0 into -1, so pressing Up on row 0 removes the
        ''' focus instead of staying on row 0.
        ''' </summary>
        Private Sub DecrementFocused(ByVal HowMuch As Integer)


            mvarFocusedRow -= HowMuch

            mvarFocusedRow = RestrictToValid(mvarFocusedRow)

            EnsureFocusedVisible()


        End Sub

        Private Sub EnsureFocusedVisible()

            EnsureVisible(mvarFocusedRow)

        End Sub

        ''' <summary>
        ''' Does nothing for invalid indices or rows already in view, scrolls so a row above the
        ''' view becomes the top row, and for a row below the view jumps the scrollbar to its
        ''' maximum. A body redraw follows in every case.
        ''' </summary>
        Public Sub EnsureVisible(ByVal RowIndex As Integer)

            'Assume scrollbar is in 1 step increments

            If RowIndex < 0 Or RowIndex >= GridRows.Count Then


            ElseIf RowIndex >= TopRowIndex And RowIndex <= (TopRowIndex + VisibleRows) - 1 Then


            ElseIf RowIndex < TopRowIndex Then

                CustomScrollbar1.Value = RowIndex

            ElseIf RowIndex >= TopRowIndex + VisibleRows Then

                If VisibleRows >= GridRows.Count Then

                    CustomScrollbar1.Value = CustomScrollbar1.Minimum

                Else

                    CustomScrollbar1.Value = CustomScrollbar1.Maximum

                End If

            End If

            RedrawBody()

        End Sub

        ''' <summary>
        ''' Redraws only the body and recomposites; column widths and the header are not
        ''' recalculated.
        ''' </summary>
        Public Sub RedrawBody()

            DrawBody()
            PaintGrid()

        End Sub

        ''' <summary>
        ''' Finishing a splitter drag switches to fixed widths and redraws everything, so the widths
        ''' written to header FixedWidth during the drag take effect. Otherwise the released row
        ''' becomes the Shift anchor and, if a press deferred it, the only selected and focused row.
        ''' </summary>
        Private Sub PicDisplay_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseUp

            If e.Button = Windows.Forms.MouseButtons.Left Then

                ResetMouseCursor()

                If InSplittermove Then

                    InSplittermove = False
                    AutoColumnWidths = False
                    DrawGrid()


                Else


                    If AllowSelectableRows AndAlso Not My.Computer.Keyboard.ShiftKeyDown Then

                        TempFirstSelected = RowIndexAt(e.Y)

                        If TempFirstSelected < GridRows.Count Then

                            If DeselectIfNotDragging Then

                                DeselectAll()

                                DeselectIfNotDragging = False

                                GridRows(TempFirstSelected).Selected = True

                                mvarFocusedRow = TempFirstSelected

                                RaiseEvent SelectedIndexChanged(TempFirstSelected)

                                RedrawBody()

                            End If

                        End If

                    End If

                End If

            End If

        End Sub

        Private Sub ResetMouseCursor()

            If Cursor <> Cursors.Default Then

                Cursor = Cursors.Default

            End If

        End Sub

        ''' <summary>
        ''' Starts a drag once the pointer is more than 3 px from the press point on either axis,
        ''' passing a DataObject that carries the control itself; DoDragDrop returns only when the
        ''' drag ends. While a splitter is held, the new width is the column width plus the
        ''' pointer's distance from the splitter (edge at 72 with the pointer at 90: 60 + 18 = 78).
        ''' It is written only to the header cell's FixedWidth, so the columns on screen change at
        ''' mouse-up.
        ''' </summary>
        Private Sub PicDisplay_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseMove

            'Drag Code

            'need to check that they are dragging as opposed to just pressing the button (e.g. using the scroller)

            If e.Button <> Windows.Forms.MouseButtons.Left Then StartingDrag = False

            If StartingDrag Then

                ResetMouseCursor()

                If Math.Abs(e.Location.X - DragFromPoint.X) > 3 Or Math.Abs(e.Location.Y - DragFromPoint.Y) > 3 Then

                    Dim A As New DataObject

                    A.SetData(Me)

                    StartingDrag = False

                    RaiseEvent ItemDrag(Me, New EventArgs)

                    DoDragDrop(A, System.Windows.Forms.DragDropEffects.Move)

                End If

            End If

            If InSplittermove Then

                Cursor = Cursors.SizeWE

                Dim MoveTo As Integer = e.X

                Dim MySplitLoc As Integer = GetSplitterLoc(CurrentSplitter)

                Dim DeltaX As Integer = MoveTo - MySplitLoc

                'Handle increases in col width also

                Dim ColWidth As Single = ColWidths(CurrentSplitter).Width + DeltaX


                If ColWidth > 0 Then

                    Header.Cells(CurrentSplitter).FixedWidth = ColWidth

                End If

            Else

                'Check if on splitter, if so set cursor

                If MouseOnSplitter(e.Location) >= 0 Then Cursor = Cursors.SizeWE

            End If


        End Sub

        ''' <summary>
        ''' Each wheel notch moves a full LargeChange; a value the scrollbar rejects is ignored, and
        ''' the body is redrawn anyway.
        ''' </summary>
        Private Sub PicDisplay_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseWheel
            Try
                If e.Delta > 0 Then

                    CustomScrollbar1.Value -= CustomScrollbar1.LargeChange

                Else

                    CustomScrollbar1.Value += CustomScrollbar1.LargeChange

                End If
            Catch ex As Exception
            End Try
            RedrawBody()
        End Sub

        Private Sub PicDisplay_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PicDisplay.DragEnter

            RaiseEvent DragEnter(sender, e)

        End Sub

        ''' <summary>
        ''' Forwarded only when the allowed effect is exactly Move or exactly Copy; a combined set
        ''' such as Move or Copy together matches neither.
        ''' </summary>
        Private Sub PicDisplay_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PicDisplay.DragDrop

            If e.AllowedEffect = DragDropEffects.Move Or e.AllowedEffect = DragDropEffects.Copy Then

                RaiseEvent DragDrop(sender, e)

            End If


        End Sub

        Private Sub PicDisplay_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PicDisplay.DragOver

            RaiseEvent DragOver(sender, e)

        End Sub

        ''' <summary>
        ''' Drops entering the control's own surface, outside the picture box, are offered every
        ''' effect.
        ''' </summary>
        Private Sub ListControl_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter

            e.Effect = DragDropEffects.All

        End Sub

        ''' <summary>
        ''' The header text colour goes through the HeaderFG property into mvarHeaderFG before its
        ''' brush is built.
        ''' </summary>
        Private Sub CreateFGBrushes()

            GridFGBrush = New SolidBrush(BodyFG)

            HeaderFG = modColours.DimOrBrighten(BodyFG, 40)

            HeaderFGBrush = New SolidBrush(mvarHeaderFG)

        End Sub

        ''' <summary>
        ''' Reads BodyBG and HeaderBG through their getters, so while transparent both brushes are
        ''' magenta.
        ''' </summary>
        Private Sub CreateBGBrushes()

            GridBGBrush = New SolidBrush(BodyBG)

            mvarHeaderBG = modColours.DimOrBrighten(BodyBG, 40)

            mvarHeaderBGBrush = New SolidBrush(HeaderBG)

        End Sub

        Private Sub UpdateScrollbarBG()

            CustomScrollbar1.SetBarBG(modColours.DimOrBrighten(BodyBG, 40))
            CustomScrollbarH1.SetBarBG(modColours.DimOrBrighten(BodyBG, 40))

        End Sub

#End Region

        ''' <summary>
        ''' The horizontal scrollbar runs from 1 to 100, which PaintGrid maps to a share of the
        ''' overflow width. The header menu gets its one Autosize item; the menu closes when the
        ''' pointer leaves that item.
        ''' </summary>
        Private Shadows Sub ListControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            CustomScrollbar1.Minimum = 0

            CustomScrollbarH1.Minimum = 1
            CustomScrollbarH1.Maximum = 100
            CustomScrollbarH1.LargeChange = 20
            CustomScrollbarH1.SmallChange = 5
            ctxHeader = New ContextMenuStrip
            Dim HeaderMenuAutosizeItem As ToolStripMenuItem = New ToolStripMenuItem("Autosize")


            ctxHeader.Items.Add(HeaderMenuAutosizeItem)
            AddHandler HeaderMenuAutosizeItem.Click, AddressOf Autosize_Click : AddHandler HeaderMenuAutosizeItem.MouseLeave, AddressOf Autosize_Mouseleave

        End Sub

        Private Sub Autosize_Mouseleave(sender As Object, e As EventArgs)
            ctxHeader.Visible = False
        End Sub

        ''' <summary>
        ''' Turns auto widths back on, clears all widths so they can shrink, remeasures from scratch
        ''' and redraws.
        ''' </summary>
        Private Sub Autosize_Click(sender As Object, e As EventArgs)

            Try


                AutoColumnWidths = True
                ColWidths.Clear()
                RecalcHeader()
                DrawGrid()

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Arrow keys sent from the vertical scrollbar move the focus frame as they do on the
        ''' picture box.
        ''' </summary>
        Private Sub CustomScrollbar1_SendKeyUp(sender As Object, e As KeyEventArgs) Handles CustomScrollbar1.SendKeyUp
            Select Case e.KeyCode
                Case Keys.Up
                    DecrementFocused(1)
                Case Keys.Down
                    IncrementFocused(1)
            End Select
        End Sub

        ''' <summary>
        ''' Maps the current mouse position rather than e.Location, and only below the header; the
        ''' row found is passed as the event's sender.
        ''' </summary>
        Private Sub PicDisplay_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles PicDisplay.MouseDoubleClick
            Try
                Dim ptnPos As Point = PicDisplay.PointToClient(MousePosition)

                If ptnPos.Y > HeaderHeight() Then
                    Dim LGridRowAt As Integer = RowIndexAt(ptnPos.Y)

                    LGridRowAt = RestrictToValid(LGridRowAt)

                    If Not LGridRowAt < 0 Then RaiseEvent MouseDoubleclick(GridRows(LGridRowAt), e)
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Any out-of-range value becomes -1 rather than being clamped to the nearest row.
        ''' </summary>
        Private Function RestrictToValid(ByVal Value As Integer) As Integer

            If GridRows.Count = 0 Then

                Return -1

            ElseIf Value >= 0 And Value < GridRows.Count Then

                Return Value

            Else

                Return -1

            End If

        End Function

        ''' <summary>
        ''' Horizontal scrolling changes only the compositing offset, so repainting is enough
        ''' without redrawing the bitmaps.
        ''' </summary>
        Private Sub CustomScrollbarH1_ValueChanged(sender As Object, e As EventArgs) Handles CustomScrollbarH1.ValueChanged

            'Avoid activating scroller events and graphical redraws

            If SuppressUpdates = False Then PaintGrid()

        End Sub

        ''' <summary>
        ''' The menu opens 10 px up and left of the cursor, so the pointer starts over the menu;
        ''' leaving the Autosize item hides it again.
        ''' </summary>
        Private Sub PicDisplay_MouseClick(sender As Object, e As MouseEventArgs) Handles PicDisplay.MouseClick

            If e.Button = Windows.Forms.MouseButtons.Right Then

                If e.Y <= HeaderHeight() Then


                    ctxHeader.Show(Cursor.Position - New Drawing.Size(10, 10))

                End If

            End If

        End Sub

        Private Sub CustomScrollbarH1_Load(sender As Object, e As EventArgs) Handles CustomScrollbarH1.Load

        End Sub

        ''' <summary>
        ''' Enumerates the live row collection in display order; both enumerators hand back the
        ''' collection's own enumerator.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of clsRow) Implements IEnumerable(Of clsRow).GetEnumerator
            Return GridRows.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GridRows.GetEnumerator
        End Function
    End Class

End Namespace
