''' <summary>
''' The caller's entity, as the suite's programs hand it to StartPara. keyField names the id
''' column ("id", "flno" or "userid").
''' </summary>
Public Class Field
    Public FieldName As String
    Public valueType As Type
End Class

Public Class Entity
    Public keyField As String
    Public id As String = ""
    Public name As String = ""

    Public Function getPropertyList() As List(Of Field)
        Return New List(Of Field) From {New Field With {.FieldName = keyField, .valueType = GetType(String)},
                                        New Field With {.FieldName = "name", .valueType = GetType(String)}}
    End Function

    Public Sub Convert(ByVal row As DataRow)
        id = row.Item(keyField).ToString
        name = row.Item("name").ToString
    End Sub

    Public Sub Convert(ByVal oEntity As Entity, ByVal row As DataRow)
        row.Item(keyField) = oEntity.id
        row.Item("name") = oEntity.name
    End Sub
End Class

Public Class StartParaTests

    ''' <summary>
    ''' Expected paths are built by plain concatenation, so the trailing backslash is needed for
    ''' entries such as MainSetup.Ini to land inside the folder.
    ''' </summary>
    Private Const ConfigFolder As String = "C:\MicrocodeConfig\SmartOne.Net\MainConfig\"

    <Fact>
    Public Sub NewCreatesConfigFoldersAndListsSetupFiles()
        Dim sDj As String = Path.GetFullPath(ConfigFolder + "Dj")
        ' Removes the Dj folder only when it is empty, so the check below proves the constructor
        ' creates it without wiping any existing content.
        If Directory.Exists(sDj) AndAlso Directory.GetFileSystemEntries(sDj).Length = 0 Then Directory.Delete(sDj)
        Dim oPara As New StartPara
        Assert.True(Directory.Exists(Path.GetFullPath(ConfigFolder)))
        Assert.True(Directory.Exists(sDj))
        ' The list must hold exactly these three entries in this order, the last one being the
        ' config folder itself.
        Assert.Equal(New String() {ConfigFolder + "MainSetup.Ini", ConfigFolder + "DjSetup.Ini", ConfigFolder},
                     oPara.smartOneSetupFileList)
    End Sub

    Private Shared Function OneColumnTable(ByVal sColumn As String) As DataTable
        Dim oTable As New DataTable
        oTable.Columns.Add(sColumn, GetType(String))
        Return oTable
    End Function

    <Fact>
    Public Sub IdsAreEmptyWithoutRowsElseFirstRow()
        Dim oPara As New StartPara
        ' Before any table is set, each id getter must yield no text; concatenating the three
        ' catches a non-empty result from any one of them.
        Assert.Equal("", oPara.getEmpId() + oPara.getDepId() + oPara.getWebuserId())
        oPara.Emp = OneColumnTable("id")
        oPara.Dep = OneColumnTable("flno")
        oPara.webuser = OneColumnTable("userid")
        ' Tables that have the right column but no rows must still give no text.
        Assert.Equal("", oPara.getEmpId() + oPara.getDepId() + oPara.getWebuserId())
        For Each oTable In New DataTable() {oPara.Emp, oPara.Dep, oPara.webuser}
            ' Each table has a single column, so Rows.Add puts the value straight into the id
            ' column.
            oTable.Rows.Add("first")
            oTable.Rows.Add("second")
        Next
        ' Only the first row's id is returned; the second row is ignored.
        Assert.Equal("first", oPara.getEmpId())
        Assert.Equal("first", oPara.getDepId())
        Assert.Equal("first", oPara.getWebuserId())
    End Sub

    ' The form of getEmp, getDep and getWebUser: they fill the entity or set it to Nothing.
    Private Delegate Sub ReadInto(ByRef oEntity As Object)

    ' Stores twice, reads back into a fresh entity, then reads again with no row left.
    Private Shared Sub CheckRoundTrip(ByVal sKey As String, ByVal store As Action(Of Entity),
                                      ByVal read As ReadInto, ByVal table As Func(Of DataTable))
        ' Storing a second entity must replace the first rather than add a row, so the table ends
        ' with one row holding id 2.
        store(New Entity With {.keyField = sKey, .id = "1", .name = "first"})
        store(New Entity With {.keyField = sKey, .id = "2", .name = "second"})
        Assert.Equal(1, table().Rows.Count)
        ' Held as Object so that read can set it to Nothing through its ByRef parameter.
        Dim oRead As Object = New Entity With {.keyField = sKey}
        read(oRead)
        Assert.Equal("2", oRead.id)
        Assert.Equal("second", oRead.name)
        ' With the rows cleared, read must replace the entity with Nothing instead of leaving the
        ' old values in place.
        table().Rows.Clear()
        read(oRead)
        Assert.Null(oRead)
    End Sub

    <Fact>
    Public Sub EmpRoundTrip()
        Dim oPara As New StartPara
        ' The table is fetched through a lambda on each use, so the check sees whatever table
        ' oPara holds after store has run.
        CheckRoundTrip("id", AddressOf oPara.EmpToDataTable, AddressOf oPara.getEmp, Function() oPara.Emp)
    End Sub

    <Fact>
    Public Sub DepRoundTrip()
        Dim oPara As New StartPara
        CheckRoundTrip("flno", AddressOf oPara.DepToDataTable, AddressOf oPara.getDep, Function() oPara.Dep)
    End Sub

    <Fact>
    Public Sub WebuserRoundTrip()
        Dim oPara As New StartPara
        CheckRoundTrip("userid", AddressOf oPara.WebuserToDataTable, AddressOf oPara.getWebUser, Function() oPara.webuser)
    End Sub

    <Fact>
    Public Sub DeleteSendParaRemovesHandOffFile()
        ' This is the same file name that Program writes its serialized StartPara to.
        Dim sFile As String = Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "meTCFA9-abec-cb09eaf19a17.tmp")
        File.WriteAllText(sFile, "para")
        Dim oPara As New StartPara
        oPara.deleteSendPara()
        Assert.False(File.Exists(sFile))
        ' A second call, with the file already gone, must not throw.
        oPara.deleteSendPara()
    End Sub

    <Fact>
    Public Sub EndPointFollowsMode()
        Dim oNet As New netPara With {.Ip = "127.0.0.1", .port = "9000", .Instance = "Svc"}
        ' With netMode left at its default, endPoint builds a tcp URL ending in
        ' Server/RemoteObject, and passing True appends Proc.
        Assert.Equal("tcp://127.0.0.1:9000/Server/RemoteObject", oNet.endPoint())
        Assert.Equal("tcp://127.0.0.1:9000/Server/RemoteObjectProc", oNet.endPoint(True))
        oNet.netMode = RemoteMode.Other
        ' Other and webservices both use Instance as the path and differ only in scheme.
        Assert.Equal("tcp://127.0.0.1:9000/Svc", oNet.endPoint())
        oNet.netMode = RemoteMode.webservices
        Assert.Equal("http://127.0.0.1:9000/Svc", oNet.endPoint())
        oNet.netMode = RemoteMode.wcf
        oNet.port = "9001"
        Assert.Equal("http://127.0.0.1:9000/Svc", oNet.endPoint())
    End Sub

    <Fact>
    Public Sub NetParaCloneCopiesArrays()
        Dim oNet As New netPara With {.Ip = "127.0.0.1", .ots1 = {"a"}, .ots2 = {"b"}, .ots3 = {"c"}}
        ' Changing each array in the clone must leave the original with a, b and c, so clone
        ' copies the arrays instead of sharing them.
        Dim oClone As netPara = oNet.clone()
        oClone.ots1(0) = "x"
        oClone.ots2(0) = "x"
        oClone.ots3(0) = "x"
        Assert.Equal("abc", oNet.ots1(0) + oNet.ots2(0) + oNet.ots3(0))
    End Sub

    <Fact>
    Public Sub RunParaCloneCopiesListAndSet()
        Dim oRun As New runPara With {.runParaList = {"a"}, .runSet = New DataSet}
        oRun.runSet.Tables.Add(OneColumnTable("id"))
        oRun.runSet.Tables(0).Rows.Add("1")
        ' Edits to the clone's list and to a cell of its DataSet must not reach the original,
        ' which keeps a and 1.
        Dim oClone As runPara = oRun.clone()
        oClone.runParaList(0) = "x"
        oClone.runSet.Tables(0).Rows(0).Item("id") = "x"
        Assert.Equal("a", oRun.runParaList(0))
        Assert.Equal("1", oRun.runSet.Tables(0).Rows(0).Item("id"))
    End Sub

    <Fact>
    Public Sub FilledStartParaSurvivesBinaryFormatter()
        Dim oPara As New StartPara
        oPara.EmpToDataTable(New Entity With {.keyField = "id", .id = "E1"})
        oPara.DepToDataTable(New Entity With {.keyField = "flno", .id = "D1"})
        oPara.WebuserToDataTable(New Entity With {.keyField = "userid", .id = "W1"})
        ' Setting wcfPara makes the round trip cover a nested netPara as well as the three tables.
        oPara.wcfPara = New netPara With {.Ip = "127.0.0.1"}
        Dim oFormatter As New BinaryFormatter
        Dim oRead As StartPara
        Using oStream As New MemoryStream
            oFormatter.Serialize(oStream, oPara)
            oStream.Position = 0
            oRead = oFormatter.Deserialize(oStream)
        End Using
        ' Each id and the nested Ip must survive serialization through a MemoryStream, which is
        ' rewound before it is read.
        Assert.Equal("E1 D1 W1 127.0.0.1", oRead.getEmpId() + " " + oRead.getDepId() + " " + oRead.getWebuserId() + " " + oRead.wcfPara.Ip)
    End Sub

End Class
