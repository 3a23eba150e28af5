Imports Xunit
Imports velvaNex.DataBase
Imports iMESWIPReleaseLogHandler.clsLotReleaseLogHandle

''' <summary>
''' The lot release log: the statements clsLotReleaseLogHandle builds, run as a caller runs them
''' (017, one transaction), and the rows read back.
''' </summary>
Public Class ReleaseLogTests

    ''' <summary>
    ''' The fixed event time has no fraction of a second, so the value read back can be compared for
    ''' exact equality.
    ''' </summary>
    Private Shared ReadOnly EventTime As New Date(2026, 3, 5, 14, 7, 9)

    ''' <summary>A lot in tblWIPLotBasis / tblWIPLotState whose state the log fills in.</summary>
    Private Shared Sub AddLot(ByVal id As String)
        ' The lot rows supply what the log copies: product from the base lot, and serials,
        ' quantities and OP from the lot state.
        Sql("Insert Into tblWIPLotBasis (BaseLotNo, ProductNo, ProductVersion) Values (:p0, 'PRD1', 'V1')", "B" & id)
        Sql("Insert Into tblWIPLotState (LotNo, BaseLotNo, LotSerial, LogGroupSerial, CurQty, CurUnitNo, SysQty, SysUnitNo, LotStamp, OPNo, NodeId) " &
            "Values (:p0, :p1, :p2, :p3, 25, 'PCS', 25, 'PCS', 1, 'OP10', 'N1')", "L" & id, "B" & id, "LS" & id, "LG" & id)
    End Sub

    ''' <summary>
    ''' Run collects the statements into one Collection and makes no call when the list is empty.
    ''' </summary>
    Private Shared Sub Run(ByVal statements As IEnumerable(Of String))
        Dim col As New Collection
        For Each s As String In statements
            col.Add(s)
        Next
        If col.Count > 0 Then iMESSql.ExecuteSQLNoneQuery_UPD(DbType, Conn, col)
    End Sub

    ''' <summary>
    ''' Each delete matches nothing when its rows are missing, so Cleanup works after a failure at
    ''' any step.
    ''' </summary>
    Private Shared Sub Cleanup(ByVal id As String)
        Sql("Delete From tblWIPReleaseLog Where LotNo = :p0", "L" & id)
        Sql("Delete From tblWIPReleaseLogComponent Where LotSerial = :p0", "LS" & id)
        Sql("Delete From tblWIPReleaseLogBIN Where LotSerial = :p0", "LS" & id)
        Sql("Delete From tblWIPLotState Where LotNo = :p0", "L" & id)
        Sql("Delete From tblWIPLotBasis Where BaseLotNo = :p0", "B" & id)
    End Sub

    <Fact>
    Public Sub Release_log_of_a_lot_is_written_with_components_and_bins_and_read_back()
        Dim id As String = NewId()
        Try
            AddLot(id)
            Dim handle As New clsLotReleaseLogHandle(7, "tester", EventTime)
            ' The bin columns come from the database for this type, here BIN1 and BIN2, and the
            ' test then sets their quantities.
            Dim bins As Dictionary(Of String, Integer) = handle.funGetBinColumns(DbType)
            Assert.Equal({"BIN1", "BIN2"}, bins.Keys.OrderBy(Function(k) k).ToArray())
            bins("BIN1") = 20
            bins("BIN2") = 5
            ' C1 has 10 in, 9 good and 1 scrap, and C2 has 10 in and 10 good, so the sorted first
            ' row must show scrap 1.
            Dim components As New List(Of clsComponentData) From {
                New clsComponentData("C1" & id, "PCS", 0) With {.In_GoodQty = 10, .Out_GoodQty = 9, .Out_ScrapQty = 1},
                New clsComponentData("C2" & id, "PCS", 0) With {.In_GoodQty = 10, .Out_GoodQty = 10, .Out_ScrapQty = 0}}

            ' Four statements come back: one log row, one row for each of the two components, and
            ' one bin row.
            Dim statements As List(Of String) = handle.funCreateSQL(LotData:=New clsLotData With {.CurQty = 24}, ComponentDataList:=components,
                                                                    BinData:=New clsBinData(bins), LotNo:="L" & id, SysActiveId:=100, ReferenceLotNo:="L" & id)
            Assert.Equal(4, statements.Count)
            Run(statements)

            Dim log As DataRow = Table("Select * From tblWIPReleaseLog Where LotNo = :p0", "L" & id).Rows(0)
            Assert.Equal("LS" & id, log("LotSerial"))
            Assert.Equal("LG" & id, log("LogGroupSerial"))
            Assert.Equal("PRD1", log("ProductNo"))
            Assert.Equal("OP10", log("OPNo"))
            ' CurQty is the 24 given in LotData, while SysQty is the 25 taken from the lot state.
            Assert.Equal(24D, CDec(log("CurQty")))
            Assert.Equal(25D, CDec(log("SysQty")))
            ' As the lot's first activity, the log row gets sequence 1.
            Assert.Equal(1, CInt(log("SysActiveSequence")))
            Assert.Equal(EventTime, CDate(log("EventTime")))

            Dim comps As DataTable = Table("Select * From tblWIPReleaseLogComponent Where LotSerial = :p0 Order By ComponentNo", "LS" & id)
            Assert.Equal(2, comps.Rows.Count)
            Assert.Equal("LG" & id, comps.Rows(0)("LogGroupSerial"))
            Assert.Equal(1D, CDec(comps.Rows(0)("Out_ScrapQty")))
            Dim bin As DataRow = Table("Select * From tblWIPReleaseLogBIN Where LotSerial = :p0", "LS" & id).Rows(0)
            Assert.Equal(20D, CDec(bin("BIN1")))
            Assert.Equal(5D, CDec(bin("BIN2")))

            ' These deletes remove the lot serial's component and bin rows and leave the log row
            ' in place.
            Run({handle.funCreateDeleteComponentSQL("LS" & id), handle.funCreateDeleteBinSQL("LS" & id)})
            Assert.Equal(0, Table("Select * From tblWIPReleaseLogComponent Where LotSerial = :p0", "LS" & id).Rows.Count)
            Assert.Equal(0, Table("Select * From tblWIPReleaseLogBIN Where LotSerial = :p0", "LS" & id).Rows.Count)
        Finally
            Cleanup(id)
        End Try
    End Sub

    <Fact>
    Public Sub A_second_activity_logs_only_new_components_as_a_batch_and_no_second_bin_row()
        Dim id As String = NewId()
        Try
            AddLot(id)
            Dim handle As New clsLotReleaseLogHandle(7, "tester", EventTime)
            Dim bins As New Dictionary(Of String, Integer) From {{"BIN1", 3}}
            ' The first activity writes the log row, C1 and the single bin row.
            Run(handle.funCreateSQL(ComponentDataList:=New List(Of clsComponentData) From {New clsComponentData("C1" & id)},
                                    BinData:=New clsBinData(bins), LotNo:="L" & id, SysActiveId:=100, ReferenceLotNo:="L" & id))

            ' A fresh oSQLContent holds only the batch of the second call.
            handle.oSQLContent = New Dictionary(Of UInt32, _SQLContent)
            Dim statements As List(Of String) = handle.funCreateSQL(ComponentDataList:=New List(Of clsComponentData) From {New clsComponentData("C1" & id), New clsComponentData("C2" & id)},
                                                                    BinData:=New clsBinData(bins), LotNo:="L" & id, SysActiveId:=101, ReferenceLotNo:="L" & id)
            ' The single statement is the second log row: C1 is already logged, C2 goes into the
            ' oSQLContent batch, and no bin row is built again.
            Assert.Equal(1, statements.Count)
            Run(statements)
            ' The batch in oSQLContent runs in its own call, after the returned statements.
            iMESSql.ExecuteSQLNoneQuery_ArrayBinding(DbType, Conn, handle.oSQLContent)

            ' The second activity gets sequence 2 after the first one's 1.
            Assert.Equal({1, 2}, Table("Select SysActiveSequence From tblWIPReleaseLog Where LotNo = :p0 Order By SysActiveSequence", "L" & id).
                                    AsEnumerable().Select(Function(r) CInt(r(0))).ToArray())
            Assert.Equal({"C1" & id, "C2" & id}, Table("Select ComponentNo From tblWIPReleaseLogComponent Where LotSerial = :p0 Order By ComponentNo", "LS" & id).
                                    AsEnumerable().Select(Function(r) r(0).ToString).ToArray())
            Assert.Equal(1, Table("Select * From tblWIPReleaseLogBIN Where LotSerial = :p0", "LS" & id).Rows.Count)
        Finally
            Cleanup(id)
        End Try
    End Sub

    <Fact>
    Public Sub Missing_activity_id_or_component_number_is_refused()
        Dim id As String = NewId()
        Try
            AddLot(id)
            Dim handle As New clsLotReleaseLogHandle(7, "tester", EventTime)
            Assert.Equal("SysActiveId Not Found", Assert.ThrowsAny(Of Exception)(Function() handle.funCreateSQL(LotNo:="L" & id)).Message)
            ' A handle built without an event time refuses even when an activity id is given.
            Assert.Equal("EventTime Not Found", Assert.ThrowsAny(Of Exception)(Function() New clsLotReleaseLogHandle(7, "tester").funCreateSQL(LotNo:="L" & id, SysActiveId:=1)).Message)
            Assert.Equal("ComponentNo Not Found", Assert.ThrowsAny(Of Exception)(
                         Function() handle.funCreateSQL(ComponentDataList:=New List(Of clsComponentData) From {New clsComponentData("")}, LotNo:="L" & id, SysActiveId:=1)).Message)
            ' No lot state row exists for "X" & id, so there is no lot serial for the bin row.
            Assert.Equal("LotSerial Not Found", Assert.ThrowsAny(Of Exception)(
                         Function() handle.funCreateSQL(BinData:=New clsBinData(New Dictionary(Of String, Integer)), LotNo:="X" & id, SysActiveId:=1)).Message)
        Finally
            Cleanup(id)
        End Try
    End Sub

    ''' <summary>A handle whose add-on type, named after this class, only its own calls find.</summary>
    Public Class AddOnHandle
        Inherits clsLotReleaseLogHandle
    End Class

    <Fact>
    Public Sub An_add_on_builds_the_statements_that_are_returned_and_handed_on()
        ' The names follow one pattern: the assembly and namespace add "_C" to
        ' iMESWIPReleaseLogHandler, the class to AddOnHandle and the method to funCreateSQL, and
        ' the file lands in a bin folder under the base directory.
        Dim dll As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin", "iMESWIPReleaseLogHandler_C.dll")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(dll))
        ' funCreateSQL_C takes fourteen object parameters, and the ninth receives the lot number,
        ' from which it builds its one statement.
        Dim built = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(New CodeDom.Compiler.CompilerParameters({"System.dll"}, dll),
            "namespace iMESWIPReleaseLogHandler_C { public class AddOnHandle_C { public System.Collections.Generic.List<string> funCreateSQL_C(" &
            "object a, object b, object c, object d, object e, object f, object g, object h, object lotNo, object i, object j, object k, object l, object m) " &
            "{ return new System.Collections.Generic.List<string> { ""Insert "" + lotNo }; } } }")
        ' An empty error list separates a failed compile from a failure to find the add-on.
        Assert.Empty(built.Errors)
        Try
            ' ColSQL starts as an empty Collection so that the statements handed on can be read
            ' back.
            Dim handle As New AddOnHandle With {.ColSQL = New Collection}
            Assert.Equal({"Insert L1"}, handle.funCreateSQL(LotNo:="L1").ToArray())
            ' Collection indexes start at 1, so (1) is the first and only statement.
            Assert.Equal("Insert L1", handle.ColSQL(1))
        Finally
            IO.File.Delete(dll)
        End Try
    End Sub

End Class
