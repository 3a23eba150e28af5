Imports System.Xml
Imports iMESException

''' <summary>
''' XML共通クラス
''' </summary>
Public Module iMESComXML

#Region "Identity共通"
    ''' <summary>
    ''' Get Create User By Xml.
    ''' </summary>
    Public Function GetXMLCurUserNo(ByVal xmlDoc As XmlDocument) As String
        ' Reads the text of the first curuserno child under the first identity element anywhere in
        ' the document; InnerXml gives the markup form, so escaped characters stay as entities.
        ' When identity or curuserno is missing, Item(0) yields Nothing and the chained call
        ' fails; the Catch only rethrows that failure unchanged.
        Try
            Return xmlDoc.GetElementsByTagName("identity").Item(0).SelectNodes("curuserno").Item(0).InnerXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Get Current Computer By Xml.
    ''' </summary>
    Public Function GetXMLCurComputer(ByVal xmlDoc As XmlDocument) As String
        ' Same lookup as the user number, for the computername child; a missing element raises an
        ' exception rather than returning an empty string.
        Try
            Return xmlDoc.GetElementsByTagName("identity").Item(0).SelectNodes("computername").Item(0).InnerXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads the first sysmsg element at any depth below the root, as CombineXMLException writes
    ''' it, and reverses CInput's escaping with CUnInput. InnerXml still holds the entity form of
    ''' the text, which CUnInput turns back into quotes and angle brackets. A response without
    ''' sysmsg fails on the Nothing item.
    ''' </summary>
    Public Function GetExceptionSysMsg(ByVal Xmldoc As XmlDocument) As String
        Return CUnInput(Xmldoc.DocumentElement.GetElementsByTagName("sysmsg").Item(0).InnerXml)
    End Function

    ''' <summary>
    ''' Counterpart for mesmsg, with the same escaping round trip and the same failure when the
    ''' element is absent.
    ''' </summary>
    Public Function GetExceptionMesMsg(ByVal Xmldoc As XmlDocument) As String
        Return CUnInput(Xmldoc.DocumentElement.GetElementsByTagName("mesmsg").Item(0).InnerXml)
    End Function

    ''' <summary>
    ''' Get Language Mode By Xml.
    ''' </summary>
    Public Function GetXMLLanguageMode(ByVal xmlDoc As XmlDocument) As String
        ' Unlike the user and computer lookups, an identity without a languagemode child gives an
        ' empty string, which covers identities built by the six-argument CombineXMLIdentity
        ' overload; a missing identity element still throws.
        Try
            If (xmlDoc.GetElementsByTagName("identity").Item(0).SelectNodes("languagemode")).Count > 0 Then
                Return xmlDoc.GetElementsByTagName("identity").Item(0).SelectNodes("languagemode").Item(0).InnerXml
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Get Function ID By Xml.
    ''' </summary>
    Public Function GetXMLFunctionId(ByVal xmlDoc As XmlDocument) As String
        ' Gives an empty string when identity has no functionid child, as with identities from the
        ' four-argument CombineXMLIdentity overload; a missing identity element still throws.
        Try
            Dim _functionId As String = ""
            If (xmlDoc.GetElementsByTagName("identity").Item(0).SelectNodes("functionid")).Count > 0 Then
                _functionId = xmlDoc.GetElementsByTagName("identity").Item(0).SelectNodes("functionid").Item(0).InnerXml
            End If
            Return _functionId
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Response共通"
    Public Function GetExceptionCode(ByVal Xmldoc As XmlDocument) As String

        ' The search covers every descendant, so a code element placed earlier in the response,
        ' for instance inside returnvalue, which CombineXMLResponse writes before exception, would
        ' be found first; a response with no code element throws on the Nothing item.
        Return CUnInput(Xmldoc.DocumentElement.GetElementsByTagName("code").Item(0).InnerXml)

    End Function

    Public Function GetExceptionStack(ByVal Xmldoc As XmlDocument) As String
        ' The stack is optional: absence yields an empty string, whereas the code and message
        ' readers above throw.
        If (Xmldoc.DocumentElement.GetElementsByTagName("stack").Count > 0) Then
            Return CUnInput(Xmldoc.DocumentElement.GetElementsByTagName("stack").Item(0).InnerXml)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' GetXMLIdentityNode
    ''' </summary>
    Public Function GetXMLIdentityNode(ByVal xmlDoc As XmlDocument, ByVal SelectNode As String) As String

        ' SelectNode is an XPath expression evaluated relative to the first identity element.
        ' Every failure is swallowed and reported as the literal text IdentityError, including a
        ' missing identity, a missing selected node or an invalid expression, so callers must
        ' compare against that string rather than catch.
        Try
            Return xmlDoc.GetElementsByTagName("identity").Item(0).SelectNodes(SelectNode).Item(0).InnerXml
        Catch
            Return "IdentityError"
        End Try

    End Function

    ''' <summary>
    ''' Get Send Time By Xml.
    ''' </summary>
    Public Function GetXMLSendTime(ByVal xmlDoc As XmlDocument) As String
        Try
            ' The text comes back exactly as stored; CombineXMLIdentity writes it as yyyy/MM/dd
            ' HH:mm:ss only when the input parsed as a date, so callers cannot assume that layout.
            Return xmlDoc.GetElementsByTagName("identity").Item(0).SelectNodes("sendtime").Item(0).InnerXml
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Parameter"


    ''' <summary>
    ''' Shared lookup for parameter values. The tag name is lowercased to match the lowercased
    ''' element names CombineXMLParameter writes, and InnerText of the first value child of the
    ''' first matching element is taken, which decodes entities. The result is Nothing, not empty,
    ''' when the element or its value child is missing, which lets GetXMLTagValue leave the caller's
    ''' variable untouched.
    ''' </summary>
    Private Function GetXMLTagValueTemp(ByVal xmlDoc As XmlDocument, ByVal tagName As String, Optional ByVal must As Boolean = False) As String
        Dim ret As String = Nothing
        Try
            If xmlDoc.DocumentElement.GetElementsByTagName(tagName.ToLower).Count > 0 Then
                ' A parameter written by CombineXMLParameter_Space has no value child, so it
                ' counts as absent here.
                If (xmlDoc.GetElementsByTagName(tagName.ToLower).Item(0).SelectNodes("value")).Count > 0 Then
                    ret = xmlDoc.DocumentElement.GetElementsByTagName(tagName.ToLower).Item(0).SelectNodes("value").Item(0).InnerText
                End If
            End If
            ' With must set, absence becomes MESException 0000-200002 naming the tag as passed; an
            ' element whose value is empty text is not absent and returns an empty string.
            If ret Is Nothing And must Then
                Throw New MESException("0000-200002", tagName + " Not Found!")
            End If
        Catch
            Throw
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Assigns into value only when the tag was found, so the caller's initial value acts as the
    ''' default. Conversion uses Convert.ChangeType with the current culture; for String the text
    ''' passes through unchanged.
    ''' </summary>
    Public Sub GetXMLTagValue(Of T)(ByRef value As T, ByVal xmlDoc As XmlDocument, ByVal tagName As String, Optional ByVal must As Boolean = False)
        Dim s_value As String = Nothing
        Try
            Dim typeT = GetType(T)
            s_value = GetXMLTagValueTemp(xmlDoc, tagName.ToLower, must)
            If s_value IsNot Nothing Then
                Try
                    value = CType(Convert.ChangeType(s_value, typeT), T)
                Catch
                    ' A failed conversion is mapped to a message id by target type: the six
                    ' integer types give 0000-200018, Double, Single and Decimal give 0000-200011,
                    ' DateTime 0000-200012 and Boolean 0000-200013. For example T Integer with
                    ' text 12a raises MESException 0000-200018 carrying the lowercased tag name.
                    ' Any other type, such as Byte, rethrows the original conversion exception
                    ' through the Else branch.
                    Dim msgid As String = ""
                    If typeT Is GetType(System.Int32) OrElse typeT Is GetType(System.Int16) OrElse typeT Is GetType(System.Int64) OrElse typeT Is GetType(System.UInt32) OrElse typeT Is GetType(System.UInt16) _
                        OrElse typeT Is GetType(System.UInt64) Then
                        msgid = "0000-200018"
                    ElseIf typeT Is GetType(System.Double) OrElse typeT Is GetType(System.Single) OrElse typeT Is GetType(System.Decimal) Then
                        msgid = "0000-200011"
                    ElseIf typeT Is GetType(System.DateTime) Then
                        msgid = "0000-200012"
                    ElseIf typeT Is GetType(System.Boolean) Then
                        msgid = "0000-200013"
                    Else
                        Throw
                    End If
                    Throw New MESException(msgid, tagName.ToLower)
                End Try
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Appends one row to the caller's table for each value child of the first element with the
    ''' lowercased tag name; the table is filled in place and nothing is cleared first. dicTagColumn
    ''' maps XML child names to column names, and a child whose resulting name is not a column is
    ''' skipped without error.
    ''' </summary>
    Public Sub GetXMLTagValueDataTable(ByVal value As DataTable, ByVal xmlDoc As XmlDocument, tagName As String, Optional mustColumns As String() = Nothing, Optional dicTagColumn As Dictionary(Of String, String) = Nothing)
        Dim mydicTagColumn As Dictionary(Of String, String) = Nothing
        Try
            If dicTagColumn IsNot Nothing Then
                ' The mapping is copied into a case-insensitive dictionary so XML element names
                ' match keys regardless of case; keys differing only in case collapse, the later
                ' one winning.
                mydicTagColumn = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each k In dicTagColumn.Keys
                    mydicTagColumn(k) = dicTagColumn(k)
                Next
            End If
            If xmlDoc.DocumentElement.GetElementsByTagName(tagName.ToLower).Count > 0 Then
                If xmlDoc.GetElementsByTagName(tagName.ToLower).Item(0).SelectNodes("value").Count > 0 Then
                    Dim nlValues As XmlNodeList = xmlDoc.GetElementsByTagName(tagName.ToLower).Item(0).SelectNodes("value")
                    Dim nValues As XmlNode
                    For Each nValues In nlValues
                        ' Required columns are checked for each value before its row is built,
                        ' against lowercased child names. The message lists every required column,
                        ' not only the missing one, and rows from earlier value elements are
                        ' already in the table when the check fails.
                        If mustColumns IsNot Nothing AndAlso mustColumns.Length <> 0 Then
                            For Each c1 In mustColumns
                                If nValues.SelectNodes(c1.ToLower).Count < 1 Then
                                    Dim msg As String = String.Join(",", mustColumns) + " can not empty"
                                    Throw New MESException("0000-200001", msg)
                                End If
                            Next
                        End If

                        Dim dr As DataRow = value.NewRow
                        For Each c1 As XmlNode In nValues.ChildNodes
                            Dim cName As String = c1.Name
                            If mydicTagColumn IsNot Nothing AndAlso mydicTagColumn.ContainsKey(c1.Name) Then
                                cName = mydicTagColumn(c1.Name)
                            End If
                            If value.Columns.Contains(cName) Then
                                ' Each cell is converted to the column's DataType; text that does
                                ' not convert, such as empty text for an Int32 column, throws and
                                ' leaves previously added rows in place.
                                dr(cName) = Convert.ChangeType(c1.InnerText, value.Columns(cName).DataType)
                            End If
                        Next
                        value.Rows.Add(dr)
                    Next
                End If
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Get Extend Base Node By Xml.
    ''' </summary>
    Public Function GetXMLTagValueAdditionalXml(ByVal xmlDoc As XmlDocument) As String
        Dim ret As String = ""
        Try
            ' Prefers the inner markup of the first value under extrabase, then falls back to the
            ' whole first additional element, tags included. CombineXMLQueryAdditional parses this
            ' result and reads its additional element, so an extrabase value is expected to
            ' contain one. With neither present the result is an empty string.
            If xmlDoc.DocumentElement.GetElementsByTagName("extrabase").Count > 0 Then
                If (xmlDoc.GetElementsByTagName("extrabase").Item(0).SelectNodes("value")).Count > 0 Then
                    ret = xmlDoc.DocumentElement.GetElementsByTagName("extrabase").Item(0).SelectNodes("value").Item(0).InnerXml
                End If
            End If
            ' An extrabase value that exists but is empty also falls through to the additional
            ' element.
            If String.IsNullOrEmpty(ret) Then
                If xmlDoc.DocumentElement.GetElementsByTagName("additional").Count > 0 Then
                    ret = xmlDoc.DocumentElement.GetElementsByTagName("additional").Item(0).OuterXml
                End If
            End If
        Catch
            Throw
        End Try
        Return ret
    End Function

#End Region

#Region "Combine"

    ''' <summary>
    ''' Conbine Identity By Xml.
    ''' </summary>
    Public Function CombineXMLIdentity(ByVal ComputerName As String, ByVal CurUserNo As String, ByVal SendTime As String, Optional ByVal languagemode As String = "en") As String
        ' A send time that IsDate accepts is normalised to yyyy/MM/dd HH:mm:ss; anything else is
        ' written as given. Arguments are concatenated without escaping, so they must already be
        ' valid XML text. The result is the inner content of identity, to be wrapped by
        ' CombineXMLRequest or CombineXMLResponse.
        If IsDate(SendTime) Then
            Return "<computername>" & ComputerName & "</computername>" & _
                    "<curuserno>" & CurUserNo & "</curuserno>" & _
                  "<sendtime>" & Format(Convert.ToDateTime(SendTime), "yyyy/MM/dd HH:mm:ss") & "</sendtime>" & _
                  "<languagemode>" & languagemode & "</languagemode>"
        Else
            Return "<computername>" & ComputerName & "</computername>" & _
                    "<curuserno>" & CurUserNo & "</curuserno>" & _
                  "<sendtime>" & SendTime & "</sendtime>" & _
                  "<languagemode>" & languagemode & "</languagemode>"
        End If
    End Function

    Public Function CombineXMLIdentity(ByVal TransactionID As String, ByVal ModuleID As String, ByVal FunctionID As String, ByVal ComputerName As String, ByVal CurUserNo As String, ByVal SendTime As String) As String

        ' Carries transaction, module and function ids but no languagemode, and the send time is
        ' not normalised.
        Return "<transactionid>" & TransactionID & "</transactionid>" & _
               "<moduleid>" & ModuleID & "</moduleid>" & _
               "<functionid>" & FunctionID & "</functionid>" & _
               "<computername>" & ComputerName & "</computername>" & _
               "<curuserno>" & CurUserNo & "</curuserno>" & _
               "<sendtime>" & SendTime & "</sendtime>"

    End Function

    ''' <summary>
    ''' Get Xml Of Description By Parameter.
    ''' </summary>
    Public Function CombineXMLParameter(ByVal value_name As String, ByVal name As String, ByVal type As String, ByVal value As String, ByVal desc As String) As String
        ' The element name is lowercased so GetXMLTagValueTemp, which lowercases the requested
        ' tag, finds it, while the name child keeps the caller's casing. For example value_name
        ' SearchFieldName with value abc gives a searchfieldname element whose value abc is what
        ' GetXMLTagValue returns for the tag SearchFieldName.
        Return "<" & value_name.ToLower & ">" & _
                  "<name>" & name & "</name>" & _
                  "<type>" & type & "</type>" & _
                  "<value>" & value & "</value>" & _
                  "<desc>" & desc & "</desc>" & _
               "</" & value_name.ToLower & ">"
    End Function

    ''' <summary>
    ''' Get Xml Of Description By Parameter.
    ''' </summary>
    Public Function CombineXMLParameter(ByVal name As String, ByVal type As String, ByVal value As String, ByVal desc As String) As String
        ' Same layout, with name serving both as the lowercased element name and, unchanged, as
        ' the name child.
        Return "<" & name.ToLower & ">" & _
                  "<name>" & name & "</name>" & _
                  "<type>" & type & "</type>" & _
                  "<value>" & value & "</value>" & _
                  "<desc>" & desc & "</desc>" & _
               "</" & name.ToLower & ">"
    End Function

    Public Function CombineXMLParameter_Space(ByVal name As String, ByVal type As String, ByVal desc As String) As String
        ' Omits the value child, so readers built on GetXMLTagValueTemp treat the parameter as
        ' absent and, with must set, raise 0000-200002.
        Return "<" & name.ToLower & ">" & _
                  "<name>" & name & "</name>" & _
                  "<type>" & type & "</type>" & _
                  "<desc>" & desc & "</desc>" & _
               "</" & name.ToLower & ">"
    End Function

    Public Function CombineXMLValue(ByVal TagName As String, ByVal Value As String) As String
        ' Unlike the parameter builders, the tag keeps the caller's casing; element lookups are
        ' case-sensitive, so readers that lowercase the requested name match only a lowercase tag.
        Return "<" & TagName & ">" & Value & "</" & TagName & ">"
    End Function

    ''' <summary>
    ''' Get Value Tag Xml.
    ''' </summary>
    Public Function CombineXMLValueTag(ByVal Value As String) As String
        ' Several of these concatenated form the value argument of CombineXMLParameterMultiValue,
        ' each becoming one row in GetXMLTagValueDataTable.
        Return "<value>" & Value & "</value>"
    End Function


    Public Function CombineXMLRequest(ByVal strIdentity As String, ByVal strParameter As String) As String
        ' Wraps identity and optional parameter content in the request root that the GetXML
        ' readers search; an empty parameter string omits the parameter element entirely.
        Dim Xmlstr As String = "<request><identity>" & strIdentity & "</identity>"
        If strParameter <> "" Then
            Xmlstr &= "<parameter>" & strParameter & "</parameter>"
        End If
        Xmlstr &= "</request>"
        Return Xmlstr
    End Function
    Public Function CombineXMLParameterMultiValue(ByVal value_name As String, ByVal name As String, ByVal type As String, ByVal value As String, ByVal desc As String) As String
        ' value is inserted as ready-made markup, normally a run of value elements; GetXMLTagValue
        ' reads only the first of them, while GetXMLTagValueDataTable turns each into a row.
        Return "<" & value_name.ToLower & ">" & _
                  "<name>" & name & "</name>" & _
                  "<type>" & type & "</type>" & _
                  value & _
                  "<desc>" & desc & "</desc>" & _
               "</" & value_name.ToLower & ">"
    End Function

    ''' <summary>
    ''' Get Xml Of Description By Additional.
    ''' </summary>
    Public Function CombineXMLAdditional(ByVal strAdditional As String) As String
        ' Wraps field, condition or sql fragments; each SeparateAddXML function parses a document
        ' that must contain this element.
        Return "<additional>" & strAdditional & "</additional>"
    End Function

    ''' <summary>
    ''' Combine Add XML Info By Add.
    ''' </summary>
    Public Function CombineAddXML_Add(ByVal name As String, ByVal type As String, ByVal value As String) As String
        Dim dr As String = ""

        ' Builds one field with name, type and value, the shape SeparateAddXML_Add,
        ' SeparateAddXML_Edit and SeparateAddXML_Hashtable read; there a type of DATETIME or
        ' STRING, in any case, selects special formatting and other types insert the value
        ' verbatim.
        dr = "<field>" & _
             "<name>" & name & "</name>" & _
             "<type>" & type & "</type>" & _
             "<value>" & value & "</value>" & _
             "</field>"
        Return dr
    End Function

    ''' <summary>
    ''' Combine Add XML Info By Edit.
    ''' </summary>
    Public Function CombineAddXML_Edit(ByVal name As String, ByVal type As String, ByVal value As String) As String
        Dim dr As String = ""

        ' Produces exactly the same field markup as CombineAddXML_Add.
        dr = "<field>" & _
             "<name>" & name & "</name>" & _
             "<type>" & type & "</type>" & _
             "<value>" & value & "</value>" & _
             "</field>"
        Return dr
    End Function

    ''' <summary>
    ''' Combine Add XML Info By Field.
    ''' </summary>
    Public Function CombineAddXML_Field(ByVal name As String) As String
        Dim dr As String = ""

        ' A field with only a name suits SeparateAddXML_Field; SeparateAddXML_Add and
        ' SeparateAddXML_Edit read type and value children unconditionally and fail on it.
        dr = "<field>" & _
             "<name>" & name & "</name>" & _
             "</field>"
        Return dr
    End Function

    ''' <summary>
    ''' Combine Add XML Info By Condition.
    ''' </summary>
    Public Function CombineAddXML_Condition(ByVal condition As String) As String
        Dim dr As String = ""

        ' The condition is inserted unescaped and SeparateAddXML_Condition later reads it with
        ' InnerText, so markup characters must already be escaped by the caller, as
        ' CombineXMLQueryAdditional does for the search value.
        dr = "<condition>" & condition & "</condition>"
        Return dr
    End Function

    ''' <summary>
    ''' Combine Query Additional Info.
    ''' </summary>
    Public Function CombineXMLQueryAdditional(ByVal xmlDoc As XmlDocument) As String
        ' Delegates with no table alias, so the search column is used unqualified.
        Return CombineXMLQueryAdditional(xmlDoc, "")

    End Function
    ''' <summary>
    ''' Combine Query Additional Info.
    ''' </summary>
    Public Function CombineXMLQueryAdditional(ByVal xmlDoc As XmlDocument, ByVal tableAbbreviation As String) As String
        Dim ret As String = ""
        ' Starts from the request's additional markup; when both search parameters are present, a
        ' prefix-match condition is appended to it.
        ret = GetXMLTagValueAdditionalXml(xmlDoc)

        '画面でSearchFieldName,SearchFieldValueを入力したら
        Dim SearchFieldName As String = ""
        Dim SearchFieldValue As String = ""
        ' Both search parameters are optional; GetXMLTagValue leaves each empty when the request
        ' does not carry it, and then the additional markup is returned exactly as read.
        GetXMLTagValue(Of String)(SearchFieldName, xmlDoc, "SearchFieldName")
        GetXMLTagValue(Of String)(SearchFieldValue, xmlDoc, "SearchFieldValue")
        If Not String.IsNullOrEmpty(SearchFieldName) AndAlso Not String.IsNullOrEmpty(SearchFieldValue) Then
            ' The name goes into the SQL as written, so only a plain column name is taken.
            If Not System.Text.RegularExpressions.Regex.IsMatch(SearchFieldName, "^\w+$") Then Throw New MESException("0000-200002", "SearchFieldName Not Found!")
            ' An alias qualifies the column: alias a and field lotno become a.lotno.
            If Not String.IsNullOrEmpty(tableAbbreviation) Then
                SearchFieldName = tableAbbreviation & "." & SearchFieldName
            End If

            Dim strAdd As String = ""
            ' Existing additional content is re-parsed so its children are kept and the new
            ' condition sits inside one additional element rather than a nested second one.
            If Not String.IsNullOrEmpty(ret) Then
                Dim addSearch As New XmlDocument()
                addSearch.LoadXml(ret)
                strAdd &= addSearch.GetElementsByTagName("additional")(0).InnerXml
            End If
            ' Example: alias a, field lotno and value AB give the condition upper(a.lotno) like
            ' upper('AB%'), a case-insensitive prefix match. The value is escaped before being
            ' concatenated into markup, so A<B is stored as A&lt;B and comes back as A<B through
            ' the InnerText read in SeparateAddXML_Condition.
            strAdd &= CombineAddXML_Condition(String.Format("upper({0}) like upper('{1}%')", SearchFieldName, CInput_QueryAdditional(SearchFieldValue)))
            ret = CombineXMLAdditional(strAdd)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Combine Xml Of Return Value Of Response By Identity.
    ''' </summary>
    Public Function CombineXMLReturnValue(ByVal value_name As String, ByVal name As String, ByVal type As String, ByVal schema As String, ByVal value As String, ByVal desc As String) As String
        Dim ret As String = ""

        Try
            ' The element name is used as given, not lowercased, and a schema child accompanies
            ' the value.
            ret = "<" & value_name & ">" & _
                  "<name>" & name & "</name>" & _
                  "<type>" & type & "</type>" & _
                  "<schema>" & schema & "</schema>" & _
                  "<value>" & value & "</value>" & _
                  "<desc>" & desc & "</desc>" & _
                  "</" & value_name & ">"

        Catch
            Throw
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Combine Xml Of Return Exception Of Response By Message.
    ''' </summary>
    Public Function CombineXMLException(ByVal code As String, ByVal sysmsg As String, ByVal mesmsg As String, Optional ByVal stack As String = "") As String
        Try
            ' Only the messages and stack pass through CInput, mirroring the CUnInput in
            ' GetExceptionSysMsg, GetExceptionMesMsg and GetExceptionStack; the code is written
            ' raw. An omitted stack still produces an empty stack element.
            Return "<code>" & code & "</code>" & _
                   "<sysmsg>" & CInput(sysmsg) & "</sysmsg>" & _
                   "<mesmsg>" & CInput(mesmsg) & "</mesmsg>" & _
                   "<stack>" & CInput(stack) & "</stack>"
        Catch
            Throw
        End Try
    End Function


    Public Function CombineXMLMessage(ByVal code As String, ByVal type As String, ByVal msg As String) As String
        Try
            ' Builds one note for the message section of CombineXMLResponse; the texts are not
            ' escaped, so they must already be valid XML content.
            Return "<note>" & _
                "<mcode>" & code & "</mcode>" & _
                "<mtype>" & type & "</mtype>" & _
                "<mmsg>" & msg & "</mmsg>" & _
                "</note>"

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Combine Xml Of Response.
    ''' </summary>
    Public Function CombineXMLResponse(ByVal Identity As String, ByVal ReturnValue As String, ByVal Exception As String, ByVal Result As String, ByVal Message As String) As String
        Dim ret As String = ""

        Try
            ' Assembles the response root in a fixed order: identity, returnvalue, exception,
            ' result, message. Empty returnvalue, exception and message strings omit their
            ' elements, but result is always written, which chkExecutionSuccess relies on.
            ret = "<response>" & _
                  "<identity>" & Identity & "</identity>"

            If ReturnValue <> "" Then ret = ret & "<returnvalue>" & ReturnValue & "</returnvalue>"
            If Exception <> "" Then ret = ret & "<exception>" & Exception & "</exception>"
            ret = ret & "<result>" & Result & "</result>"
            If Message <> "" Then ret = ret & "<message>" & Message & "</message>"

            ret = ret & "</response>"
        Catch
            Throw
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Format Xml Schema.
    ''' </summary>
    Public Function FormatXMLSchema(ByVal XmlSchema As String) As String
        Dim FoundPlace As Integer
        Dim myXmlSchema As String = ""

        Try
            ' InStr is 1-based and returns 0 when the text is absent, so FoundPlace is the
            ' position of the closing bracket of the first ?>, or 1 when none exists and the input
            ' is returned unchanged. Example: a 9-character declaration followed by a 4-character
            ' root puts ?> at 8, FoundPlace at 9, and Right keeps 13 minus 9, the last 4
            ' characters.
            FoundPlace = InStr(XmlSchema, "?>") + 1
            If FoundPlace <> 1 Then
                myXmlSchema = Right(XmlSchema, Len(XmlSchema) - FoundPlace)
            Else
                myXmlSchema = XmlSchema
            End If
        Catch
            Throw
        End Try
        Return myXmlSchema
    End Function

#End Region

    Public Function chkExecutionSuccess(ByVal Xmldoc As XmlDocument) As Boolean
        ' Indexing DocumentElement by name takes the first direct child element called result, so
        ' a deeper result is not seen; the comparison is exact and case-sensitive, and a response
        ' without result throws rather than returning False.
        If Xmldoc.DocumentElement("result").InnerXml = "success" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function CheckXML(ByVal XML As String) As Boolean
        Dim Rtn As Boolean = False

        Try
            Dim doc As New XmlDocument
            ' Only whether the text parses is reported; every parse exception becomes False and
            ' the parsed document is discarded.
            doc.LoadXml(XML)
            Rtn = True
        Catch
            Rtn = False
        End Try

        Return Rtn
    End Function


    ''' <summary>
    ''' strField and strValue arrive as the opening parts of a column list and a value list and are
    ''' extended in place, since they are ByRef. Each field appends comma, space and its name to
    ''' strField, and comma, space and its formatted value to strValue; both then get a closing
    ''' parenthesis and the joined text is returned.
    ''' </summary>
    Public Function SeparateAddXML_Add(ByRef strField As String, ByRef strValue As String, ByVal AdditionalXml As String) As String
        Dim xmlAdditional As New XmlDocument

        Try
            ' AdditionalXml must parse and contain an additional element, and each field needs
            ' name, type and value children, or a Nothing item throws.
            xmlAdditional.LoadXml(AdditionalXml)
            Dim xlnAdditional As XmlNodeList = xmlAdditional.GetElementsByTagName("additional").Item(0).SelectNodes("field")

            For i As Integer = 0 To xlnAdditional.Count - 1
                strField = strField & ", " & xlnAdditional(i).SelectNodes("name").Item(0).InnerText
                ' The type test ignores case. DATETIME text is parsed with Date.Parse under the
                ' current culture and reformatted to match the To_Date mask; STRING values are
                ' quoted with embedded single quotes doubled; other types are copied verbatim.
                If UCase(xlnAdditional(i).SelectNodes("type").Item(0).InnerXml) = "DATETIME" Then
                    strValue = strValue & ", To_Date('" & Format(Date.Parse(xlnAdditional(i).SelectNodes("value").Item(0).InnerText), "yyyy/MM/dd H:mm:ss") & "', 'YYYY/MM/DD HH24:MI:SS')"
                ElseIf UCase(xlnAdditional(i).SelectNodes("type").Item(0).InnerXml) = "STRING" Then
                    strValue = strValue & ", '" & Replace(xlnAdditional(i).SelectNodes("value").Item(0).InnerText, "'", "''") & "'"
                Else
                    strValue = strValue & ", " & xlnAdditional(i).SelectNodes("value").Item(0).InnerText
                End If
            Next
            ' Example: strField insert into t (a and strValue values (1 with one STRING field b
            ' holding x'y become insert into t (a, b) and values (1, 'x''y'); with no fields only
            ' the closing parentheses are added.
            strField = strField & ")"
            strValue = strValue & ")"
            Return strField & strValue
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Produces name=value pairs for an update list, each ending in a comma, so the result carries
    ''' a trailing comma the caller must handle. Example: qty of type NUMBER with 5 and memo of type
    ''' STRING with ok give qty=5,memo='ok',. Value formatting per type matches SeparateAddXML_Add.
    ''' </summary>
    Public Function SeparateAddXML_Edit(ByVal AdditionalXml As String) As String
        Dim xmlAdditional As New XmlDocument
        Dim xlnAdditional As XmlNodeList
        Dim i As Integer
        Dim ret As String = ""

        Try
            xmlAdditional.LoadXml(AdditionalXml)
            xlnAdditional = xmlAdditional.GetElementsByTagName("additional").Item(0).SelectNodes("field")

            For i = 0 To xlnAdditional.Count - 1
                ret = ret & xlnAdditional(i).SelectNodes("name").Item(0).InnerText & "="
                If UCase(xlnAdditional(i).SelectNodes("type").Item(0).InnerXml) = "DATETIME" Then
                    ret = ret & "To_Date('" & Format(Date.Parse(xlnAdditional(i).SelectNodes("value").Item(0).InnerText), "yyyy/MM/dd H:mm:ss") & "', 'YYYY/MM/DD HH24:MI:SS'),"
                ElseIf UCase(xlnAdditional(i).SelectNodes("type").Item(0).InnerXml) = "STRING" Then
                    ret = ret & "'" & Replace(xlnAdditional(i).SelectNodes("value").Item(0).InnerText, "'", "''") & "',"
                Else
                    ret = ret & xlnAdditional(i).SelectNodes("value").Item(0).InnerText & ","
                End If
            Next
        Catch
            Throw
        End Try
        Return ret
    End Function

    Public Function SeparateAddXML_Condition(ByVal AdditionalXml As String) As String
        Dim xmlAdditional As New XmlDocument
        Dim xlnAdditional As XmlNodeList
        Dim i As Integer
        Dim ret As String = ""

        Try
            xmlAdditional.LoadXml(AdditionalXml)
            xlnAdditional = xmlAdditional.GetElementsByTagName("additional").Item(0).SelectNodes("condition")

            For i = 0 To xlnAdditional.Count - 1
                ' Each condition's decoded text is prefixed with And, so the result can follow an
                ' existing WHERE clause: conditions c1 and c2 give And c1 And c2, none gives an
                ' empty string.
                ret = ret & " And " & xlnAdditional(i).InnerText
            Next
        Catch
            Throw
        End Try
        Return ret
    End Function

    Public Function SeparateAddXML_Field(ByVal AdditionalXml As String) As String
        Dim xmlAdditional As New XmlDocument
        Dim xlnAdditional As XmlNodeList
        Dim i As Integer
        Dim ret As String = ""

        Try
            xmlAdditional.LoadXml(AdditionalXml)
            xlnAdditional = xmlAdditional.GetElementsByTagName("additional").Item(0).SelectNodes("field")

            For i = 0 To xlnAdditional.Count - 1
                ' Each name is prefixed with comma and space, ready to extend an existing column
                ' list; types and values are ignored.
                ret = ret & ", " & xlnAdditional(i).SelectNodes("name").Item(0).InnerText
            Next
        Catch
            Throw
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Maps field name to raw value text, ignoring type. Hashtable keys compare case-sensitively
    ''' and Add throws on a repeated name, so field names must be unique.
    ''' </summary>
    Public Function SeparateAddXML_Hashtable(ByVal AdditionalXml As String) As Hashtable
        Dim xmlAdditional As New XmlDocument
        Dim xlnAdditional As XmlNodeList
        Dim i As Integer
        Dim ret As New Hashtable

        Try
            xmlAdditional.LoadXml(AdditionalXml)
            xlnAdditional = xmlAdditional.GetElementsByTagName("additional").Item(0).SelectNodes("field")

            For i = 0 To xlnAdditional.Count - 1
                ret.Add(xlnAdditional(i).SelectNodes("name").Item(0).InnerText, _
                        xlnAdditional(i).SelectNodes("value").Item(0).InnerText)
            Next
            Return ret
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' SeparateAddXML_SQL
    ''' </summary>
    ''' <param name="colSQL"></param>
    ''' <param name="AdditionalXml"></param>
    Public Sub SeparateAddXML_SQL(ByVal colSQL As Collection, ByVal AdditionalXml As String)

        Dim xmlAdditional As New XmlDocument

        Try
            xmlAdditional.LoadXml(AdditionalXml)
            Dim xlnAdditional As XmlNodeList = xmlAdditional.GetElementsByTagName("additional").Item(0).SelectNodes("sql")

            ' Appends the text of each sql child, in document order, to the caller's collection
            ' without clearing it first.
            For i As Integer = 0 To xlnAdditional.Count - 1
                colSQL.Add(xlnAdditional(i).InnerText)
            Next
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Escapes a search value for a SQL literal that is itself embedded as XML text: single quotes
    ''' are doubled first, then ampersands are escaped before the entity-producing replacements so
    ''' those entities are not escaped again, then single quotes, double quotes and angle brackets
    ''' become entities.
    ''' </summary>
    Private Function CInput_QueryAdditional(ByVal strInput As String) As String
        Dim strReturn As String = strInput

        strReturn = Replace(strReturn, "'", "''")
        strReturn = Replace(strReturn, "&", "&amp;")
        strReturn = Replace(strReturn, "'", "&apos;")
        strReturn = Replace(strReturn, Chr(34), "&quot;")
        strReturn = Replace(strReturn, ">", "&gt;")
        strReturn = Replace(strReturn, "<", "&lt;")

        Return strReturn
    End Function
    ''' <summary>
    ''' Escapes text for the markup built by CombineXMLException: single quotes are doubled, and
    ''' &amp; is replaced before &lt; and &gt; so the new entities are not escaped twice. Example:
    ''' a&lt;b's becomes a&amp;lt;b''s.
    ''' </summary>
    Public Function CInput(ByVal strInput As String) As String
        Dim strReturn As String = strInput

        strReturn = Replace(strReturn, "'", "''")
        strReturn = Replace(strReturn, "&", "&amp;")
        strReturn = Replace(strReturn, ">", "&gt;")
        strReturn = Replace(strReturn, "<", "&lt;")

        Return strReturn
    End Function

    ''' <summary>
    ''' Reverses CInput's four replacements for text read back through InnerXml, so a&amp;lt;b''s
    ''' returns to a&lt;b's.
    ''' </summary>
    Public Function CUnInput(ByVal strInput As String) As String
        Dim strReturn As String = strInput

        strReturn = Replace(strReturn, "''", "'")
        strReturn = Replace(strReturn, "&amp;", "&")
        strReturn = Replace(strReturn, "&gt;", ">")
        strReturn = Replace(strReturn, "&lt;", "<")

        Return strReturn
    End Function

#Region "EAP拡張の関数"

#Region "Parameter-EAP"

    ' 汎用　電文EAP
    Public Function CombineXMLIdentity_EAP(ByVal TransactionID As String, ByVal ComputerName As String, ByVal CurUserNo As String, ByVal SendTime As String, ByVal Eap_Transtype As String, ByVal Eap_FunctionNo As String, ByVal Eap_ConnectionNo As String, Optional ByVal LanguageMode As String = "zh-chs") As String
        Dim resValue As String = ""

        ' Unlike CombineXMLIdentity, the language defaults to zh-chs, the send time is written as
        ' given, and three eap fields follow; no value is escaped.
        resValue = "<transactionid>" & TransactionID & "</transactionid>" & _
                       "<computername>" & ComputerName & "</computername>" & _
                       "<curuserno>" & CurUserNo & "</curuserno>" & _
                       "<sendtime>" & SendTime & "</sendtime>" & _
                       "<languagemode>" & LanguageMode & "</languagemode>" & _
                       "  <eap_transtype>" & Eap_Transtype & "</eap_transtype>" & _
                       "<eap_functionno>" & Eap_FunctionNo & "</eap_functionno>" & _
                       "<eap_connectionno>" & Eap_ConnectionNo & "</eap_connectionno>"

        Return resValue
    End Function


    Public Function CombineXMLParameter_EAP(ByVal value_name As String, ByVal value As String) As String

        ' Writes one item with name and value attributes, the shape
        ' GetEAPReturnXML_ItemValue2Dictionary reads; neither argument is escaped, so both must
        ' already be valid attribute text.
        Return "  <item name=""" & value_name & """ value=""" & value & """ />"

    End Function


    Public Function CombineXMLParameterMultiValue_EAP(ByVal list_name As String, ByVal rowcount As Decimal, Optional ByVal detail_name As Collection = Nothing, Optional ByVal detail_value As List(Of Collection) = Nothing, Optional dtDetail As DataTable = Nothing) As String

        ' The list element name is lowercased and carries type Detail plus the caller's rowcount,
        ' which is not computed from the rows written.
        Dim reValue As String = "<" & list_name.ToLower & " type=""Detail"" row_count=""" & rowcount.ToString() & """>"

        Dim rtnValue As String = ""
        Dim xmlItem As String = ""


        ' detail_name takes precedence over dtDetail. Collection is 1-based, so detail_name(i)
        ' names attribute i and colTmp(i) supplies its value; every collection in detail_value
        ' needs at least as many entries as detail_name, and detail_value must be given whenever
        ' detail_name is. With neither source the list element is empty.
        If detail_name IsNot Nothing Then

            For Each colTmp As Collection In detail_value

                xmlItem = "<item_d "
                For i As Integer = 1 To detail_name.Count
                    xmlItem = xmlItem & detail_name(i).ToString.ToLower & "= """ & colTmp(i).ToString() & """ "

                Next
                xmlItem = xmlItem & "/> "
                rtnValue = rtnValue & xmlItem

            Next

        ElseIf dtDetail IsNot Nothing Then

            ' Each DataRow becomes an item_d whose attributes are the lowercased column names with
            ' values from ToString, unescaped. Example: list_name Lots, rowcount 2 and a LotNo
            ' column holding A and B give a lots element with row_count 2 and two item_d elements
            ' whose lotno attributes are A and B.
            For Each dr As DataRow In dtDetail.Rows

                xmlItem = "<item_d "
                For Each dc As DataColumn In dtDetail.Columns
                    xmlItem = xmlItem & dc.ColumnName.ToString.ToLower & "= """ & dr.Item(dc.ColumnName.ToString()).ToString() & """ "
                Next
                xmlItem = xmlItem & "/> "
                rtnValue = rtnValue & xmlItem

            Next

        End If

        Return reValue & rtnValue & "</" & list_name.ToLower & ">"

    End Function

    Public Function GetEAPReturnXML_ItemValue2Dictionary(ByVal XmlDoc As XmlDocument) As Dictionary(Of String, String)
        Dim resValue As Dictionary(Of String, String) = Nothing
        ' Reads each item directly under the root's returnvalue child into a case-insensitive
        ' dictionary from name attribute to value attribute, using an empty string when value is
        ' missing. Items without a name are skipped and a repeated name keeps the last value. The
        ' Finally hands out the dictionary, so a response without returnvalue gives an empty
        ' dictionary rather than Nothing.
        Dim resTemp As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Try
            If XmlDoc.DocumentElement.SelectSingleNode("returnvalue") IsNot Nothing Then
                If XmlDoc.DocumentElement.SelectSingleNode("returnvalue").SelectNodes("item") IsNot Nothing Then

                    For Each nodeTmp As XmlNode In XmlDoc.DocumentElement.SelectSingleNode("returnvalue").SelectNodes("item")

                        If nodeTmp.Attributes("name") IsNot Nothing Then
                            If nodeTmp.Attributes("value") IsNot Nothing Then
                                resTemp(nodeTmp.Attributes("name").Value) = nodeTmp.Attributes("value").Value
                            Else
                                resTemp(nodeTmp.Attributes("name").Value) = ""
                            End If
                        End If

                    Next

                End If

            End If
        Catch
            Throw
        Finally
            resValue = resTemp
        End Try

        Return resValue

    End Function

    Public Function GetEAPReturnXML_Item_DValue2Dictionary(ByVal XmlDoc As XmlDocument) As Dictionary(Of String, DataTable)
        Dim resValue As Dictionary(Of String, DataTable) = Nothing
        ' Treats every child of returnvalue other than item as a detail list, converting it with
        ' GetEAPXML_Item_DValue and keying the table by element name, case-insensitively. That
        ' helper reads the first element with the name, so a repeated list name yields a single
        ' entry built from the first list. A missing returnvalue gives an empty dictionary.
        Dim resTemp As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)
        Try
            If XmlDoc.DocumentElement.SelectSingleNode("returnvalue") IsNot Nothing Then
                If XmlDoc.DocumentElement.SelectSingleNode("returnvalue").ChildNodes.Count > 0 Then
                    For Each nodeTmp As XmlNode In XmlDoc.DocumentElement.SelectSingleNode("returnvalue").ChildNodes
                        If nodeTmp.Name = "item" Then Continue For

                        Dim dtTmp As DataTable = GetEAPXML_Item_DValue(XmlDoc, nodeTmp.Name)
                        dtTmp.TableName = nodeTmp.Name
                        resTemp(nodeTmp.Name) = dtTmp
                    Next
                End If
            End If
        Catch
            Throw
        Finally
            resValue = resTemp
        End Try
        Return resValue
    End Function

    Public Function GetEAPXML_Item_DValue(ByVal XmlDoc As XmlDocument, ByVal DetailTagName As String) As DataTable
        Try
            Dim nl As XmlNodeList
            ' Builds a table named after the detail tag with an Int32 row_count column, then one
            ' row per item_d child of the first matching element under the first returnvalue found
            ' anywhere. The result is Nothing when no such element exists, and a table with only
            ' row_count when it has no item_d.
            Dim dt As New DataTable(DetailTagName)
            dt.Columns.Add("row_count", Type.GetType("System.Int32"))

            If XmlDoc.DocumentElement.GetElementsByTagName("returnvalue").Item(0).SelectNodes(DetailTagName).Count > 0 Then

                nl = XmlDoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes(DetailTagName).Item(0).SelectNodes("item_d")
                ' row_count comes from the list element's attribute and is copied into every row;
                ' a list without that attribute throws here.
                Dim row_conut As Integer = CInt(XmlDoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes(DetailTagName).Item(0).Attributes("row_count").Value)
                Dim dr As DataRow
                For i As Integer = 0 To nl.Count - 1
                    ' Columns are created as String the first time an attribute name appears, so
                    ' rows may differ: with row_count 2 and items lotno A, then lotno B with qty
                    ' 3, the columns are row_count, lotno and qty, and the first row's qty stays
                    ' DBNull.
                    For j As Integer = 0 To nl(i).Attributes.Count - 1
                        If dt.Columns.Contains(nl(i).Attributes(j).Name) = False Then
                            dt.Columns.Add(nl(i).Attributes(j).Name, Type.GetType("System.String"))
                        End If
                    Next

                    dr = dt.NewRow()
                    dr("row_count") = row_conut
                    For k As Integer = 0 To nl(i).Attributes.Count - 1
                        dr(nl(i).Attributes(k).Name) = nl(i).Attributes(k).Value
                    Next
                    dt.Rows.Add(dr)
                Next
                Return dt
            End If
        Catch
            Throw
        End Try
        Return Nothing
    End Function
#End Region


#End Region

End Module
