Imports System.Xml
Imports System.Deployment.Application
Imports System.Configuration
Imports COM_Kit.clsGlobalVariables

''' <summary>
''' The helpers 015 calls: reply checks of the MES web service, application settings, and the
''' translation of message codes and [%KEY%] markers through msg_name / mesresource resource files.
''' Near copies of 005's modWIN members, as shared members of the class the callers name.
''' </summary>
Public Class clsKit

    ''' <summary>
    ''' Returns True only when the root element's first direct child named "result" holds exactly
    ''' the text "success", compared case-sensitively. Any other text gives False. The root must
    ''' have a "result" child, because without one the lookup returns Nothing and reading InnerXml
    ''' throws.
    ''' </summary>
    Public Shared Function ChkExecutionSuccess(ByRef Xmldoc As XmlDocument) As Boolean
        'Declaration

        'Function Process
        If Xmldoc.DocumentElement("result").InnerXml = "success" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Takes the first "sysmsg" element found at any depth under the root and returns its inner XML
    ''' after CUnInput decodes it. The element must exist, because Item(0) on an empty list gives
    ''' Nothing and the next line throws.
    ''' </summary>
    Public Shared Function GetExceptionSysMsg(ByRef Xmldoc As XmlDocument) As String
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
    ''' Applies four replacements in order. Double quotes become single quotes, then &amp;amp;,
    ''' &amp;gt; and &amp;lt; are decoded; no other entity is touched. Since &amp;amp; is decoded
    ''' first, "&amp;amp;lt;" becomes "&amp;lt;" and then "&lt;". The ByRef argument itself is left
    ''' unchanged.
    ''' </summary>
    Public Shared Function CUnInput(ByRef strInput As String) As String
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
    ''' Works the same way as GetExceptionSysMsg, for the first "code" element, and it also requires
    ''' that element to exist.
    ''' </summary>
    Public Shared Function GetExceptionCode(ByRef Xmldoc As XmlDocument) As String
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
    ''' Unlike sysmsg and code, the stack element is optional: when the reply has none, the result
    ''' is an empty string rather than an exception.
    ''' </summary>
    Public Shared Function GetExceptionStack(ByRef Xmldoc As XmlDocument) As String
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

    'get the setting from APPLICATION folder
    Public Shared Function GetAppSettings(ByVal key As String, Optional ByVal section As String = "") As String
        Dim value As String = String.Empty
        Try
            ' A ClickOnce install reads its settings from the config file published beside the
            ' deployment, not from the local config.
            If ApplicationDeployment.IsNetworkDeployed Then
                ' ActivationUri is Nothing when the application is not started from a URL, so the
                ' update location is used instead.
                Dim ActivationUrl As Uri = IIf(ApplicationDeployment.CurrentDeployment.ActivationUri Is Nothing, _
                                               ApplicationDeployment.CurrentDeployment.UpdateLocation, _
                                                ApplicationDeployment.CurrentDeployment.ActivationUri)

                ' The manifest part is cut off and the config name is appended, so
                ' "<base>/ClickOnce/MESSeries.application" becomes "<base>/MESSeries.exe.config".
                Dim ActivationPath As String = ActivationUrl.ToString().Replace("/ClickOnce/MESSeries.application", "") & "/MESSeries.exe.config"
                Dim XMLDOC As New XmlDocument
                XMLDOC.Load(ActivationPath)
                ' An attribute named key on the first element named by gSettingMode takes
                ' precedence. Otherwise the appSettings "add" entry with that key is used, and if
                ' that entry is also missing, reading its value throws. gSettingMode must name an
                ' element that exists in the file.
                If IsNothing(XMLDOC.SelectSingleNode("//" & gSettingMode).Attributes(key)) Then
                    value = XMLDOC.SelectSingleNode("//appSettings/add[@key='" & key & "']").Attributes("value").Value.ToString
                Else
                    value = XMLDOC.SelectSingleNode("//" & gSettingMode).Attributes(key).Value.ToString
                End If
            Else
                Dim hash As System.Collections.Hashtable
                ' An explicit section is read through its config section handler, and the result
                ' must be a Hashtable. A key that is missing gives Nothing.
                If section <> "" Then
                    hash = ConfigurationSettings.GetConfig(section)
                    value = hash(key)
                Else

                    ' With a setting mode set, the section of that name is tried first. When the
                    ' section is absent or the key's value is blank, the plain appSettings value
                    ' is used.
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
        ' This can be Nothing when the key appears nowhere.
        Return value
    End Function


    ''' <summary>
    ''' Builds "code[ : code text]" + CRLF + ErrorName, where each [%KEY%] marker in ErrorName is
    ''' replaced by its mesresource text. For example, "E01" and "Lot [%LOT%] held" give "E01 :
    ''' &lt;msg_name text&gt;" on the first line and "Lot &lt;mesresource text&gt; held" on the
    ''' second.
    ''' </summary>
    Public Shared Function ChgTranslateName_Msg(ByVal ErrorCode As String, ByVal ErrorName As String) As String
        'translation of error message
        'Return value message is +  ErrorCode + ":" + Translatationground + Vbcrlf + ErrorName+ translationmessage

        Dim strResource, strMesResource, strPath, strMsg, MSGTXT As String
        Dim rscManager As Resources.ResourceManager
        Dim rscManagermsg As Resources.ResourceManager

        ' The language is appended to the resource base name, so mode "EN" reads
        ' msg_name.EN.resources and mesresource.EN.resources.
        If gLanguageMode = "" Then
            strResource = "msg_name"
            strMesResource = "mesresource"
        Else
            strResource = "msg_name." & gLanguageMode
            strMesResource = "mesresource." & gLanguageMode
        End If

        ' Folder precedence is gAppPath when set. Otherwise, the APPDATA folder is used for
        ' network deployments, or for an http executable path when MESAutoUpdateResource is true.
        ' In all other cases the startup folder is used.
        strPath = Application.StartupPath
        If gAppPath Is Nothing OrElse gAppPath = "" Then
            If Application.ExecutablePath.ToLower.StartsWith("http") Then
                If System.Configuration.ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") <> "" Then
                    ' The setting's text is converted to Boolean here, so a value such as "abc"
                    ' throws.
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

        ' When either resource file is missing, a message box is shown and the function returns
        ' Nothing.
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
            ' Keys are looked up trimmed and upper-cased, so resource keys must be stored in upper
            ' case. A missing key gives Nothing, which VB compares as equal to "", so no code text
            ' is added.
            strMsg = rscManager.GetString(ErrorCode.Trim.ToUpper)
        Catch ex As Exception
            strMsg = ""
        End Try

        rscManager = Nothing

        Dim strMsgName As String = ""

        ' Index1 marks the first character not yet copied, Index2 the next "[%", and Index3 the
        ' "%]" that closes it. The loop ends once no further "[%" is found.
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
            While Index2 <> 0
                Index2 = InStr(Index1, ErrorName, "[%", CompareMethod.Text)
                If Index2 = 0 Then
                    strMsgName = strMsgName + Mid(ErrorName, Index1)
                Else
                    ' For an unclosed "[%", the rest of the text is copied as it is and the loop
                    ' stops.
                    Index3 = InStr(Index2 + 2, ErrorName, "%]", CompareMethod.Text)
                    If Index3 = 0 Then
                        strMsgName = strMsgName + Mid(ErrorName, Index1)
                        Index2 = 0
                    Else
                        Index = InStr(Index2 + 2, ErrorName, "[%", CompareMethod.Text)
                        ' When no other "[%" occurs before the "%]", the key is the text between
                        ' this marker pair.
                        If Index = 0 Or Index > Index3 Then
                            strMsgName = strMsgName + Mid(ErrorName, Index1, (Index2 - Index1))
                            ErrorTXT = Mid(ErrorName, Index2 + 2, Index3 - Index2 - 2)
                            Try
                                ' A failed lookup falls back to the key itself. A missing key
                                ' returns Nothing, which also equals "" below, so unknown keys
                                ' appear as bare text without the markers.
                                ErrorMSG = rscManagerMESMSG.GetString(ErrorTXT.ToUpper)
                            Catch ex As Exception
                                ErrorMSG = ErrorTXT
                            End Try
                            If ErrorMSG = "" Then
                                strMsgName = strMsgName + ErrorTXT
                            Else
                                strMsgName = strMsgName + ErrorMSG
                            End If
                            ' Copying resumes just past the "%]".
                            Index1 = Index3 + 2
                        Else
                            ' When another "[%" comes before the "%]", the nearest "[%" before the
                            ' "%]" opens the key, and the earlier text is copied as it is. For
                            ' "a[%x[%KEY%]b", Index2=2, Index3=10 and Index=5, so "a[%x" is
                            ' copied, "KEY" is translated, and "b" follows.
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

        MSGTXT = ErrorCode
        If strMsg <> "" Then
            MSGTXT = MSGTXT + " : " + strMsg
        End If
        ' When ErrorName has no markers, strMsgName stays empty and the original name is used.
        If strMsgName = "" Then
            MSGTXT = MSGTXT + Chr(13) + Chr(10) + ErrorName
        Else
            MSGTXT = MSGTXT + Chr(13) + Chr(10) + strMsgName
        End If
        ChgTranslateName_Msg = MSGTXT
    End Function

End Class
