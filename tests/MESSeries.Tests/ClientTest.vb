Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

''' <summary>
''' What the tests share: MESSeries' settings pointed at the service, QC items of their own on the server (keys made
''' per test), the measurement file MESSeries reads, and the message boxes noted and closed as a user would.
''' </summary>
Public MustInherit Class ClientTest
    Implements IDisposable

    Protected ReadOnly Service As Service
    Protected ReadOnly Shown As New List(Of String)
    Protected ReadOnly Key As String = "TMS" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
    Protected ReadOnly InputFile As String = Path.GetTempFileName()
    Protected Screen As MESSeries.frmOnlineControlChart
    Private ReadOnly Measurement As New DataSet("Measurement")
    Private WithEvents Watch As New System.Windows.Forms.Timer With {.Interval = 100}
    Protected Shared ReadOnly Start As New Date(2026, 3, 1, 8, 0, 0)

    Protected Sub New(service As Service)
        Me.Service = service
        MESSeries.modMain.MESWebServiceHost = service.HostName
        MESSeries.modMain.LanguageMode = ""
        MESSeries.modMain.UserNo = "TMSUSER"
        MESSeries.modMain.InputFile = InputFile
        Measurement.Tables.Add("Lot").Columns.Add("LotNo")
        Measurement.Tables("Lot").Rows.Add("LOT-" & Key)
        Measurement.Tables.Add("QCItem")
        For Each c As String In {"QCItemNo", "QCItemName", "ChartControl", "ChartType", "SampleSize", "FactorSerial", "CalType", "SpecLineType", "LimitLotNum", "ShowOrder"}
            Measurement.Tables("QCItem").Columns.Add(c)
        Next
        Measurement.Tables.Add("Factor")
        For Each c As String In {"QCItemNo", "FactorNo", "FactorValue", "FactorOnline"}
            Measurement.Tables("Factor").Columns.Add(c)
        Next
        Measurement.Tables.Add("TestValues")
        For Each c As String In {"QCItemNo", "SerialNo", "TestValue", "ComponentNo"}
            Measurement.Tables("TestValues").Columns.Add(c)
        Next
        Watch.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Screen IsNot Nothing Then Screen.Dispose()
        Watch.Dispose()
        File.Delete(InputFile)
        For Each t As String In {"QCChartBasis", "QCChartFactor", "QCChartDetailLog", "SPCVarFactorOnLine", "SPCVarDetailOnLine"}
            Service.Sql("DELETE FROM " & t & " WHERE FactorSerial LIKE @p0", Key & "%")
        Next
    End Sub

    ''' <summary>Notes the text of each message box and closes it.</summary>
    Private Sub Watch_Tick(sender As Object, e As EventArgs) Handles Watch.Tick
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
            If f.Modal Then
                Shown.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)) & "")
                f.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Next
    End Sub

    Protected Sub Pump(seconds As Double)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do While Date.Now < until
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' A QC item's chart on the server, FactorSerial Key+item: limits from Start minus a day for the trend (SPCID 0),
    ''' the X-bar (1) and the R/S graph (2 + chartType) as {US, LS, UCL, CL, LCL}, and one history subgroup per row of
    ''' history, hourly from Start, lots L1, L2...
    ''' </summary>
    Protected Sub AddChart(item As String, chartType As Integer, n As Integer, trend As Object(), xbar As Object(), graph As Object(), ParamArray history As Decimal()())
        Dim serial As String = Key & item
        Service.Sql("INSERT INTO QCChartBasis (QCItemNo, FactorSerial, SampleSize) VALUES (@p0, @p1, @p2)", serial, serial, n)
        Service.Sql("INSERT INTO QCChartFactor (FactorSerial, FactorNo, FactorValue) VALUES (@p0, 'MachineNo', @p1)", serial, "M-" & item)
        For Each l In {New With {.Id = 0, .V = trend}, New With {.Id = 1, .V = xbar}, New With {.Id = 2 + chartType, .V = graph}}
            Service.Sql("INSERT INTO QCChartDetailLog (FactorSerial, StartTime, SPCID, US, LS, UCL, CL, LCL) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
                        serial, Start.AddDays(-1), l.Id, If(l.V(0), DBNull.Value), If(l.V(1), DBNull.Value), l.V(2), l.V(3), l.V(4))
        Next
        For s As Integer = 1 To history.Length
            Dim spc As String = "S" & s.ToString("00000000")
            Service.Sql("INSERT INTO SPCVarFactorOnLine (FactorSerial, SPCSerial, QCItemNo, Creator, CreateDate, LotNo) VALUES (@p0, @p1, @p2, 'TMSUSER', @p3, @p4)",
                        serial, spc, serial, Start.AddHours(s), "L" & s)
            For i As Integer = 0 To history(s - 1).Length - 1
                Service.Sql("INSERT INTO SPCVarDetailOnLine (FactorSerial, SPCSerial, QCItemNo, SerialNo, TestValue, CreateDate) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                            serial, spc, serial, i + 1, history(s - 1)(i), Start.AddHours(s))
            Next
        Next
    End Sub

    ''' <summary>A QC item of the measurement (QCItemNo = FactorSerial = Key+item) with its new readings.</summary>
    Protected Sub Measure(item As String, chartType As Integer, n As Integer, showOrder As Integer, ParamArray readings As Decimal())
        Measurement.Tables("QCItem").Rows.Add(Key & item, "Item " & item, If(chartType < 0, 0, 1), Math.Max(chartType, 0), n, Key & item, 0, 0, 10, showOrder)
        Measurement.Tables("Factor").Rows.Add(Key & item, "MachineNo", "M-" & item, "Y")
        For i As Integer = 0 To readings.Length - 1
            Measurement.Tables("TestValues").Rows.Add(Key & item, i + 1, Xml.XmlConvert.ToString(readings(i)), "")
        Next
    End Sub

    Protected Sub WriteMeasurement()
        Measurement.WriteXml(InputFile)
    End Sub

    ''' <summary>The online control-chart screen as MESSeries' menu opens it, on the measurement file.</summary>
    Protected Sub OpenScreen()
        WriteMeasurement()
        Screen = New MESSeries.frmOnlineControlChart
        Screen.Show()
        Screen.Open(InputFile, "TMS-PC")
    End Sub

    ''' <summary>A control of 005's screen by its designer name.</summary>
    Protected Function Part(Of T)(name As String) As T
        Return CType(GetType(iMESOnlineControlChart.iMESOnlineControlChartControl).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Screen.Chart), T)
    End Function
End Class
