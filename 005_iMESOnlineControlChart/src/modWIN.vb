Imports System.Xml
Imports System.Deployment.Application
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Reflection
Imports System.Configuration

Imports iMESOnlineControlChart.wsInvoke

''' <summary>
''' Supplies the shared state and helpers that the client's forms use to talk to the MES web
''' services and to prepare their own windows. Callers build a request by nesting CombineXMLIdentity
''' and CombineXMLParameter output inside CombineXMLRequest, point the wsInvoke proxy at the right
''' host with LocalizeWebService, send it through invokeSrv, then test the reply with
''' ChkExecutionSuccess and read faults through the GetException readers. The same round trip feeds
''' the permission routines, which collect a form's controls and enable, disable or lock them from
''' server tables. The translation routines walk controls the same way and replace captions from
''' .resources files located by GetResourcePath. The public g-prefixed fields hold process-wide
''' session values read by all of these, and dsControl with tblSysFunction caches the
''' system-function table after its first load.
''' </summary>
Module modWIN
    'Environment Variable
    Public gSessionID As String
    ''' <summary>
    ''' Every identity block built in this module reads the computer name and gUserNo, so whatever
    ''' these hold at call time is what the server receives.
    ''' </summary>
    Public gComputerName As String
    Public gReturnKeyValue As String
    Public gReturnArray As New ArrayList()
    Public gUserNo As String
    Public gUserName As String
    Public gUserLevel As String
    ''' <summary>
    ''' ChgTranslateName_Msg reads this to choose the resource files msg_name.&lt;mode&gt; and
    ''' mesresource.&lt;mode&gt;; an empty value selects the neutral files without a suffix.
    ''' </summary>
    Public gLanguageMode As String
    ''' <summary>
    ''' When non-empty, this folder overrides every resource and menu-file lookup here:
    ''' GetResourcePath, ChgTranslateName_Msg and GetMainMenuFileName return it directly, and
    ''' TranslateGridColumnHeaderName uses it without further checks.
    ''' </summary>
    Public gAppPath As String
    Public gEnterpriseNo As String = "ZALRILOR"
    ''' <summary>
    ''' Host text that LocalizeWebService writes into proxy URLs. When it is Nothing or empty at
    ''' call time, it is loaded from the MesWebServiceHost attribute of the first Production element
    ''' under Environment in the executable's config file.
    ''' </summary>
    Public gMESWebServiceHost As String
    ''' <summary>
    ''' Host used when LocalizeWebService is called with Customize set; it is loaded lazily from the
    ''' CusWebServiceHost attribute in the same way as the MES host.
    ''' </summary>
    Public gCUSWebServiceHost As String
    ''' <summary>
    ''' LocalizeWebService_SFC and LocalizeWebService_ERP read these two hosts but nothing in this
    ''' module assigns them. While they are blank, those functions return the URL unchanged.
    ''' </summary>
    Public gSFCWebServiceHost As String
    Public gERPWebServiceHost As String

    ''' <summary>
    ''' The def* constants act as typed "no value" markers in place of Nothing. For example,
    ''' CombineXMLParameter_Label and ExeGroupControlPriv compare their arguments against defString,
    ''' so passing the literal text Null has the same effect as omitting the argument.
    ''' </summary>
    Public Const defInteger As Integer = -999 'defaule interger nulll value
    Public Const defString As String = "Null" 'defaule string nulll value
    Public Const defSingle As Single = -999 'defaule Single nulll value
    Public Const defDouble As Double = -999 'defaule Double nulll value
    ''' <summary>
    ''' funGetAPServerTime and funGetDBServerTime return this sentinel date whenever the reply
    ''' cannot be read, so callers can compare against it to detect failure.
    ''' </summary>
    Public Const defDateTime As Date = #12/31/1900# 'defaule DateTime nulll value
    Public Const defNullDate As DateTime = #12/31/1910# 'defaule DateTime nulll value
    Public Const strAddTagLabel As String = "extrabase"   'add tag move to webservice
    Public Const strAddTagName As String = "ExtraBase"

    ''' <summary>
    ''' Names a config section or element that GetAppSettings searches before falling back to
    ''' appSettings. Leaving it empty means only appSettings is consulted.
    ''' </summary>
    Public gSettingMode As String = ""            'remember user setting

    'message code and message name function
    Public gMsg As String
    Public gMsgCht As String
    ''' <summary>
    ''' This code goes to the exception dialog when the failure is a local exception, such as a
    ''' broken reply or a transport error, rather than a fault code reported by the server.
    ''' </summary>
    Public Const defWinErrCode As String = "0000-899999"
    Public Const defNullInteger As Integer = -9999

    Public gSYSmode As String = "Null"

    Public drSearch As DataRow
    Public drMulti() As DataRow
    ''' <summary>
    ''' Cache filled by funGetFunctionNo on its first successful call. Later calls only search this
    ''' DataSet and never contact the service again.
    ''' </summary>
    Private dsControl As New DataSet
    ''' <summary>
    ''' Holds the table name reported by the server inside the loadsystemfunction reply, which is
    ''' then used to find that table in dsControl. It stays Nothing until that reply has been read.
    ''' </summary>
    Private tblSysFunction As String

#Region " Combine XML Function "

    ''' <summary>
    ''' Builds only the inner content of the identity element; CombineXMLRequest adds the wrapper.
    ''' Values are joined without escaping. Callers here pass Now() for SendTime, so VB converts the
    ''' date to text using the current culture before it is concatenated.
    ''' </summary>
    Public Function CombineXMLIdentity(ByRef ComputerName As String _
                                     , ByRef CurUserNo As String _
                                     , ByRef SendTime As String _
                                       ) As String
        'Declaration
        Dim strTmpIdentity As String

        'Function Process
        strTmpIdentity = "<computername>" & ComputerName & "</computername>" _
                       & "<curuserno>" & CurUserNo & "</curuserno>" _
                       & "<sendtime>" & SendTime & "</sendtime>"

        Return strTmpIdentity
    End Function

    ''' <summary>
    ''' Overload that writes transaction, module and function ids before the same three fields,
    ''' always in this fixed order, still without escaping and still without the identity wrapper.
    ''' </summary>
    Public Function CombineXMLIdentity(ByRef TransactionID As String _
                                     , ByRef ModuleID As String _
                                     , ByRef FunctionID As String _
                                     , ByRef ComputerName As String _
                                     , ByRef CurUserNo As String _
                                     , ByRef SendTime As String _
                                       ) As String
        'Declaration
        Dim strTmpIdentity As String

        'Function Process
        strTmpIdentity = "<transactionid>" & TransactionID & "</transactionid>" _
                       & "<moduleid>" & ModuleID & "</moduleid>" _
                       & "<functionid>" & FunctionID & "</functionid>" _
                       & "<computername>" & ComputerName & "</computername>" _
                       & "<curuserno>" & CurUserNo & "</curuserno>" _
                       & "<sendtime>" & SendTime & "</sendtime>"

        Return strTmpIdentity
    End Function

    ''' <summary>
    ''' Produces one parameter element. value_name supplies the lowercased wrapper tag, and name,
    ''' type, the trimmed value and desc become child elements. A Nothing value becomes an empty
    ''' string, and because the argument is ByRef, a variable passed by the caller is reset to "" as
    ''' well. Example: ("formname","FormName","String"," A1 ","") gives
    ''' &lt;formname&gt;&lt;name&gt;FormName&lt;/name&gt;&lt;type&gt;String&lt;/type&gt;&lt;value&gt;A1&lt;/value&gt;&lt;desc&gt;&lt;/desc&gt;&lt;/formname&gt;.
    ''' </summary>
    Public Function CombineXMLParameter(ByRef value_name As String _
                                      , ByRef name As String _
                                      , ByRef type As String _
                                      , ByRef value As String _
                                      , ByRef desc As String _
                                        ) As String
        'Declaration
        Dim strTmpParameter As String
        'Function Process
        If IsNothing(value) Then
            value = ""
        End If
        ' Only the wrapper tag is lowercased; the inner name keeps its case. The value is trimmed
        ' but not escaped, so text containing < or & should go through CInput first.
        strTmpParameter = "<" & value_name.ToLower() & ">" _
                        & "<name>" & name & "</name>" _
                        & "<type>" & type & "</type>" _
                        & "<value>" & value.Trim() & "</value>" _
                        & "<desc>" & desc & "</desc>" _
                        & "</" & value_name.ToLower() & ">"

        Return strTmpParameter
    End Function

    ''' <summary>
    ''' Four-argument form that uses name both as the lowercased wrapper tag and as the inner name
    ''' text. For example, name "UserNo" yields &lt;userno&gt;&lt;name&gt;UserNo&lt;/name&gt;...
    ''' with the rest built as in the five-argument overload.
    ''' </summary>
    Public Function CombineXMLParameter(ByRef name As String _
                                      , ByRef type As String _
                                      , ByRef value As String _
                                      , ByRef desc As String _
                                        ) As String
        'Declaration
        Dim strTmpParameter As String
        'Function Process
        If IsNothing(value) Then
            value = ""
        End If
        strTmpParameter = "<" & name.ToLower() & ">" _
                        & "<name>" & name & "</name>" _
                        & "<type>" & type & "</type>" _
                        & "<value>" & value.Trim() & "</value>" _
                        & "<desc>" & desc & "</desc>" _
                        & "</" & name.ToLower() & ">"

        Return strTmpParameter
    End Function

    ''' <summary>
    ''' Wraps the identity block, and optionally a parameter block, in the request envelope that
    ''' every invokeSrv call in this module sends. funGetFunctionNo passes an additional block as
    ''' strParameter, so that block ends up nested inside the parameter element.
    ''' </summary>
    Public Function CombineXMLRequest(ByRef strIdentity As String _
                                     , ByRef strParameter As String _
                                       ) As String
        'Declaration
        Dim strTmpRequest As String
        'Function Process
        strTmpRequest = "<request>" _
                      & "<identity>" & strIdentity & "</identity>"
        ' In VB, a Nothing string compares equal to "", so both Nothing and empty leave out the
        ' parameter element entirely and produce a request that holds only identity.
        If strParameter <> "" Then
            strTmpRequest = strTmpRequest _
                          & "<parameter>" & strParameter & "</parameter>"
        End If
        strTmpRequest = strTmpRequest _
                      & "</request>"

        Return strTmpRequest
    End Function

    ''' <summary>
    ''' Writes the tag name exactly as given, with no case change, and trims the value. Nothing
    ''' becomes empty, and that change is written back through ByRef. Example: ("LotNo"," L1 ")
    ''' gives &lt;LotNo&gt;L1&lt;/LotNo&gt;.
    ''' </summary>
    Public Function CombineXMLValue(ByRef TagName As String _
                                  , ByRef Value As String _
                                    ) As String
        'Declaration
        Dim strTmpValue As String

        'Function Process
        If IsNothing(Value) Then
            Value = ""
        End If
        strTmpValue = "<" & TagName & ">" _
                     & Value.Trim() _
                     & "</" & TagName & ">"

        Return strTmpValue
    End Function

    ''' <summary>
    ''' Unlike CombineXMLValue, this neither trims nor replaces Nothing. Its output fits the raw
    ''' value slot of CombineXMLParameterMultiValue, where several value elements can be
    ''' concatenated.
    ''' </summary>
    Public Function CombineXMLValueTag(ByRef Value As String) As String
        'Declaration
        Dim strTmpValue As String
        'Function Process
        strTmpValue = "<value>" & Value & "</value>"
        Return strTmpValue
    End Function

    ''' <summary>
    ''' Builds a complete label-print document that begins with an XML declaration, unlike the
    ''' request builders above. It contains a PRINT_VAR block with label type, printer and count, an
    ''' optional VAR block, and the closing LABEL tag.
    ''' </summary>
    Public Function CombineXMLRequest_Label(ByRef Label_Name As String _
                                          , ByRef Print_Qty As Integer _
                                          , ByRef strParameter As String _
                                          , ByRef PrintName As String _
                                          , ByRef PrintPort As String _
                                            ) As String
        'Declaration
        Dim strTmpRequest As String
        'Function Process
        If PrintName = "" And PrintPort = "" Then
            strTmpRequest = "<?xml version=""1.0"" encoding=""utf-8""?>" _
                          & "<LABEL><PRINT_VAR><LABEL_TYPE>" & Label_Name & "</LABEL_TYPE>" _
                          & "<LABEL_PATH/><PRINTER_NAME/><PRINTER_PORT/>" _
                          & "<PRINT_CNT>" & Print_Qty & "</PRINT_CNT></PRINT_VAR> "
        Else
            strTmpRequest = "<?xml version=""1.0"" encoding=""utf-8""?>" _
                          & "<LABEL><PRINT_VAR><LABEL_TYPE>" & Label_Name & "</LABEL_TYPE>" _
                          & "<LABEL_PATH/><PRINTER_NAME>" & PrintName & "</PRINTER_NAME>" _
                          & "<PRINTER_PORT>" & PrintPort & " </PRINTER_PORT>" _
                          & "<PRINT_CNT>" & Print_Qty & "</PRINT_CNT></PRINT_VAR> "
        End If
        ' strParameter is expected to be already-joined output of CombineXMLParameter_Label. It is
        ' inserted unescaped inside VAR, and nothing is added when it is empty.
        If strParameter <> "" Then
            strTmpRequest = strTmpRequest _
                          & "<VAR>" & strParameter & "</VAR>"
        End If
        strTmpRequest = strTmpRequest _
                      & "</LABEL>"

        Return strTmpRequest
    End Function

    ''' <summary>
    ''' The tag always comes out uppercase, because ToLower followed by UCase yields uppercase. The
    ''' value is neither trimmed nor escaped. Example: ("LotNo","A1") gives
    ''' &lt;LOTNO&gt;A1&lt;/LOTNO&gt;, while ("LotNo") with the value omitted gives &lt;LOTNO&gt;
    ''' &lt;/LOTNO&gt; with two spaces.
    ''' </summary>
    Public Function CombineXMLParameter_Label(ByRef value_name As String _
                                      , Optional ByVal value As String = defString _
                                        ) As String
        'Declaration
        Dim strTmpParameter As String
        'Function Process
        If value <> defString Then
            strTmpParameter = "<" & UCase(value_name.ToLower()) & ">" _
                        & value _
                        & "</" & UCase(value_name.ToLower()) & ">"
        Else
            strTmpParameter = "<" & UCase(value_name.ToLower()) & ">" _
                        & "  " _
                        & "</" & UCase(value_name.ToLower()) & ">"
        End If

        Return strTmpParameter
    End Function
    ''' <summary>
    ''' Same layout as CombineXMLParameter except that value is inserted raw with no value wrapper
    ''' and no Nothing check. The caller supplies the value elements, for example several
    ''' CombineXMLValueTag results joined together.
    ''' </summary>
    Public Function CombineXMLParameterMultiValue(ByRef value_name As String _
                                      , ByRef name As String _
                                      , ByRef type As String _
                                      , ByRef value As String _
                                      , ByRef desc As String _
                                        ) As String
        'Declaration
        Dim strTmpParameter As String
        'Function Process
        strTmpParameter = "<" & value_name.ToLower() & ">" _
                        & "<name>" & name & "</name>" _
                        & "<type>" & type & "</type>" _
                        & value _
                        & "<desc>" & desc & "</desc>" _
                        & "</" & value_name.ToLower() & ">"

        Return strTmpParameter
    End Function
    ''' <summary>
    ''' Wraps caller-built text, such as a CombineAddXML_Condition result, in an additional element.
    ''' funGetFunctionNo then passes the result to CombineXMLRequest in place of a parameter block.
    ''' </summary>
    Public Function CombineXMLAdditional(ByRef strAdditional As String _
                                        ) As String
        'Declaration
        Dim strTmpRequest As String

        'Function Process
        strTmpRequest = "<additional>" _
                      & strAdditional

        strTmpRequest = strTmpRequest _
                      & "</additional>"
        Return strTmpRequest
    End Function

    ''' <summary>
    ''' Builds a field element with name, type and trimmed value; a Nothing value becomes empty and
    ''' is written back through ByRef. The output is identical to CombineAddXML_Edit.
    ''' </summary>
    Public Function CombineAddXML_Add(ByRef name As String _
                                    , ByRef type As String _
                                    , ByRef value As String _
                                      ) As String
        'Declaration
        Dim strTmpField As String
        'Function Process
        If IsNothing(value) Then
            value = ""
        End If
        strTmpField = "<field><name>" & name & "</name>" _
                                & "<type>" & type & "</type>" _
                                & "<value>" & value.Trim() & "</value></field>"
        Return strTmpField
    End Function

    ''' <summary>
    ''' Produces exactly the same markup as CombineAddXML_Add; only the name differs, so the server
    ''' cannot tell the two apart from this text alone.
    ''' </summary>
    Public Function CombineAddXML_Edit(ByRef name As String _
                                    , ByRef type As String _
                                    , ByRef value As String _
                                      ) As String
        'Declaration
        Dim strTmpField As String
        'Function Process
        If IsNothing(value) Then
            value = ""
        End If
        strTmpField = "<field><name>" & name & "</name>" _
                                & "<type>" & type & "</type>" _
                                & "<value>" & value.Trim() & "</value></field>"
        Return strTmpField
    End Function
    ''' <summary>
    ''' Writes a field element that carries only a name, with no type or value children.
    ''' </summary>
    Public Function CombineAddXML_Field(ByRef name As String _
                                      ) As String
        'Declaration
        Dim strTmpField As String
        'Function Process
        strTmpField = "<field><name>" & name & "</name></field>"

        Return strTmpField
    End Function

    ''' <summary>
    ''' The condition text is inserted verbatim, so the caller must double any single quotes inside
    ''' literals first, as funGetFunctionNo does with Replace.
    ''' </summary>
    Public Function CombineAddXML_Condition(ByVal condition As String) As String
        Return "<condition>" & condition & "</condition>"
    End Function
#End Region

    ''' <summary>
    ''' Escapes text for embedding in the request markup and doubles single quotes, the same quoting
    ''' rule FilterByString applies. Example: a'&lt;b becomes a''&amp;lt;b.
    ''' </summary>
    Public Function CInput(ByRef strInput As String) As String
        'Declaration
        Dim strOutput As String

        'Function Process
        strOutput = Replace(strInput, "'", "''")
        ' & must be replaced before > and <. Otherwise the ampersands introduced by &gt; and &lt;
        ' would be escaped again into &amp;gt; and &amp;lt;.
        strOutput = Replace(strOutput, "&", "&amp;")
        strOutput = Replace(strOutput, ">", "&gt;")
        strOutput = Replace(strOutput, "<", "&lt;")
        Return strOutput
    End Function

    ''' <summary>
    ''' Encodes a password by XOR-ing each character with the character at the same position of a
    ''' fixed key string, collecting the results as ASCII bytes and Base64-encoding them. Because
    ''' characters are paired by position, the password must not be longer than the key: past the
    ''' key's end Mid returns an empty string, and Asc raises an error on empty text.
    ''' </summary>
    Public Function PasswordEncoding(ByRef Password As String) As String
        'Declaration
        Dim strXORkey As String = "PASSWORD_XOR_KEY_PLACEHOLDER"
        Dim strEncoding As String
        Dim strOutput As String
        Dim lngXORKeyAsc As Int32
        Dim lngPasswordAsc As Int32
        Dim intLength As Integer = Len(Password)

        For i As Integer = 1 To intLength
            lngXORKeyAsc = Asc(Mid(strXORkey, i, 1))
            lngPasswordAsc = Asc(Mid(Password, i, 1))
            ' strEncoding is a String, so the XOR result is stored as decimal text and Chr
            ' converts it back through VB's implicit conversion. Example: key character 'A' (65)
            ' XOR password character 'a' (97) is 32, stored as "32", and Chr gives a space.
            strEncoding = lngXORKeyAsc Xor lngPasswordAsc
            strOutput = strOutput + Chr(strEncoding)
        Next

        Dim byt As Byte() = System.Text.Encoding.ASCII.GetBytes(strOutput)
        Return System.Convert.ToBase64String(byt)
    End Function

    ''' <summary>
    ''' Reads the first child element named result directly under the document element; only the
    ''' exact text success counts as success. If that element is missing, the indexer returns
    ''' Nothing and the property access raises, which the callers here catch in their Try blocks.
    ''' </summary>
    Public Function ChkExecutionSuccess(ByRef Xmldoc As XmlDocument) As Boolean
        'Declaration

        'Function Process
        If Xmldoc.DocumentElement("result").InnerXml = "success" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Takes the first sysmsg element found anywhere below the root and returns its markup decoded
    ''' by CUnInput. The final line assigns the same markup back, so the document ends up unchanged.
    ''' A missing element leaves Item(0) as Nothing and raises.
    ''' </summary>
    Public Function GetExceptionSysMsg(ByRef Xmldoc As XmlDocument) As String
        'Declaration
        Dim nodSysMsg As XmlNode
        Dim strSysMsg As String

        'Function Process
        nodSysMsg = Xmldoc.DocumentElement.GetElementsByTagName("sysmsg").Item(0)
        strSysMsg = nodSysMsg.InnerXml
        GetExceptionSysMsg = CUnInput(strSysMsg)
        nodSysMsg.InnerXml = strSysMsg
    End Function
    ''' <summary>
    ''' Same pattern as GetExceptionSysMsg, applied to the first mesmsg element.
    ''' </summary>
    Public Function GetExceptionMesMsg(ByRef Xmldoc As XmlDocument) As String
        'Declaration
        Dim nodMesMsg As XmlNode
        Dim strMesMsg As String

        'Function Process
        nodMesMsg = Xmldoc.DocumentElement.GetElementsByTagName("mesmsg").Item(0)
        strMesMsg = nodMesMsg.InnerXml
        GetExceptionMesMsg = CUnInput(strMesMsg)
        nodMesMsg.InnerXml = strMesMsg
    End Function
    ''' <summary>
    ''' Turns double quotes into single quotes and decodes &amp;amp;, &amp;gt; and &amp;lt;. It does
    ''' not halve doubled single quotes, so it is not an exact inverse of CInput. Example:
    ''' &amp;lt;b&amp;gt; becomes &lt;b&gt;.
    ''' </summary>
    Public Function CUnInput(ByRef strInput As String) As String
        'Declaration
        Dim strOutput As String

        'Function Process
        strOutput = Replace(strInput, """", "'")
        strOutput = Replace(strOutput, "&amp;", "&")
        strOutput = Replace(strOutput, "&gt;", ">")
        strOutput = Replace(strOutput, "&lt;", "<")
        Return strOutput
    End Function
    ''' <summary>
    ''' Same pattern applied to the code element. The loaders pass the result to the exception
    ''' dialog as the error code.
    ''' </summary>
    Public Function GetExceptionCode(ByRef Xmldoc As XmlDocument) As String
        'Declaration
        Dim nodCode As XmlNode
        Dim strCode As String

        'Function Process
        nodCode = Xmldoc.DocumentElement.GetElementsByTagName("code").Item(0)
        strCode = nodCode.InnerXml
        GetExceptionCode = CUnInput(strCode)
        nodCode.InnerXml = strCode
    End Function

    ''' <summary>
    ''' Unlike the other readers, this checks the element count first and returns an empty string
    ''' when the reply has no stack element, so replies without a stack never raise here.
    ''' </summary>
    Public Function GetExceptionStack(ByRef Xmldoc As XmlDocument) As String
        'Declaration
        Dim nodStack As XmlNode
        Dim strStack As String

        'Function Process
        If Xmldoc.DocumentElement.GetElementsByTagName("stack").Count > 0 Then
            nodStack = Xmldoc.DocumentElement.GetElementsByTagName("stack").Item(0)
            strStack = nodStack.InnerXml
            GetExceptionStack = CUnInput(strStack)
            nodStack.InnerXml = strStack
        Else
            GetExceptionStack = ""
        End If
    End Function

    'FindRecordPosition() for MaterialFabricationHB
    Public Function FindRecordPosition(ByRef dvData As DataView, _
                                        ByRef strColumnName As String, _
                                        ByRef strFindValue As String) As Integer
        'Delaration
        Dim tmpIndex As Integer
        Dim blnFind As Boolean
        Dim tmpDataType As String

        'Function Proess
        Try
            ' Scans the view in its current sort order and returns the view index of the first row
            ' whose column matches, or -1. An empty search value returns -1 without scanning. Any
            ' exception, such as an unknown column or an unparsable date, is swallowed and also
            ' gives -1.
            If strFindValue <> "" Then
                blnFind = False
                tmpDataType = dvData.Table.Columns(strColumnName).DataType.ToString
                If tmpDataType = "System.DateTime" Then
                    For tmpIndex = 0 To dvData.Count
                        ' Date columns use >= instead of equality, so the first row dated on or
                        ' after the given day is chosen. This gives a nearest match only when the
                        ' view is sorted ascending on that column.
                        If dvData(tmpIndex).Item(strColumnName) >= "#" & Format(CType(strFindValue, Date), "yyyy/MM/dd") & "#" Then
                            blnFind = True
                            Exit For
                        End If
                    Next
                Else
                    For tmpIndex = 0 To dvData.Count
                        ' Non-date values are compared case-insensitively through their text. A
                        ' DBNull cell turns into "" and therefore never matches a non-empty search
                        ' value.
                        If UCase(dvData(tmpIndex).Item(strColumnName).ToString) = UCase(strFindValue) Then
                            blnFind = True
                            Exit For
                        End If
                    Next
                End If
                If blnFind Then
                    Return tmpIndex
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        Catch
            Return -1
        End Try

    End Function

    'check if there has more extrainfo displayed after the HB modification which more than one records in mroutedetail
    Public Function FindRecordPosition(ByRef grd As obraNix.obraNixControl, ByRef strColumnName As String, ByRef strFindValue As String) As Infragistics.Win.UltraWinGrid.UltraGridRow
        ' Starts the search at the first top-level row of the grid exposed by grd. It returns the
        ' first matching row in depth-first order, or Nothing.
        Return funFindPosition(grd.obraNix.GetRow(Infragistics.Win.UltraWinGrid.ChildRow.First), strColumnName, strFindValue)
    End Function

    'funFindPosition for UltraGrid
    Private Function funFindPosition(ByVal ugrChild As Infragistics.Win.UltraWinGrid.UltraGridRow, ByRef strColumnName As String, ByRef strFindValue As String) As Infragistics.Win.UltraWinGrid.UltraGridRow
        'Declaration

        'Function Process
        Dim FoundRow As Infragistics.Win.UltraWinGrid.UltraGridRow = ugrChild
        ' Walks sibling rows in order and, before moving to the next sibling, descends into each
        ' row's children, so the order is a row, all of its descendants, then its next sibling.
        ' Group-by rows are never matched themselves, but their child rows are searched. Matching
        ' is an exact, case-sensitive text comparison, and rows whose band lacks the column are
        ' skipped.
        While Not (FoundRow Is Nothing)
            If FoundRow.IsGroupByRow Then

            Else
                If FoundRow.Cells.Exists(strColumnName) Then
                    If FoundRow.Cells(strColumnName).Value.ToString = strFindValue Then
                        Return FoundRow
                    End If
                End If
            End If

            ' A match found in the child subtree is returned straight up the recursion. Only a
            ' miss lets the walk continue with the next sibling, and the walk ends when no sibling
            ' remains.
            If FoundRow.HasChild Then
                Dim ugrFound As Infragistics.Win.UltraWinGrid.UltraGridRow = funFindPosition(FoundRow.GetChild(Infragistics.Win.UltraWinGrid.ChildRow.First), strColumnName, strFindValue)
                If ugrFound Is Nothing Then
                    If FoundRow.HasNextSibling Then
                        FoundRow = FoundRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)
                    Else
                        FoundRow = Nothing
                    End If
                Else
                    Return ugrFound
                End If
            Else
                If FoundRow.HasNextSibling Then
                    FoundRow = FoundRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)
                Else
                    FoundRow = Nothing
                End If
            End If
        End While
    End Function

    'define multi keys filter
    Public Function FindRecordPosition_ByMutiCol(ByRef dvData As DataView, ByRef TmpPmyKey() As DataColumn, ByRef TmpVals() As Object) As Integer
        'Declaration
        Dim tmpIndex As Integer
        Dim TmpPmyKeyStr As String
        Dim blnRecordFound As Boolean
        Dim i As Integer
        Dim tmpStr As String
        Dim TmpDataType As String
        'Function Process
        Try

            ' Sets the table's primary key to the given columns and sorts the view by the same
            ' columns, because DataView.Find needs Sort set and expects the key values in
            ' sort-column order. Both the new key and the sort stay on the table and view after
            ' the call. Duplicate key values, foreign columns, or any other failure give -1.
            dvData.Table.PrimaryKey = TmpPmyKey

            For i = 0 To UBound(TmpPmyKey)
                ' Builds the sort string from the columns' names in order and converts the
                ' matching value to Date for DateTime columns. The conversion changes the caller's
                ' TmpVals array in place. Example: columns LotNo and Seq give "LotNo,Seq" after
                ' the trailing comma is removed.
                tmpStr = tmpStr & TmpPmyKey(i).ToString.Trim & ","
                TmpDataType = TmpPmyKey(i).DataType.ToString
                If TmpDataType = "System.DateTime" Then
                    TmpVals(i) = CType(TmpVals(i), Date)
                End If
            Next

            ' tmpStr starts as Nothing. An empty key array therefore reaches .Length on Nothing
            ' and ends in the Catch, returning -1.
            If tmpStr.Length >= 1 Then
                tmpStr = tmpStr.Remove(tmpStr.Length - 1, 1)
            End If
            TmpPmyKeyStr = tmpStr
            dvData.Sort = TmpPmyKeyStr
            ' Returns the index of the matching row in the newly sorted view, which can differ
            ' from its position before the sort. Find itself returns -1 when there is no match.
            tmpIndex = dvData.Find(TmpVals)
            Return tmpIndex
        Catch ex As System.Exception
            Return -1
        Finally
        End Try

    End Function
    'define multiple columns find
    Public Function FindRecordPosition_ByMutiCol(ByRef grd As obraNix.obraNixControl, ByRef TmpPmyKey() As DataColumn, ByRef TmpVals() As Object) As Infragistics.Win.UltraWinGrid.UltraGridRow
        ' Grid form of the multi-column search. It starts at the first top-level row and returns
        ' the matching row or Nothing.
        Return funFindPosition_Multi(grd.obraNix.GetRow(Infragistics.Win.UltraWinGrid.ChildRow.First), TmpPmyKey, TmpVals)
    End Function
    'funFindPosition_Multi for UltraGrid
    Private Function funFindPosition_Multi(ByVal ugrChild As Infragistics.Win.UltraWinGrid.UltraGridRow, ByRef TmpPmyKey() As DataColumn, ByRef TmpVals() As Object) As Infragistics.Win.UltraWinGrid.UltraGridRow
        'Declaration

        'Function Process
        Dim FoundRow As Infragistics.Win.UltraWinGrid.UltraGridRow = ugrChild
        ' Uses the same depth-first walk as funFindPosition. A row matches only if its band has
        ' every key column and each cell equals the value at the same array position.
        While Not (FoundRow Is Nothing)
            If FoundRow.IsGroupByRow Then

            Else
                Dim blnFind As Boolean = True
                Dim i As Integer
                For i = 0 To TmpPmyKey.Length - 1
                    If Not FoundRow.Cells.Exists(TmpPmyKey(i).ColumnName) Then
                        blnFind = False
                        Exit For
                    End If
                Next
                If blnFind Then
                    For i = 0 To TmpPmyKey.Length - 1
                        ' A DBNull cell fails the match outright. Other cells are compared with
                        ' late-bound =, so VB conversion rules apply, for example a cell holding 1
                        ' equals the value "1".
                        If Not FoundRow.Cells(TmpPmyKey(i).ColumnName).Value Is System.DBNull.Value Then
                            If Not FoundRow.Cells(TmpPmyKey(i).ColumnName).Value = TmpVals(i) Then
                                blnFind = False
                                Exit For
                            End If
                        Else
                            blnFind = False
                            Exit For
                        End If
                    Next
                    If blnFind Then
                        Return FoundRow
                    End If
                End If
            End If

            If FoundRow.HasChild Then
                Dim ugrFound As Infragistics.Win.UltraWinGrid.UltraGridRow = funFindPosition_Multi(FoundRow.GetChild(Infragistics.Win.UltraWinGrid.ChildRow.First), TmpPmyKey, TmpVals)
                If ugrFound Is Nothing Then
                    If FoundRow.HasNextSibling Then
                        FoundRow = FoundRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)
                    Else
                        FoundRow = Nothing
                    End If
                Else
                    Return ugrFound
                End If
            Else
                If FoundRow.HasNextSibling Then
                    FoundRow = FoundRow.GetSibling(Infragistics.Win.UltraWinGrid.SiblingRow.Next)
                Else
                    FoundRow = Nothing
                End If
            End If
        End While
    End Function

    'consolidate command function
    Public Function FilterByString(ByRef strFilter As String, ByRef strColumnName As String, ByRef strColumnValue As String) As String
        ' Appends a Column = 'value' clause for DataView RowFilter or Select, joined with And, and
        ' doubles single quotes in the value. The column name is not bracketed. strFilter is
        ' ByRef, so the caller's variable is updated too. Example: "" then "Lot","A'1" gives Lot =
        ' 'A''1', and a second call with "Seq","2" appends  And Seq = '2'.
        If strFilter = "" Then
            strFilter = strColumnName & " = '" & Replace(strColumnValue, "'", "''") & "'"
        Else
            strFilter = strFilter & " And " & strColumnName & " = '" & Replace(strColumnValue, "'", "''") & "'"
        End If
        Return strFilter
    End Function
    ''' <summary>
    ''' Integer variant that writes the number unquoted, using VB's default number-to-text
    ''' conversion.
    ''' </summary>
    Public Function FilterByInteger(ByRef strFilter As String, ByRef strColumnName As String, ByRef strColumnValue As Integer) As String
        If strFilter = "" Then
            strFilter = strColumnName & " = " & strColumnValue
        Else
            strFilter = strFilter & " And " & strColumnName & " = " & strColumnValue
        End If
        Return strFilter
    End Function

    'filter string date type
    Public Function FilterByDate(ByRef strFilter As String, ByRef strColumnName As String, ByRef datFromDate As DateTime, ByRef datEndDate As DateTime) As String
        ' Adds an inclusive whole-day range: from the start of datFromDate's day to 23:59:59 of
        ' datEndDate's day, written as #-delimited date literals. Any time part of the inputs is
        ' ignored, so passing the same date twice covers that entire day.
        If strFilter = "" Then
            strFilter = strColumnName & " >= " & "#" & Format(datFromDate, "yyyy/MM/dd 00:00:00") & "#" & " And " & strColumnName & " <= " & "#" & Format(datEndDate, "yyyy/MM/dd 23:59:59") & "# "
        Else
            strFilter = strFilter & " And " & strColumnName & " >= " & "#" & Format(datFromDate, "yyyy/MM/dd 00:00:00") & "#" & " And " & strColumnName & " <= " & "#" & Format(datEndDate, "yyyy/MM/dd 23:59:59") & "# "
        End If
        Return strFilter
    End Function


    ''' <summary>
    ''' Gathers every item whose caption can be translated, then hands the collection to
    ''' ChgTranslateName. The form itself goes in first, followed by menu items (only for MDI
    ''' containers that have a Menu) and named controls found recursively. DataGrids are not
    ''' descended; their column styles are collected instead.
    ''' </summary>
    Public Sub ExeChangeResource(ByVal frmObj As Form, ByVal ObjLanguageMode As String)
        Dim c As Control
        Dim ColSaveControl As New Collection

        ColSaveControl.Add(frmObj)

        Dim menuObj As iMESMainMenu.iMESMenuItem
        ' Top-level menu items with an empty Name are skipped, but GetChildrenMenu adds every
        ' submenu item regardless of name.
        If frmObj.IsMdiContainer Then
            If Not frmObj.Menu Is Nothing Then
                For Each menuObj In frmObj.Menu.MenuItems
                    If menuObj.Name <> "" Then
                        ColSaveControl.Add(menuObj)
                    End If
                    If menuObj.MenuItems.Count > 0 Then
                        GetChildrenMenu(menuObj, ColSaveControl)
                    End If
                Next
            End If
        End If

        For Each c In frmObj.Controls
            If c.Name <> "" Then
                ColSaveControl.Add(c)
            End If
            ' A DataGrid's own children are never walked. Only its column styles are added, so
            ' ChgTranslateName can set their header text by mapping name.
            If TypeOf c Is DataGrid Then
                Dim tdStyle As DataGridTableStyle
                For Each tdStyle In CType(c, DataGrid).TableStyles
                    Dim grdColStyle As DataGridColumnStyle
                    For Each grdColStyle In tdStyle.GridColumnStyles
                        ColSaveControl.Add(grdColStyle)
                    Next
                Next
            Else
                If c.HasChildren Then
                    GetChildrenControl(c, ColSaveControl)
                End If
            End If
        Next

        ChgTranslateName(ColSaveControl, ObjLanguageMode)
    End Sub

    ''' <summary>
    ''' Same collection as ExeChangeResource, applied to a UserControl. No menu is examined, because
    ''' menuObj is declared but never used here.
    ''' </summary>
    Public Sub ExeChangeUCTResource(ByVal uctObj As UserControl, ByVal ObjLanguageMode As String)
        Dim c As Control
        Dim ColSaveControl As New Collection

        ColSaveControl.Add(uctObj)

        Dim menuObj As iMESMainMenu.iMESMenuItem


        For Each c In uctObj.Controls
            If c.Name <> "" Then
                ColSaveControl.Add(c)
            End If
            If TypeOf c Is DataGrid Then
                Dim tdStyle As DataGridTableStyle
                For Each tdStyle In CType(c, DataGrid).TableStyles
                    Dim grdColStyle As DataGridColumnStyle
                    For Each grdColStyle In tdStyle.GridColumnStyles
                        ColSaveControl.Add(grdColStyle)
                    Next
                Next
            Else
                If c.HasChildren Then
                    GetChildrenControl(c, ColSaveControl)
                End If
            End If
        Next

        ChgTranslateName(ColSaveControl, ObjLanguageMode)
    End Sub

    '中文化UltraGrid的ColumnHeader
    Public Function TranslateGridColumnHeaderName(ByVal tmpGrid As Infragistics.Win.UltraWinGrid.UltraGrid, Optional ByVal LanguageMode As String = "en") As String
        '获取语言
        '再读对应语言的resources
        'MESResource.Designer for English
        'MESResource.cht.Designer for chinese tranditonal(繁體)
        Dim ihead, ii As Integer
        ' Translates column headers of every band by looking up each column key, uppercased, in
        ' the MESResource.<mode> file under gAppPath. With the default mode en the base name is
        ' MESResource.en. Unlike ChgTranslateName, this does not check that the file exists, and
        ' it returns no value.
        Dim tmpCaption As String
        Dim strResource As String
        If LanguageMode = "" Then
            strResource = "MESResource"
        Else
            strResource = "MESResource." & LanguageMode
        End If
        Dim rscManager As System.Resources.ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager(strResource, gAppPath, Nothing)

        ' GetString returns Nothing for a missing key, and Nothing equals "" in VB, so
        ' untranslated columns keep their current caption. Example: key LotNo is looked up as
        ' LOTNO.
        For ihead = 0 To tmpGrid.DisplayLayout.Bands.Count - 1
            For ii = 0 To tmpGrid.DisplayLayout.Bands(ihead).Columns.Count - 1
                '读取ColumnKey的Resource
                tmpGrid.DisplayLayout.Bands(ihead).Columns(ii).Header.Caption = IIf(rscManager.GetString(tmpGrid.DisplayLayout.Bands(ihead).Columns(ii).Key.ToUpper) = "", tmpGrid.DisplayLayout.Bands(ihead).Columns(ii).Header.Caption, rscManager.GetString(tmpGrid.DisplayLayout.Bands(ihead).Columns(ii).Key.ToUpper))
            Next
        Next
    End Function

    ''' <summary>
    ''' Recursive counterpart of the form-level loop. It keeps the same rules: named controls only,
    ''' DataGrid column styles in place of DataGrid children, and recursion into any other control
    ''' that has children.
    ''' </summary>
    Private Sub GetChildrenControl(ByVal ctlObjs As Control, ByVal SaveCollection As Collection)
        'get all child control in form
        Dim c As Control
        For Each c In ctlObjs.Controls
            If c.Name <> "" Then
                SaveCollection.Add(c)
            End If
            If TypeOf c Is DataGrid Then
                Dim tdStyle As DataGridTableStyle
                For Each tdStyle In CType(c, DataGrid).TableStyles
                    Dim grdColStyle As DataGridColumnStyle
                    For Each grdColStyle In tdStyle.GridColumnStyles
                        SaveCollection.Add(grdColStyle)
                    Next
                Next
            Else
                If c.HasChildren Then
                    GetChildrenControl(c, SaveCollection)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds every nested menu item at every depth, including items without a name. Collection.Add
    ''' is called without a key, so nothing prevents duplicates.
    ''' </summary>
    Private Sub GetChildrenMenu(ByVal menuObj As iMESMainMenu.iMESMenuItem, ByVal SaveCollection As Collection)
        'get all child menu item form
        Dim MiObj As iMESMainMenu.iMESMenuItem
        If menuObj.MenuItems.Count > 0 Then
            For Each MiObj In menuObj.MenuItems
                SaveCollection.Add(MiObj)
                If MiObj.MenuItems.Count > 0 Then
                    GetChildrenMenu(MiObj, SaveCollection)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Picks the folder that holds the .resources files. gAppPath wins when set. Otherwise the
    ''' startup folder is used, replaced by a fixed subfolder of the roaming APPDATA folder either
    ''' when the app was launched from an http path with MESAutoUpdateResource enabled, or whenever
    ''' it is network deployed.
    ''' </summary>
    Public Function GetResourcePath() As String
        Dim strResourcePath As String = Application.StartupPath
        If gAppPath Is Nothing OrElse gAppPath = "" Then
            If Application.ExecutablePath.ToLower.StartsWith("http") Then
                If System.Configuration.ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") <> "" Then
                    ' The setting text is converted to Boolean implicitly, so it must hold
                    ' something VB can convert, such as True or False.
                    If System.Configuration.ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") Then
                        strResourcePath = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
                    End If
                End If
            End If
            If ApplicationDeployment.IsNetworkDeployed Then
                strResourcePath = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
            End If
        Else
            strResourcePath = gAppPath
        End If
        Return strResourcePath
    End Function

    ''' <summary>
    ''' Translates the collected items from the MESResource.&lt;mode&gt; file found through
    ''' GetResourcePath. A missing file shows a warning and stops before any change. With an empty
    ''' LanguageMode, the neutral file is checked for existence and then the function returns
    ''' without translating anything.
    ''' </summary>
    Private Function ChgTranslateName(ByVal ColSaveControl As Collection, Optional ByVal LanguageMode As String = "en") As String
        Dim strResource As String
        If LanguageMode = "" Then
            strResource = "MESResource"
        Else
            strResource = "MESResource." & LanguageMode
        End If

        Dim strResourcePath As String = GetResourcePath()

        ' Dir returns an empty string when no file matches, which is how a missing resource file
        ' is detected.
        If Dir(strResourcePath & "\" & strResource & ".resources") = "" Then
            MsgBox(strResourcePath & "\" & strResource & ".resources" & vbCrLf & "is not exist,ChgTranslateName failed!!", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        Dim rscManager As Resources.ResourceManager

        rscManager = Resources.ResourceManager.CreateFileBasedResourceManager(strResource, strResourcePath, Nothing)

        Dim strOriginalText, strTemp As String

        If LanguageMode = "" Then
            Exit Function
        End If

        ' Each item goes to the first branch whose type matches, so the specific UltraGrid,
        ' toolbar, dock and tab branches must stay ahead of the final Else that handles generic
        ' controls. Name-based lookups drop the first three characters of the name and uppercase
        ' the rest, for example lblLotNo becomes LOTNO. Names shorter than three characters make
        ' Substring raise.
        For Each CtlItem As Object In ColSaveControl
            If TypeOf CtlItem Is DataGridColumnStyle Then
                'translation for DataGrid Column text
                strTemp = rscManager.GetString(CType(CtlItem, DataGridColumnStyle).MappingName.ToUpper)
                If strTemp <> "" Then
                    CType(CtlItem, DataGridColumnStyle).HeaderText = strTemp
                End If
            ElseIf TypeOf CtlItem Is DataGrid Then
                'translation for DataGrid name
                strTemp = CType(CtlItem, DataGrid).Name.ToUpper
                ' A DataGrid's caption comes from its name minus the three-character prefix. A key
                ' missing from the resource leaves the caption unchanged.
                strTemp = strTemp.Substring(3, Len(strTemp) - 3)
                strTemp = rscManager.GetString(strTemp.ToUpper)
                If strTemp <> "" Then
                    CType(CtlItem, DataGrid).CaptionText = strTemp
                End If
            ElseIf TypeOf CtlItem Is ToolBar Or TypeOf CtlItem Is ListView Then
            ElseIf TypeOf CtlItem Is Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea Then
                ' Toolbar text and tool captions are always overwritten, with the translation when
                ' one exists and with the raw key otherwise, so any designer-set text is replaced.
                ' Popup menu tools are translated one level deep only.
                For Each tItem As Infragistics.Win.UltraWinToolbars.UltraToolbar In CType(CtlItem, Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea).ToolbarsManager.Toolbars
                    strTemp = tItem.Key
                    If strTemp <> "" Then
                        strTemp = rscManager.GetString((strTemp).ToUpper)
                    End If
                    If strTemp <> "" Then
                        tItem.Text = strTemp
                    Else
                        'If it doesn't have value in resource, use original value
                        tItem.Text = tItem.Key
                    End If
                    For Each tool As Object In CType(tItem, Infragistics.Win.UltraWinToolbars.UltraToolbarBase).Tools
                        strTemp = tool.key
                        If strTemp <> "" Then
                            strTemp = rscManager.GetString((strTemp).ToUpper)
                        End If
                        If strTemp <> "" Then
                            tool.SharedProps.Caption = strTemp
                        Else
                            'If it doesn't have value in resource, use original value
                            tool.SharedProps.Caption = tool.key
                        End If
                        ' Tools inside a popup menu get the same treatment. Deeper nested popups
                        ' are not visited.
                        If TypeOf tool Is Infragistics.Win.UltraWinToolbars.PopupMenuTool Then
                            For Each popuptool As Object In CType(tool, Infragistics.Win.UltraWinToolbars.PopupMenuTool).Tools
                                strTemp = popuptool.key
                                If strTemp <> "" Then
                                    strTemp = rscManager.GetString((strTemp).ToUpper)
                                End If
                                If strTemp <> "" Then
                                    popuptool.SharedProps.Caption = strTemp
                                Else
                                    'If it doesn't have value in resource, use original value
                                    popuptool.SharedProps.Caption = popuptool.key
                                End If
                            Next
                        End If
                    Next
                Next
            ElseIf TypeOf CtlItem Is Infragistics.Win.UltraWinDock.WindowDockingArea Then
                'the below code make the new version of control have translation.
                For Each pane As Infragistics.Win.UltraWinDock.DockablePaneBase In CType(CType(CtlItem, Infragistics.Win.UltraWinDock.WindowDockingArea).Pane, Infragistics.Win.UltraWinDock.DockableGroupPane).Panes
                    ' The dock area's pane is cast to a group pane and each child pane's text is
                    ' set from its key, falling back to the key itself. A dock area whose pane is
                    ' not a group pane makes the cast raise.
                    strTemp = pane.Key
                    If strTemp <> "" Then
                        strTemp = rscManager.GetString((strTemp).ToUpper)
                    End If
                    If strTemp <> "" Then
                        pane.Text = strTemp
                    Else
                        'If it doesn't have value in resource, use original value
                        pane.Text = pane.Key
                    End If
                Next
            ElseIf TypeOf CtlItem Is MenuItem Then
                ' Menu items are looked up by their current Text, not by Name, so a menu that has
                ' already been translated is looked up by its translated text on a second pass.
                strTemp = rscManager.GetString(CtlItem.Text.ToUpper)
                If strTemp <> "" Then
                    CtlItem.Text = strTemp
                End If
            ElseIf TypeOf CtlItem Is obraNix.obraNixControl Then
                ' These controls are relabelled only when a translation exists and the control's
                ' current text is not empty.
                strTemp = CtlItem.Name.Substring(3, Len(CtlItem.Name) - 3)
                strTemp = rscManager.GetString(strTemp.ToUpper)
                If strTemp <> "" And CtlItem.obraNix.Text <> "" Then
                    CtlItem.obraNix.Text = strTemp
                End If
            ElseIf TypeOf CtlItem Is Infragistics.Win.UltraWinGrid.UltraGrid Then
                Dim ihead, ii As Integer
                ' Same per-band header translation as TranslateGridColumnHeaderName, but using the
                ' rscManager already opened for this pass.
                For ihead = 0 To CType(CtlItem, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands.Count - 1
                    For ii = 0 To CType(CtlItem, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(ihead).Columns.Count - 1
                        CType(CtlItem, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(ihead).Columns(ii).Header.Caption = IIf(rscManager.GetString(CType(CtlItem, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(ihead).Columns(ii).Key.ToUpper) = "", CType(CtlItem, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(ihead).Columns(ii).Header.Caption, rscManager.GetString(CType(CtlItem, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(ihead).Columns(ii).Key.ToUpper))
                    Next
                Next
            ElseIf TypeOf CtlItem Is Infragistics.Win.UltraWinTabControl.UltraTabPageControl Then
                ' For tab pages the translation goes to the Tab's text rather than to the page
                ' control's own Text.
                strTemp = CtlItem.Name.Substring(3, Len(CtlItem.Name) - 3)
                strTemp = rscManager.GetString(strTemp.ToUpper)
                If strTemp <> "" Then
                    CtlItem.Tab.Text = strTemp
                End If
            ElseIf TypeOf CtlItem Is Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar Then
                Dim igrp, iitem As Integer
                ' Items and groups fall back to their key when no translation exists, and group
                ' text has && reduced to a single &. The group text is assigned inside the item
                ' loop, so a group with no items keeps its current text.
                For igrp = 0 To CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Count - 1
                    For iitem = 0 To CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Items.Count - 1
                        CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Items.Item(iitem).Text = IIf(rscManager.GetString(CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Items.Item(iitem).Key.ToUpper) = "" Or rscManager.GetString(CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Items.Item(iitem).Key.ToUpper) Is Nothing, CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Items.Item(iitem).Key, rscManager.GetString(CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Items.Item(iitem).Key.ToUpper))
                        CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Text = Replace(IIf(rscManager.GetString(CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Key.ToUpper) = "" Or rscManager.GetString(CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Key.ToUpper) Is Nothing, CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Key, rscManager.GetString(CType(CtlItem, Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar).Groups.Item(igrp).Key.ToUpper)), "&&", "&")
                    Next
                Next
            Else
                ' Only named controls that already show text are considered. Editable input types
                ' are skipped so that user-entered values are never replaced by captions.
                If CtlItem.Text <> "" And CtlItem.Name <> "" Then
                    'input controls keep their text
                    If TypeOf CtlItem Is TextBox Or TypeOf CtlItem Is RichTextBox Or TypeOf CtlItem Is ComboBox Or TypeOf CtlItem Is ListBox Or _
                        TypeOf CtlItem Is DateTimePicker Or TypeOf CtlItem Is MonthCalendar Or TypeOf CtlItem Is iMESWinFormUserControl.ValidatingFormatTextBox Or _
                        TypeOf CtlItem Is iMESWinFormUserControl.ValidationgTypeTextBox Or _
                        TypeOf CtlItem Is Infragistics.Win.UltraWinEditors.UltraTextEditor Or _
                        TypeOf CtlItem Is Infragistics.Win.UltraWinEditors.UltraComboEditor Or _
                        TypeOf CtlItem Is Infragistics.Win.UltraWinEditors.UltraNumericEditor Or _
                        TypeOf CtlItem Is NumericUpDown Then
                    Else
                        strTemp = CtlItem.Name.Substring(3, Len(CtlItem.Name) - 3)
                        strTemp = rscManager.GetString(strTemp.ToUpper)
                        If strTemp <> "" Then
                            CtlItem.Text = strTemp
                        End If
                    End If
                End If
            End If
            ' Clearing strTemp keeps a value from one item from carrying over into the next branch
            ' that tests it.
            strTemp = ""
        Next
    End Function

    'UI unify(internation)
    Public Function LocalizeWebService(ByVal wsUrl As String, Optional ByVal Customize As Boolean = False) As String
        Dim UrlSplit() As String
        Dim strNewMesWebServiceHost As String
        Dim xmlDoc As New System.Xml.XmlDocument()

        ' When no host is held yet, it is read from the Environment/Production element of the
        ' config file next to the executable. A missing attribute yields "", which leaves URLs
        ' unchanged and causes another read on the next call.
        If IsNothing(gMESWebServiceHost) OrElse gMESWebServiceHost = "" Then
            Dim strPath As String = Application.StartupPath
            Dim ConfigFile As String = System.IO.Path.Combine(strPath & "\MESSeries" & ".exe.config")
            xmlDoc.Load(ConfigFile)
            gMESWebServiceHost = CType(xmlDoc.DocumentElement.SelectNodes("Environment").Item(0).SelectNodes("Production").Item(0), Xml.XmlElement).GetAttribute("MesWebServiceHost")
        End If

        If IsNothing(gCUSWebServiceHost) OrElse gCUSWebServiceHost = "" Then
            Dim strPath As String = Application.StartupPath
            Dim ConfigFile As String = System.IO.Path.Combine(strPath & "\MESSeries" & ".exe.config")
            xmlDoc.Load(ConfigFile)
            gCUSWebServiceHost = CType(xmlDoc.DocumentElement.SelectNodes("Environment").Item(0).SelectNodes("Production").Item(0), Xml.XmlElement).GetAttribute("CusWebServiceHost")
        End If

        xmlDoc = Nothing

        UrlSplit = wsUrl.Split("/")
        If Customize Then
            strNewMesWebServiceHost = gCUSWebServiceHost
            If Trim(strNewMesWebServiceHost) <> "" Then
                If UrlSplit.Length = 6 Then
                    wsUrl = UrlSplit(0).ToString + "/" + UrlSplit(1).ToString + "/" + strNewMesWebServiceHost + "/" + UrlSplit(4).ToString + "/" + UrlSplit(5).ToString
                ElseIf UrlSplit.Length = 5 Then
                    wsUrl = "http://" + strNewMesWebServiceHost + "/" + UrlSplit(UrlSplit.Length - 1).ToString
                End If
            End If
        Else
            strNewMesWebServiceHost = gMESWebServiceHost
            If Trim(strNewMesWebServiceHost) <> "" Then
                If UrlSplit.Length = 5 Then
                    wsUrl = UrlSplit(0).ToString + "/" + UrlSplit(1).ToString + "/" + strNewMesWebServiceHost + "/" + UrlSplit(4).ToString
                End If
            End If
        End If

        Return wsUrl
    End Function

    'get the setting from APPLICATION folder
    Public Function GetAppSettings(ByVal key As String, Optional ByVal section As String = "") As String
        ' Returns a configuration value. A network-deployed copy reads the config file from its
        ' deployment location; a local copy reads its own configuration. In both cases
        ' gSettingMode, when set, is searched before appSettings, and any exception is rethrown to
        ' the caller.
        Dim value As String = String.Empty
        Try
            ' IIf evaluates both branches, and UpdateLocation is used only when there is no
            ' activation URI. The fixed ClickOnce manifest path is removed from the URI and the
            ' config file name appended, so the file is fetched from the deployment root.
            If ApplicationDeployment.IsNetworkDeployed Then
                Dim ActivationUrl As Uri = IIf(ApplicationDeployment.CurrentDeployment.ActivationUri Is Nothing, _
                                               ApplicationDeployment.CurrentDeployment.UpdateLocation, _
                                                ApplicationDeployment.CurrentDeployment.ActivationUri)

                Dim ActivationPath As String = ActivationUrl.ToString().Replace("/ClickOnce/MESSeries.application", "") & "/MESSeries.exe.config"
                Dim XMLDOC As New XmlDocument
                XMLDOC.Load(ActivationPath)
                ' An attribute named key on the first element matching gSettingMode takes
                ' precedence. Otherwise the value comes from the appSettings add entry whose key
                ' attribute equals key.
                If gSettingMode = "" OrElse IsNothing(XMLDOC.SelectSingleNode("//" & gSettingMode).Attributes(key)) Then
                    value = XMLDOC.SelectSingleNode("//appSettings/add[@key='" & key & "']").Attributes("value").Value.ToString
                Else
                    value = XMLDOC.SelectSingleNode("//" & gSettingMode).Attributes(key).Value.ToString
                End If
            Else
                Dim hash As System.Collections.Hashtable
                ' An explicit section argument bypasses gSettingMode and appSettings entirely. If
                ' that section has no such key, the result is Nothing.
                If section <> "" Then
                    hash = ConfigurationSettings.GetConfig(section)
                    value = hash(key)
                Else

                    ' The three tests together amount to "gSettingMode is not empty". An empty
                    ' value from the named section also falls back to appSettings.
                    If gSettingMode <> vbNullString AndAlso gSettingMode <> String.Empty AndAlso gSettingMode.Length <> 0 Then
                        Dim _sectionHash As System.Collections.Hashtable
                        _sectionHash = ConfigurationSettings.GetConfig(gSettingMode)
                        If Not _sectionHash Is Nothing Then
                            value = _sectionHash(key)
                            If value = "" Then
                                value = ConfigurationSettings.AppSettings(key)
                            End If

                        Else
                            value = ConfigurationSettings.AppSettings(key)
                        End If
                    Else
                        value = ConfigurationSettings.AppSettings(key)
                    End If
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return value
    End Function

    'system setting(Boolean)
    Public Function IsBoolean(ByRef strBoolean As String, Optional ByRef strBooleanValue As String = defString) As Boolean
        'Deaclaration

        'Function Process
        If strBoolean = "" Then
            ' The return value only says whether the text is a recognised boolean word; the truth
            ' value itself goes into strBooleanValue as True or False. Empty input returns False
            ' and leaves strBooleanValue unchanged.
            IsBoolean = False
        Else
            ' Accepted words, after trimming and uppercasing, are Y/N, T/F, YES/NO, TRUE/FALSE,
            ' ON/OFF and the Chinese yes and no characters. Anything else returns False.
            If Trim(UCase(strBoolean)) <> "Y" And Trim(UCase(strBoolean)) <> "N" And Trim(UCase(strBoolean)) <> "T" And Trim(UCase(strBoolean)) <> "F" And Trim(UCase(strBoolean)) <> "YES" And Trim(UCase(strBoolean)) <> "NO" And Trim(UCase(strBoolean)) <> "TRUE" And Trim(UCase(strBoolean)) <> "FALSE" And Trim(UCase(strBoolean)) <> "是" And Trim(UCase(strBoolean)) <> "否" And Trim(UCase(strBoolean)) <> "ON" And Trim(UCase(strBoolean)) <> "OFF" Then
                IsBoolean = False
            Else
                ' Example: " off " is recognised, so the function returns True and strBooleanValue
                ' becomes False.
                If Trim(UCase(strBoolean)) = "Y" Or Trim(UCase(strBoolean)) = "T" Or Trim(UCase(strBoolean)) = "YES" Or Trim(UCase(strBoolean)) = "TRUE" Or Trim(UCase(strBoolean)) = "是" Or Trim(UCase(strBoolean)) = "ON" Then
                    IsBoolean = True
                    strBooleanValue = "True"
                Else
                    IsBoolean = True
                    strBooleanValue = "False"
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Takes the host from the config element named by BU, using its CusWebServiceHost or
    ''' MesWebServiceHost attribute, and rewrites only six-part URLs, dropping segment 3 as the
    ''' customize path above does. Shorter URLs, or a BU with no matching attribute, return the
    ''' input unchanged.
    ''' </summary>
    Public Function LocalizeWebService(ByVal wsUrl As String, ByVal BU As String, Optional ByVal Customize As Boolean = False) As String
        'Declaration
        Dim UrlSplit() As String
        Dim strNewMesWebServiceHost As String = ""
        Dim strNewMesWebServer As String
        Dim tmpWSURL As String = wsUrl

        'Function process
        UrlSplit = wsUrl.Split("/")

        If Customize Then
            strNewMesWebServiceHost = funGetConfig(BU, "CusWebServiceHost")
        Else
            strNewMesWebServiceHost = funGetConfig(BU, "MesWebServiceHost")
        End If

        If UrlSplit.Length = 6 AndAlso strNewMesWebServiceHost <> "" Then
            tmpWSURL = UrlSplit(0).ToString + "/" + UrlSplit(1).ToString + "/" + strNewMesWebServiceHost + "/" + UrlSplit(4).ToString + "/" + UrlSplit(5).ToString
        End If

        Return tmpWSURL
    End Function

    ''' <summary>
    ''' Streams through the config file and returns the named attribute of the first element whose
    ''' name equals sectionName and that has that attribute. It returns "" when no such element
    ''' exists, and the reader is closed in the Finally block on every path.
    ''' </summary>
    Private Function funGetConfig(ByVal sectionName As String, ByVal attributeName As String) As String
        Dim strConfig, strConfigPath As String
        Dim xtr As XmlTextReader
        Dim value As String = ""

        Try
            strConfigPath = funGetFullNameOfConfigFile()
            xtr = New XmlTextReader(strConfigPath)
            ' Clearing XmlResolver prevents the reader from fetching any external DTD or entity
            ' while it parses the file.
            xtr.XmlResolver = Nothing
            Do While xtr.Read
                If xtr.NodeType = XmlNodeType.Element Then
                    If xtr.Name = sectionName Then
                        If xtr.HasAttributes Then
                            If xtr.MoveToAttribute(attributeName) Then
                                value = xtr.GetAttribute(attributeName)
                                Exit Do
                            End If
                        End If
                    End If
                End If
            Loop
            Return value
        Catch ex As System.Exception
            Throw ex
        Finally
            If Not xtr Is Nothing Then
                xtr.Close()
                xtr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Puts the fixed config file name in the folder of the executable path, splitting on / for
    ''' http launches and on \ otherwise. Example: C:\App\X.exe gives C:\App\ followed by the config
    ''' name.
    ''' </summary>
    Private Function funGetFullNameOfConfigFile() As String
        Dim appConfigFile As String = "MESSeries.exe.config"
        Dim idx1, idx2 As Integer
        Dim strPath As String

        Try
            If Application.ExecutablePath.ToLower.StartsWith("http") Then
                idx1 = 0
                idx2 = Application.ExecutablePath.LastIndexOf("/") + 1
            Else
                idx1 = 0
                idx2 = Application.ExecutablePath.LastIndexOf("\") + 1
            End If
            strPath = Application.ExecutablePath.Substring(idx1, idx2)
            Return strPath & appConfigFile
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    'SFC WebService Host
    Public Function LocalizeWebService_SFC(ByVal wsUrl As String) As String
        ' Rewrites the URL with the SFC host, keeping parts 0, 1 and 4. Trim of Nothing gives "",
        ' so an unset host leaves the URL unchanged. A URL with fewer than five parts raises when
        ' the host is set.
        Dim UrlSplit() As String

        UrlSplit = wsUrl.Split("/")

        If Trim(gSFCWebServiceHost) <> "" Then
            wsUrl = UrlSplit(0).ToString + "/" + UrlSplit(1).ToString + "/" + gSFCWebServiceHost + "/" + UrlSplit(4).ToString
        End If

        Return wsUrl
    End Function

    'ERP WebService Host
    Public Function LocalizeWebService_ERP(ByVal wsUrl As String) As String
        ' Same rewrite as LocalizeWebService_SFC, using the ERP host.
        Dim UrlSplit() As String

        UrlSplit = wsUrl.Split("/")

        If Trim(gERPWebServiceHost) <> "" Then
            wsUrl = UrlSplit(0).ToString + "/" + UrlSplit(1).ToString + "/" + gERPWebServiceHost + "/" + UrlSplit(4).ToString
        End If

        Return wsUrl
    End Function

    'Ctrl form by Ctrl table
    Public Function ExeIssueControl(ByVal IssueState As Integer, ByVal objForm As Form) As Integer
        'Executing form control authorize according to login user
        Dim c As Control

        ' IssueState 0 leaves the form untouched. State 1 locks everything except close, cancel
        ' and exit buttons. Any other value applies the per-form edit rights loaded from the
        ' server. The function never assigns a result, so it always returns 0.
        Cursor.Current = Cursors.WaitCursor

        If IssueState = 0 Then
            'defined normal form status
            Exit Function
        End If

        Dim ColSaveControl As New Collection

        For Each c In objForm.Controls
            ' Labels and group boxes are excluded only at the top level. GetChildrenControl still
            ' adds nested labels, but they match none of the type tests later, so nothing happens
            ' to them.
            If c.Name <> "" AndAlso Not TypeOf c Is Label AndAlso Not TypeOf c Is GroupBox Then
                ColSaveControl.Add(c)
            End If
            If TypeOf c Is DataGrid Then
            Else
                If c.HasChildren Then
                    GetChildrenControl(c, ColSaveControl)
                End If
            End If
        Next

        If IssueState = 1 Then
            funIssueControl_ReadOnly(ColSaveControl)
        Else
            funIssueControl(ColSaveControl, objForm.Name)
        End If

        Cursor.Current = Cursors.Default
    End Function

    'Ctrl table Query WIN_FUNCTION_CONTROL
    Private Function funIssueControl(ByVal colControl As Collection, ByVal FormName As String) As String
        ' Applies per-control edit rights. If the control table cannot be loaded or comes back
        ' empty, the whole form falls back to read-only. Otherwise a control is editable only if a
        ' row with its ControlName has EditFlag=1.
        Cursor.Current = Cursors.WaitCursor

        Dim dsTemp As New DataSet
        Dim blnUseControl As Boolean = False

        ' A negative result means the load failed and the user has already seen a dialog, so the
        ' safe default of read-only is applied.
        If funLoadIssueControlForm(dsTemp, FormName) < 0 Then
            funIssueControl_ReadOnly(colControl)
            Exit Function
        End If

        If dsTemp.Tables.Count = 0 OrElse dsTemp.Tables(0) Is Nothing OrElse dsTemp.Tables(0).Rows.Count = 0 Then
            funIssueControl_ReadOnly(colControl)
            Exit Function
        End If

        blnUseControl = True

        For Each e As Object In colControl
            ' Close, cancel, exit, confirm, apply and OK buttons are never touched, so a user
            ' without edit rights can still leave or confirm the form.
            If TypeOf e Is Infragistics.Win.Misc.UltraButton OrElse TypeOf e Is Button Then
                If e.Name.ToString.ToUpper = "BTNCLOSE" OrElse e.Name.ToString.ToUpper = "BTNCANCEL" OrElse e.Name.ToString.ToUpper = "BTNEXIT" OrElse _
                    e.Name.ToString.ToUpper = "BTNCONFIRM" OrElse e.Name.ToString.ToUpper = "BTNAPPLY" OrElse e.Name.ToString.ToUpper = "BTNOK" Then
                    'these button must be setting to nothing,and allow user not change it.
                ElseIf blnUseControl AndAlso dsTemp.Tables(0).Select("ControlName='" & e.name & "' And EditFlag" & "=1").Length > 0 Then
                    e.Enabled = True
                Else
                    e.Enabled = False
                End If
            ElseIf TypeOf e Is Infragistics.Win.UltraWinEditors.UltraComboEditor OrElse TypeOf e Is Infragistics.Win.UltraWinEditors.UltraNumericEditor OrElse TypeOf e Is RadioButton OrElse TypeOf e Is ComboBox OrElse TypeOf e Is CheckBox OrElse TypeOf e Is NumericUpDown Then
                If blnUseControl AndAlso dsTemp.Tables(0).Select("ControlName='" & e.name & "' And EditFlag" & "=1").Length > 0 Then
                    e.Enabled = True
                Else
                    e.Enabled = False
                End If
            ElseIf TypeOf e Is Infragistics.Win.UltraWinEditors.UltraTextEditor OrElse TypeOf e Is RichTextBox OrElse TypeOf e Is TextBox Then
                If blnUseControl AndAlso dsTemp.Tables(0).Select("ControlName='" & e.name & "' And EditFlag" & "=1").Length > 0 Then
                    e.Readonly = False
                Else
                    ' Text editors are locked with ReadOnly instead of Enabled, and greyed with
                    ' ForeColor, so their content can still be selected and copied.
                    e.ForeColor = Color.Gray
                    e.Readonly = True
                End If
            End If
        Next
        dsTemp.Dispose()
        Cursor.Current = Cursors.Default
    End Function
    ''' <summary>
    ''' Locks every collected control without asking the server. Unlike funIssueControl, only close,
    ''' cancel and exit buttons stay active here; confirm, apply and OK are disabled.
    ''' </summary>
    Private Function funIssueControl_ReadOnly(ByVal colControl As Collection) As String
        Cursor.Current = Cursors.WaitCursor

        For Each e As Object In colControl
            If TypeOf e Is Infragistics.Win.Misc.UltraButton OrElse TypeOf e Is Button Then
                If e.Name.ToString.ToUpper = "BTNCLOSE" OrElse e.Name.ToString.ToUpper = "BTNCANCEL" OrElse e.Name.ToString.ToUpper = "BTNEXIT" Then
                Else
                    e.Enabled = False
                End If
            ElseIf TypeOf e Is Infragistics.Win.UltraWinEditors.UltraComboEditor OrElse TypeOf e Is Infragistics.Win.UltraWinEditors.UltraNumericEditor OrElse TypeOf e Is RadioButton OrElse TypeOf e Is ComboBox OrElse TypeOf e Is CheckBox OrElse TypeOf e Is NumericUpDown Then
                e.Enabled = False
            ElseIf TypeOf e Is Infragistics.Win.UltraWinEditors.UltraTextEditor OrElse TypeOf e Is RichTextBox OrElse TypeOf e Is TextBox Then
                e.ForeColor = Color.Gray
                e.Readonly = True
            End If
        Next
        Cursor.Current = Cursors.Default
    End Function

    'Ctrl table
    Private Function funLoadIssueControlForm(ByRef dsTemp As DataSet, ByVal FormName As String) As Integer
        ' Asks wsSYS.LoadIssueControlForm for the form's control rows and reads the schema child,
        ' then the value child, of the loadissuecontrolform element into dsTemp. It returns 0 on
        ' success and -1 after showing a dialog for either a server fault or a local exception.
        Cursor.Current = Cursors.WaitCursor

        Dim intRtn As Integer = -1
        Dim strSend, strReceive, strIdentity, strParameter As String

        strIdentity = CombineXMLIdentity(gComputerName _
                                       , gUserNo _
                                       , Now() _
                                         )
        strParameter = CombineXMLParameter("formname", "FormName", "String", FormName, "")

        strSend = CombineXMLRequest(strIdentity, strParameter)
        Try
            Dim Xmldoc As New System.Xml.XmlDocument()
            Using wsSend As New wsInvoke.wsInvoke
                wsSend.Url = LocalizeWebService(wsSend.Url.ToString)
                wsSend.EnableDecompression = True   'Compression
                strReceive = wsSend.invokeSrv("wsSYS.LoadIssueControlForm", New Object() {strSend})
            End Using

            Xmldoc.LoadXml(strReceive)

            If ChkExecutionSuccess(Xmldoc) Then
                Dim strSchema As String
                Dim strValue As String
                strSchema = Xmldoc.DocumentElement.GetElementsByTagName("loadissuecontrolform").Item(0).SelectNodes("schema").Item(0).InnerXml
                If strSchema <> "" Then
                    Dim tmpReader As New StringReader(strSchema)
                    ' The schema is read before the data, so the columns get their declared types;
                    ' otherwise ReadXml would infer every column as string.
                    dsTemp.ReadXmlSchema(tmpReader)
                    tmpReader.Close()
                End If
                strValue = Xmldoc.DocumentElement.GetElementsByTagName("loadissuecontrolform").Item(0).SelectNodes("value").Item(0).InnerXml
                If strValue <> "" Then
                    Dim tmpReader As New StringReader(strValue)
                    dsTemp.ReadXml(tmpReader)
                    tmpReader.Close()
                End If
            Else
                ' A failed reply is shown using the code, sysmsg and stack elements of the reply
                ' itself, and the wait cursor is left as set on this path.
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(Xmldoc), GetExceptionSysMsg(Xmldoc), GetExceptionStack(Xmldoc), MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Return intRtn
            End If

            Xmldoc = Nothing
        Catch ex As System.Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Return intRtn
        End Try

        intRtn = 0

        Cursor.Current = Cursors.Default
        Return intRtn
    End Function


    ''' <summary>
    ''' Builds the text shown to the user: the error code, then " : " and its translation from
    ''' msg_name when one exists, then a line break and ErrorName with every [%KEY%] token replaced
    ''' from mesresource. If either resource file is missing, a warning is shown and Nothing is
    ''' returned.
    ''' </summary>
    Public Function ChgTranslateName_Msg(ByVal ErrorCode As String, ByVal ErrorName As String) As String
        'translation of error message
        'Return value message is +  ErrorCode + ":" + Translatationground + Vbcrlf + ErrorName+ translationmessage

        Dim strResource, strMesResource, strPath, strMsg, MSGTXT As String
        Dim rscManager As Resources.ResourceManager
        Dim rscManagermsg As Resources.ResourceManager

        If gLanguageMode = "" Then
            strResource = "msg_name"
            strMesResource = "mesresource"
        Else
            strResource = "msg_name." & gLanguageMode
            strMesResource = "mesresource." & gLanguageMode
        End If

        strPath = Application.StartupPath
        ' Same folder choice as GetResourcePath, repeated inline.
        If gAppPath Is Nothing OrElse gAppPath = "" Then
            If Application.ExecutablePath.ToLower.StartsWith("http") Then
                If System.Configuration.ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") <> "" Then
                    If System.Configuration.ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") Then
                        strPath = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
                    End If
                End If
            End If
            If ApplicationDeployment.IsNetworkDeployed Then
                strPath = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
            End If
        Else
            strPath = gAppPath
        End If

        If Dir(strPath & "\" & strResource & ".resources") = "" Then
            MsgBox(strPath & "\" & strResource & ".resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If Dir(strPath & "\" & strMesResource & ".resources") = "" Then
            MsgBox(strPath & "\" & strMesResource & ".resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        rscManager = Resources.ResourceManager.CreateFileBasedResourceManager(strResource, strPath, Nothing)
        Try
            ' The code is trimmed and uppercased before lookup. A missing entry returns Nothing,
            ' which compares equal to "", so only the bare code is shown.
            strMsg = rscManager.GetString(ErrorCode.Trim.ToUpper)
        Catch ex As Exception
            strMsg = ""
        End Try

        rscManager = Nothing

        Dim strMsgName As String = ""

        ' Tokens are replaced only when ErrorName contains [%; otherwise strMsgName stays "" and
        ' the original ErrorName is used unchanged.
        If InStr(ErrorName, "[%", CompareMethod.Text) > 0 Then
            Dim rscManagerMESMSG As Resources.ResourceManager
            rscManagerMESMSG = Resources.ResourceManager.CreateFileBasedResourceManager(strMesResource, strPath, Nothing)
            Dim Index As Integer
            Dim Index1 As Integer
            Dim Index2 As Integer
            Dim Index3 As Integer
            Dim ErrorTXT As String
            Dim ErrorMSG As String
            Index1 = 1
            Index2 = 1
            ' Index1 marks the start of the text not yet copied, Index2 the next [%, and Index3
            ' the %] that closes it. Example: "Lot [%LOTNO%] held" copies "Lot ", looks up LOTNO,
            ' then appends " held". A token with no translation is inserted as its bare key,
            ' without brackets.
            While Index2 <> 0
                Index2 = InStr(Index1, ErrorName, "[%", CompareMethod.Text)
                If Index2 = 0 Then
                    strMsgName = strMsgName + Mid(ErrorName, Index1)
                Else
                    ' A [% with no closing %] after it causes the rest of the text to be copied
                    ' verbatim, and the loop ends.
                    Index3 = InStr(Index2 + 2, ErrorName, "%]", CompareMethod.Text)
                    If Index3 = 0 Then
                        strMsgName = strMsgName + Mid(ErrorName, Index1)
                        Index2 = 0
                    Else
                        Index = InStr(Index2 + 2, ErrorName, "[%", CompareMethod.Text)
                        ' Takes the normal path when no second [% appears before this %], so the
                        ' token runs from Index2 up to Index3.
                        If Index = 0 Or Index > Index3 Then
                            strMsgName = strMsgName + Mid(ErrorName, Index1, (Index2 - Index1))
                            ErrorTXT = Mid(ErrorName, Index2 + 2, Index3 - Index2 - 2)
                            Try
                                ErrorMSG = rscManagerMESMSG.GetString(ErrorTXT.ToUpper)
                            Catch ex As Exception
                                ErrorMSG = ErrorTXT
                            End Try
                            If ErrorMSG = "" Then
                                strMsgName = strMsgName + ErrorTXT
                            Else
                                strMsgName = strMsgName + ErrorMSG
                            End If
                            Index1 = Index3 + 2
                        Else
                            ' Another [% appeared before the %], so InStrRev searches back from
                            ' Index3 to the nearest [%. Example: "[%A [%B%]" copies "[%A "
                            ' unchanged and translates only B.
                            Index = InStrRev(ErrorName, "[%", Index3, CompareMethod.Text)
                            strMsgName = strMsgName + Mid(ErrorName, Index1, (Index - Index1))
                            ErrorTXT = Mid(ErrorName, Index + 2, Index3 - Index - 2)
                            Try
                                ErrorMSG = rscManagerMESMSG.GetString(ErrorTXT.ToUpper)
                            Catch ex As Exception
                                ErrorMSG = ErrorTXT
                            End Try
                            If ErrorMSG = "" Then
                                strMsgName = strMsgName + ErrorTXT
                            Else
                                strMsgName = strMsgName + ErrorMSG
                            End If
                            Index1 = Index3 + 2
                        End If
                    End If
                End If
            End While
            rscManagerMESMSG = Nothing
        End If

        ' The code always comes first. The colon part appears only when a translation exists, and
        ' a CR LF always separates it from the message.
        MSGTXT = ErrorCode
        If strMsg <> "" Then
            MSGTXT = MSGTXT + " : " + strMsg
        End If
        If strMsgName = "" Then
            MSGTXT = MSGTXT + Chr(13) + Chr(10) + ErrorName
        Else
            MSGTXT = MSGTXT + Chr(13) + Chr(10) + strMsgName
        End If
        ChgTranslateName_Msg = MSGTXT
    End Function

    ''' <summary>
    ''' Compares the executing assembly's version with the one the server reports and warns when
    ''' they differ. An empty server version, which means the app was not launched from an http
    ''' location or the call failed, skips the check, and every exception is swallowed.
    ''' </summary>
    Public Function ChkVersion() As String
        Try
            Dim ClientVersion As String = GetClientVersion()
            Dim ServerVersion As String = GetServerVersion()

            If ServerVersion <> "" AndAlso ClientVersion <> ServerVersion Then
                MsgBox("The client version(" & ClientVersion & ") is different with server(" & ServerVersion & ")." & vbNewLine & "Please close module and launch again.", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' The first comma-separated part of the assembly's full name, uppercased, is its simple name.
    ''' Example: "Abc, Version=a.b.c.d, Culture=neutral" gives ABC.
    ''' </summary>
    Public Function GetModuleName() As String
        Dim ModuleName As String = ""
        Try
            Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim assName As String = assem.FullName
            Dim nameArray As String() = assName.ToUpper().Split(",")
            If nameArray.Length > 0 Then
                ModuleName = nameArray(0)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            GetModuleName = ModuleName
        End Try
    End Function

    ''' <summary>
    ''' Returns the text after = in the part of the uppercased full name that contains VERSION, or
    ''' "" if there is none. The Finally block sets the result, but a rethrown exception still
    ''' reaches the caller.
    ''' </summary>
    Public Function GetClientVersion() As String
        Dim Version As String = ""
        Try
            Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim assName As String = assem.FullName
            Dim nameArray As String() = assName.ToUpper().Split(",")
            For i As Integer = 0 To nameArray.Length - 1
                If nameArray(i).IndexOf("VERSION") >= 0 Then
                    Dim Index As Integer = nameArray(i).IndexOf("=") + 1
                    Version = nameArray(i).Substring(Index, nameArray(i).Length - Index)
                End If
            Next
        Catch ex As Exception
            Throw ex
        Finally
            GetClientVersion = Version
        End Try
    End Function

    Public Function GetServerVersion() As String
        Dim Version As String = ""
        Try
            ' Contacts the server only when the app's base directory is an http URL. It posts a
            ' hand-built SOAP 1.1 request, with a SOAPAction header and a UTF-8 body, to
            ' wsExecutingSource.asmx in that same location.
            If AppDomain.CurrentDomain.BaseDirectory.ToLower.StartsWith("http") Then
                Dim ModuleName As String = GetModuleName()
                Dim strSoapAction As String = "http://tempuri.org/MESSmartClient/wsExecutingSource/GetAssemblyVersion"
                Dim strSoapUrl As String = AppDomain.CurrentDomain.BaseDirectory & "wsExecutingSource.asmx"

                ' 获取Soap命名空间 
                Dim soapNamespace As String = strSoapAction.Substring(0, strSoapAction.LastIndexOf("/") + 1)

                ' 获取Soap中调用的方法名 
                Dim methodName As String = strSoapAction.Substring(strSoapAction.LastIndexOf("/") + 1)

                ' 创建http通道 
                Dim request As HttpWebRequest = WebRequest.Create(strSoapUrl)

                ' 建立请求 
                request.Method = "POST"
                request.ContentType = "text/xml; charset=utf-8"  '指定soap版本 
                request.Headers.Add("SoapAction", strSoapAction)

                ' 创建soap的xml文档 
                Dim soapMessage As String = funBuildSOAPMessage(ModuleName)

                ' 转化成字节码 
                Dim bytes As Byte() = Nothing
                bytes = System.Text.Encoding.UTF8.GetBytes(soapMessage)
                request.ContentLength = bytes.Length

                ' 写入xml 
                Dim str1 As System.IO.Stream = request.GetRequestStream()
                str1.Write(bytes, 0, bytes.Length)
                str1.Close()
                str1 = Nothing

                ' 获取返回信息 
                Dim response As HttpWebResponse = request.GetResponse()
                Dim reader As StreamReader = New StreamReader(response.GetResponseStream())
                Dim ret As String
                ret = reader.ReadToEnd()
                reader.Close()
                reader = Nothing
                request = Nothing
                response = Nothing

                ' The version is cut out by plain string search between the
                ' GetAssemblyVersionResult tags rather than by parsing XML. Any exception leaves
                ' Version at whatever it holds at that moment.
                Dim xoffset As Integer = ret.IndexOf("<GetAssemblyVersionResult>") + "<GetAssemblyVersionResult>".Length
                Version = ret.Substring(xoffset, ret.Length - xoffset)
                xoffset = Version.IndexOf("</GetAssemblyVersionResult>")
                Version = Version.Substring(0, xoffset)
            End If
        Catch ex As Exception
        Finally
            GetServerVersion = Version
        End Try
    End Function

    ''' <summary>
    ''' Writes a SOAP envelope whose body holds GetAssemblyVersion with an assemblyName child, using
    ''' UTF-8 into memory, then decodes the bytes back into a string. Any failure returns "".
    ''' </summary>
    Private Function funBuildSOAPMessage(ByVal AssemblyName As String) As String
        Dim SoapMessage As String = ""
        Try
            Dim ms As IO.MemoryStream = New MemoryStream(1024)
            Dim xw As XmlTextWriter = New XmlTextWriter(ms, Encoding.UTF8)

            xw.WriteStartDocument()
            xw.WriteStartElement("soap", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/")
            xw.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
            xw.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            xw.WriteAttributeString("xmlns", "soap", Nothing, "http://schemas.xmlsoap.org/soap/envelope/")
            xw.WriteStartElement("Body", "http://schemas.xmlsoap.org/soap/envelope/")
            xw.WriteStartElement(Nothing, "GetAssemblyVersion", "http://tempuri.org/MESSmartClient/wsExecutingSource")
            xw.WriteElementString("assemblyName", AssemblyName)
            xw.WriteEndElement()
            xw.WriteEndElement()
            xw.WriteEndDocument()
            xw.Flush()
            Dim strBuff As Byte() = ms.ToArray()
            Dim d As System.Text.Decoder = System.Text.Encoding.UTF8.GetDecoder()

            Dim c As Char() = New Char(strBuff.Length) {}
            ' A UTF-8 XmlTextWriter writes a byte-order mark first. Skipping the preamble's length
            ' keeps that mark out of the decoded message.
            Dim intPre As Integer = System.Text.Encoding.UTF8.GetPreamble().Length
            Dim intLen As Integer = d.GetChars(strBuff, intPre, strBuff.Length - intPre, c, 0)
            SoapMessage = New String(c, 0, intLen)
            xw.Close()
            ms.Close()
        Catch ex As Exception
        Finally
            funBuildSOAPMessage = SoapMessage
        End Try
    End Function

    ''' <summary>
    ''' Locks an explorer bar against user changes: groups and items cannot be dragged, dropped or
    ''' edited, the default images and context menu are off, items wrap to at most two lines, and
    ''' all groups start expanded.
    ''' </summary>
    Public Sub setUtrExplorerBar(ByRef uebBar As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar)
        uebBar.GroupSettings.AllowDrag = Infragistics.Win.DefaultableBoolean.False
        uebBar.GroupSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.False
        uebBar.GroupSettings.AllowItemDrop = Infragistics.Win.DefaultableBoolean.False
        uebBar.ItemSettings.AllowDragCopy = Infragistics.Win.UltraWinExplorerBar.ItemDragStyle.None
        uebBar.ItemSettings.AllowDragMove = Infragistics.Win.UltraWinExplorerBar.ItemDragStyle.None
        uebBar.ItemSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.False
        uebBar.ItemSettings.UseDefaultImage = Infragistics.Win.DefaultableBoolean.False
        uebBar.ItemSettings.MaxLines = 2
        uebBar.ShowDefaultContextMenu = False
        uebBar.Groups.ExpandAll()
    End Sub

    ''' <summary>
    ''' Converts to base 36 by repeated Mod and integer division, prepending each digit. Remainders
    ''' 0 to 9 become digits, and 10 to 35 become A to Z through remainder plus 55. Example: 1295
    ''' gives Z (35), then 1295\36 = 35 gives Z again, so the result is ZZ. Because this is a Do
    ''' loop, zero produces "0".
    ''' </summary>
    Public Function Tran10_36(ByVal OrgValue As Long) As String
        Dim ii As Integer
        Dim EndValue As String
        Try
            '考慮到R11680有些參數不是長整形,有時獲取到的是整形,所以不能用While後面的判斷條件.只能ByVal OrgValue As Long
            '參數只能是長整形.
            EndValue = ""
            Do
                ii = OrgValue Mod 36
                If ii > 9 Then
                    EndValue = Chr(ii + 55) & EndValue
                Else
                    EndValue = ii & EndValue
                End If
                OrgValue = OrgValue \ 36
            Loop While OrgValue <> 0

            Tran10_36 = EndValue
        Catch ex As Exception
            Tran10_36 = ""
            Throw
        End Try
    End Function

    'max value is "E0KQWE"
    Public Function Tran10_34(ByVal OrgValue As Long) As String
        Dim ii As Integer
        Dim EndValue As String
        Try
            '考慮到R11680有些參數不是長整形,有時獲取到的是整形,所以不能用While後面的判斷條件.只能ByVal OrgValue As Long
            '參數只能是長整形.
            EndValue = ""
            Do
                ii = OrgValue Mod 34
                If ii < 10 Then
                    EndValue = ii & EndValue
                ElseIf ii > 9 And ii < 18 Then
                    ' Remainders 10 to 17 map to A to H (65 to 72) through remainder plus 55.
                    EndValue = Chr(ii + 55) & EndValue
                ElseIf ii > 17 And ii < 23 Then
                    ' Remainders 18 to 22 use plus 56, landing on J to N (74 to 78) and skipping
                    ' I.
                    EndValue = Chr(ii + 56) & EndValue
                Else
                    ' Remainders 23 to 33 use plus 57, landing on P to Z (80 to 90) and skipping
                    ' O.
                    EndValue = Chr(ii + 57) & EndValue
                End If
                OrgValue = OrgValue \ 34
            Loop While OrgValue <> 0

            Tran10_34 = EndValue
        Catch ex As Exception
            Tran10_34 = ""
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uppercase hexadecimal built the same way. Example: 255 gives FF and 0 gives 0.
    ''' </summary>
    Public Function Tran10_16(ByVal OrgValue As Long) As String
        Dim ii As Integer
        Dim EndValue As String
        Try
            '考慮到R11680有些參數不是長整形,有時獲取到的是整形,所以不能用While後面的判斷條件.只能ByVal OrgValue As Long
            '參數只能是長整形.
            EndValue = ""
            Do
                ii = OrgValue Mod 16
                If ii < 10 Then
                    EndValue = ii & EndValue
                Else
                    EndValue = Chr(ii + 55) & EndValue
                End If
                OrgValue = OrgValue \ 16
            Loop While OrgValue <> 0

            Tran10_16 = EndValue
        Catch ex As Exception
            Tran10_16 = ""
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Validates text against a ValidatingFormatEnum value. On failure it shows a translated
    ''' message and returns False. String and any value not listed pass unchecked. Exceptions set
    ''' False and are rethrown.
    ''' </summary>
    Public Function CheckDataType(ByVal DataType As Integer, ByVal CheckValue As String) As Boolean
        Try
            CheckDataType = False
            Select Case DataType
                Case iMESWinFormUserControl.ValidatingFormatTextBox.ValidatingFormatEnum.Int
                    If Not IsNumeric(CheckValue) Then
                        MsgBox(ChgTranslateName_Msg("0000-203091", "Value is not Valid Numeric Value."), MsgBoxStyle.Exclamation)
                        Exit Function
                    End If
                Case iMESWinFormUserControl.ValidatingFormatTextBox.ValidatingFormatEnum.String
                Case iMESWinFormUserControl.ValidatingFormatTextBox.ValidatingFormatEnum.Percent
                    ' A trailing % is removed before the numeric test, so 12.5% passes. A lone %
                    ' leaves an empty string, which IsNumeric rejects.
                    If Right(CheckValue, 1) = "%" Then
                        If Not IsNumeric(Mid(CheckValue, 1, Len(CheckValue) - 1)) Then
                            MsgBox(ChgTranslateName_Msg("0000-200014", "[Value is not Valid Percent Value."), MsgBoxStyle.Exclamation)
                            Exit Function
                        End If
                    Else
                        If Not IsNumeric(CheckValue) Then
                            MsgBox(ChgTranslateName_Msg("0000-200014", "Value is not Valid Percent Value."), MsgBoxStyle.Exclamation)
                            Exit Function
                        End If
                    End If
                Case iMESWinFormUserControl.ValidatingFormatTextBox.ValidatingFormatEnum.DateTime
                    If Not IsDate(CheckValue) Then
                        MsgBox(ChgTranslateName_Msg("0000-200012", "Value is not Valid DateTime Value."), MsgBoxStyle.Exclamation)
                        Exit Function
                    End If
                Case iMESWinFormUserControl.ValidatingFormatTextBox.ValidatingFormatEnum.Boolean
                    If Not IsBoolean(CheckValue) Then
                        MsgBox(ChgTranslateName_Msg("0000-200013", "Value is not Valid Boolean Value."), MsgBoxStyle.Exclamation)
                        Exit Function
                    End If
            End Select
            CheckDataType = True
        Catch ex As Exception
            CheckDataType = False
            Throw
        End Try
    End Function

    'set MDI Form's Background color.
    Public Sub setMDIBackColor(ByRef mdifrm As Form)
        ' Only the MdiClient child accepts the assignment. Every other control raises
        ' InvalidCastException, which is swallowed, so only the MDI client area is recoloured;
        ' forms that are not MDI containers are left unchanged.
        Dim clrBackColor As Color = Color.LightSteelBlue
        Dim ctlMdiControl As MdiClient
        For Each ctlTmpControl As Control In mdifrm.Controls
            Try
                ' Assigning to an MdiClient-typed variable is the type test here, and the
                ' exception it raises for other controls is what skips them.
                ctlMdiControl = ctlTmpControl
                ctlMdiControl.BackColor = clrBackColor
            Catch ex As InvalidCastException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uses the same folder rules as GetResourcePath with the fixed file name MainMenu.xml. Any
    ''' exception is ignored, and the startup-folder default or the last value assigned is returned.
    ''' </summary>
    Public Function GetMainMenuFileName() As String
        Dim MainMenuFileName As String = Application.StartupPath & "\MainMenu.xml"

        Try

            If gAppPath Is Nothing OrElse gAppPath = "" Then
                If Application.ExecutablePath.ToLower.StartsWith("http") Then
                    If System.Configuration.ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") <> "" Then
                        If System.Configuration.ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") Then
                            MainMenuFileName = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries\MainMenu.xml"
                        End If
                    End If
                End If
                If ApplicationDeployment.IsNetworkDeployed Then
                    MainMenuFileName = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries\MainMenu.xml"
                End If
            Else
                MainMenuFileName = gAppPath & "\MainMenu.xml"
            End If
        Catch ex As Exception

        Finally
            GetMainMenuFileName = MainMenuFileName
        End Try

    End Function
    'group control authority function
    Public Function ExeGroupControlPriv(ByVal objForm As Form, _
                                        ByVal FunctionNo As String) As Integer
        ' Resolves the function number from the form name when the caller passes defString. It
        ' stops if no number is found or the user lacks control privilege for it. Otherwise it
        ' collects controls as ExeIssueControl does and applies group rights; the function always
        ' returns 0.
        Dim ColSaveControl As New Collection
        Dim c As Control

        Cursor.Current = Cursors.WaitCursor

        If FunctionNo = defString Then
            FunctionNo = funGetFunctionNo(objForm.Name)
        End If

        If FunctionNo = defString Then Exit Function

        ' When the privilege check fails, every control keeps its designer state and nothing is
        ' disabled.
        If Not funChkUserFunctionControlPriv(FunctionNo) Then Exit Function

        For Each c In objForm.Controls
            If c.Name <> "" AndAlso Not TypeOf c Is Label AndAlso Not TypeOf c Is GroupBox Then
                ColSaveControl.Add(c)
            End If
            If TypeOf c Is DataGrid Then
            Else
                If c.HasChildren Then
                    GetChildrenControl(c, ColSaveControl)
                End If
            End If
        Next

        funExeGroupControlPriv(ColSaveControl, FunctionNo)

        Cursor.Current = Cursors.Default
    End Function
    'group control authority function
    Private Function funExeGroupControlPriv(ByVal colControl As Collection, _
                                            ByVal FunctionNo As String) As String
        ' Combines two server tables. System rows with UpdateDBFlag=1 name controls that start
        ' disabled, and the user's usable-control list re-enables any control it names. If the
        ' system table is empty or missing, no control is changed.
        Cursor.Current = Cursors.WaitCursor

        Dim dsTemp As New DataSet
        Dim blnUseControl As Boolean = False

        Try
            Dim dtControl As DataTable = funLoadSYSFunctionControl(FunctionNo)

            If dtControl Is Nothing OrElse dtControl.Rows.Count = 0 Then
                Exit Function
            End If

            ' A failed load just leaves dsTemp empty, which the next test turns into "no user
            ' grants".
            If funLoadUserFormUsableControl(dsTemp, FunctionNo) < 0 Then
                blnUseControl = False
            End If

            If dsTemp.Tables.Count = 0 OrElse dsTemp.Tables(0) Is Nothing OrElse dsTemp.Tables(0).Rows.Count = 0 Then
                blnUseControl = False
            Else
                blnUseControl = True
            End If

            For Each e As Object In colControl
                ' TypeName gives the short class name, so only these exact class names are
                ' handled. A subclass with a different name is skipped even if it derives from one
                ' of these types.
                Select Case TypeName(e)
                    Case "TextBox", "RichTextBox", "UltraTextEditor", "RadioButton", "IGRadioButton", "ComboBox", "UltraComboEditor", "CheckBox", "IGCheckBox", "NumericUpDown", "ListBox", "Button", "UltraButton", "TabPage", "UltraTabPageControl"
                        'convert value at runtime
                        If dtControl.Select("UpdateDBFlag=1 AND ControlName='" & e.name & "'").Length > 0 Then
                            e.Enabled = False
                        Else
                            e.Enabled = True
                        End If
                        If blnUseControl Then
                            If dsTemp.Tables(0).Select("ControlName='" & e.name & "'").Length > 0 Then
                                e.Enabled = True
                            End If
                        End If
                End Select
            Next
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Finally
            dsTemp.Dispose()
        End Try

        Cursor.Current = Cursors.Default
    End Function
    'group control authority function
    Public Function funChkUserFunctionControlPriv(ByVal FunctionNo As String) As Boolean
        ' Calls wsUSR.ChkUserFunctionControlPriv with the user and function numbers and returns
        ' the controlpriv value converted to Boolean. Every failure path shows a message or dialog
        ' and returns False.
        Cursor.Current = Cursors.WaitCursor

        Dim blnControlPriv As Boolean = False
        Dim strSend, strReceive, strIdentity, strParameter As String

        strIdentity = CombineXMLIdentity(gComputerName _
                                       , gUserNo _
                                       , Now() _
                                         )
        strParameter = CombineXMLParameter("userno", "UserNo", "String", gUserNo, "")
        strParameter = strParameter & CombineXMLParameter("functionno", "FunctionNo", "String", FunctionNo, "")

        strSend = CombineXMLRequest(strIdentity, strParameter)

        Dim Xmldoc As New XmlDocument()

        Try

            Using wsSend As New wsInvoke.wsInvoke
                wsSend.Url = LocalizeWebService(wsSend.Url.ToString)
                wsSend.EnableDecompression = True   'Compression
                strReceive = wsSend.invokeSrv("wsUSR.ChkUserFunctionControlPriv", New Object() {strSend})
            End Using

            Xmldoc.LoadXml(strReceive)

            If ChkExecutionSuccess(Xmldoc) Then
                If Xmldoc.GetElementsByTagName("controlpriv").Count > 0 Then
                    ' The value text is converted to Boolean implicitly, so the server must send
                    ' something VB can convert.
                    blnControlPriv = Xmldoc.GetElementsByTagName("controlpriv").Item(0).SelectNodes("value").Item(0).InnerXml
                Else
                    MsgBox(ChgTranslateName_Msg("0000-200003", "ControlPriv is wrong!"), MsgBoxStyle.Exclamation, FunctionNo)
                    Exit Function
                End If
            Else
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(Xmldoc), GetExceptionSysMsg(Xmldoc), GetExceptionStack(Xmldoc), MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If
            Xmldoc = Nothing
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Finally
            If Xmldoc Is Nothing Then
            Else
                Xmldoc = Nothing
            End If
        End Try

        Cursor.Current = Cursors.Default

        Return blnControlPriv
    End Function
    'group control authority function
    Private Function funLoadUserFormUsableControl(ByRef dsTemp As DataSet, ByVal FunctionNo As String) As Integer
        ' Loads the user's usable controls for the function into dsTemp, reading the schema first
        ' and then the data. It returns 0 on success and -1 after a dialog on failure.
        Cursor.Current = Cursors.WaitCursor

        Dim intRtn As Integer = -1
        Dim strSend, strReceive, strIdentity, strParameter As String

        strIdentity = CombineXMLIdentity(gComputerName _
                                       , gUserNo _
                                       , Now() _
                                         )
        strParameter = CombineXMLParameter("userno", "UserNo", "String", gUserNo, "")
        strParameter = strParameter & CombineXMLParameter("functionno", "FunctionNo", "String", FunctionNo, "")

        strSend = CombineXMLRequest(strIdentity, strParameter)

        Dim Xmldoc As New XmlDocument()

        Try

            Using wsSend As New wsInvoke.wsInvoke
                wsSend.Url = LocalizeWebService(wsSend.Url.ToString)
                wsSend.EnableDecompression = True   'Compression
                strReceive = wsSend.invokeSrv("wsUSR.LoadUserFormUsableControl", New Object() {strSend})
            End Using

            Xmldoc.LoadXml(strReceive)

            If ChkExecutionSuccess(Xmldoc) Then
                Dim strSchema As String
                Dim strValue As String
                ' The schema and value children sit under the loaduserformusablecontrol element;
                ' empty text for either is skipped.
                strSchema = Xmldoc.DocumentElement.GetElementsByTagName("loaduserformusablecontrol").Item(0).SelectNodes("schema").Item(0).InnerXml
                If strSchema <> "" Then
                    Dim tmpReader As New StringReader(strSchema)
                    dsTemp.ReadXmlSchema(tmpReader)
                    tmpReader.Close()
                End If
                strValue = Xmldoc.DocumentElement.GetElementsByTagName("loaduserformusablecontrol").Item(0).SelectNodes("value").Item(0).InnerXml
                If strValue <> "" Then
                    Dim tmpReader As New StringReader(strValue)
                    dsTemp.ReadXml(tmpReader)
                    tmpReader.Close()
                End If
            Else
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(Xmldoc), GetExceptionSysMsg(Xmldoc), GetExceptionStack(Xmldoc), MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Return intRtn
            End If

            intRtn = 0
            Xmldoc = Nothing
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Finally
            If Xmldoc Is Nothing Then
            Else
                Xmldoc = Nothing
            End If
        End Try

        Cursor.Current = Cursors.Default
        Return intRtn
    End Function

    'group control authority function
    Private Function funLoadSYSFunctionControl(ByVal FunctionNo As String) As DataTable
        ' Loads the function's system control table. It returns a copy of the first table, or
        ' Nothing after showing a dialog on any failure.
        Dim strIdentity, strParameter, strSend, strReceive As String

        strIdentity = CombineXMLIdentity(gComputerName _
                                       , gUserNo _
                                       , Now() _
                                         )

        ' strParameter starts as Nothing, and concatenating Nothing with & yields just the new
        ' parameter.
        strParameter = strParameter & CombineXMLParameter("functionno", "FunctionNo", "String", FunctionNo, "")
        strSend = CombineXMLRequest(strIdentity, strParameter)

        Dim Xmldoc As XmlDocument
        Dim dsTemp As DataSet
        Dim strSchema, strValue As String

        Try
            Using wsSend As New wsInvoke.wsInvoke
                wsSend.Url = LocalizeWebService(wsSend.Url.ToString)
                wsSend.EnableDecompression = True   'Compression
                strReceive = wsSend.invokeSrv("wsSYS.LoadSYSFunctionControl", New Object() {strSend})
            End Using

            Xmldoc = New XmlDocument()
            Xmldoc.LoadXml(strReceive)

            If ChkExecutionSuccess(Xmldoc) Then
                dsTemp = New DataSet
                strSchema = Xmldoc.DocumentElement.GetElementsByTagName("loadsysfunctioncontrol").Item(0).SelectNodes("schema").Item(0).InnerXml
                If strSchema <> "" Then
                    Dim tmpReader As New StringReader(strSchema)
                    dsTemp.ReadXmlSchema(tmpReader)
                    tmpReader.Close()
                End If
                strValue = Xmldoc.DocumentElement.GetElementsByTagName("loadsysfunctioncontrol").Item(0).SelectNodes("value").Item(0).InnerXml
                If strValue <> "" Then
                    Dim tmpReader As New StringReader(strValue)
                    ' InferSchema adds columns present in the data but missing from the declared
                    ' schema instead of dropping them.
                    dsTemp.ReadXml(tmpReader, XmlReadMode.InferSchema)
                    tmpReader.Close()
                End If

                ' The copy is taken before the Finally block disposes dsTemp, so the caller's
                ' table does not depend on that DataSet.
                Return dsTemp.Tables(0).Copy
            Else
                ' A server fault is raised as MESException and caught immediately below, so both
                ' kinds of failure end at the same dialog and return Nothing.
                Throw New iMESException.MESException(GetExceptionCode(Xmldoc), GetExceptionSysMsg(Xmldoc))
            End If
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Finally
            If dsTemp Is Nothing Then
            Else
                dsTemp.Dispose()
                dsTemp = Nothing
            End If
            If Xmldoc Is Nothing Then
            Else
                Xmldoc = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Looks up the function number for a form and returns defString when none is found. The first
    ''' call asks wsSYS.LoadSystemFunction with a condition on the uppercased form name and caches
    ''' the reply in dsControl; later calls search only that cached table without contacting the
    ''' server.
    ''' </summary>
    Private Function funGetFunctionNo(ByVal FormName As String) As String
        'Declaration
        Dim msgName As String = defString

        'Function Process
        If dsControl.Tables(tblSysFunction) Is Nothing Then
            Dim strIdentity, strAdditional, strSend, strReceive As String
            strIdentity = CombineXMLIdentity(gComputerName, gUserNo, Now())
            ' Single quotes in the form name are doubled because the condition text reaches the
            ' server verbatim inside a quoted literal.
            strAdditional = CombineXMLAdditional(CombineAddXML_Condition("Upper(FormName) = '" & Replace(FormName.ToUpper, "'", "''") & "'"))
            strSend = CombineXMLRequest(strIdentity, strAdditional)
            Dim Xmldoc As New Xml.XmlDocument()
            Dim strSchema As String
            Dim strValue As String
            Try
                Using wssend As New wsInvoke.wsInvoke
                    wssend.Url = LocalizeWebService(wssend.Url.ToString)
                    wssend.EnableDecompression = True   'Compression
                    strReceive = wssend.invokeSrv("wsSYS.LoadSystemFunction", New Object() {strSend})
                End Using
                Xmldoc.LoadXml(strReceive)

                If ChkExecutionSuccess(Xmldoc) Then
                    ' The server's reply names the table that holds the rows. That name is stored
                    ' in tblSysFunction and is what switches later calls to the cached branch.
                    tblSysFunction = Xmldoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes("loadsystemfunction").Item(0).SelectNodes("name").Item(0).InnerXml

                    strSchema = Xmldoc.DocumentElement.GetElementsByTagName("loadsystemfunction").Item(0).SelectNodes("schema").Item(0).InnerXml
                    If strSchema <> "" Then
                        Dim tmpReader As New StringReader(strSchema)
                        dsControl.ReadXmlSchema(tmpReader)
                        tmpReader.Close()
                    End If
                    strValue = Xmldoc.DocumentElement.GetElementsByTagName("loadsystemfunction").Item(0).SelectNodes("value").Item(0).InnerXml
                    If strValue <> "" Then
                        Dim tmpReader As New StringReader(strValue)
                        dsControl.ReadXml(tmpReader, XmlReadMode.InferSchema)
                        tmpReader.Close()
                    End If
                    If Not dsControl.Tables(tblSysFunction) Is Nothing Then
                        ' The cached rows are matched on FormName exactly as passed, whereas the
                        ' server request compared uppercased names.
                        If dsControl.Tables(tblSysFunction).Select("FormName = '" & FormName & "'").Length > 0 Then
                            msgName = dsControl.Tables(tblSysFunction).Select("FormName = '" & FormName & "'")(0).Item("FunctionNo").ToString
                        End If
                    End If
                Else
                    iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(Xmldoc), GetExceptionSysMsg(Xmldoc), GetExceptionStack(Xmldoc), MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                End If
            Catch ex As System.Exception
                iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Finally
                Xmldoc = Nothing
            End Try
        Else
            ' Cached path: searches the cached rows only, so the result depends on what the first
            ' call's filtered reply loaded.
            If dsControl.Tables(tblSysFunction).Select("FormName = '" & FormName & "'").Length > 0 Then
                msgName = dsControl.Tables(tblSysFunction).Select("FormName = '" & FormName & "'")(0).Item("FunctionNo").ToString
            End If
        End If

        Return msgName
    End Function
    '原來時間不全是我們所需要的
    Public Function funGetAPServerTime() As DateTime
        ' Returns the application server's time parsed from the apservertime value, or defDateTime
        ' after a message or dialog on any failure. The text is converted to a date implicitly
        ' under the current culture.
        Dim strReceive As String
        Dim APServertime As DateTime = defDateTime
        Dim Xmldoc As New Xml.XmlDocument()

        Try

            Using wsSend As New wsInvoke.wsInvoke
                wsSend.Url = LocalizeWebService(wsSend.Url.ToString)
                wsSend.EnableDecompression = True   'Compression
                strReceive = wsSend.invokeSrv("wsSYS.GetAPServerTime", New Object() {CombineXMLRequest(CombineXMLIdentity(gComputerName _
                                                                                                   , gUserNo _
                                                                                                   , Now() _
                                                                   ) _
                                                       , "" _
                                           )})
            End Using
            Xmldoc.LoadXml(strReceive)
            If ChkExecutionSuccess(Xmldoc) Then
                If Xmldoc.GetElementsByTagName("apservertime").Count > 0 Then
                    APServertime = Xmldoc.GetElementsByTagName("apservertime").Item(0).SelectNodes("value").Item(0).InnerXml
                Else
                    MsgBox(ChgTranslateName_Msg("0000-200003", "GetAPServerTime is wrong!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            Else
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(Xmldoc), GetExceptionSysMsg(Xmldoc), GetExceptionStack(Xmldoc), MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If
            Xmldoc = Nothing
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Finally

        End Try
        Return APServertime
    End Function


    '原來時間不全是我們所需要的
    Public Function funGetDBServerTime() As DateTime
        ' Same as funGetAPServerTime, using wsSYS.GetDBServerTime and the dbservertime element,
        ' and likewise falling back to defDateTime.
        Dim strReceive As String
        Dim DBServertime As DateTime = defDateTime
        Dim Xmldoc As New Xml.XmlDocument()

        Try
            Using wsSend As New wsInvoke.wsInvoke
                wsSend.Url = LocalizeWebService(wsSend.Url.ToString)
                wsSend.EnableDecompression = True   'Compression
                strReceive = wsSend.invokeSrv("wsSYS.GetDBServerTime", New Object() {CombineXMLRequest(CombineXMLIdentity(gComputerName _
                                                                                                   , gUserNo _
                                                                                                   , Now() _
                                                                   ) _
                                                       , "" _
                                           )})
            End Using
            Xmldoc.LoadXml(strReceive)
            If ChkExecutionSuccess(Xmldoc) Then
                If Xmldoc.GetElementsByTagName("dbservertime").Count > 0 Then
                    DBServertime = Xmldoc.GetElementsByTagName("dbservertime").Item(0).SelectNodes("value").Item(0).InnerXml
                Else
                    MsgBox(ChgTranslateName_Msg("0000-200003", "GetDBServerTime is wrong!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            Else
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(Xmldoc), GetExceptionSysMsg(Xmldoc), GetExceptionStack(Xmldoc), MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If
            Xmldoc = Nothing
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Warning, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Finally

        End Try
        Return DBServertime
    End Function


End Module
