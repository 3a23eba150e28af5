' Packs a response's code, message, error text and optional result table into one JSON string.
' SerializeObjectData fills a fresh instance and sets its ResultJson either to the table,
' serialized as JSON keyed by table name, or to the existing ResultJson text. It then serializes
' that instance, so ResultJson sits inside the output as an embedded string.
Imports Newtonsoft.Json

Public Class iMES_ResponseMsg
    Public Code As String = ""
    Public Message As String = ""
    Public ResultJson As String = ""
    Public Exception As String = ""
    Public StackTrace As String = ""
    Private mResultDataTable As DataTable
    ''' <summary>
    ''' Kept across calls, so tables with other names from earlier calls also end up in ResultJson.
    ''' </summary>
    Dim mListTable As New Dictionary(Of String, DataTable)
    ''' <summary>
    ''' Left out of the JSON; the table goes out only through ResultJson.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    Public Property ResultDataTable As DataTable
        Get
            Return mResultDataTable
        End Get
        Set(value As DataTable)
            mResultDataTable = value
        End Set
    End Property
    Public Function SerializeObjectData() As String
        SerializeObjectData = ""
        Try
            Dim lComplexObject As New iMES_ResponseMsg
            lComplexObject.Code = Me.Code
            lComplexObject.Message = Me.Message
            lComplexObject.Exception = Me.Exception
            lComplexObject.StackTrace = Me.StackTrace
            If Not Me.ResultDataTable Is Nothing Then
                ' Adds the marker column to a copy, so the caller's table stays as it is and
                ' can go through here again.
                Dim tblResult As DataTable = Me.ResultDataTable.Copy()
                tblResult.Columns.Add("__DefaultRow", Type.GetType("System.String"))
                ' An empty table would serialize as an empty array with no column names. One blank
                ' row flagged Y keeps the column names in the output.
                If tblResult.Rows.Count.Equals(0) Then
                    tblResult.Rows.Add(tblResult.NewRow)
                    tblResult.Rows(0)("__DefaultRow") = "Y"
                End If
                'JSON.NET Table name
                mListTable(tblResult.TableName) = tblResult
                lComplexObject.ResultJson = JsonConvert.SerializeObject(
                    mListTable, Formatting.Indented)
            Else
                lComplexObject.ResultJson = Me.ResultJson
            End If
            SerializeObjectData = JsonConvert.SerializeObject(
           lComplexObject, Formatting.Indented)
        Catch ex As Exception
            Throw
        End Try

    End Function

End Class
