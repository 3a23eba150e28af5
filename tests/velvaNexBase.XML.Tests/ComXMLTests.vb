Imports System.Xml
Imports Xunit
Imports velvaNex.Base
Imports iMESException

Public Class ComXMLTests

    ''' <summary>
    ''' Parses the text built by the Combine helpers, so every test also checks that their output is
    ''' well-formed XML; LoadXml throws on anything malformed.
    ''' </summary>
    Private Shared Function Load(xml As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Return doc
    End Function

    ''' <summary>
    ''' Shared request fixture with three typed parameters. OutTime deliberately holds "soon", a
    ''' value no date can be parsed from, for the conversion-failure case.
    ''' </summary>
    Private Shared Function Request() As XmlDocument
        Return Load(CombineXMLRequest(CombineXMLIdentity("PC01", "U01", "2020/7/3 14:05:59", "zh-TW"),
                                      CombineXMLParameter("LotNo", "String", "L001", "") &
                                      CombineXMLParameter("Qty", "Integer", "12", "") &
                                      CombineXMLParameter("OutTime", "DateTime", "soon", "")))
    End Function

    <Fact>
    Public Sub Request_xml_carries_identity_and_typed_parameters()
        Dim doc = Request()
        Assert.Equal("U01", GetXMLCurUserNo(doc))
        Assert.Equal("PC01", GetXMLCurComputer(doc))
        ' The time was sent as "2020/7/3 14:05:59" and is expected back with two-digit month and
        ' day.
        Assert.Equal("2020/07/03 14:05:59", GetXMLSendTime(doc))
        Assert.Equal("zh-TW", GetXMLLanguageMode(doc))
        Dim lot As String = Nothing
        Dim qty As Integer = 0
        GetXMLTagValue(Of String)(lot, doc, "LotNo")
        ' The tag was written as "Qty", so this lookup by "QTY" is expected to match regardless of
        ' case.
        GetXMLTagValue(Of Integer)(qty, doc, "QTY")
        Assert.Equal("L001", lot)
        Assert.Equal(12, qty)
    End Sub

    <Fact>
    Public Sub Missing_or_mistyped_parameters_raise_MESException_with_their_codes()
        Dim doc = Request()
        Dim s As String = Nothing
        Dim n As Integer = 0
        Dim d As Date
        ' The trailing True marks the tag as required; a missing required tag must raise code
        ' 0000-200002.
        Dim absent = Assert.Throws(Of MESException)(Sub() GetXMLTagValue(Of String)(s, doc, "ComponentNo", True))
        Assert.Equal("0000-200002", absent.ErrorCode)
        GetXMLTagValue(Of String)(s, doc, "ComponentNo")   ' optional: no error, value untouched
        Assert.Null(s)
        ' "L001" cannot become an Integer, which is expected to raise 0000-200018.
        Assert.Equal("0000-200018", Assert.Throws(Of MESException)(Sub() GetXMLTagValue(Of Integer)(n, doc, "LotNo")).ErrorCode)
        ' "soon" cannot become a Date, which is expected to raise 0000-200012, a code separate
        ' from the Integer case.
        Assert.Equal("0000-200012", Assert.Throws(Of MESException)(Sub() GetXMLTagValue(Of Date)(d, doc, "OutTime")).ErrorCode)
    End Sub

    <Fact>
    Public Sub Failed_response_gives_back_code_and_messages_as_sent()
        Dim identity = CombineXMLIdentity("PC01", "U01", "x")
        ' The system message holds & and <, which must be escaped when written and come back
        ' unchanged when read.
        Dim failed = Load(CombineXMLResponse(identity, "",
                                             CombineXMLException("0000-203088", "a & b <x>", "[%Not Found%] 'iMESLicenses.licx'", "at Login"),
                                             "fail", ""))
        Assert.False(chkExecutionSuccess(failed))
        Assert.Equal("0000-203088", GetExceptionCode(failed))
        Assert.Equal("a & b <x>", GetExceptionSysMsg(failed))
        Assert.Equal("[%Not Found%] 'iMESLicenses.licx'", GetExceptionMesMsg(failed))
        Assert.Equal("at Login", GetExceptionStack(failed))

        ' The return value is expected under an element named by its first argument, here
        ' loadlogininfo, with a name child.
        Dim ok = Load(CombineXMLResponse(identity, CombineXMLReturnValue("loadlogininfo", "LoginInfo", "DataSet", "", "<NewDataSet/>", ""), "", "success", ""))
        Assert.True(chkExecutionSuccess(ok))
        Assert.Equal("LoginInfo", ok.SelectSingleNode("/response/returnvalue/loadlogininfo/name").InnerText)
    End Sub

    <Fact>
    Public Sub Additional_xml_becomes_sql_fragments()
        Dim add = CombineXMLAdditional(CombineAddXML_Add("Remark", "String", "r1") &
                                       CombineAddXML_Add("Qty", "Integer", "5") &
                                       CombineAddXML_Add("DueDate", "DateTime", "2020/07/03 14:05:59") &
                                       CombineAddXML_Condition("Qty > 1"))
        ' Both fragments are left open; each Add entry is expected to be joined with ", " and both
        ' parentheses closed. Integers stay unquoted and DateTime values are wrapped in To_Date.
        Dim fields = "Insert Into tblX (LotNo"
        Dim values = " Values ('L1'"
        Assert.Equal("Insert Into tblX (LotNo, Remark, Qty, DueDate) Values ('L1', 'r1', 5, To_Date('2020/07/03 14:05:59', 'YYYY/MM/DD HH24:MI:SS'))",
                     SeparateAddXML_Add(fields, values, add))
        ' Each assignment, including the last, is expected to end with a comma.
        Assert.Equal("Remark='r1',Qty=5,DueDate=To_Date('2020/07/03 14:05:59', 'YYYY/MM/DD HH24:MI:SS'),", SeparateAddXML_Edit(add))
        ' The condition is expected with a leading " And " so it can be appended to an existing
        ' WHERE clause.
        Assert.Equal(" And Qty > 1", SeparateAddXML_Condition(add))
        ' A quote in a string value stays inside its literal.
        Dim quoted = CombineXMLAdditional(CombineAddXML_Add("Remark", "String", "O'Neil"))
        ' The single quote is expected to be doubled, so O'Neil becomes 'O''Neil' inside the SQL
        ' literal.
        Assert.Equal("Insert Into tblX (LotNo, Remark) Values ('L1', 'O''Neil')", SeparateAddXML_Add("Insert Into tblX (LotNo", " Values ('L1'", quoted))
        Assert.Equal("Remark='O''Neil',", SeparateAddXML_Edit(quoted))
    End Sub

    <Fact>
    Public Sub Search_field_becomes_a_condition_and_a_name_holding_sql_is_refused()
        ' Builds a request from a search field name and value and qualifies the column with the
        ' alias "T".
        Dim search = Function(name As String) CombineXMLQueryAdditional(Load(CombineXMLRequest(CombineXMLIdentity("PC01", "U01", "2020/7/3 14:05:59", "zh-TW"),
                                                CombineXMLParameter("SearchFieldName", "String", name, "") & CombineXMLParameter("SearchFieldValue", "String", "L0", ""))), "T")
        Assert.Contains("upper(T.LotNo) like upper(", search("LotNo"))
        ' A field name carrying parentheses and Or is expected to be refused with 0000-200002
        ' rather than spliced into the condition.
        Assert.Equal("0000-200002", Assert.Throws(Of MESException)(Function() search("LotNo) Or upper(LotNo")).ErrorCode)
    End Sub

End Class
