' Builds a window of clickable phonetic symbol charts from the application's data tables and
' switches between two groups of charts. When the window loads, Main lays out each table as
' absolutely positioned bordered cells inside its own child canvas using AddIPAConsonants, then
' wires the vowel chart's existing text blocks and shows the main group. The hover handlers
' enlarge and highlight a symbol and share the PrevColor field so the parent border's background
' can be put back on leave. A click passes the symbol text to the application, or calls
' ActiveWindow.ActivateApplication for empty slots. The button runs ShowHide, which swaps
' visibility between the two canvas groups and relabels the three headings.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class SliderWindow
    Dim MarginLeft As Integer = 3
    Dim MarginRight As Integer = 3
    ''' <summary>
    ''' Font size for every symbol text block in data cells; the FontSize argument of
    ''' AddIPAConsonants only reaches the row label in the first column.
    ''' </summary>
    Dim MainFontSize As Integer = 18
    ''' <summary>
    ''' Pixels a hovered symbol is lifted; the hover handlers apply it as a negative or positive top
    ''' margin.
    ''' </summary>
    Dim MarginBottomonMouseEnter As Integer = 7
    ''' <summary>
    ''' Background of the border most recently entered, saved by ChangeCursorOn and restored by
    ''' ChangeCursorOff; there is one field for all cells, so a leave restores whatever the latest
    ''' enter saved.
    ''' </summary>
    Dim PrevColor As New SolidColorBrush
    ''' <summary>
    ''' Each child canvas receives one table from AddIPAConsonants and is attached to a host canvas;
    ''' ShowMain and ShowAlternate toggle their visibility as two groups.
    ''' </summary>
    Dim CanvasCons As New Canvas
    Dim CanvasClicks As New Canvas
    Dim CanvasVoicedImplosives As New Canvas
    Dim CanvasOtherConsonants As New Canvas
    Dim CanvDiacritics4 As New Canvas
    Dim CanvDiacritics1 As New Canvas
    Dim CanvDiacritics2 As New Canvas
    Dim CanvDiacritics3 As New Canvas
    Dim CanvTones1 As New Canvas
    Dim CanvTones2 As New Canvas
    ''' <summary>
    ''' Layout is built here because every table size comes from ActualWidth and ActualHeight, which
    ''' WPF reports as zero until the window has been laid out.
    ''' </summary>
    Private Sub SliderWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Main()
    End Sub
    Public Sub Main()
        ' FontMain is never shown; AddIPAConsonants reads its FontFamily as the font for every
        ' symbol.
        FontMain.Visibility = Visibility.Hidden
        ' Consonant chart fills CanvasMain with a header row and a 92-pixel label column;
        ' HeaderRowStartIndex 1 leaves the header above the label column as a blank grey cell.
        AddIPAConsonants(My.Application.IPAChartDataSet.Tables(0), CanvasMain, CanvasCons, CanvasMain.ActualWidth, CanvasMain.ActualHeight, 92, 0, 0, True, True, 1, 12, 12, False, False, False)
        ' Clicks and voiced implosives each take about half of CanvasOtherSymbols, the implosives
        ' shifted 138 pixels right; HeaderRowSpan makes the header stretch across the table width.
        AddIPAConsonants(My.Application.ClicksDataSet.Tables(0), CanvasOtherSymbols, CanvasClicks, CanvasOtherSymbols.ActualWidth / 2 - 2, CanvasOtherSymbols.ActualHeight, 55, 0, 0, True, True, 1, 12, 12, True, True, False)
        AddIPAConsonants(My.Application.VoiceImplosivesDataSet.Tables(0), CanvasOtherSymbols, CanvasVoicedImplosives, CanvasOtherSymbols.ActualWidth / 2, CanvasOtherSymbols.ActualHeight, 55, 0, 138, True, True, 1, 12, 12, True, True, False)
        ' The vowel chart is not built from data; its borders already exist in CanvasVowelSymbols
        ' and only need handlers.
        AddHandlersVowels()
        ' Shares CanvasOtherSymbols with clicks and implosives; the two view methods never show it
        ' at the same time as they are shown.
        AddIPAConsonants(My.Application.OtherSymbolsDataSet.Tables(0), CanvasOtherSymbols, CanvasOtherConsonants, CanvasOtherSymbols.ActualWidth, CanvasOtherSymbols.ActualHeight, 185, 0, 0, False, True, 0, 12, 12, True, True, False)

        ' The four diacritic tables are each a quarter of CanvasMain wide, with left offsets 0,
        ' W/4, W/2 and W-W/4; for W = 800 that is 0, 200, 400 and 600.
        AddIPAConsonants(My.Application.Diacritics1Dataset.Tables(0), CanvasMain, CanvDiacritics1, CanvasMain.ActualWidth / 4, CanvasMain.ActualHeight, 100, 0, 0, False, True, 0, 12, 12, True, True, False)
        AddIPAConsonants(My.Application.Diacritics2Dataset.Tables(0), CanvasMain, CanvDiacritics2, CanvasMain.ActualWidth / 4, CanvasMain.ActualHeight, 100, 0, CanvasMain.ActualWidth / 4, False, True, 0, 12, 12, True, True, False)
        AddIPAConsonants(My.Application.Diacritics3Dataset.Tables(0), CanvasMain, CanvDiacritics3, CanvasMain.ActualWidth / 4, CanvasMain.ActualHeight, 100, 0, CanvasMain.ActualWidth / 2, False, True, 0, 12, 12, True, True, False)
        AddIPAConsonants(My.Application.Diacritics4Dataset.Tables(0), CanvasMain, CanvDiacritics4, CanvasMain.ActualWidth / 4, CanvasMain.ActualHeight, 100, 0, CanvasMain.ActualWidth - CanvasMain.ActualWidth / 4, False, True, 0, 12, 12, True, True, False)
        ' Tones split CanvasVowels into two halves, and FullLengthStringinCell makes each cell's
        ' whole string one clickable symbol instead of one per character.
        AddIPAConsonants(My.Application.Tones1DataSet.Tables(0), CanvasVowels, CanvTones1, CanvasVowels.ActualWidth / 2, CanvasVowels.ActualHeight, 100, 0, 0, False, True, 0, 12, 12, True, True, True)
        AddIPAConsonants(My.Application.Tones2DataSet.Tables(0), CanvasVowels, CanvTones2, CanvasVowels.ActualWidth / 2, CanvasVowels.ActualHeight, 100, 0, CanvasVowels.ActualWidth / 2, False, True, 0, 12, 12, True, True, True)

        ' Starts in the consonant and vowel view, which hides every alternate canvas built above.
        ShowMain()
    End Sub
    ''' <summary>
    ''' Draws DTable into CanvChild as a grid of Borders placed by Margin offsets (LeftMargin +
    ''' column offset, TopMargin + row offset), then attaches CanvChild to CanvParent. Row height is
    ''' TableHeight shared equally among the data rows plus the optional header row. With
    ''' HeaderColumn, column 0 is a grey label cell of FirstColWidth. LBLinCell and
    ''' FullLengthStringinCell decide how a cell's string is split into clickable slots.
    ''' </summary>
    Public Sub AddIPAConsonants(DTable As DataTable, CanvParent As Canvas, CanvChild As Canvas, TableWidth As Decimal, TableHeight As Decimal, FirstColWidth As Decimal, TopMargin As Decimal, LeftMargin As Decimal, HeaderRow As Boolean, HeaderColumn As Boolean, HeaderRowStartIndex As Integer, FontSize As Integer, HeaderFontSize As Integer, LBLinCell As Boolean, HeaderRowSpan As Boolean, FullLengthStringinCell As Boolean)
        Dim ColW As Decimal
        Dim ColCount As Decimal
        Dim LastColWidth As Decimal
        Dim RowH As Decimal
        Dim RowTop As Decimal
        Dim CountDiff As Integer
        LastColWidth = 0
        ColCount = 0
        RowTop = 0
        If HeaderRow Then CountDiff = 1 Else CountDiff = 0
        ' Example: 10 data rows plus a header row in a 330-pixel height gives RowH = 330 / 11 =
        ' 30.
        RowH = TableHeight / (DTable.Rows.Count + CountDiff)
        If HeaderColumn Then
            ' The label column keeps its fixed width and the rest is shared equally; width 800,
            ' first column 92 and 9 columns give (800 - 92) / 8 = 88.5.
            ColW = (TableWidth - FirstColWidth) / (DTable.Columns.Count - 1)
        Else
            ' LastColWidth is still 0 here, so the width left after LeftMargin is shared by all
            ' columns; for example width 200, margin 0 and 2 columns give 100 each.
            ColW = (TableWidth - (LeftMargin + LastColWidth)) / DTable.Columns.Count
        End If
        'Create any headers 
        Dim MainFont As FontFamily = FontMain.FontFamily
        ' Column names become header labels. Columns before HeaderRowStartIndex get a blank grey
        ' cell of FirstColWidth at the left instead, and ColCount starts at FirstColWidth so the
        ' first label sits just after it.
        If HeaderRow Then
            Dim ColCounter As Integer = 0
            ColCount = FirstColWidth
            For Each Column As DataColumn In DTable.Columns
                Dim bdrHeader As New Border
                bdrHeader.BorderThickness = New Thickness(0)
                bdrHeader.Padding = New Thickness(0)
                bdrHeader.BorderBrush = New SolidColorBrush(Colors.Black)
                bdrHeader.HorizontalAlignment = HorizontalAlignment.Stretch
                bdrHeader.VerticalAlignment = VerticalAlignment.Top
                bdrHeader.Height = RowH
                bdrHeader.Width = ColW
                If ColCounter >= HeaderRowStartIndex Then
                    Dim TXTHeader As New TextBlock
                    TXTHeader.HorizontalAlignment = HorizontalAlignment.Center
                    TXTHeader.VerticalAlignment = VerticalAlignment.Bottom
                    TXTHeader.FontWeight = FontWeights.Normal
                    TXTHeader.FontSize = HeaderFontSize
                    Dim TempString As String
                    TempString = Column.ColumnName
                    ' A line break is inserted after each hyphen in the column name; LineHeight 10
                    ' with BlockLineHeight keeps the wrapped lines close together.
                    AddLineBreaks(TempString)
                    TXTHeader.LineHeight = 10
                    TXTHeader.LineStackingStrategy = LineStackingStrategy.BlockLineHeight
                    TXTHeader.Text = TempString
                    bdrHeader.Background = New SolidColorBrush(Colors.LightGray)
                    bdrHeader.Child = TXTHeader
                    ' Without spanning, each label goes at its own column offset. With spanning,
                    ' each label is placed at the table's left edge, stretched to TableWidth and
                    ' centred vertically.
                    If HeaderRowSpan = False Then
                        bdrHeader.Margin = New Thickness(LeftMargin + ColCount, TopMargin, 0, 0)
                    Else
                        bdrHeader.Margin = New Thickness(LeftMargin, TopMargin, 0, 0)
                        bdrHeader.Width = TableWidth
                        TXTHeader.VerticalAlignment = VerticalAlignment.Center
                    End If
                    CanvChild.Children.Add(bdrHeader)
                    ColCount = ColCount + ColW
                Else
                    bdrHeader.Width = FirstColWidth
                    bdrHeader.Background = New SolidColorBrush(Colors.LightGray)
                    bdrHeader.Margin = New Thickness(LeftMargin, TopMargin, 0, 0)
                    CanvChild.Children.Add(bdrHeader)
                End If
                ColCounter = ColCounter + 1
            Next
            ' Data rows start one row below the header, and the column offset starts again at 0.
            RowTop = RowTop + RowH
            ColCount = 0
        End If
        Dim SelIPACons As DataRow
        For Each SelIPACons In DTable.Rows
            For i = 0 To DTable.Columns.Count - 1
                Dim TXTIPACons As New TextBlock
                Dim bdrCons As New Border
                Dim Grid1 As New Canvas
                Grid1.HorizontalAlignment = HorizontalAlignment.Stretch
                Grid1.Margin = New Thickness(0)
                bdrCons.BorderThickness = New Thickness(0.25)
                bdrCons.Padding = New Thickness(0)
                bdrCons.BorderBrush = New SolidColorBrush(Colors.Black)
                bdrCons.HorizontalAlignment = HorizontalAlignment.Stretch
                bdrCons.VerticalAlignment = VerticalAlignment.Top
                bdrCons.Height = RowH
                If i = 0 AndAlso HeaderColumn Then
                    bdrCons.Width = FirstColWidth
                Else
                    bdrCons.Width = ColW
                End If
                ' VB compares a String with Nothing as an empty string, so both DBNull and "" end
                ' here in the grey cell branch; its click handler sees empty text and activates
                ' the application.
                If Not IsDBNull(SelIPACons(i)) AndAlso SelIPACons(i) <> Nothing Then
                    TXTIPACons.Margin = New Thickness(0)
                    TXTIPACons.Padding = New Thickness(0)
                    TXTIPACons.FontSize = FontSize
                    ' Row label cell: grey, left-aligned text at FontSize, no border, not
                    ' clickable.
                    If i = 0 And HeaderColumn = True Then
                        TXTIPACons.HorizontalAlignment = HorizontalAlignment.Left
                        TXTIPACons.VerticalAlignment = VerticalAlignment.Center
                        TXTIPACons.FontWeight = FontWeights.Normal
                        TXTIPACons.Text = SelIPACons(i)
                        bdrCons.Background = New SolidColorBrush(Colors.LightGray)
                        bdrCons.BorderThickness = New Thickness(0)
                        bdrCons.Padding = New Thickness(2)
                        Grid1.Children.Add(TXTIPACons)
                        bdrCons.Child = Grid1
                    Else
                        'Place lbls in middle of row based on how many characters there are in the row string
                        Dim TempString As String
                        TempString = SelIPACons(i)
                        Dim LenString As Integer = 1
                        ' LenString is the number of equal slots the cell width is cut into. With
                        ' LBLinCell false only non-space characters count; with true the full
                        ' length counts. Example "p b", true: three slots of ColW/3, with p at 0
                        ' and b at ColW/3, because a space takes a slot but does not advance
                        ' TBWidth.
                        If LBLinCell = False Then
                            ' A cell made only of spaces gives 0 here, and the Decimal division
                            ' ColW / LenString below would then throw, so such cells need at least
                            ' one non-space character.
                            CountWords(TempString, LenString)
                        Else
                            LenString = TempString.Length
                        End If
                        TXTIPACons.FontFamily = MainFont
                        Dim TBWidth As Integer = 0
                        Dim TBHeight As Integer = 0
                        ' For Each over a String yields one Char at a time, so a base letter and a
                        ' combining mark become separate slots unless FullLengthStringinCell is
                        ' set.
                        For Each Element In TempString
                            Dim TempChar As String
                            Dim ElementWidth As Decimal
                            TempChar = Element
                            ' In full-length mode the whole string fills one slot as wide as the
                            ' column, and the loop leaves after its first pass.
                            If FullLengthStringinCell = True Then
                                TempChar = TempString
                                ElementWidth = ColW
                            Else
                                TempChar = Element
                                ElementWidth = ColW / LenString
                            End If
                            Dim bdrCons2 As New Border
                            bdrCons2.Width = ElementWidth
                            ' TBHeight is never changed, so each slot is a full row high and sits
                            ' at the top of the cell.
                            bdrCons2.Height = RowH - TBHeight
                            bdrCons2.BorderThickness = New Thickness(0)
                            bdrCons2.Padding = New Thickness(0)
                            bdrCons2.BorderBrush = New SolidColorBrush(Colors.Black)
                            bdrCons2.Background = New SolidColorBrush(Colors.White)
                            bdrCons2.HorizontalAlignment = HorizontalAlignment.Center
                            bdrCons2.VerticalAlignment = VerticalAlignment.Top
                            ' The left margin TBWidth moves the slot right inside the Grid1 canvas
                            ' past the slots already placed in this cell.
                            bdrCons2.Margin = New Thickness(TBWidth, TBHeight, ElementWidth - TBWidth, TBHeight)
                            Dim TXTIPACons2 As New TextBlock
                            TXTIPACons2.TextAlignment = TextAlignment.Center
                            TXTIPACons2.VerticalAlignment = VerticalAlignment.Center
                            TXTIPACons2.Padding = New Thickness(0)
                            TXTIPACons2.FontFamily = MainFont
                            TXTIPACons2.FontSize = MainFontSize
                            If TempChar <> " " Then
                                ' "*" makes an empty, clickable slot that takes its own place, so the
                                ' next symbol is placed beside it.
                                If TempChar = "*" Then
                                    Grid1.Background = New SolidColorBrush(Colors.White)
                                    TXTIPACons2.Text = ""
                                    bdrCons2.Child = TXTIPACons2
                                    TBWidth = TBWidth + ElementWidth
                                    Grid1.Children.Add(bdrCons2)
                                    bdrCons.Child = Grid1
                                    AddHandler TXTIPACons2.MouseLeftButtonDown, AddressOf LBLclick
                                Else
                                    TXTIPACons2.Text = TempChar
                                    bdrCons2.Child = TXTIPACons2
                                    TBWidth = TBWidth + ElementWidth
                                    Grid1.Background = New SolidColorBrush(Colors.White)
                                    bdrCons2.Child = TXTIPACons2
                                    Grid1.Children.Add(bdrCons2)
                                    bdrCons.Child = Grid1
                                    ' Real symbols get the hover pair and the click handler; the
                                    ' blank "*" slot above only gets the click, which activates
                                    ' the application because its text is empty.
                                    AddHandler TXTIPACons2.MouseEnter, AddressOf ChangeCursorOn
                                    AddHandler TXTIPACons2.MouseLeave, AddressOf ChangeCursorOff
                                    AddHandler TXTIPACons2.MouseLeftButtonDown, AddressOf LBLclick
                                End If
                            End If
                            If FullLengthStringinCell = True Then Exit For
                        Next

                    End If
                Else
                    bdrCons.Background = New SolidColorBrush(Colors.Gray)
                    TXTIPACons.Text = ""
                    bdrCons.Child = TXTIPACons
                    AddHandler TXTIPACons.MouseLeftButtonDown, AddressOf LBLclick
                End If
                ' The cell's position comes only from its margin: LeftMargin plus the running
                ' column offset, and TopMargin plus the running row offset.
                bdrCons.Margin = New Thickness(LeftMargin + ColCount, TopMargin + RowTop, 0, 0)
                CanvChild.Children.Add(bdrCons)
                ' The label column advances the offset by its own fixed width; every other column
                ' advances it by ColW.
                If i = 0 AndAlso HeaderColumn = True Then
                    ColCount = ColCount + FirstColWidth
                Else
                    ColCount = ColCount + ColW
                End If
            Next
            RowTop = RowTop + RowH
            ColCount = 0
        Next
        ' The child canvas is attached once it is filled. WPF allows one parent per element, so
        ' calling this again with the same child canvas would throw.
        CanvParent.Children.Add(CanvChild)

    End Sub
    ''' <summary>
    ''' Clears the border styling of each Border in the vowel canvas and makes its background
    ''' Transparent, so ChangeCursorOff restores Transparent through PrevColor. Handlers go only on
    ''' borders whose child is a TextBlock.
    ''' </summary>
    Public Sub AddHandlersVowels()

        'it is not a dataset- its a canvas directly with bdrs in it
        For Each ElementUnknown In CanvasVowelSymbols.Children
            If TypeOf (ElementUnknown) Is Border Then
                Dim SelBdrElement As Border = ElementUnknown
                SelBdrElement.BorderThickness = New Thickness(0)
                SelBdrElement.Background = New SolidColorBrush(Colors.Transparent)
                SelBdrElement.Effect = Nothing
                If TypeOf (SelBdrElement.Child) Is TextBlock Then
                    Dim TextBlock1 As TextBlock = SelBdrElement.Child
                    AddHandler TextBlock1.MouseLeftButtonDown, AddressOf LBLclick
                    AddHandler TextBlock1.MouseEnter, AddressOf ChangeCursorOn
                    AddHandler TextBlock1.MouseLeave, AddressOf ChangeCursorOff
                End If
            End If
        Next


    End Sub
    ''' <summary>
    ''' Builds a copy of Str with a line break after each hyphen, so "a-b" becomes "a-", a new line,
    ''' then "b". StrResult starts as Nothing, which VB concatenates as "", and an empty Str comes
    ''' back as Nothing.
    ''' </summary>
    Public Sub AddLineBreaks(ByRef Str As String)
        Dim StrResult As String
        For Each Element In Str
            If Element = "-" Then StrResult = StrResult + Element + vbNewLine Else StrResult = StrResult + Element
        Next
        Str = StrResult
    End Sub
    ''' <summary>
    ''' Counts characters other than a space, despite the name: "p b" gives 2, and an empty or
    ''' all-space string gives 0.
    ''' </summary>
    Public Sub CountWords(ByVal TXTStr As String, ByRef Count As Integer)
        Count = 0
        For Each Char1 In TXTStr
            If Char1 <> " " Then
                Count = Count + 1
            End If
        Next

    End Sub


    Private Sub SliderWindow_Activated(sender As Object, e As EventArgs) Handles Me.Activated

    End Sub

    ''' <summary>
    ''' Enlarges the text by 5, makes it bold and blue, lifts it by MarginBottomonMouseEnter and
    ''' shows a hand cursor. Font size passes through an Integer, so fractional sizes are rounded
    ''' first.
    ''' </summary>
    Public Sub VowelGridCursorOn(TXTBlock As TextBlock, e As Input.MouseEventArgs)
        Dim TXTBlockFontsize As Integer
        TXTBlockFontsize = TXTBlock.FontSize
        TXTBlock.Foreground = New SolidColorBrush(Colors.Blue)
        TXTBlock.FontWeight = FontWeights.Bold
        TXTBlock.FontSize = TXTBlockFontsize + 5
        Dim LeftMargin As Integer
        Dim RightMargin As Integer
        Dim TopMargin As Integer
        Dim BottomMargin As Integer
        LeftMargin = TXTBlock.Margin.Left
        TopMargin = TXTBlock.Margin.Top
        RightMargin = TXTBlock.Margin.Right
        BottomMargin = TXTBlock.Margin.Bottom

        TXTBlock.Margin = New Thickness(LeftMargin, TopMargin - MarginBottomonMouseEnter, RightMargin, BottomMargin)
        Me.Cursor = Input.Cursors.Hand

    End Sub
    ''' <summary>
    ''' Undoes VowelGridCursorOn. The size is set to the current size + 5 and then to the current
    ''' size − 5, so a hovered 23 ends at 18. The lift is removed by adding the same top margin
    ''' back.
    ''' </summary>
    Public Sub VowelGridCursorOFf(TXTBlock As TextBlock, e As Input.MouseEventArgs)
        Dim TXTBlockFontsize As Integer
        TXTBlockFontsize = TXTBlock.FontSize
        TXTBlock.Foreground = New SolidColorBrush(Colors.Black)
        TXTBlock.FontWeight = FontWeights.Normal
        TXTBlock.FontSize = TXTBlockFontsize + 5
        Dim LeftMargin As Integer
        Dim RightMargin As Integer
        Dim TopMargin As Integer
        Dim BottomMargin As Integer
        LeftMargin = TXTBlock.Margin.Left
        TopMargin = TXTBlock.Margin.Top
        RightMargin = TXTBlock.Margin.Right
        BottomMargin = TXTBlock.Margin.Bottom
        TXTBlock.FontSize = TXTBlockFontsize - 5
        TXTBlock.Margin = New Thickness(LeftMargin, TopMargin + MarginBottomonMouseEnter, RightMargin, BottomMargin)
        Me.Cursor = Input.Cursors.Arrow

    End Sub
    ''' <summary>
    ''' Reverses ChangeCursorOn for a cell. A hovered 23 shrinks back to 18, the parent border gets
    ''' the background saved in PrevColor, and the drop shadow is removed. The margin is reset to
    ''' zero rather than offset back.
    ''' </summary>
    Public Sub ChangeCursorOff(TXTBlock As TextBlock, e As Input.MouseEventArgs)
        Dim TXTBlockFontsize As Integer
        TXTBlockFontsize = TXTBlock.FontSize
        TXTBlock.Foreground = New SolidColorBrush(Colors.Black)
        TXTBlock.FontWeight = FontWeights.Normal
        TXTBlock.FontSize = TXTBlockFontsize - 5
        Me.Cursor = Input.Cursors.Arrow
        If TypeOf (TXTBlock.Parent) Is Border Then
            Dim ParentBorder As Border = TXTBlock.Parent
            ParentBorder.BorderThickness = New Thickness(0)
            ParentBorder.Background = PrevColor
            ParentBorder.Effect = Nothing
        End If
        TXTBlock.Margin = New Thickness(0)


    End Sub
    ''' <summary>
    ''' Highlights a symbol: 5 points larger, bold and blue. The parent border's current background
    ''' is stored in PrevColor before it is replaced with WhiteSmoke and given a thin shadow, and
    ''' the text is lifted MarginBottomonMouseEnter pixels through a negative top margin.
    ''' </summary>
    Public Sub ChangeCursorOn(TXTBlock As TextBlock, e As Input.MouseEventArgs)
        Dim TXTBlockFontsize As Integer
        TXTBlockFontsize = TXTBlock.FontSize
        TXTBlock.Foreground = New SolidColorBrush(Colors.Blue)
        TXTBlock.FontWeight = FontWeights.Bold
        TXTBlock.FontSize = TXTBlockFontsize + 5
        Me.Cursor = Input.Cursors.Hand
        If TypeOf (TXTBlock.Parent) Is Border Then
            Dim ParentBorder As Border = TXTBlock.Parent
            ParentBorder.BorderThickness = New Thickness(0.25)
            PrevColor = ParentBorder.Background
            ParentBorder.Background = New SolidColorBrush(Colors.WhiteSmoke)
            Dim Shadow As New Media.Effects.DropShadowEffect
            Shadow.Opacity = 0.5
            Shadow.BlurRadius = 3
            Shadow.ShadowDepth = 0.5
            ParentBorder.Effect = Shadow
        End If
        TXTBlock.Margin = New Thickness(0, 0 - MarginBottomonMouseEnter, 0, 0)

    End Sub
    ''' <summary>
    ''' Wired with AddHandler by relaxed delegate conversion, so the sender arrives typed as
    ''' TextBlock. Non-empty text goes to the application as the chosen symbol; empty slots call
    ''' ActiveWindow.ActivateApplication instead.
    ''' </summary>
    Public Sub LBLclick(TXTBlock As TextBlock, e As Input.MouseEventArgs)
        If TXTBlock.Text <> "" Then
            My.Application.ChangeCharacterMouseClick(TXTBlock.Text)
        Else
            ActiveWindow.ActivateApplication()
        End If
    End Sub
    ''' <summary>
    ''' CanvasCons visibility serves as the current-view flag; after the switch, the button text
    ''' names the view it will switch to next.
    ''' </summary>
    Public Sub ShowHide()
        If CanvasCons.Visibility = Visibility.Hidden Then
            ShowMain()
            BTNShow.Content = "Show Diacritics, Suprasegmentals, & Tones"
        Else
            ShowAlternate() : BTNShow.Content = "Show Consonants & Vowels"
        End If
    End Sub
    ''' <summary>
    ''' Shows the consonant, clicks, implosives and vowel canvases and hides all the others, then
    ''' sets the three heading texts and moves the first heading to 40 pixels left of CanvasMain's
    ''' centre.
    ''' </summary>
    Public Sub ShowMain()
        CanvasVoicedImplosives.Visibility = Visibility.Visible
        CanvasClicks.Visibility = Visibility.Visible
        CanvasCons.Visibility = Visibility.Visible
        CanvasVowelSymbols.Visibility = Visibility.Visible
        CanvasOtherConsonants.Visibility = Visibility.Hidden
        CanvDiacritics1.Visibility = Visibility.Hidden
        CanvDiacritics2.Visibility = Visibility.Hidden
        CanvDiacritics3.Visibility = Visibility.Hidden
        CanvDiacritics4.Visibility = Visibility.Hidden
        CanvTones1.Visibility = Visibility.Hidden
        CanvTones2.Visibility = Visibility.Hidden
        TXTBlock_Canvas1.Text = "Consonants"
        TXTBlock_Canvas2.Text = "Other Symbols"
        TXTBlock_Canvas3.Text = "Vowels"
        Canvas.SetLeft(TXTBlock_Canvas1, (CanvasMain.ActualWidth / 2) - 40)

    End Sub
    Public Sub ShowAlternate()
        'What GUI shows when set to show Tones / diacritics etc
        CanvasVoicedImplosives.Visibility = Visibility.Hidden
        CanvasClicks.Visibility = Visibility.Hidden
        CanvasCons.Visibility = Visibility.Hidden
        CanvasVowelSymbols.Visibility = Visibility.Hidden
        CanvasOtherConsonants.Visibility = Visibility.Visible
        CanvDiacritics1.Visibility = Visibility.Visible
        CanvDiacritics2.Visibility = Visibility.Visible
        CanvDiacritics3.Visibility = Visibility.Visible
        CanvDiacritics4.Visibility = Visibility.Visible
        CanvTones1.Visibility = Visibility.Visible
        CanvTones2.Visibility = Visibility.Visible
        TXTBlock_Canvas1.Text = "Diacritics & Suprasegmentals"
        TXTBlock_Canvas2.Text = "Other Symbols"
        TXTBlock_Canvas3.Text = "Tones"
        Canvas.SetLeft(TXTBlock_Canvas1, (CanvasMain.ActualWidth / 2) - 75)
    End Sub

    ''' <summary>
    ''' Any mouse button press anywhere on the window calls ActiveWindow.ActiveWindowCheck.
    ''' </summary>
    Private Sub SliderWindow_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.MouseDown
        ActiveWindow.ActiveWindowCheck()
    End Sub

    Private Sub BTNShow_Click(sender As Object, e As RoutedEventArgs) Handles BTNShow.Click
        ShowHide()
    End Sub


End Class
