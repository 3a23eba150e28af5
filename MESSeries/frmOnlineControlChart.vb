Imports System.Xml

''' <summary>
''' The online control-chart screen: 005's control filled as a measurement form fills it, from a DataSet XML file with
''' the tables QCItem (dvQCItem), Factor (dtFactor), TestValues (colTestValue) and Lot (LotNo); below it each item's
''' RuleAction and RuleMsg.
''' </summary>
Public Class frmOnlineControlChart
    Inherits Form

    Public ReadOnly Chart As New iMESOnlineControlChart.iMESOnlineControlChartControl With {.Dock = DockStyle.Fill}
    Public ReadOnly Results As New ListView With {.Dock = DockStyle.Bottom, .Height = 90, .View = View.Details, .FullRowSelect = True}

    Public Sub New()
        Text = "Online Control Chart"
        ClientSize = New Size(1000, 720)
        Results.Columns.Add("QCItemNo", 100)
        Results.Columns.Add("RuleAction", 90)
        Results.Columns.Add("RuleMsg", 780)
        Controls.Add(Chart)
        Controls.Add(Results)
    End Sub

    Public Sub Open(ByVal file As String, ByVal computerName As String)
        Dim ds As New DataSet
        ds.ReadXml(file)
        Chart.gMESWebServiceHost = MESWebServiceHost
        Chart.gCUSWebServiceHost = MESWebServiceHost
        Chart.gComputerName = computerName
        Chart.gUserNo = UserNo
        Chart.gLanguageMode_Dll = LanguageMode
        Chart.dvQCItem = ds.Tables("QCItem").DefaultView
        Chart.dtFactor = ds.Tables("Factor")
        Chart.colTestValue = New Collection
        For Each r As DataRow In ds.Tables("TestValues").Rows
            Chart.colTestValue.Add(New clsTestValue With {.QCItemNo = r("QCItemNo"), .SerialNo = XmlConvert.ToInt32(r("SerialNo")),
                                   .TestValue = XmlConvert.ToDecimal(r("TestValue")), .ComponentNo = r("ComponentNo") & ""})
        Next
        Chart.LotNo = ds.Tables("Lot").Rows(0)("LotNo")
        Chart.blnNewData = True
        Chart.frmVar_OnlineControlChart_test_Activated()

        For i As Integer = 0 To Chart.dvQCItem.Count - 1
            Results.Items.Add(New ListViewItem(New String() {Chart.dvQCItem(i)("QCItemNo"), Chart.RuleAction(i), Replace(Chart.RuleMsg(i) & "", vbCrLf, " / ")}))
        Next
    End Sub
End Class

''' <summary>One new reading of a QC item, as 005 reads the items of colTestValue.</summary>
Public Class clsTestValue
    Public Property QCItemNo As String
    Public Property SerialNo As Integer
    Public Property TestValue As Decimal
    Public Property ComponentNo As String
End Class
