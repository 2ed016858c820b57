''' <summary>
''' Typed dataset of a recording server: devices, streams, presets, restrictions and dynamic events.
''' </summary>
Public Class cMServerDataSet
    Inherits DataSet

    ''' <summary>
    ''' The five table fields follow the same pattern as the administration dataset: each is created
    ''' with the dataset and then registered in Tables by the constructor.
    ''' </summary>
    Public ReadOnly DEVICES As New DEVICESDataTable
    Public ReadOnly STREAMS As New STREAMSDataTable
    Public ReadOnly PRESETS As New PRESETSDataTable
    Public ReadOnly RESTRICTIONS As New RESTRICTIONSDataTable
    Public ReadOnly DYNAMICEVENT As New DYNAMICEVENTDataTable

    Public Sub New()
        DataSetName = "cMServerDataSet"
        ' This order sets the Tables indexes: DEVICES is 0, STREAMS 1, PRESETS 2, RESTRICTIONS 3
        ' and DYNAMICEVENT 4.
        Tables.AddRange(New DataTable() {DEVICES, STREAMS, PRESETS, RESTRICTIONS, DYNAMICEVENT})
    End Sub

    Public Class DEVICESDataTable
        Inherits cTypedTable(Of DEVICESRow)

        Public Sub New()
            ' Most numeric columns here are Int16, whose range is -32768 to 32767, so a caller
            ' holding an Integer such as port 40000 cannot convert it to Short for the setter.
            ' audiodeviceid is the only Int32 column.
            MyBase.New("DEVICES", "id", GetType(Short), "name", GetType(String), "address", GetType(String), "port", GetType(Short), "ptz", GetType(Short), "audiomode", GetType(Short), "audiodeviceid", GetType(Integer), "recordoffset", GetType(Short))
        End Sub

        Public Function NewDEVICESRow() As DEVICESRow
            ' The cast holds because the base table builds every new row as a DEVICESRow. The row
            ' is detached until AddDEVICESRow is called.
            Return CType(NewRow(), DEVICESRow)
        End Function

        Public Sub AddDEVICESRow(ByVal row As DEVICESRow)
            ' Rows.Add throws when the row is already attached to this table or to another one.
            Rows.Add(row)
        End Sub

        Public Sub RemoveDEVICESRow(ByVal row As DEVICESRow)
            ' Removal is immediate: the row is not kept in the Deleted state for a later change
            ' pass.
            Rows.Remove(row)
        End Sub
    End Class

    Public Class DEVICESRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id() As Short
            Get
                ' The column is Int16, so CShort only unboxes the value. A DBNull here throws, and
                ' id has no null test.
                Return CShort(Me("id"))
            End Get
            Set(ByVal value As Short)
                Me("id") = value
            End Set
        End Property

        Public Property name() As String
            Get
                Return CStr(Me("name"))
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property

        Public Property address() As String
            Get
                Return CStr(Me("address"))
            End Get
            Set(ByVal value As String)
                Me("address") = value
            End Set
        End Property

        Public Property port() As Short
            Get
                Return CShort(Me("port"))
            End Get
            Set(ByVal value As Short)
                Me("port") = value
            End Set
        End Property

        Public Property ptz() As Short
            Get
                Return CShort(Me("ptz"))
            End Get
            Set(ByVal value As Short)
                Me("ptz") = value
            End Set
        End Property

        Public Property audiomode() As Short
            Get
                Return CShort(Me("audiomode"))
            End Get
            Set(ByVal value As Short)
                Me("audiomode") = value
            End Set
        End Property

        Public Property audiodeviceid() As Integer
            Get
                Return CInt(Me("audiodeviceid"))
            End Get
            Set(ByVal value As Integer)
                Me("audiodeviceid") = value
            End Set
        End Property

        Public Property recordoffset() As Short
            Get
                Return CShort(Me("recordoffset"))
            End Get
            Set(ByVal value As Short)
                Me("recordoffset") = value
            End Set
        End Property

        ''' <summary>
        ''' audiodeviceid and recordoffset are the two DEVICES columns with a null test, so they are
        ''' the ones expected to be empty for some devices.
        ''' </summary>
        Public Function IsaudiodeviceidNull() As Boolean
            Return IsNull("audiodeviceid")
        End Function

        Public Function IsrecordoffsetNull() As Boolean
            Return IsNull("recordoffset")
        End Function
    End Class

    Public Class STREAMSDataTable
        Inherits cTypedTable(Of STREAMSRow)

        Public Sub New()
            ' deviceid is Int16, the same type as DEVICES.id, so the values compare directly.
            ' streamid and mediatypeid are Int32.
            MyBase.New("STREAMS", "deviceid", GetType(Short), "streamid", GetType(Integer), "mediatypeid", GetType(Integer))
        End Sub

        Public Function NewSTREAMSRow() As STREAMSRow
            ' NewRow yields a STREAMSRow thanks to the base table's row factory, so the cast
            ' succeeds.
            Return CType(NewRow(), STREAMSRow)
        End Function

        Public Sub AddSTREAMSRow(ByVal row As STREAMSRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveSTREAMSRow(ByVal row As STREAMSRow)
            ' Rows.Remove drops the row at once, with no Deleted state kept.
            Rows.Remove(row)
        End Sub
    End Class

    Public Class STREAMSRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property deviceid() As Short
            Get
                Return CShort(Me("deviceid"))
            End Get
            Set(ByVal value As Short)
                Me("deviceid") = value
            End Set
        End Property

        Public Property streamid() As Integer
            Get
                Return CInt(Me("streamid"))
            End Get
            Set(ByVal value As Integer)
                Me("streamid") = value
            End Set
        End Property

        Public Property mediatypeid() As Integer
            Get
                Return CInt(Me("mediatypeid"))
            End Get
            Set(ByVal value As Integer)
                Me("mediatypeid") = value
            End Set
        End Property
    End Class

    Public Class PRESETSDataTable
        Inherits cTypedTable(Of PRESETSRow)

        Public Sub New()
            ' Rows are told apart by deviceid together with id, but no key is declared, so
            ' duplicate pairs are stored without complaint.
            MyBase.New("PRESETS", "deviceid", GetType(Short), "id", GetType(Short), "type", GetType(Short), "name", GetType(String))
        End Sub

        Public Function NewPRESETSRow() As PRESETSRow
            Return CType(NewRow(), PRESETSRow)
        End Function

        Public Sub AddPRESETSRow(ByVal row As PRESETSRow)
            Rows.Add(row)
        End Sub

        Public Sub RemovePRESETSRow(ByVal row As PRESETSRow)
            Rows.Remove(row)
        End Sub
    End Class

    Public Class PRESETSRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property deviceid() As Short
            Get
                Return CShort(Me("deviceid"))
            End Get
            Set(ByVal value As Short)
                Me("deviceid") = value
            End Set
        End Property

        Public Property id() As Short
            Get
                Return CShort(Me("id"))
            End Get
            Set(ByVal value As Short)
                Me("id") = value
            End Set
        End Property

        ''' <summary>
        ''' The brackets let the keyword Type serve as the property name; the column itself is named
        ''' "type".
        ''' </summary>
        Public Property [type]() As Short
            Get
                Return CShort(Me("type"))
            End Get
            Set(ByVal value As Short)
                Me("type") = value
            End Set
        End Property

        Public Property name() As String
            Get
                Return CStr(Me("name"))
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property
    End Class

    Public Class RESTRICTIONSDataTable
        Inherits cTypedTable(Of RESTRICTIONSRow)

        Public Sub New()
            ' Unlike DEVICES.id, deviceid here is Int32, so comparing it with a DEVICES row needs
            ' a widening from Short. The user is carried twice, as userid and as userinternalid.
            MyBase.New("RESTRICTIONS", "userid", GetType(Integer), "userinternalid", GetType(Integer), "deviceid", GetType(Integer), "rights", GetType(String), "ptzpriority", GetType(Integer), "recordlimit", GetType(Integer))
        End Sub

        Public Function NewRESTRICTIONSRow() As RESTRICTIONSRow
            ' The cast is valid because the base table's NewRowFromBuilder creates RESTRICTIONSRow
            ' instances.
            Return CType(NewRow(), RESTRICTIONSRow)
        End Function

        Public Sub AddRESTRICTIONSRow(ByVal row As RESTRICTIONSRow)
            ' Adding a row that is already attached anywhere throws.
            Rows.Add(row)
        End Sub

        Public Sub RemoveRESTRICTIONSRow(ByVal row As RESTRICTIONSRow)
            Rows.Remove(row)
        End Sub
    End Class

    Public Class RESTRICTIONSRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property userid() As Integer
            Get
                Return CInt(Me("userid"))
            End Get
            Set(ByVal value As Integer)
                Me("userid") = value
            End Set
        End Property

        Public Property userinternalid() As Integer
            Get
                Return CInt(Me("userinternalid"))
            End Get
            Set(ByVal value As Integer)
                Me("userinternalid") = value
            End Set
        End Property

        Public Property deviceid() As Integer
            Get
                Return CInt(Me("deviceid"))
            End Get
            Set(ByVal value As Integer)
                Me("deviceid") = value
            End Set
        End Property

        Public Property rights() As String
            Get
                Return CStr(Me("rights"))
            End Get
            Set(ByVal value As String)
                Me("rights") = value
            End Set
        End Property

        ''' <summary>
        ''' The column here is named ptzpriority, while the user and group tables call the matching
        ''' column mptzpriority, so copying between them must map the names.
        ''' </summary>
        Public Property ptzpriority() As Integer
            Get
                Return CInt(Me("ptzpriority"))
            End Get
            Set(ByVal value As Integer)
                Me("ptzpriority") = value
            End Set
        End Property

        Public Property recordlimit() As Integer
            Get
                Return CInt(Me("recordlimit"))
            End Get
            Set(ByVal value As Integer)
                Me("recordlimit") = value
            End Set
        End Property

        ''' <summary>
        ''' recordlimit is the only RESTRICTIONS column with a null test, the same as in the user
        ''' and group tables.
        ''' </summary>
        Public Function IsrecordlimitNull() As Boolean
            Return IsNull("recordlimit")
        End Function
    End Class

    Public Class DYNAMICEVENTDataTable
        Inherits cTypedTable(Of DYNAMICEVENTRow)

        Public Sub New()
            ' deviceid is Int16, matching DEVICES.id, and sourceid is Int32; there are no typed
            ' New/Add/Remove helpers for this table.
            MyBase.New("DYNAMICEVENT", "deviceid", GetType(Short), "sourceid", GetType(Integer), "name", GetType(String))
        End Sub
    End Class

    Public Class DYNAMICEVENTRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property deviceid() As Short
            Get
                Return CShort(Me("deviceid"))
            End Get
            Set(ByVal value As Short)
                Me("deviceid") = value
            End Set
        End Property

        Public Property sourceid() As Integer
            Get
                Return CInt(Me("sourceid"))
            End Get
            Set(ByVal value As Integer)
                Me("sourceid") = value
            End Set
        End Property

        Public Property name() As String
            Get
                Return CStr(Me("name"))
            End Get
            Set(ByVal value As String)
                Me("name") = value
            End Set
        End Property
    End Class

End Class
