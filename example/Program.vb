''' <summary>
''' The caller's part: a small entity of the kind the suite's programs hand to StartPara.
''' keyField names the id column ("id", "flno" or "userid").
''' </summary>
Public Class Field
    Public FieldName As String
    Public valueType As Type
End Class

Public Class Entity
    Public keyField As String
    Public id As String = ""
    Public name As String = ""

    ''' <summary>
    ''' Returns two string columns: first the key column named by keyField, then name.
    ''' </summary>
    Public Function getPropertyList() As List(Of Field)
        Return New List(Of Field) From {New Field With {.FieldName = keyField, .valueType = GetType(String)},
                                        New Field With {.FieldName = "name", .valueType = GetType(String)}}
    End Function

    ''' <summary>
    ''' Reads the column named by keyField and the name column into this entity; DataRow.Item throws
    ''' if either column is missing.
    ''' </summary>
    Public Sub Convert(ByVal row As DataRow)
        id = row.Item(keyField).ToString
        name = row.Item("name").ToString
    End Sub

    ''' <summary>
    ''' Copies oEntity's values into row, but takes the key column from this instance's keyField, so
    ''' both entities should name the same column.
    ''' </summary>
    Public Sub Convert(ByVal oEntity As Entity, ByVal row As DataRow)
        row.Item(keyField) = oEntity.id
        row.Item("name") = oEntity.name
    End Sub
End Class

Module Program

    Sub Main()
        Dim oPara As New StartPara
        For Each sSetup In oPara.smartOneSetupFileList
            Console.WriteLine("setup: " + sSetup)
        Next

        ' Each kind of entity uses its own key column; these calls store one entity per table,
        ' which the get calls below read back.
        oPara.EmpToDataTable(New Entity With {.keyField = "id", .id = "E001", .name = "Li Lei"})
        oPara.DepToDataTable(New Entity With {.keyField = "flno", .id = "D01", .name = "Sales"})
        oPara.WebuserToDataTable(New Entity With {.keyField = "userid", .id = "web7", .name = "Han Mei"})
        ' Declared as Object because the get methods take the entity ByRef as Object and may
        ' replace it with Nothing; .name below is then late-bound.
        Dim oEmp As Object = New Entity With {.keyField = "id"}
        Dim oDep As Object = New Entity With {.keyField = "flno"}
        Dim oWebuser As Object = New Entity With {.keyField = "userid"}
        oPara.getEmp(oEmp)
        oPara.getDep(oDep)
        oPara.getWebUser(oWebuser)
        Console.WriteLine("emp: " + oPara.getEmpId() + " " + oEmp.name)
        Console.WriteLine("dep: " + oPara.getDepId() + " " + oDep.name)
        Console.WriteLine("webuser: " + oPara.getWebuserId() + " " + oWebuser.name)

        oPara.netPara.Ip = "127.0.0.1"
        oPara.netPara.port = "8085"
        oPara.netPara.Instance = "Service"
        ' Prints the endpoint that each RemoteMode produces from the same Ip, port and Instance.
        For Each oMode As RemoteMode In [Enum].GetValues(GetType(RemoteMode))
            oPara.netPara.netMode = oMode
            Console.WriteLine(oMode.ToString + ": " + oPara.netPara.endPoint())
        Next

        ' The hand-off file that deleteSendPara removes.
        Dim sFile As String = Environment.GetEnvironmentVariable("TEMP") + "\meTCFA9-abec-cb09eaf19a17.tmp"
        ' Serializes the whole StartPara, including its tables and netPara, to the hand-off file,
        ' then reads it back as a new instance.
        Using oStream As New FileStream(sFile, FileMode.Create)
            Dim oFormatter As New BinaryFormatter
            oFormatter.Serialize(oStream, oPara)
        End Using
        Dim oRead As StartPara
        Using oStream As New FileStream(sFile, FileMode.Open)
            Dim oFormatter As New BinaryFormatter
            oRead = oFormatter.Deserialize(oStream)
        End Using
        Console.WriteLine("read back: emp " + oRead.getEmpId() + ", " + oRead.netPara.endPoint())
        ' The file is removed through the read-back copy, so the next line should print False.
        oRead.deleteSendPara()
        Console.WriteLine("hand-off file left: " + File.Exists(sFile).ToString)
    End Sub

End Module
