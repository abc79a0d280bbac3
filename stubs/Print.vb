' Stand-in for the print library (C1.C1Preview render objects) and the host's PrintDoc: a
' document is rendered plainly to text in reading order. Preview shows it in a window; Print has
' no printer here, so it writes it to a file in the print output folder that a setting names.
Imports System.Drawing

Namespace C1.C1Preview

    Public Enum AlignHorzEnum
        Left
        Center
        Right
        Near
        Far
    End Enum

    Public Enum AlignVertEnum
        Top
        Center
        Bottom
    End Enum

    Public Enum StackingRulesEnum
        BlockTopToBottom
        InlineLeftToRight
        Horizontal
    End Enum

    Public Enum TableHeaderEnum
        None
        All
    End Enum

    Public Enum SplitBehaviorEnum
        Never
        SplitIfNeeded
        Always
    End Enum

    Public Class LineDef
        Public ReadOnly Width As Double
        Public ReadOnly Color As Color

        Public Sub New(width As Double, color As Color)
            Me.Width = width
            Me.Color = color
        End Sub

        Public Sub New(color As Color)
            Me.New(0.1, color)
        End Sub
    End Class

    Public Class Sides
        Public Top, Bottom, Left, Right As Object

        Public WriteOnly Property All As Object
            Set(value As Object)
                Top = value : Bottom = value : Left = value : Right = value
            End Set
        End Property
    End Class

    Public Class Style
        Public Font As Font
        Public FontSize As Single
        Public TextAlignHorz As AlignHorzEnum
        Public TextAlignVert As AlignVertEnum
        Public TextIndent As Double
        Public ReadOnly Spacing As New Sides
        Public ReadOnly Borders As New Sides
        Public ReadOnly GridLines As New Sides
    End Class

    Public MustInherit Class RenderObject
        Public ReadOnly Style As New Style
        Public Width, Height, X, Y As Object

        ''' <summary>The object as plain text lines.</summary>
        Public MustOverride Function Lines() As List(Of String)
    End Class

    Public Class RenderText
        Inherits RenderObject
        Public Text As String = ""

        Public Overrides Function Lines() As List(Of String)
            Return New List(Of String) From {Text}
        End Function
    End Class

    Public Class RenderImage
        Inherits RenderObject
        Public Image As Image

        Public Overrides Function Lines() As List(Of String)
            Return New List(Of String) From {"[image " & If(Image Is Nothing, "", Convert.ToString(Image.Tag)) & "]"}
        End Function
    End Class

    Public Class RenderArea
        Inherits RenderObject
        Public Stacking As StackingRulesEnum
        Public ReadOnly Children As New List(Of RenderObject)

        ''' <summary>Inline children side by side on one line, block children one below another.</summary>
        Public Overrides Function Lines() As List(Of String)
            If Stacking = StackingRulesEnum.BlockTopToBottom Then Return Children.SelectMany(Function(c) c.Lines()).ToList()
            Return New List(Of String) From {String.Join(" ", Children.Select(Function(c) String.Join(" ", c.Lines())))}
        End Function
    End Class

    Public Class TableCell
        Public Text As String = ""
        Public ReadOnly Style As New Style
    End Class

    Public Class TableLine
        Public Width As Object
        Public ReadOnly Style As New Style
    End Class

    Public Class RowGroup
        Public Header As TableHeaderEnum
    End Class

    Public Class RenderTable
        Inherits RenderObject
        Private ReadOnly cellMap As New Dictionary(Of Tuple(Of Integer, Integer), TableCell)
        Private ReadOnly colMap As New Dictionary(Of Integer, TableLine)
        Private ReadOnly rowMap As New Dictionary(Of Integer, TableLine)
        Public SplitHorzBehavior As SplitBehaviorEnum
        Public ReadOnly CellStyle As New Style

        Public ReadOnly Property Cells(row As Integer, col As Integer) As TableCell
            Get
                Dim key = Tuple.Create(row, col)
                If Not cellMap.ContainsKey(key) Then cellMap(key) = New TableCell
                Return cellMap(key)
            End Get
        End Property

        Public ReadOnly Property Cols(index As Integer) As TableLine
            Get
                If Not colMap.ContainsKey(index) Then colMap(index) = New TableLine
                Return colMap(index)
            End Get
        End Property

        Public ReadOnly Property Rows(index As Integer) As TableLine
            Get
                If Not rowMap.ContainsKey(index) Then rowMap(index) = New TableLine
                Return rowMap(index)
            End Get
        End Property

        ''' <summary>
        ''' Each call returns a new RowGroup that nothing keeps, so a Header set on it has no
        ''' effect. In the library, the group belongs to the table, and its header rows repeat at
        ''' the top of each page.
        ''' </summary>
        Public ReadOnly Property RowGroups(first As Integer, count As Integer) As RowGroup
            Get
                Return New RowGroup
            End Get
        End Property

        ''' <summary>One line a row, its cells divided by " | ".</summary>
        Public Overrides Function Lines() As List(Of String)
            If cellMap.Count = 0 Then Return New List(Of String)
            Dim lastRow = cellMap.Keys.Max(Function(k) k.Item1), lastCol = cellMap.Keys.Max(Function(k) k.Item2)
            Return Enumerable.Range(0, lastRow + 1).Select(Function(r) String.Join(" | ",
                Enumerable.Range(0, lastCol + 1).Select(Function(c) If(cellMap.ContainsKey(Tuple.Create(r, c)), cellMap(Tuple.Create(r, c)).Text, "")))).ToList()
        End Function
    End Class

End Namespace

Namespace Foxtable

    Public Class PageSetting
        Public LeftMargin, RightMargin, TopMargin, BottomMargin As Double
        Public Landscape As Boolean
    End Class

    Public Class PrintDoc
        Public ReadOnly PageSetting As New PageSetting
        Public ReadOnly Body As New C1.C1Preview.RenderArea With {.Stacking = C1.C1Preview.StackingRulesEnum.BlockTopToBottom}
        Public PageFooter As C1.C1Preview.RenderObject

        ''' <summary>The document as text: the body, then the footer with its page numbers filled.</summary>
        Public Function Render() As String
            Dim lines = Body.Lines()
            ' Every [PageNo] and [PageCount] tag becomes 1 because the text is treated as one
            ' page. The library fills in each page's own number and the real page count.
            If PageFooter IsNot Nothing Then lines.AddRange(PageFooter.Lines().Select(Function(l) l.Replace("[PageNo]", "1").Replace("[PageCount]", "1")))
            Return String.Join(Environment.NewLine, lines)
        End Function

        Public Sub Preview()
            Dim f As New System.Windows.Forms.Form With {.Text = "打印预览", .Width = 800, .Height = 600}
            f.Controls.Add(New System.Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .Dock = System.Windows.Forms.DockStyle.Fill,
                .ScrollBars = System.Windows.Forms.ScrollBars.Both, .Text = Render()})
            f.Show()
        End Sub

        Public Sub Print()
            Dim folder = Project.Settings("output")
            IO.Directory.CreateDirectory(folder)
            IO.File.WriteAllText(IO.Path.Combine(folder, "print-" & Date.Now.ToString("yyyyMMdd-HHmmss-fff") & ".txt"), Render())
        End Sub
    End Class

End Namespace
