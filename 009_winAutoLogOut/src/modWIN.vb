Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Web.Services
Imports System.Windows.Forms


''' <summary>
''' Shared state and helpers for the auto-logout component: process-wide session values, builders
''' that assemble request XML by plain string concatenation, readers for response XML, DataView
''' filter builders, and lookup of the web service host and of app settings.
''' </summary>
Public Module modWIN

    ' Declare public variable
   
    Public gComputerName As String
    Public gReturnKeyValue As String


    ''' <summary>
    ''' Module-level Public fields, so every form and helper in the assembly reads and writes the
    ''' same current-user and language values.
    ''' </summary>
    Public gUserNo As String
    Public gUserName As String
    Public gUserLevel As String
    Public gLanguageMode As String

    ''' <summary>
    ''' Created when the module is first used, so every caller works with the same list instance.
    ''' </summary>
    Public gReturnArray As ArrayList = New ArrayList()

    Public gAppPath As String

    ''' <summary>
    ''' Nothing or empty until set by the three-argument LocalizeWebService or read from
    ''' MESSeries.exe.config by the one-argument overload; once non-empty it is reused and the file
    ''' is not read again.
    ''' </summary>
    Public gMESWebServiceHost As String
    Public gEnableSSL As Boolean = False
    ''' <summary>
    ''' When empty, GetAppSettings without a section reads winAutoLogOut.dll.config beside the
    ''' executable; otherwise it names the configuration section to read.
    ''' </summary>
    Public gSettingMode As String = ""

    Public drSearch As DataRow

    ' Declare public const

    Public Const defInteger As Integer = -999
    ''' <summary>
    ''' Sentinel defaults; defString is the default of IsBoolean's optional output argument.
    ''' </summary>
    Public Const defString As String = "Null"
    Public Const defDateTime As Date = #12/31/1900#

    Public Const strAddTagLabel As String = "extrabase"
    Public Const strAddTagName As String = "ExtraBase"

    ' Declare module level constants

    Private Const MES_CFG As String = "MESSeries.exe.config"
    ''' <summary>
    ''' File name of this component's own configuration; GetAppSettings spells the same name out
    ''' literally.
    ''' </summary>
    Private Const LOGOUT_CFG As String = "winAutoLogOut.dll.config"

    ''' <summary>
    ''' Takes the first child element named result under the response root and reports success only
    ''' when its inner XML is exactly success, case-sensitive; a response without that element
    ''' throws instead of returning False.
    ''' </summary>
    Public Function chkExecutionSuccess(ByRef Xmldoc As XmlDocument) As Boolean
        If Xmldoc.DocumentElement.Item("result").InnerXml = "success" Then
            chkExecutionSuccess = True
        Else
            chkExecutionSuccess = False
        End If
    End Function

    ''' <summary>
    ''' Both exception readers take the first sysmsg or mesmsg element at any depth below the root
    ''' and return its inner XML as markup; a response lacking the tag throws.
    ''' </summary>
    Public Function GetExceptionSysMsg(ByRef Xmldoc As XmlDocument) As String
        GetExceptionSysMsg = Xmldoc.DocumentElement.GetElementsByTagName("sysmsg").Item(0).InnerXml
    End Function

    Public Function GetExceptionMesMsg(ByRef Xmldoc As XmlDocument) As String
        GetExceptionMesMsg = Xmldoc.DocumentElement.GetElementsByTagName("mesmsg").Item(0).InnerXml
    End Function


    ''' <summary>
    ''' Produces the three sibling elements that CombineXMLRequest wraps in identity; values go in
    ''' verbatim, so text containing &lt; or &amp; has to pass through CInput first or the request
    ''' will not parse.
    ''' </summary>
    Public Function CombineXMLIdentity(ByRef ComputerName As String, ByRef CurUserNo As String, ByRef SendTime As String) As String
        Return "<" + "computername" + ">" + ComputerName + "</" + "computername" + ">" + "<" + "curuserno" + ">" + CurUserNo + "</" + "curuserno" + ">" + "<" + "sendtime" + ">" + SendTime + "</" + "sendtime" + ">"
    End Function

    ''' <summary>
    ''' Builds one parameter block whose outer tag is value_name in lower case; value_name Lot, name
    ''' lotno, type string, value A1 gives
    ''' &lt;lot&gt;&lt;name&gt;lotno&lt;/name&gt;&lt;type&gt;string&lt;/type&gt;&lt;value&gt;A1&lt;/value&gt;&lt;desc&gt;&lt;/desc&gt;&lt;/lot&gt;,
    ''' and an omitted desc still yields an empty desc element.
    ''' </summary>
    Public Function CombineXMLParameter(ByRef value_name As String, ByRef name As String, ByRef type As String, ByRef value As String, Optional ByRef desc As String = "") As String
        Return "<" + value_name.ToLower + ">" + "<" + "name" + ">" + name + "</" + "name" + ">" + "<" + "type" + ">" + type + "</" + "type" + ">" + "<" + "value" + ">" + value + "</" + "value" + ">" + "<" + "desc" + ">" + desc + "</" + "desc" + ">" + "</" + value_name.ToLower + ">"
    End Function

    ''' <summary>
    ''' Wraps the identity fragment and the concatenated parameter blocks in one request root; an
    ''' empty parameter string drops the parameter element entirely rather than sending it empty.
    ''' </summary>
    Public Function CombineXMLRequest(ByRef strIdentity As String, ByRef strParameter As String) As String
        Dim strRequest As String

        strRequest = "<request><identity>" + strIdentity + "</identity>"

        If strParameter <> "" Then
            strRequest = strRequest + "<parameter>" + strParameter + "</parameter>"
        End If

        strRequest = strRequest + "</request>"

        Return strRequest
    End Function

    ''' <summary>
    ''' Generic single-element wrapper; the tag name is used as given, unlike the parameter
    ''' builders, which lower-case it.
    ''' </summary>
    Public Function CombineXMLValue(ByRef TagName As String, ByRef Value As String) As String
        Return "<" + TagName + ">" + Value + "</" + TagName + ">"
    End Function

    ''' <summary>
    ''' Its output, repeated and concatenated, fits the value argument of
    ''' CombineXMLParameterMultiValue, which inserts that argument without adding value tags of its
    ''' own.
    ''' </summary>
    Public Function CombineXMLValueTag(ByRef Value As String) As String
        Return "<value>" + Value + "</value>"
    End Function

    ''' <summary>
    ''' Same layout as CombineXMLParameter except that value is inserted raw between type and desc,
    ''' so one parameter can carry several value elements; desc is required here.
    ''' </summary>
    Public Function CombineXMLParameterMultiValue(ByRef value_name As String, ByRef name As String, ByRef type As String, ByRef value As String, ByRef desc As String) As String
        Return "<" + value_name.ToLower + ">" + "<" + "name" + ">" + name + "</" + "name" + ">" + "<" + "type" + ">" + type + "</" + "type" + ">" + value + "<" + "desc" + ">" + desc + "</" + "desc" + ">" + "</" + value_name.ToLower + ">"
    End Function

    ''' <summary>
    ''' Returns an index in the view's current sort and filter order, not the table row index; an
    ''' empty search value returns -1 without scanning, and an unknown column, a value that cannot
    ''' convert to a date or any other exception while scanning also ends in -1 through the catch.
    ''' </summary>
    Public Function FindRecordPosition(ByRef dvData As DataView, ByRef strColumnName As String, ByRef strFindValue As String) As Integer
        ' Purpose : Check the position of the record
        ' Argument : datat view and column name
        ' Return  : integer

        FindRecordPosition = -1
        Try
            If strFindValue <> "" Then
                Dim iPos As Integer
                Dim blnFind As Boolean = False

                Select Case dvData.Table.Columns.Item(strColumnName).DataType.ToString
                    Case "System.DateTime"
                        iPos = 0
                        For iPos = 0 To dvData.Count
                            ' For date columns the match is the first row whose value compares
                            ' greater than or equal to the search date, reduced to its day and
                            ' written as #yyyy/MM/dd#.
                            If dvData.Item(iPos).Item(strColumnName) >= "#" & Format(CType(strFindValue, Date), "yyyy/MM/dd") & "#" Then
                                blnFind = True
                                Exit For
                            End If
                        Next
                    Case Else
                        iPos = 0
                        For iPos = 0 To dvData.Count
                            ' Other columns match on case-insensitive equality of the cell's
                            ' string form, so a numeric cell 5 matches the search text 5.
                            If UCase(dvData.Item(iPos).Item(strColumnName).ToString) = UCase(strFindValue) Then
                                blnFind = True
                                Exit For
                            End If
                        Next
                End Select

                ' iPos counts only when blnFind is set, because Exit For leaves it at the matching
                ' index.
                If blnFind = True Then
                    FindRecordPosition = iPos
                Else
                    FindRecordPosition = -1
                End If
            End If
        Catch ex As Exception
            FindRecordPosition = -1
        End Try

    End Function

    ''' <summary>
    ''' XORs each password character with the character at the same position of the master string,
    ''' then returns the Base64 of those codes taken as ASCII bytes; a three-character password
    ''' gives three bytes, which Base64 turns into four output characters.
    ''' </summary>
    Public Function PasswordEncoding(ByRef Password As String) As String

        Dim strMasterPassword As String

        strMasterPassword = "YOUR_MASTER_KEY"

        Dim i As Integer
        Dim check As String
        Dim getdigit1 As Integer
        Dim getdigit2 As Integer
        Dim output As String

        For i = 1 To Len(Password)
            getdigit1 = Asc(Mid$(strMasterPassword, i, 1))
            getdigit2 = Asc(Mid$(Password, i, 1))
            check = getdigit1 Xor getdigit2
            output = output & Chr(CInt(check))
        Next i

        Return Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(output))

    End Function

    ''' <summary>
    ''' Appends a row filter term column = 'value', joined with And when a filter already exists;
    ''' single quotes are doubled, so it's becomes 'it''s'. Because strFilter is ByRef, the caller's
    ''' variable is updated as well as returned.
    ''' </summary>
    Public Function FilterByString(ByRef strFilter As String, ByRef strColumnName As String, ByRef strColumnValue As String) As String

        If strFilter = "" Then
            strFilter = strColumnName & " = '" & Replace(strColumnValue, "'", "''") & "'"
        Else
            strFilter = strFilter & " And " & strColumnName & " = '" & Replace(strColumnValue, "'", "''") & "'"
        End If

        Return strFilter

    End Function

    ''' <summary>
    ''' Integer variant with no quoting; the number becomes text through concatenation, so 42 gives
    ''' column = 42.
    ''' </summary>
    Public Function FilterByInteger(ByRef strFilter As String, ByRef strColumnName As String, ByRef strColumnValue As Integer) As String

        If strFilter = "" Then
            strFilter = strColumnName & " = " & strColumnValue
        Else
            strFilter = strFilter & " And " & strColumnName & " = " & strColumnValue
        End If

        Return strFilter

    End Function

    ''' <summary>
    ''' Adds an inclusive range from 00:00:00 of the from-day through 23:59:59 of the end day, both
    ''' in # date delimiters; any time of day in the arguments is ignored, and a trailing space is
    ''' left after the last #.
    ''' </summary>
    Public Function FilterByDate(ByRef strFilter As String, ByRef strColumnName As String, ByRef datFromDate As System.DateTime, ByRef datEndDate As System.DateTime) As String

        If strFilter = "" Then
            strFilter = strColumnName & " >= #" & Format(datFromDate, "yyyy/MM/dd 00:00:00") & "# And " & strColumnName & " <= #" & Format(datEndDate, "yyyy/MM/dd 23:59:59") & "# "
        Else
            strFilter = strFilter & " And " & strColumnName & " >= #" & Format(datFromDate, "yyyy/MM/dd 00:00:00") & "# And " & strColumnName & " <= #" & Format(datEndDate, "yyyy/MM/dd 23:59:59") & "# "
        End If

        Return strFilter

    End Function

    ''' <summary>
    ''' The return value says whether the text is a recognized yes/no word, not which one; the
    ''' meaning goes to strBooleanValue as True or False. Input is trimmed and upper-cased, so ' no
    ''' ' returns True and sets False, while an empty or unrecognized word returns False and leaves
    ''' strBooleanValue unchanged.
    ''' </summary>
    Public Function IsBoolean(ByRef strBoolean As String, Optional ByRef strBooleanValue As String = defString) As Boolean
        IsBoolean = False

        If strBoolean = "" Then
            IsBoolean = False
        Else

            ' Rejects anything outside the six recognized pairs: Y/N, T/F, YES/NO, TRUE/FALSE, 是/否
            ' and ON/OFF.
            If (Trim(UCase(strBoolean)) <> "Y" And Trim(UCase(strBoolean)) <> "N" And _
                    Trim(UCase(strBoolean)) <> "T" And Trim(UCase(strBoolean)) <> "F" And _
                    Trim(UCase(strBoolean)) <> "YES" And Trim(UCase(strBoolean)) <> "NO" And _
                    Trim(UCase(strBoolean)) <> "TRUE" And Trim(UCase(strBoolean)) <> "FALSE" And _
                    Trim(UCase(strBoolean)) <> "是" And Trim(UCase(strBoolean)) <> "否" And _
                    Trim(UCase(strBoolean)) <> "ON" And Trim(UCase(strBoolean)) <> "OFF") Then
                IsBoolean = False
            Else

                If (Trim(UCase(strBoolean)) = "Y" Or Trim(UCase(strBoolean)) = "T" Or _
                    Trim(UCase(strBoolean)) = "YES" Or Trim(UCase(strBoolean)) = "TRUE" Or _
                    Trim(UCase(strBoolean)) = "是" Or Trim(UCase(strBoolean)) = "ON") Then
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
    ''' Escapes text for the concatenated request XML: single quotes are doubled, then &amp; is
    ''' replaced before &gt; and &lt; so that the &amp; inside the new &amp;gt; and &amp;lt;
    ''' entities is not escaped again.
    ''' </summary>
    Public Function CInput(ByRef strInput As String) As String
        ' Purpose : checking the quote
        ' Parameter : string
        ' Return : string

        CInput = Replace(strInput, "'", "''")
        CInput = Replace(CInput, "&", "&amp;")
        CInput = Replace(CInput, ">", "&gt;")
        CInput = Replace(CInput, "<", "&lt;")

    End Function

    ''' <summary>
    ''' Turns each double-quote character into a single quote and turns the entities &amp;amp;,
    ''' &amp;gt; and &amp;lt; back into characters.
    ''' </summary>
    Public Function CUnInput(ByRef strInput As String) As String
        ' Purpose : checking the quote
        ' Parameter : string
        ' Return : string

        CUnInput = Replace(strInput, """", "'")
        CUnInput = Replace(CUnInput, "&amp;", "&")
        CUnInput = Replace(CUnInput, "&gt;", ">")
        CUnInput = Replace(CUnInput, "&lt;", "<")

    End Function


    ''' <summary>
    ''' Wraps field elements already built by the CombineAddXML helpers in one additional element.
    ''' </summary>
    Public Function CombineXMLAdditional(ByRef strAdditional As String) As String
        Dim strRequest As String

        strRequest = "<additional>" + strAdditional

        strRequest = strRequest + "</additional>"

        Return strRequest
    End Function


    ''' <summary>
    ''' The Add and Edit builders produce identical output, inserting name, type and value verbatim.
    ''' </summary>
    Public Function CombineAddXML_Add(ByRef name As String, ByRef type As String, ByRef value As String) As String
        Return "<field>" + "<name>" + name + "</name>" + "<type>" + type + "</type>" + "<value>" + value + "</value>" + "</field>"
    End Function

    Public Function CombineAddXML_Edit(ByRef name As String, ByRef type As String, ByRef value As String) As String
        Return "<field>" + "<name>" + name + "</name>" + "<type>" + type + "</type>" & "<value>" + value + "</value>" + "</field>"
    End Function

    ''' <summary>
    ''' Field element carrying a name only, with no type or value.
    ''' </summary>
    Public Function CombineAddXML_Field(ByRef name As String) As String
        Return "<field>" + "<name>" + name + "</name>" + "</field>"
    End Function

    ''' <summary>
    ''' Collapses doubled single quotes back to one, undoing the quoting done by FilterByString or
    ''' CInput.
    ''' </summary>
    Public Function CombineAddXML_Condition(ByVal condition As String) As String
        Return "<condition>" + Replace(condition, "''", "'") + "</condition>"
    End Function


    ''' <summary>The URL of a web service on the given host (https when EnableSSL), as 010 asks for it.</summary>
    Public Function LocalizeWebService(ByVal wsUrl As String, ByVal WebServiceHost As String, ByVal EnableSSL As Boolean) As String
        ' Stores host and SSL flag in the globals before delegating, so later one-argument calls
        ' reuse them without reading the configuration file.
        gMESWebServiceHost = WebServiceHost
        gEnableSSL = EnableSSL
        Return LocalizeWebService(wsUrl)
    End Function

    Public Function LocalizeWebService(ByVal wsUrl As String) As String
        Dim currentPath = AppDomain.CurrentDomain.BaseDirectory
        ' WebService host from MESseries.config file get 
        Dim TmpXMLDoc As XmlDocument

        Dim strAppPath As String
        Dim strCFGFilePath As String

        Dim strTmp As String()

        ' Get Global MES WebService Host 
        If IsNothing(gMESWebServiceHost) OrElse gMESWebServiceHost = "" Then
            ' Runs only while the global is Nothing or empty; reads the MesWebServiceHost
            ' attribute of the first Production element under the first Environment element in
            ' MESSeries.exe.config beside the executable, and a missing file or element throws.
            TmpXMLDoc = New XmlDocument

            ' Load config file
            strAppPath = Application.StartupPath()
            strCFGFilePath = System.IO.Path.Combine(strAppPath + "\" + MES_CFG)

            ' Load XMl
            TmpXMLDoc.Load(strCFGFilePath)

            ' Get MES Web Service Host
            gMESWebServiceHost = CType(TmpXMLDoc.DocumentElement.SelectNodes("Environment").Item(0).SelectNodes("Production").Item(0), XmlElement).GetAttribute("MesWebServiceHost")
        End If

        strTmp = wsUrl.Split("/"c)
        If Trim(gMESWebServiceHost) <> "" Then
            If strTmp.Length > 2 Then
                wsUrl = "http://" + gMESWebServiceHost + "/" + strTmp(strTmp.Length - 1).ToString()
                If gEnableSSL = "True" Then
                    wsUrl = wsUrl.Replace("http://", "https://")
                End If
            End If
        End If

        Return wsUrl
    End Function

    ''' <summary>
    ''' Looks the key up in one of three places: when network-deployed by ClickOnce, the
    ''' winAutoLogOut.dll.config published at the deployment root; otherwise the named configuration
    ''' section when section is given; otherwise the local winAutoLogOut.dll.config or the section
    ''' named by gSettingMode.
    ''' </summary>
    Public Function GetAppSettings(ByVal key As String, Optional ByVal section As String = "") As String
        Dim strValue As String = String.Empty
        Dim strPath As String = String.Empty

        Try
            If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                ' Uses the activation URI when present, else the update location; cutting the
                ' query string and the /ClickOnce/MESSeries.application suffix leaves the
                ' deployment root.
                Dim deployUri As Uri = CType(IIf(System.Deployment.Application.ApplicationDeployment.CurrentDeployment.ActivationUri Is Nothing, System.Deployment.Application.ApplicationDeployment.CurrentDeployment.UpdateLocation, System.Deployment.Application.ApplicationDeployment.CurrentDeployment.ActivationUri), Uri)
                strPath = deployUri.ToString()
                If Not strPath.IndexOf("?") = -1 Then
                    strPath = strPath.Substring(0, strPath.IndexOf("?"))
                End If
                strPath = strPath.Replace("/ClickOnce/MESSeries.application", "")

                Dim strConfigUrl As String = strPath + "/winAutoLogOut.dll.config"
                Dim xmlConfig As XmlDocument = New XmlDocument()
                xmlConfig.Load(strConfigUrl)
                ' A missing key makes SelectSingleNode return Nothing, so the Attributes access
                ' throws and the exception reaches the caller.
                strValue = xmlConfig.SelectSingleNode("//appSettings/add[@key='" + key + "']").Attributes("value").Value.ToString()
            Else
                If section <> "" Then
                    strValue = CStr(CType(System.Configuration.ConfigurationSettings.GetConfig(section), Hashtable)(key))
                Else
                    ' VB string comparison treats Nothing as empty, so this branch runs when
                    ' gSettingMode is Nothing or empty, and the Length call is never reached for
                    ' Nothing.
                    If Not (gSettingMode <> Nothing AndAlso gSettingMode <> String.Empty) OrElse gSettingMode.Length = 0 Then
                        Dim strConfigFile As String = Application.StartupPath.TrimEnd("\"c) + "\winAutoLogOut.dll.config"
                        Dim xmlLocal As XmlDocument = New XmlDocument()
                        xmlLocal.Load(strConfigFile)
                        strValue = xmlLocal.SelectSingleNode("//appSettings/add[@key='" + key + "']").Attributes("value").Value.ToString()
                    Else
                        Dim htSettings As Hashtable = CType(System.Configuration.ConfigurationSettings.GetConfig(gSettingMode), Hashtable)
                        ' A missing section leaves the result empty instead of throwing, and a
                        ' missing key gives an empty string because CStr of Nothing is empty.
                        If htSettings IsNot Nothing Then
                            strValue = CStr(htSettings(key))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Every failure is passed to the caller; an empty string comes back only when no
            ' branch assigned a value.
            Throw ex
        End Try

        Return strValue
    End Function

End Module
