' Holds the startup parameters that one program run passes around. The current department,
' employee and web user are each kept as the first row of a DataTable. It also keeps setup file
' locations, and connection and run settings grouped into netPara and runPara objects. The
' ToDataTable methods build a table from a record object's property list on first use and write
' the object into row 0. The get methods read that row back into a caller's object, and the
' getXxxId helpers read one column of it. netPara builds an endpoint URL from its fields according
' to RemoteMode, and both helper classes offer clone methods that duplicate their arrays and
' DataSet.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Marked Serializable so the whole parameter set can be written out by a .NET formatter, including
''' its DataTables and the nested netPara and runPara objects, which are Serializable too.
''' </summary>
<Serializable()> _
Public Class StartPara

    Public reportSharedPath As String = ""
    Public dep_UserId As String = ""
    Public dep_Password As String = ""
    Public SharedPath1 As String = ""
    Public SharedPath2 As String = ""

    Public webuserId As String
    Public webuserId2 As String
    ''' <summary>
    ''' Only Rows(0) is ever read or written here, by getWebuserId, getWebUser and
    ''' WebuserToDataTable.
    ''' </summary>
    Public webuser As DataTable
    Public webuser2 As DataTable

    Public dep_Id As String

    Public Emp_Id As String
    ''' <summary>
    ''' Only Rows(0) is used, by getEmpId, getEmp and EmpToDataTable.
    ''' </summary>
    Public Emp As DataTable

    ''' <summary>
    ''' Only Rows(0) is used, by getDepId, getDep and DepToDataTable.
    ''' </summary>
    Public Dep As DataTable

    Public setupFile1 As String = ""
    Public setupFile2 As String = ""
    Public setupFile3 As String = ""

    Public oStr0 As String = ""
    Public oStr1 As String = ""
    Public oStr2 As String = ""
    Public oStr3 As String = ""
    Public oStr4 As String = ""
    Public oStr5 As String = ""
    Public oStr6 As String = ""
    Public oStr7 As String = ""
    Public oStr8 As String = ""
    Public oStr9 As String = ""

    Public smartOneSetupFileList As List(Of String)

    Public setupIniMain As DataTable
    Public setupIniTow As DataTable
    Public setupIniThree As DataTable

    Public SendDataSet As DataSet
    Public SendDataTable1 As DataTable
    Public SendDataTable2 As DataTable
    Public SendDataTable3 As DataTable

    ''' <summary>
    ''' These four are created with the instance, but wcfPara through netProcOther2 stay Nothing
    ''' until assigned, so callers must check them before use.
    ''' </summary>
    Public netPara As New netPara
    Public netParaPro As New netPara
    Public webPara As New netPara
    Public webParaPro As New netPara
    Public wcfPara As netPara
    Public wcfParaPro As netPara

    Public netOther1 As netPara
    Public netProcOther1 As netPara
    Public netOther2 As netPara
    Public netProcOther2 As netPara

    ''' <summary>
    ''' Every runPara field is created up front, so its properties can be set without a Nothing
    ''' check.
    ''' </summary>
    Public runPara As New runPara
    Public runPara1 As New runPara
    Public runPara2 As New runPara
    Public runPara3 As New runPara

    ''' <summary>
    ''' Entries are added in a fixed order: index 0 is the main setup INI, index 1 is the Dj setup
    ''' INI, and index 2 is the folder itself. The folder entry ends in a backslash so a file name
    ''' can be appended directly.
    ''' </summary>
    Public Sub New()
        smartOneSetupFileList = New List(Of String)
        ' Windows paths ignore case, so the lowercase drive letter checks the same folder the next
        ' line creates.
        If My.Computer.FileSystem.DirectoryExists("c:\MicrocodeConfig\SmartOne.Net\MainConfig\") = False Then
            My.Computer.FileSystem.CreateDirectory("C:\MicrocodeConfig\SmartOne.Net\MainConfig\")
        End If
        If My.Computer.FileSystem.DirectoryExists("C:\MicrocodeConfig\SmartOne.Net\MainConfig\Dj") = False Then
            My.Computer.FileSystem.CreateDirectory("C:\MicrocodeConfig\SmartOne.Net\MainConfig\Dj")
        End If

        smartOneSetupFileList.Add("C:\MicrocodeConfig\SmartOne.Net\MainConfig\MainSetup.Ini")
        smartOneSetupFileList.Add("C:\MicrocodeConfig\SmartOne.Net\MainConfig\DjSetup.Ini")
        smartOneSetupFileList.Add("C:\MicrocodeConfig\SmartOne.Net\MainConfig\")
    End Sub

    ''' <summary>
    ''' Returns the flno column of the first department row, or an empty string when there is no
    ''' table or no row. A table without an flno column throws instead of returning empty.
    ''' </summary>
    Public Function getDepId() As String
        If Dep Is Nothing Then Return ""
        If Dep.Rows.Count <= 0 Then Return ""
        Return Dep.Rows(0).Item("flno").ToString
    End Function

    ''' <summary>
    ''' Same pattern as getDepId, reading the id column of the first employee row.
    ''' </summary>
    Public Function getEmpId() As String
        If Emp Is Nothing Then Return ""
        If Emp.Rows.Count <= 0 Then Return ""
        Return Emp.Rows(0).Item("id").ToString
    End Function


    ''' <summary>
    ''' Same pattern, reading the userid column of the first web user row.
    ''' </summary>
    Public Function getWebuserId() As String
        If webuser Is Nothing Then Return ""
        If webuser.Rows.Count <= 0 Then Return ""
        Return webuser.Rows(0).Item("userid").ToString
    End Function


    ''' <summary>
    ''' Removes the fixed-name file in the folder named by the TEMP environment variable. A missing
    ''' file is a no-op, and any error from the delete is swallowed, so callers never see a failure.
    ''' </summary>
    Public Sub deleteSendPara()
        Dim sFile As String = Environment.GetEnvironmentVariable("TEMP") + "\meTCFA9-abec-cb09eaf19a17.tmp"
        If My.Computer.FileSystem.FileExists(sFile) Then
            Try
                My.Computer.FileSystem.DeleteFile(sFile)
            Catch ex As Exception

            End Try
        End If
    End Sub

#Region " EMP ROW 与 DATATABLE 操作 "

    ''' <summary>
    ''' Calls the object's Convert through late binding, so oEmp must expose a Convert that accepts
    ''' a DataRow. With no table or no row, the caller's variable is set to Nothing, which is why
    ''' the parameter is ByRef. A Nothing argument is left as it is.
    ''' </summary>
    Public Sub getEmp(ByRef oEmp As Object)
        If oEmp Is Nothing Then Exit Sub
        If Me.Emp Is Nothing Then oEmp = Nothing : Exit Sub
        If Me.Emp.Rows.Count <= 0 Then oEmp = Nothing : Exit Sub
        oEmp.Convert(Me.Emp.Rows(0))
    End Sub

    ''' <summary>
    ''' The first call takes the columns from oEmp.getPropertyList(), each item supplying FieldName
    ''' and valueType. An existing table keeps its columns and is not checked against a different
    ''' object shape.
    ''' </summary>
    Public Sub EmpToDataTable(ByVal oEmp As Object)
        If oEmp Is Nothing Then Exit Sub
        If Me.Emp Is Nothing Then
            Emp = New DataTable
            For Each oPro In oEmp.getPropertyList()
                Emp.Columns.Add(oPro.FieldName, oPro.valueType)
            Next
        End If
        ' Example: the first call creates the columns and one blank row, and each later call
        ' overwrites that same row instead of adding a second.
        If Emp.Rows.Count <= 0 Then
            Dim oRow As DataRow = Emp.NewRow()
            Emp.Rows.Add(oRow)
        End If
        Dim row As DataRow = Emp.Rows(0)
        ' The two-argument Convert copies the object into the row, which is already attached to
        ' the table, so no further Add is needed.
        oEmp.Convert(oEmp, row)
    End Sub

#End Region

#Region " DEP ROW 与 DATATABLE 操作 "

    ''' <summary>
    ''' Same flow as getEmp, applied to the department table.
    ''' </summary>
    Public Sub getDep(ByRef oDep As Object)
        If oDep Is Nothing Then Exit Sub
        If Me.Dep Is Nothing Then oDep = Nothing : Exit Sub
        If Me.Dep.Rows.Count <= 0 Then oDep = Nothing : Exit Sub
        oDep.Convert(Me.Dep.Rows(0))
    End Sub

    ''' <summary>
    ''' Same flow as EmpToDataTable: columns are built once from the property list, and the object
    ''' always lands in row 0.
    ''' </summary>
    Public Sub DepToDataTable(ByVal oDep As Object)
        If oDep Is Nothing Then Exit Sub
        If Me.Dep Is Nothing Then
            Me.Dep = New DataTable
            For Each oPro In oDep.getPropertyList()
                Me.Dep.Columns.Add(oPro.FieldName, oPro.valueType)
            Next
        End If
        If Me.Dep.Rows.Count <= 0 Then
            Dim oRow As DataRow = Me.Dep.NewRow()
            Me.Dep.Rows.Add(oRow)
        End If
        Dim row As DataRow = Me.Dep.Rows(0)
        oDep.Convert(oDep, row)
    End Sub


#End Region

#Region " WEBUSER ROW 与 DATATABLE 操作 "

    ''' <summary>
    ''' Unlike getEmp and getDep, a Nothing argument shows a message box and then returns without
    ''' touching anything.
    ''' </summary>
    Public Sub getWebUser(ByRef oWebuser As Object)
        If oWebuser Is Nothing Then MsgBox("oWebUser 数据类型是空白!!") : Exit Sub
        If Me.webuser Is Nothing Then oWebuser = Nothing : Exit Sub
        If Me.webuser.Rows.Count <= 0 Then oWebuser = Nothing : Exit Sub
        oWebuser.Convert(Me.webuser.Rows(0))
    End Sub

    ''' <summary>
    ''' Builds columns on first use and writes into row 0, like EmpToDataTable, but a Nothing
    ''' argument shows a message box first.
    ''' </summary>
    Public Sub WebuserToDataTable(ByVal oWebUser As Object)
        If oWebUser Is Nothing Then MsgBox("oWebUser 数据类型是空白!!") : Exit Sub
        If Me.webuser Is Nothing Then
            Me.webuser = New DataTable
            For Each oPro In oWebUser.getPropertyList()
                Me.webuser.Columns.Add(oPro.FieldName, oPro.valueType)
            Next
        End If
        If Me.webuser.Rows.Count <= 0 Then
            Dim oRow As DataRow = Me.webuser.NewRow()
            Me.webuser.Rows.Add(oRow)
        End If
        Dim row As DataRow = Me.webuser.Rows(0)
        oWebUser.Convert(oWebUser, row)
    End Sub

#End Region

End Class

''' <summary>
''' Selects the scheme and path that netPara.endPoint returns; remoting is the default for a new
''' netPara.
''' </summary>
Public Enum RemoteMode
    remoting = 0
    webservices = 1
    wcf = 2
    Other = 3
End Enum

''' <summary>
''' Settings for one remote connection. Port and timeouts are kept as text, and endPoint
''' concatenates them exactly as stored.
''' </summary>
<Serializable()> _
Public Class netPara

    Public Ip As String = "192.168.1.200"
    Public port As String = ""
    Public Instance As String = ""
    Public protocol As String = ""
    Public x509 As String = ""
    Public demo As String = ""
    Public proxy As String = ""
    Public pingweb As String = ""
    Public timeout1 As String = ""
    Public timeout2 As String = ""
    Public timeout3 As String = ""
    Public timeout4 As String = ""
    ''' <summary>
    ''' Holds the URL that endPoint last built, and endPoint returns it.
    ''' </summary>
    Private _endpoint As String = ""
    Public ot1 As String = ""
    Public ot2 As String = ""
    Public ot3 As String = ""
    Public ot4 As String = ""
    Public ot5 As String = ""

    Public ots1 As String()
    Public ots2 As String()
    Public ots3 As String()

    Public netMode As RemoteMode = RemoteMode.remoting

    ''' <summary>
    ''' MemberwiseClone shares the string fields, which is harmless because strings are immutable.
    ''' The three arrays are then copied, so changing an element in the clone leaves the original
    ''' unchanged.
    ''' </summary>
    Public Function clone() As netPara
        Dim cloned As netPara = DirectCast(Me.MemberwiseClone(), netPara)
        If ots1 IsNot Nothing Then cloned.ots1 = DirectCast(ots1.Clone(), String())
        If ots2 IsNot Nothing Then cloned.ots2 = DirectCast(ots2.Clone(), String())
        If ots3 IsNot Nothing Then cloned.ots3 = DirectCast(ots3.Clone(), String())
        Return cloned
    End Function

    Public Function endPoint(Optional ByVal disPro As Boolean = False) As String

        Select Case netMode
            Case RemoteMode.remoting
                If disPro = False Then
                    _endpoint = "tcp://" + Ip + ":" + port + "/Server/RemoteObject"
                Else
                    _endpoint = "tcp://" + Ip + ":" + port + "/Server/RemoteObjectProc"
                End If
            Case RemoteMode.Other
                _endpoint = "tcp://" + Ip + ":" + port + "/" + Instance
            Case RemoteMode.wcf

            Case RemoteMode.webservices
                _endpoint = "http://" + Ip + ":" + port + "/" + Instance
        End Select
        Return _endpoint
    End Function

End Class

''' <summary>
''' Carries the arguments of one run: a parameter array, source and target strings, ten command
''' strings and a DataSet. Each sits behind a plain property with no validation.
''' </summary>
<Serializable()> _
Public Class runPara

    ''' <summary>
    ''' The copy gets its own parameter array and a DataSet.Copy, which duplicates both schema and
    ''' rows. Edits to the clone's runSet therefore do not reach the original, while the shared
    ''' strings are immutable.
    ''' </summary>
    Public Function clone() As runPara
        Dim cloned As runPara = DirectCast(Me.MemberwiseClone(), runPara)
        If _runParaList IsNot Nothing Then cloned._runParaList = DirectCast(_runParaList.Clone(), String())
        If _runSet IsNot Nothing Then cloned._runSet = _runSet.Copy()
        Return cloned
    End Function

    Private _runParaList As String()
    Private _runCome As String
    Private _runTo As String

    Private _command As String
    Private _command1 As String
    Private _command2 As String
    Private _command3 As String
    Private _command4 As String
    Private _command5 As String
    Private _command6 As String
    Private _command7 As String
    Private _command8 As String
    Private _command9 As String

    Private _runSet As DataSet

    Public Property runParaList As String()
        Get
            Return _runParaList
        End Get
        Set(ByVal value As String())
            _runParaList = value
        End Set
    End Property

    Public Property runCome As String
        Get
            Return _runCome
        End Get
        Set(ByVal value As String)
            _runCome = value
        End Set
    End Property

    Public Property runTo As String
        Get
            Return _runTo
        End Get
        Set(ByVal value As String)
            _runTo = value
        End Set
    End Property

    Public Property command As String
        Get
            Return _command
        End Get
        Set(ByVal value As String)
            _command = value
        End Set
    End Property

    Public Property command1 As String
        Get
            Return _command1
        End Get
        Set(ByVal value As String)
            _command1 = value
        End Set
    End Property

    Public Property command2 As String
        Get
            Return _command2
        End Get
        Set(ByVal value As String)
            _command2 = value
        End Set
    End Property

    Public Property command3 As String
        Get
            Return _command3
        End Get
        Set(ByVal value As String)
            _command3 = value
        End Set
    End Property

    Public Property command4 As String
        Get
            Return _command4
        End Get
        Set(ByVal value As String)
            _command4 = value
        End Set
    End Property

    Public Property command5 As String
        Get
            Return _command5
        End Get
        Set(ByVal value As String)
            _command5 = value
        End Set
    End Property

    Public Property command6 As String
        Get
            Return _command6
        End Get
        Set(ByVal value As String)
            _command6 = value
        End Set
    End Property

    Public Property command7 As String
        Get
            Return _command7
        End Get
        Set(ByVal value As String)
            _command7 = value
        End Set
    End Property

    Public Property command8 As String
        Get
            Return _command8
        End Get
        Set(ByVal value As String)
            _command8 = value
        End Set
    End Property

    Public Property command9 As String
        Get
            Return _command9
        End Get
        Set(ByVal value As String)
            _command9 = value
        End Set
    End Property

    Public Property runSet As DataSet
        Get
            Return _runSet
        End Get
        Set(ByVal value As DataSet)
            _runSet = value
        End Set
    End Property

End Class
