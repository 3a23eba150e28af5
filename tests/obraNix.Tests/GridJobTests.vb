Imports System.IO
Imports System.IO.Compression
Imports System.Resources
Imports COM_Kit
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports NPOI.SS.UserModel
Imports obraNix
Imports Xunit

''' <summary>The grid control's jobs, as a screen hosting it and its user meet them (under xvfb-run).</summary>
Public Class GridJobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own Host, with
    ''' its own temporary folder and forms.
    ''' </summary>
    Private ReadOnly h As New Host()

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes out the Host: its answering timers and shown forms are disposed and its folder is
        ' deleted with everything the test wrote there.
        h.Dispose()
    End Sub

    ''' <summary>
    ''' Refreshes the grid and pumps pending messages so the record counter has caught up with the
    ''' bound rows, then reads the Value of the control's private "numRecords" editor.
    ''' </summary>
    Private Shared Function Records(ByVal g As obraNixControl) As Object
        g.obraNix.Refresh()
        Application.DoEvents()
        Return Host.Part(Of Infragistics.Win.UltraWinEditors.UltraNumericEditor)(g, "numRecords").Value
    End Function

    <Fact>
    Public Sub ShowsADataTableAndADataViewWithTheRecordCount()
        ' Host.Items has six rows, and row 2 is PO1002 "bolt long".
        Dim g = h.Show(Host.Items())
        Assert.Equal(6, g.obraNix.Rows.Count)
        Assert.Equal("bolt long", g.obraNix.Rows(2).Cells("itemname").Value)
        Assert.Equal(6, Records(g))
        Dim activated As New List(Of Object)
        ' Records the ItemNo of the active row each time a row is activated, so a single change of
        ' ActiveRow should add exactly one entry.
        AddHandler g.obraNix_AfterRowActivate, Sub(s, e) activated.Add(g.obraNix.ActiveRow.Cells("ItemNo").Value)
        g.obraNix.ActiveRow = g.obraNix.Rows(3)
        Assert.Equal(New Object() {"PO1003"}, activated.ToArray())

        ' Qty > 5 keeps the rows with 6, 9, 12 and 15, so the DataView shows four rows and the
        ' counter reads 4.
        Dim view As New DataView(Host.Items()) With {.RowFilter = "Qty > 5"}
        g = h.Show(view)
        Assert.Equal(4, g.obraNix.Rows.Count)
        Assert.Equal(4, Records(g))
    End Sub

    <Fact>
    Public Sub ContextMenuCopiesGroupsFiltersFixesHidesAndExpands()
        Dim g = h.Show(Host.Items())
        Dim layout = g.obraNix.DisplayLayout
        ' Rows 1 and 2 (PO1001 and PO1002) are selected, and the copied text is the header line
        ' followed by those two rows, tab-separated, each line ending in CrLf.
        g.obraNix.Rows(1).Selected = True
        g.obraNix.Rows(2).Selected = True
        Host.Menu(g, "mitCopy")
        Assert.Equal("ItemNo" & vbTab & "ItemName" & vbTab & "Line" & vbTab & "Qty" & vbCrLf &
                     "PO1001" & vbTab & "Nut" & vbTab & "L1" & vbTab & "3" & vbCrLf &
                     "PO1002" & vbTab & "bolt long" & vbTab & "L2" & vbTab & "6" & vbCrLf, Clipboard.GetText())

        ' The same menu item toggles: the first click hides the group-by box and turns grouping
        ' off, and the second click shows the box again.
        Host.Menu(g, "mitHideGroupHead")
        Assert.True(layout.GroupByBox.Hidden)
        Assert.Equal(DefaultableBoolean.False, layout.Override.AllowGroupBy)
        Host.Menu(g, "mitHideGroupHead")
        Assert.False(layout.GroupByBox.Hidden)

        Host.Menu(g, "mitEnableFilter")
        Assert.Equal(DefaultableBoolean.True, layout.Override.AllowRowFiltering)
        Host.Menu(g, "mitEnableFixedColumn")
        Assert.True(layout.UseFixedHeaders)

        ' The header's right click picks the column that the hide item then works on.
        Host.RightClickHeader(g, "Qty")
        Host.Menu(g, "mitHiddenColumn")
        Assert.True(layout.Bands(0).Columns("Qty").Hidden)

        ' Grouping by Line gives one group row each for L1, L2 and L3, which is why three
        ' top-level rows are expected. The expand item then toggles all of them open and closed.
        layout.Bands(0).SortedColumns.Add(layout.Bands(0).Columns("Line"), False, True)
        Host.Menu(g, "mitExpandAll")
        Assert.Equal(3, g.obraNix.Rows.Count)
        Assert.All(g.obraNix.Rows.All, Sub(r) Assert.True(CType(r, UltraGridRow).Expanded))
        Host.Menu(g, "mitExpandAll")
        Assert.All(g.obraNix.Rows.All, Sub(r) Assert.False(CType(r, UltraGridRow).Expanded))
    End Sub

    ''' <summary>Translation files of COM_Kit for the Find message, in the host's folder.</summary>
    Private Sub TranslationFiles()
        ' Writes the two resource files into the host's folder, one for message names keyed by
        ' code and one for message texts. gAppPath is then pointed at that folder so the Find
        ' message is built from these files.
        Using w As New ResourceWriter(Path.Combine(h.Folder, "msg_name.resources"))
            w.AddResource("0000-200003", "Search done")
        End Using
        Using w As New ResourceWriter(Path.Combine(h.Folder, "mesresource.resources"))
            w.AddResource("HAS SEARCHED ALL THE RECORDS. THE SEARCH ITEM WAS NOT FOUND", "Nothing more found")
        End Using
        clsGlobalVariables.gAppPath = h.Folder
        clsGlobalVariables.gLanguageMode = ""
    End Sub

    <Fact>
    Public Sub FindsNextMatchDownAndUpByKindAndCase()
        TranslationFiles()
        Dim g = h.Show(Host.Items())
        ' The search starts after the active row PO1000, so PO1000's own "Bolt" is never the first
        ' hit.
        g.obraNix.ActiveRow = g.obraNix.Rows(0)
        ' The header's right click makes ItemName the column that Find searches.
        Host.RightClickHeader(g, "ItemName")
        Host.Menu(g, "mitFind")
        ' The Find dialog is held in the control's private m_searchForm field.
        Dim dlg As Form = CType(GetType(obraNixControl).GetField("m_searchForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(g), Form)
        Assert.True(dlg.Visible)
        ' Fills the dialog's fields, presses Find Next, and returns the ItemNo of the row that is
        ' active afterwards.
        Dim find = Function(text As String, content As obraNixControl.SearchContentEnum, direction As obraNixControl.SearchDirectionEnum, matchCase As Boolean) As Object
                       Host.Part(Of TextBox)(dlg, "txtFind").Text = text
                       Host.Part(Of ComboBox)(dlg, "cboMatch").SelectedIndex = content
                       Host.Part(Of ComboBox)(dlg, "cboSearch").SelectedIndex = direction
                       Host.Part(Of CheckBox)(dlg, "chkMatchCase").Checked = matchCase
                       Host.Part(Of Button)(dlg, "btnFindNext").PerformClick()
                       Return g.obraNix.ActiveRow.Cells("ItemNo").Value
                   End Function
        Dim anyPart = obraNixControl.SearchContentEnum.AnyPartOfField, whole = obraNixControl.SearchContentEnum.WholeField
        Dim down = obraNixControl.SearchDirectionEnum.Down, up = obraNixControl.SearchDirectionEnum.Up
        ' Trace from PO1000: any part, down, ignoring case gives "bolt long" (PO1002), then "Bolt"
        ' (PO1004). Up from there gives PO1002 again. Whole field, down reaches "Bolt" (PO1004),
        ' and matching case "BOLT" gives PO1005. Start of field, up from PO1005 gives PO1004.
        Assert.Equal("PO1002", find("bolt", anyPart, down, False))
        Assert.Equal("PO1004", find("bolt", anyPart, down, False))
        Assert.Equal("PO1002", find("bolt", anyPart, up, False))
        Assert.Equal("PO1004", find("bolt", whole, down, False))
        Assert.Equal("PO1005", find("BOLT", whole, down, True))
        Assert.Equal("PO1004", find("bol", obraNixControl.SearchContentEnum.StartOfField, up, False))

        ' The CType makes the ParamArray hold one Nothing element rather than being a Nothing
        ' array. The first modal dialog, the not-found message, is then simply closed.
        Dim seen = h.Answering(CType(Nothing, String))
        ' No ItemName is "Bolt long" with that casing, so the active row stays at PO1004 and a
        ' message box opens. Its empty title plus the code, the message name and the text make up
        ' the expected line.
        Assert.Equal("PO1004", find("Bolt long", anyPart, obraNixControl.SearchDirectionEnum.All, True))
        Assert.Equal(": 0000-200003 : Search done" & vbCrLf & "Nothing more found", Assert.Single(seen))
        Host.Part(Of Button)(dlg, "btnClose").PerformClick()
        Assert.False(dlg.Visible)
        ' Resets the shared path so later tests do not look for resources in a folder that Dispose
        ' deletes.
        clsGlobalVariables.gAppPath = Nothing
    End Sub

    <Fact>
    Public Sub ExportsXlsAndXlsxWithMergedCells()
        Dim g = h.Show(Host.Items())
        ' Always-merged cells should carry over into the workbook as merged regions for equal
        ' neighbouring values.
        g.obraNix.DisplayLayout.Override.MergedCellStyle = MergedCellStyle.Always
        For Each ext In {".xls", ".xlsx"}
            Dim file = Path.Combine(h.Folder, "items" & ext)
            ' Two answers: the file name is typed into the Save dialog and saved, then the result
            ' message is closed. seen(1) holds the second dialog's text.
            Dim seen = h.Answering(file, Nothing)
            Host.Menu(g, "mitExport")
            Assert.StartsWith(": Exported 6 rows", seen(1))
            Using fs = IO.File.OpenRead(file)
                Dim wb = WorkbookFactory.Create(fs)
                ' WorkbookFactory picks the workbook type from the file's content, not its name,
                ' so this checks that each extension gets its own format.
                Assert.Equal(If(ext = ".xls", "HSSFWorkbook", "XSSFWorkbook"), wb.GetType().Name)
                Dim sheet = wb.GetSheetAt(0)
                ' Sheet row 0 holds the headers and rows 1 to 6 the grid rows, so grid row 2 is
                ' sheet row 3 and PO1005's Qty 15 is sheet row 6, column 3.
                Assert.Equal("ItemName", sheet.GetRow(0).GetCell(1).StringCellValue)
                Assert.Equal("bolt long", sheet.GetRow(3).GetCell(1).StringCellValue)
                Assert.Equal(15, sheet.GetRow(6).GetCell(3).NumericCellValue)
                ' Line L1 in rows 1-2 and L2 in rows 3-5 of the sheet are merged; nothing else repeats in a column
                Assert.Equal({"C2:C3", "C4:C6"}, Enumerable.Range(0, sheet.NumMergedRegions).Select(Function(i) sheet.GetMergedRegion(i).FormatAsString()).OrderBy(Function(s) s).ToArray())
            End Using
        Next
        ' An xlsx file is a zip package whose content types list the spreadsheet main part.
        Using zip = ZipFile.OpenRead(Path.Combine(h.Folder, "items.xlsx"))
            Using r As New StreamReader(zip.GetEntry("[Content_Types].xml").Open())
                Assert.Contains("spreadsheetml.sheet.main+xml", r.ReadToEnd())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SavesTheLayoutRestoresItOnReopenAndClearsIt()
        Dim g = h.Show(Host.Items())
        Host.RightClickHeader(g, "Line")
        Host.Menu(g, "mitHiddenColumn")
        g.obraNix.DisplayLayout.Bands(0).Columns("ItemName").Width = 180
        Host.Menu(g, "mitSaveLayOut")
        ' The layout file is named after the user number, the form name and the control name,
        ' inside the control's LayOutFilePath.
        Dim file = Path.Combine(h.Folder, "IMES_frmObraNixTest.ugItems")
        Assert.True(IO.File.Exists(file))

        ' A new form with the same names loads the saved layout: Line stays hidden, Qty is
        ' untouched, and ItemName keeps its width of 180.
        g = h.Show(Host.Items())
        Assert.True(g.obraNix.DisplayLayout.Bands(0).Columns("Line").Hidden)
        Assert.False(g.obraNix.DisplayLayout.Bands(0).Columns("Qty").Hidden)
        Assert.Equal(180, g.obraNix.DisplayLayout.Bands(0).Columns("ItemName").Width)
        Host.Menu(g, "mitClearLayOut")
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub PrintPreviewOpensWithThePrintSettings()
        Dim g = h.Show(Host.Items())
        g.PrintPageHeader = "Items"
        g.PrintZoom = 0.5
        Dim header As String = Nothing, zoom As Double
        ' Captures the header and zoom that the control passes to the host when the preview is set
        ' up.
        AddHandler g.obraNix_InitializePrintPreview, Sub(s, e)
                                                         header = e.DefaultLogicalPageLayoutInfo.PageHeader
                                                         zoom = e.PrintPreviewSettings.Zoom
                                                     End Sub
        ' The page shown, looked at before the preview is closed: landscape, as the control's PrintLandscape (True) sets.
        Dim page As Size
        ' The print item opens a modal preview, so the click does not return until it closes. This
        ' faster timer reads the page image while the preview is open, before the 300 ms answering
        ' timer closes it.
        Dim look As New Timer With {.Interval = 100}
        AddHandler look.Tick, Sub()
                                  Dim preview = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
                                  If preview Is Nothing Then Return
                                  look.Stop()
                                  page = preview.Controls.OfType(Of Panel)().Single().Controls.OfType(Of PictureBox)().Single().Image.Size
                              End Sub
        look.Start()
        Dim seen = h.Answering(CType(Nothing, String))
        Host.Menu(g, "mitPrint")
        look.Dispose()
        ' The preview form has the title "Print Preview" and no message text, which gives the
        ' single entry seen.
        Assert.Equal("Print Preview: ", Assert.Single(seen))
        Assert.Equal("Items", header)
        Assert.Equal(0.5, zoom)
        ' 1100 by 850 is wider than tall, so the page is laid out landscape.
        Assert.Equal(New Size(1100, 850), page)
        ' A host that cancels stops the preview.
        AddHandler g.obraNix_InitializePrintPreview, Sub(s, e) e.Cancel = True
        seen = h.Answering(CType(Nothing, String))
        Host.Menu(g, "mitPrint")
        ' With no modal dialog, the answering timer never fires an answer, so nothing is seen.
        Assert.Empty(seen)
    End Sub
End Class
