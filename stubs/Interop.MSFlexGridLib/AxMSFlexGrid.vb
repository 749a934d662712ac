' Stand-in for the FlexGrid ActiveX control (this machine has no ActiveX): a plain working grid
' of text cells with fixed header rows, column widths, a current cell and a vertical scroll bar.
' Positions and sizes that the control gives in twips are in twips here too.
Public Class AxMSFlexGrid
    Inherits Control
    Implements System.ComponentModel.ISupportInitialize

    ''' <summary>
    ''' Twips become pixels at a fixed 15 each, whatever the display's resolution, while the control
    ''' converts by the screen's actual twips per pixel.
    ''' </summary>
    Private Const TwipsPerPixel As Integer = 15
    ''' <summary>
    ''' Every row has this one height, while the control keeps a height per row that can be set.
    ''' </summary>
    Private Const DefaultRowHeight As Integer = 240
    Private Const DefaultColWidth As Integer = 960
    Private ReadOnly mText As New Dictionary(Of Point, String)
    Private ReadOnly mColWidths As New Dictionary(Of Integer, Integer)
    Private ReadOnly mScroll As New VScrollBar With {.Dock = DockStyle.Right, .Visible = False}
    Private mRows As Integer = 2
    Private mCols As Integer = 2

    Public Event Scroll As EventHandler

    Public Property OcxState() As AxHost.State
    Public Property ContainingControl() As ContainerControl
    Public Property FixedRows() As Integer = 1
    Public Property FixedCols() As Integer = 1
    Public Property Row() As Integer
    Public Property Col() As Integer

    Public Sub New()
        DoubleBuffered = True
        BackColor = SystemColors.Window
        Controls.Add(mScroll)
        AddHandler mScroll.ValueChanged, Sub(s, e)
                                              Invalidate()
                                              RaiseEvent Scroll(Me, EventArgs.Empty)
                                          End Sub
    End Sub

    Public Property Rows() As Integer
        Get
            Return mRows
        End Get
        Set(ByVal value As Integer)
            mRows = value
            UpdateScrollBar()
        End Set
    End Property

    Public Property Cols() As Integer
        Get
            Return mCols
        End Get
        Set(ByVal value As Integer)
            mCols = value
            Invalidate()
        End Set
    End Property

    ''' <summary>The first row below the fixed rows that is in view.</summary>
    Public ReadOnly Property TopRow() As Integer
        Get
            ' TopRow can only be read here and follows the scroll bar, while the control also lets
            ' it be set to scroll the grid.
            Return FixedRows + mScroll.Value
        End Get
    End Property

    Public Sub set_TextMatrix(ByVal Row As Integer, ByVal Col As Integer, ByVal Value As String)
        ' A row or column beyond Rows or Cols is stored without complaint here, while the control
        ' raises a subscript error for it.
        mText(New Point(Col, Row)) = Value
        Invalidate()
    End Sub

    Public Function get_TextMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
        Dim s As String = Nothing
        Return If(mText.TryGetValue(New Point(Col, Row), s), s, "")
    End Function

    Public Sub set_ColWidth(ByVal Index As Integer, ByVal Value As Integer)
        mColWidths(Index) = Value
        Invalidate()
    End Sub

    Public Function get_ColWidth(ByVal Index As Integer) As Integer
        Dim w As Integer
        Return If(mColWidths.TryGetValue(Index, w), w, DefaultColWidth)
    End Function

    ''' <summary>The top of the row in twips from the top of the grid; rows scrolled away have none.</summary>
    Public Function get_RowPos(ByVal Row As Integer) As Integer
        If Row < FixedRows Then Return Row * DefaultRowHeight
        Return (FixedRows + Row - TopRow) * DefaultRowHeight
    End Function

    Public Function get_RowIsVisible(ByVal Row As Integer) As Boolean
        If Row < FixedRows Then Return True
        Return Row >= TopRow And Row < mRows And get_RowPos(Row) + DefaultRowHeight <= Height * TwipsPerPixel
    End Function

    Public ReadOnly Property CellWidth() As Integer
        Get
            Return get_ColWidth(Col)
        End Get
    End Property

    Public ReadOnly Property CellHeight() As Integer
        Get
            Return DefaultRowHeight
        End Get
    End Property

    Private Sub UpdateScrollBar()
        Dim iVisible As Integer = Math.Max(1, Height * TwipsPerPixel \ DefaultRowHeight - FixedRows)
        Dim iScrollable As Integer = mRows - FixedRows
        mScroll.Visible = iScrollable > iVisible
        mScroll.Maximum = Math.Max(0, iScrollable - 1)
        mScroll.LargeChange = iVisible
        Invalidate()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        UpdateScrollBar()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim h As Integer = DefaultRowHeight \ TwipsPerPixel
        For r As Integer = 0 To mRows - 1
            If Not get_RowIsVisible(r) Then Continue For
            Dim y As Integer = get_RowPos(r) \ TwipsPerPixel
            Dim x As Integer = 0
            For c As Integer = 0 To mCols - 1
                Dim w As Integer = get_ColWidth(c) \ TwipsPerPixel
                Dim cell As New Rectangle(x, y, w, h)
                If r < FixedRows Or c < FixedCols Then e.Graphics.FillRectangle(SystemBrushes.Control, cell)
                e.Graphics.DrawRectangle(SystemPens.ControlDark, cell)
                TextRenderer.DrawText(e.Graphics, get_TextMatrix(r, c), Font, cell, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                x += w
            Next
        Next
        MyBase.OnPaint(e)
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub
End Class
