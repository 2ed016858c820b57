''' <summary>
''' Typed dataset of the administration server: users, groups, servers, user profiles and device event sources.
''' </summary>
Public Class cMAdministratorDataSet
    Inherits DataSet

    ''' <summary>
    ''' Each table is a ReadOnly field created together with the dataset, so every
    ''' cMAdministratorDataSet instance owns its own five table objects; the constructor then adds
    ''' them to Tables, which makes each table reachable both through its field and through Tables
    ''' by name or index.
    ''' </summary>
    Public ReadOnly USERS As New USERSDataTable
    Public ReadOnly USERGROUP As New USERGROUPDataTable
    Public ReadOnly SERVERS As New SERVERSDataTable
    Public ReadOnly USERPROFILES As New USERPROFILESDataTable
    Public ReadOnly DEVICEEVENTSOURCES As New DEVICEEVENTSOURCESDataTable

    Public Sub New()
        ' DataSet XML methods such as WriteXml use DataSetName as the root element name, so
        ' renaming it changes the XML the dataset writes.
        DataSetName = "cMAdministratorDataSet"
        ' The order of this array fixes the Tables indexes: USERS is 0, USERGROUP 1, SERVERS 2,
        ' USERPROFILES 3 and DEVICEEVENTSOURCES 4, so any code that reads Tables(i) depends on it.
        Tables.AddRange(New DataTable() {USERS, USERGROUP, SERVERS, USERPROFILES, DEVICEEVENTSOURCES})
    End Sub

    ''' <summary>
    ''' This table has no typed New/Add/Remove helpers, so rows are made with NewRow, cast to
    ''' USERSRow and added with Rows.Add.
    ''' </summary>
    Public Class USERSDataTable
        Inherits cTypedTable(Of USERSRow)

        Public Sub New()
            ' cTypedTable reads this list two items at a time as a name and a type, so "id",
            ' GetType(Integer) becomes column 0 of type Int32, and so on for eight columns. No
            ' primary key, unique constraint or AllowDBNull = False is set here, so duplicate ids
            ' and DBNull values are both accepted.
            MyBase.New("USERS", "id", GetType(Integer), "internalid", GetType(Integer), "groupid", GetType(Integer), "dynamicgroupids", GetType(String), "dynamicgroupschedule", GetType(String), "rights", GetType(String), "mptzpriority", GetType(Integer), "recordlimit", GetType(Integer))
        End Sub
    End Class

    ''' <summary>
    ''' Every property goes through the DataRow indexer by column name, so a misspelt name fails
    ''' only at run time with an ArgumentException. Getters convert with CInt or CStr, and those
    ''' conversions throw on DBNull, so a column that can be null should be checked with its IsXNull
    ''' function first.
    ''' </summary>
    Public Class USERSRow
        Inherits DataRow

        ''' <summary>
        ''' NewRowFromBuilder in cTypedTable creates rows through Activator.CreateInstance with a
        ''' DataRowBuilder, so this public constructor must keep exactly this signature.
        ''' </summary>
        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id() As Integer
            Get
                Return CInt(Me("id"))
            End Get
            Set(ByVal value As Integer)
                ' The stored value is converted to the column's Int32 type, so it reads back
                ' through CInt without loss.
                Me("id") = value
            End Set
        End Property

        Public Property internalid() As Integer
            Get
                Return CInt(Me("internalid"))
            End Get
            Set(ByVal value As Integer)
                Me("internalid") = value
            End Set
        End Property

        Public Property groupid() As Integer
            Get
                Return CInt(Me("groupid"))
            End Get
            Set(ByVal value As Integer)
                Me("groupid") = value
            End Set
        End Property

        ''' <summary>
        ''' This and the other String columns have no null check, so reading one that holds DBNull
        ''' throws in CStr.
        ''' </summary>
        Public Property dynamicgroupids() As String
            Get
                Return CStr(Me("dynamicgroupids"))
            End Get
            Set(ByVal value As String)
                Me("dynamicgroupids") = value
            End Set
        End Property

        Public Property dynamicgroupschedule() As String
            Get
                Return CStr(Me("dynamicgroupschedule"))
            End Get
            Set(ByVal value As String)
                Me("dynamicgroupschedule") = value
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

        Public Property mptzpriority() As Integer
            Get
                Return CInt(Me("mptzpriority"))
            End Get
            Set(ByVal value As Integer)
                Me("mptzpriority") = value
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
        ''' Only groupid and recordlimit get a null test, so these are the two columns that callers
        ''' are expected to find empty.
        ''' </summary>
        Public Function IsgroupidNull() As Boolean
            Return IsNull("groupid")
        End Function

        Public Function IsrecordlimitNull() As Boolean
            Return IsNull("recordlimit")
        End Function
    End Class

    Public Class USERGROUPDataTable
        Inherits cTypedTable(Of USERGROUPRow)

        Public Sub New()
            ' The column list matches USERSDataTable except that dynamicgroupids and
            ' dynamicgroupschedule are replaced by name and group. The column name "group" is a
            ' plain string here, so it needs no escaping.
            MyBase.New("USERGROUP", "id", GetType(Integer), "internalid", GetType(Integer), "name", GetType(String), "group", GetType(String), "rights", GetType(String), "mptzpriority", GetType(Integer), "recordlimit", GetType(Integer))
        End Sub

        ''' <summary>
        ''' NewRow returns a USERGROUPRow because of the NewRowFromBuilder override, so this cast
        ''' succeeds. The row stays detached until AddUSERGROUPRow is called.
        ''' </summary>
        Public Function NewUSERGROUPRow() As USERGROUPRow
            Return CType(NewRow(), USERGROUPRow)
        End Function

        Public Sub AddUSERGROUPRow(ByVal row As USERGROUPRow)
            ' Rows.Add throws if the row already belongs to this table or to another one.
            Rows.Add(row)
        End Sub

        Public Sub RemoveUSERGROUPRow(ByVal row As USERGROUPRow)
            ' Rows.Remove is Delete followed by AcceptChanges, so the row leaves the collection at
            ' once and no Deleted row is left for change tracking.
            Rows.Remove(row)
        End Sub
    End Class

    Public Class USERGROUPRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id() As Integer
            Get
                Return CInt(Me("id"))
            End Get
            Set(ByVal value As Integer)
                Me("id") = value
            End Set
        End Property

        Public Property internalid() As Integer
            Get
                Return CInt(Me("internalid"))
            End Get
            Set(ByVal value As Integer)
                Me("internalid") = value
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

        ''' <summary>
        ''' The brackets let the keyword Group serve as the property name, while the underlying
        ''' column is still named "group".
        ''' </summary>
        Public Property [group]() As String
            Get
                Return CStr(Me("group"))
            End Get
            Set(ByVal value As String)
                Me("group") = value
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

        Public Property mptzpriority() As Integer
            Get
                Return CInt(Me("mptzpriority"))
            End Get
            Set(ByVal value As Integer)
                Me("mptzpriority") = value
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
        ''' groupid has no null test in this row type, unlike USERSRow, so only recordlimit is
        ''' treated as optional here.
        ''' </summary>
        Public Function IsrecordlimitNull() As Boolean
            Return IsNull("recordlimit")
        End Function
    End Class

    Public Class SERVERSDataTable
        Inherits cTypedTable(Of SERVERSRow)

        Public Sub New()
            ' There are four columns, with only id numeric; the two address columns are free text
            ' and are not parsed here.
            MyBase.New("SERVERS", "id", GetType(Integer), "name", GetType(String), "lanaddress", GetType(String), "wanaddress", GetType(String))
        End Sub
    End Class

    Public Class SERVERSRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id() As Integer
            Get
                Return CInt(Me("id"))
            End Get
            Set(ByVal value As Integer)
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

        Public Property lanaddress() As String
            Get
                Return CStr(Me("lanaddress"))
            End Get
            Set(ByVal value As String)
                Me("lanaddress") = value
            End Set
        End Property

        Public Property wanaddress() As String
            Get
                Return CStr(Me("wanaddress"))
            End Get
            Set(ByVal value As String)
                Me("wanaddress") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' There is no key on serverid and userid, so the same pair can appear in several rows.
    ''' </summary>
    Public Class USERPROFILESDataTable
        Inherits cTypedTable(Of USERPROFILESRow)

        Public Sub New()
            ' The two Int32 columns serverid and userid come first, followed by the profile text.
            MyBase.New("USERPROFILES", "serverid", GetType(Integer), "userid", GetType(Integer), "profile", GetType(String))
        End Sub
    End Class

    Public Class USERPROFILESRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property serverid() As Integer
            Get
                Return CInt(Me("serverid"))
            End Get
            Set(ByVal value As Integer)
                Me("serverid") = value
            End Set
        End Property

        Public Property userid() As Integer
            Get
                Return CInt(Me("userid"))
            End Get
            Set(ByVal value As Integer)
                Me("userid") = value
            End Set
        End Property

        Public Property profile() As String
            Get
                Return CStr(Me("profile"))
            End Get
            Set(ByVal value As String)
                Me("profile") = value
            End Set
        End Property
    End Class

    Public Class DEVICEEVENTSOURCESDataTable
        Inherits cTypedTable(Of DEVICEEVENTSOURCESRow)

        Public Sub New()
            ' This table is the smallest one, with just an Int32 id and a description string.
            MyBase.New("DEVICEEVENTSOURCES", "id", GetType(Integer), "description", GetType(String))
        End Sub
    End Class

    Public Class DEVICEEVENTSOURCESRow
        Inherits DataRow

        Public Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property id() As Integer
            Get
                Return CInt(Me("id"))
            End Get
            Set(ByVal value As Integer)
                Me("id") = value
            End Set
        End Property

        Public Property description() As String
            Get
                Return CStr(Me("description"))
            End Get
            Set(ByVal value As String)
                Me("description") = value
            End Set
        End Property
    End Class

End Class
