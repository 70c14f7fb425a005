Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Shared helpers of the pages: logging, node settings read from WGRData, and the NodeIDs typed
''' into NodeConfig.
''' </summary>
Public Class CGlobal
    ''' <summary>
    ''' Filled only by GetNodeInfoListFromDB. A NULL Precision becomes -1, and a NULL MinValue,
    ''' MaxValue, LCL or UCL becomes 0, so a stored 0 and a missing limit look the same; NULL text
    ''' columns become empty strings.
    ''' </summary>
    Public Structure NodeInfo
        Public NodeID As Integer
        Public Precision As Integer
        Public MinValue As Decimal
        Public MaxValue As Decimal
        Public LCL As Decimal
        Public UCL As Decimal
        Public NodeDetail As String
        Public NodeConfigDetail As String
        Public Units As String
    End Structure

    Public ReadOnly Error_Message As String = "Please Verify the input and try again."
    ''' <summary>
    ''' File.AppendAllText creates the file but not this folder, so if the folder is missing every
    ''' Log call fails, and because Log catches the failure it leaves no trace.
    ''' </summary>
    Private Const LOG_FOLDER As String = "C:\WGRLog\"
    ''' <summary>
    ''' The lock is shared, so appends made through Log by any CGlobal instance in the process are
    ''' serialized and never write the same file at once.
    ''' </summary>
    Private Shared ReadOnly LogLock As New Object
    ''' <summary>
    ''' The connection string is read when a CGlobal is constructed. If the name is absent from the
    ''' configuration, ConnectionStrings returns Nothing and construction fails with a
    ''' NullReferenceException.
    ''' </summary>
    Private ReadOnly ConnectionString As String = ConfigurationManager.ConnectionStrings("WGRDataConnectionString").ConnectionString

    ''' <summary>
    ''' Appends a time-stamped line to C:\WGRLog\LogName.txt. A failure to log is ignored.
    ''' </summary>
    Public Sub Log(ByVal Message As String, ByVal LogName As String, ByVal ModuleName As String)
        Try
            SyncLock LogLock
                File.AppendAllText(LOG_FOLDER & LogName & ".txt", Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & ModuleName & " " & Message & vbCrLf)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    Public Sub WriteToEventLog(ByVal Message As String, ByVal EntryType As EventLogEntryType)
        ' Unlike Log, nothing here is caught, so an event-log failure reaches the caller.
        EventLog.WriteEntry("WGRWebApp", Message, EntryType)
    End Sub

    ''' <summary>
    ''' Each call opens its own connection and returns every NodeSettings row. The query has no
    ''' ORDER BY, so the array follows whatever order the server yields, and an empty table gives an
    ''' empty array.
    ''' </summary>
    Public Function GetNodeInfoListFromDB() As NodeInfo()
        Dim list As New List(Of NodeInfo)
        Using con As New SqlConnection(ConnectionString)
            con.Open()
            Dim cmd As New SqlCommand("SELECT NodeID, Precision, MinValue, MaxValue, LCL, UCL, NodeDetail, NodeConfigDetail, Units FROM NodeSettings", con)
            Dim rdr As SqlDataReader = cmd.ExecuteReader()
            While rdr.Read()
                Dim info As New NodeInfo
                info.NodeID = rdr("NodeID")
                info.Precision = If(IsDBNull(rdr("Precision")), -1, rdr("Precision"))
                info.MinValue = If(IsDBNull(rdr("MinValue")), 0, rdr("MinValue"))
                info.MaxValue = If(IsDBNull(rdr("MaxValue")), 0, rdr("MaxValue"))
                info.LCL = If(IsDBNull(rdr("LCL")), 0, rdr("LCL"))
                info.UCL = If(IsDBNull(rdr("UCL")), 0, rdr("UCL"))
                info.NodeDetail = rdr("NodeDetail").ToString()
                info.NodeConfigDetail = rdr("NodeConfigDetail").ToString()
                info.Units = rdr("Units").ToString()
                list.Add(info)
            End While
        End Using
        Return list.ToArray()
    End Function

    ''' <summary>
    ''' Runs the full NodeSettings query and keeps only NodeID, in the order GetNodeInfoListFromDB
    ''' returns.
    ''' </summary>
    Public Function GetNodeIDListFromDB() As List(Of Integer)
        Dim list As New List(Of Integer)
        For Each info As NodeInfo In GetNodeInfoListFromDB()
            list.Add(info.NodeID)
        Next
        Return list
    End Function

    ''' <summary>
    ''' SampleRate is written only when the node's row exists and its SampleRateSec is not NULL, so
    ''' the caller's value acts as the default: pass in 60, and for an unknown NodeID it stays 60.
    ''' </summary>
    Public Sub GetNodeSampleRate(ByVal NodeID As Integer, ByRef SampleRate As Integer)
        Using con As New SqlConnection(ConnectionString)
            con.Open()
            Dim cmd As New SqlCommand("SELECT SampleRateSec FROM NodeSettings WHERE NodeID=@NodeID", con)
            cmd.Parameters.AddWithValue("@NodeID", NodeID)
            Dim rate As Object = cmd.ExecuteScalar()
            If rate IsNot Nothing AndAlso Not IsDBNull(rate) Then SampleRate = rate
        End Using
    End Sub

    ''' <summary>
    ''' The NodeIDs typed as "7,8,7": in order, repeats kept, empty entries skipped.
    ''' </summary>
    Public Function GetNodeList(ByVal NodeIDs As String) As List(Of Integer)
        Dim list As New List(Of Integer)
        For Each part As String In NodeIDs.Split(","c)
            ' CInt throws on an entry that is not numeric, so "7,x" fails rather than skipping x.
            ' "7, ,8" gives 7 and 8, and an empty string gives an empty list.
            If part.Trim() <> "" Then list.Add(CInt(part))
        Next
        Return list
    End Function

    ''' <summary>
    ''' For "'UPS1_Bank1_1','UPS1_Bank1_2'" the NodeIDs with those descriptions, each led by a
    ''' comma (",101,102"); for "ALL" every UPS node.
    ''' </summary>
    Public Function GetNodeIDListFromDescription(ByVal DescriptionList As String) As String
        Dim result As String = ""
        Using con As New SqlConnection(ConnectionString)
            con.Open()
            Dim cmd As New SqlCommand("", con)
            If DescriptionList = "ALL" Then
                cmd.CommandText = "SELECT NodeID FROM NodeSettings WHERE DeviceType='UPS' ORDER BY NodeID"
            Else
                Dim names As New List(Of String)
                ' Each description becomes its own parameter, @d0, @d1 and so on, after spaces and
                ' then single quotes are trimmed. So "'A', 'B'" binds A and B, and the text never
                ' becomes part of the SQL.
                For Each description As String In DescriptionList.Split(","c)
                    names.Add("@d" & names.Count)
                    cmd.Parameters.AddWithValue(names(names.Count - 1), description.Trim().Trim("'"c))
                Next
                cmd.CommandText = "SELECT NodeID FROM NodeSettings WHERE Description IN (" & String.Join(",", names) & ") ORDER BY NodeID"
            End If
            ' Rows arrive in NodeID order and each adds a comma and its ID. No match gives an
            ' empty string, and a description repeated in the input still yields its node once.
            Dim rdr As SqlDataReader = cmd.ExecuteReader()
            While rdr.Read()
                result &= "," & rdr(0)
            End While
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Tells the gateway service that the node settings changed.
    ''' </summary>
    Public Sub NodeIsDirty()
        ' OpenSubKey returns Nothing when the key does not exist, which makes SetValue throw; the
        ' process also needs write access to that key under HKLM.
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cypress", True)
            key.SetValue("NodeIsDirty", "1", RegistryValueKind.String)
        End Using
    End Sub
End Class

Namespace ASP
    ''' <summary>
    ''' The application class that the designer files name; the site has no Global.asax logic.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
