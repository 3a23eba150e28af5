Imports Newtonsoft.Json.Linq
Imports Xunit
Imports iMESSCI.LORVARA

Public Class ResponseMsgTests

    <Fact>
    Public Sub Envelope_carries_the_result_table_as_json_under_its_name()
        Dim dt As New DataTable("LotList")
        dt.Columns.Add("LotNo", GetType(String))
        dt.Columns.Add("Qty", GetType(Integer))
        dt.Rows.Add("L001", 25)
        Dim msg As New iMES_ResponseMsg With {.Code = "0", .Message = "success", .ResultDataTable = dt}

        Dim env = JObject.Parse(msg.SerializeObjectData())
        ' Comparing arrays fixes both the five property names and their order, so renaming or
        ' reordering a field of the envelope fails here.
        Assert.Equal({"Code", "Message", "ResultJson", "Exception", "StackTrace"}, env.Properties().Select(Function(p) p.Name).ToArray())
        Assert.Equal("0", env("Code").ToString())
        ' ResultJson is itself a JSON string and is parsed a second time, and inside it the rows
        ' sit under the table's name, "LotList".
        Dim rows = CType(JObject.Parse(env("ResultJson").ToString())("LotList"), JArray)
        Assert.Single(rows)
        Assert.Equal("L001", rows(0)("LotNo").ToString())
        Assert.Equal(25, CInt(rows(0)("Qty")))
        ' A table that has rows still gets a __DefaultRow field, null in each row, while the
        ' empty-table case below sets it to "Y".
        Assert.Equal(JTokenType.Null, rows(0)("__DefaultRow").Type)
        ' The caller's table is left as it was, so the same response can be sent again.
        Assert.Equal(2, dt.Columns.Count)
        ' A second serialization gives the same text, which shows the first call changed neither
        ' the message nor its table.
        Assert.Equal(env.ToString(), JObject.Parse(msg.SerializeObjectData()).ToString())
    End Sub

    <Fact>
    Public Sub Empty_table_gets_one_default_row_and_no_table_keeps_the_given_json()
        Dim empty As New DataTable("Empty")
        empty.Columns.Add("LotNo", GetType(String))
        Dim env = JObject.Parse(New iMES_ResponseMsg With {.ResultDataTable = empty}.SerializeObjectData())
        Dim rows = CType(JObject.Parse(env("ResultJson").ToString())("Empty"), JArray)
        Assert.Single(rows)
        ' An empty table yields one row marked "Y" whose own columns are null, so the table's
        ' columns still appear in the output.
        Assert.Equal("Y", rows(0)("__DefaultRow").ToString())
        Assert.Equal(JTokenType.Null, rows(0)("LotNo").Type)

        Dim plain = JObject.Parse(New iMES_ResponseMsg With {.Code = "0000-799999", .Exception = "boom", .ResultJson = "{""a"":1}"}.SerializeObjectData())
        ' With no table set, the given ResultJson is passed through unchanged next to the Code and
        ' Exception values.
        Assert.Equal("{""a"":1}", plain("ResultJson").ToString())
        Assert.Equal("boom", plain("Exception").ToString())
    End Sub

End Class
