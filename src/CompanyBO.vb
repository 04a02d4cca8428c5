' Maps the dbo.Company table of the Sample database onto a business object whose typed properties
' read and write the current DataRow. The schema string, the DataColumn array, the DbType and
' length dictionaries and the field enum list the same columns in the same order, so a column
' added to one must be added to all of them. A shared dictionary of per-field property descriptors
' is built once by the shared constructor and sends data binding through the typed properties for
' every column except State. Each instance owns a StateBO that is reloaded for the current
' company's State whenever the company table is refilled, and is then filtered again on each
' navigation.
Imports MicroFour.StrataFrame.Business
Imports MicroFour.StrataFrame.DataFactory
Imports System.ComponentModel
Imports System.Data.SqlClient


''' <summary>
''' Rows are reached through CurrentRow from the base class, so every field property below acts on
''' whichever row is current when it is read or set.
''' </summary>
Public Class CompanyBO
    Inherits BusinessLayer

#Region " Class Implementation "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed parts are released only when disposing is True. On the finalizer path (False),
        ' only the base class cleans up.
        If disposing Then
            ' InitializeComponent creates no components, so the container can still be Nothing
            ' here and must be checked first.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base class must run its cleanup whatever the value of disposing, so this call sits
        ' outside both If blocks.
        MyBase.Dispose(disposing)
    End Sub

    'Component declaration
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' This overload adds the object to the given container so that the container disposes it. A
    ''' Nothing container makes the Add call throw before InitializeComponent runs.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyBase.New()
        Container.Add(Me)
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub InitializeComponent()
    End Sub

#End Region

#Region " Custom Overloads "

    ''' <summary>
    ''' The getter and setter pass straight to the base class. The override exists only to hide the
    ''' property from the property grid and from designer code serialization.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property RequiredFields() As RequiredFieldsCollection
        Get
            Return MyBase.RequiredFields
        End Get
        Set(ByVal Value As RequiredFieldsCollection)
            MyBase.RequiredFields = Value
        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property ParentRelationship() As IBusinessParentRelationship
        Get
            Return MyBase.ParentRelationship
        End Get
        Set(ByVal Value As IBusinessParentRelationship)
            MyBase.ParentRelationship = Value
        End Set
    End Property

#End Region

#Region " Table Schema "

    ''' <summary>
    ''' The column list is bracketed and comma separated. Its order matches the indices in
    ''' CreateTableSchema and the values in CompanyBOFieldNames.
    ''' </summary>
    Protected Overrides ReadOnly Property AllFieldNames() As String
        Get
            Return "[CompanyMasterID],[CompanyID],[CompanyName],[AddressLine1],[AddressLine2],[City],[State],[ZipCode]"
        End Get
    End Property

    ''' <summary>
    ''' Together with TableSchema and TableName, this places the object on [dbo].[Company] in the
    ''' database keyed "Sample".
    ''' </summary>
    Public Overrides ReadOnly Property Database() As String
        Get
            Return "Sample"
        End Get
    End Property

    ''' <summary>
    ''' CompanyMasterID is the Integer key in column 0 of CreateTableSchema.
    ''' </summary>
    Public Overrides ReadOnly Property PrimaryKeyField() As String
        Get
            Return "CompanyMasterID"
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return "Company"
        End Get
    End Property

    Public Overrides ReadOnly Property TableSchema() As String
        Get
            Return "dbo"
        End Get
    End Property

    ''' <summary>
    ''' The base class uses this array to build the columns of an empty table.
    ''' </summary>
    Protected Overrides Function CreateTableSchema() As System.Data.DataColumn()
        ' A VB array bound of 7 gives 8 elements, indices 0 to 7, one for each of the 8 names in
        ' AllFieldNames.
        Dim Columns(7) As System.Data.DataColumn

        Columns(0) = New DataColumn("CompanyMasterID", GetType(Integer))
        Columns(1) = New DataColumn("CompanyID", GetType(String))
        Columns(2) = New DataColumn("CompanyName", GetType(String))
        Columns(3) = New DataColumn("AddressLine1", GetType(String))
        Columns(4) = New DataColumn("AddressLine2", GetType(String))
        Columns(5) = New DataColumn("City", GetType(String))
        Columns(6) = New DataColumn("State", GetType(String))
        Columns(7) = New DataColumn("ZipCode", GetType(String))

        Return Columns
    End Function

    Protected Overrides Sub InitFieldTypesAndLengths()
        ' The capacity of 8 presizes the dictionary for the 8 columns. Add throws if a name is
        ' added twice.
        FieldDbTypes = New Dictionary(Of String, System.Data.DbType)(8)
        FieldDbTypes.Add("CompanyMasterID", System.Data.DbType.Int32)
        FieldDbTypes.Add("CompanyID", System.Data.DbType.String)
        FieldDbTypes.Add("CompanyName", System.Data.DbType.String)
        FieldDbTypes.Add("AddressLine1", System.Data.DbType.AnsiString)
        FieldDbTypes.Add("AddressLine2", System.Data.DbType.String)
        FieldDbTypes.Add("City", System.Data.DbType.String)
        FieldDbTypes.Add("State", System.Data.DbType.String)
        FieldDbTypes.Add("ZipCode", System.Data.DbType.String)

        ' Each length is keyed by the same column name as its DbType. CompanyMasterID's 4 is the
        ' byte size of an Int32.
        FieldLengths = New Dictionary(Of String, Integer)(8)
        FieldLengths.Add("CompanyMasterID", 4)
        FieldLengths.Add("CompanyID", 50)
        FieldLengths.Add("CompanyName", 50)
        FieldLengths.Add("AddressLine1", 10)
        FieldLengths.Add("AddressLine2", 50)
        FieldLengths.Add("City", 16)
        FieldLengths.Add("State", 50)
        FieldLengths.Add("ZipCode", 50)
    End Sub

#End Region

#Region " AddBrokenRule "

    ''' <summary>
    ''' The enum overloads reach the base class's System.Enum overload, which resolves the field by name.
    ''' The string overloads take the column name as written in AllFieldNames.
    ''' </summary>
    Protected Overloads Sub AddBrokenRule(ByVal Field As CompanyBOFieldNames, ByVal ErrorMessage As String)
        ' The enum value is passed on as a System.Enum, and the base class resolves it to the
        ' field of that name.
        MyBase.AddBrokenRule(Field, ErrorMessage)
    End Sub

    Protected Overloads Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
        MyBase.AddBrokenRule(FieldName, ErrorMessage)
    End Sub

    Protected Overloads Sub AddBrokenRuleByKey(ByVal Field As CompanyBOFieldNames, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
    End Sub

    Protected Overloads Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
        MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
    End Sub

#End Region

#Region " Table Fields "

    <Browsable(False), _
     Description(""), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property CompanyMasterID() As Integer
        Get
            ' ADO.NET throws when the Current version of a Deleted row is read, so a deleted row
            ' returns the value it had when it was last loaded or accepted. A DBNull value makes
            ' the Integer CType throw.
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("CompanyMasterID", DataRowVersion.Original), Integer)
            Else
                Return CType(CurrentRow("CompanyMasterID"), Integer)
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Writing the Current version marks an Unchanged row as Modified, so the change is
            ' picked up on save.
            CurrentRow("CompanyMasterID") = Value
        End Set
    End Property

    <Browsable(False), _
     Description(""), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property CompanyID() As String
        Get
            ' A deleted row is read from its Original version for the same reason as
            ' CompanyMasterID. A DBNull value makes the String CType throw instead of returning
            ' Nothing.
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("CompanyID", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("CompanyID"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("CompanyID") = Value
        End Set
    End Property

    <Browsable(False), _
     Description(""), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property CompanyName() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("CompanyName", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("CompanyName"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("CompanyName") = Value
        End Set
    End Property

    <Browsable(False), _
     Description(""), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property AddressLine1() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("AddressLine1", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("AddressLine1"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("AddressLine1") = Value
        End Set
    End Property

    <Browsable(False), _
     Description(""), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property AddressLine2() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("AddressLine2", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("AddressLine2"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("AddressLine2") = Value
        End Set
    End Property

    <Browsable(False), _
     Description(""), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property City() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("City", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("City"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("City") = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the child StateBO, not the State column. That column is read only by the refill and
    ''' navigation handlers at the end of the class.
    ''' </summary>
    Public ReadOnly Property State() As StateBO
        Get
            Return _State
        End Get
    End Property

    <Browsable(False), _
     Description(""), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditor()> _
    Public Property ZipCode() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("ZipCode", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("ZipCode"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("ZipCode") = Value
        End Set
    End Property

#End Region

#Region " Field Enumeration "

    ''' <summary>
    ''' Each value equals the column's index in CreateTableSchema. For example, City = 5 matches
    ''' Columns(5).
    ''' </summary>
    Public Enum CompanyBOFieldNames
        CompanyMasterID = 0
        CompanyID = 1
        CompanyName = 2
        AddressLine1 = 3
        AddressLine2 = 4
        City = 5
        State = 6
        ZipCode = 7
        ''' <summary>
        ''' CUSTOM_FIELD is one past the last real column, 7, so it names no column.
        ''' </summary>
        CUSTOM_FIELD = 8
    End Enum

    ''' <summary>
    ''' The base class uses this type to map the enum overloads of AddBrokenRule and the field
    ''' security checks to column names.
    ''' </summary>
    Public Overrides Function GetFieldEnumType() As System.Type
        Return GetType(CompanyBOFieldNames)
    End Function

#End Region

#Region " Field Security "

    ''' <summary>
    ''' The base class must create its security arguments as this type, because
    ''' RaiseCheckFieldSecurityEvent casts to it.
    ''' </summary>
    Public Overrides Function GetFieldSecurityEventArgsType() As System.Type
        Return GetType(CheckCompanyBOFieldSecurityEventArgs)
    End Function

    Public Class CheckCompanyBOFieldSecurityEventArgs
        Inherits CheckFieldSecurityEventArgs

        Public ReadOnly Property FieldToCheck() As CompanyBOFieldNames
            Get
                ' The untyped Field from the base arguments is cast to the enum. A value outside 0
                ' to 8 still casts, but it names no field.
                Return CType(Field, CompanyBOFieldNames)
            End Get
        End Property

    End Class

    Public Delegate Sub CheckFieldSecurityEventHandler(ByVal e As CheckCompanyBOFieldSecurityEventArgs)

    Public Event CheckFieldSecurity As CheckFieldSecurityEventHandler

    Protected Overrides Sub RaiseCheckFieldSecurityEvent(ByVal e As CheckFieldSecurityEventArgs)
        ' If the arguments are not a CheckCompanyBOFieldSecurityEventArgs, CType throws
        ' InvalidCastException before any handler runs. With no subscribers, the event does
        ' nothing.
        RaiseEvent CheckFieldSecurity(CType(e, CheckCompanyBOFieldSecurityEventArgs))
    End Sub

#End Region

#Region " Property Descriptors "

#Region " Per Field Descriptor Classes "

    ''' <summary>
    ''' Each descriptor reads and writes through the typed property, so bound controls get the same
    ''' deleted-row handling as code that calls the property directly.
    ''' </summary>
    Private Class Field_CompanyMasterID_Descriptor
        Inherits FieldPropertyDescriptor

        ''' <summary>
        ''' This type is reported through PropertyType and must match the property's declared type,
        ''' Integer.
        ''' </summary>
        Private _PropertyType As System.Type = GetType(Integer)

        Public Sub New()
            ' The name given to the base must equal the key used in _PropertyDescriptors and the
            ' column name.
            MyBase.New("CompanyMasterID")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, CompanyBO).CompanyMasterID
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            ' CType turns Nothing into 0 and a numeric string into its value. A non-numeric string
            ' throws InvalidCastException.
            CType(component, CompanyBO).CompanyMasterID = CType(Value, Integer)
        End Sub

        Public Overrides Overloads ReadOnly Property PropertyType() As System.Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                ' The shared outer _ComponentType, so every descriptor reports CompanyBO as its
                ' owner.
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_CompanyID_Descriptor
        Inherits FieldPropertyDescriptor

        Private _PropertyType As System.Type = GetType(String)

        Public Sub New()
            MyBase.New("CompanyID")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, CompanyBO).CompanyID
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, CompanyBO).CompanyID = CType(Value, String)
        End Sub

        Public Overrides Overloads ReadOnly Property PropertyType() As System.Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_CompanyName_Descriptor
        Inherits FieldPropertyDescriptor

        Private _PropertyType As System.Type = GetType(String)

        Public Sub New()
            MyBase.New("CompanyName")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, CompanyBO).CompanyName
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, CompanyBO).CompanyName = CType(Value, String)
        End Sub

        Public Overrides Overloads ReadOnly Property PropertyType() As System.Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_AddressLine1_Descriptor
        Inherits FieldPropertyDescriptor

        Private _PropertyType As System.Type = GetType(String)

        Public Sub New()
            MyBase.New("AddressLine1")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, CompanyBO).AddressLine1
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, CompanyBO).AddressLine1 = CType(Value, String)
        End Sub

        Public Overrides Overloads ReadOnly Property PropertyType() As System.Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_AddressLine2_Descriptor
        Inherits FieldPropertyDescriptor

        Private _PropertyType As System.Type = GetType(String)

        Public Sub New()
            MyBase.New("AddressLine2")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, CompanyBO).AddressLine2
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, CompanyBO).AddressLine2 = CType(Value, String)
        End Sub

        Public Overrides Overloads ReadOnly Property PropertyType() As System.Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_City_Descriptor
        Inherits FieldPropertyDescriptor

        Private _PropertyType As System.Type = GetType(String)

        Public Sub New()
            MyBase.New("City")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, CompanyBO).City
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, CompanyBO).City = CType(Value, String)
        End Sub

        Public Overrides Overloads ReadOnly Property PropertyType() As System.Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_ZipCode_Descriptor
        Inherits FieldPropertyDescriptor

        Private _PropertyType As System.Type = GetType(String)

        Public Sub New()
            MyBase.New("ZipCode")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, CompanyBO).ZipCode
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, CompanyBO).ZipCode = CType(Value, String)
        End Sub

        Public Overrides Overloads ReadOnly Property PropertyType() As System.Type
            Get
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class


#End Region

    ''' <summary>
    ''' This flag is shared, so it is set once for the whole process, not once per instance.
    ''' </summary>
    Private Shared _AreCustomDescriptorsEvaluated As Boolean = False

    Private Shared ReadOnly _ComponentType As System.Type = GetType(CompanyBO)
    ''' <summary>
    ''' The capacity of 13 is only an initial size. The shared constructor adds seven entries.
    ''' </summary>
    Private Shared ReadOnly _PropertyDescriptors As New PropertyDescriptorDictionary(13)

    ''' <summary>
    ''' A shared constructor runs once, before the type is first used, so every instance reads the
    ''' same descriptor objects.
    ''' </summary>
    Shared Sub New()
        _PropertyDescriptors.Add("CompanyMasterID", New Field_CompanyMasterID_Descriptor)
        _PropertyDescriptors.Add("CompanyID", New Field_CompanyID_Descriptor)
        _PropertyDescriptors.Add("CompanyName", New Field_CompanyName_Descriptor)
        _PropertyDescriptors.Add("AddressLine1", New Field_AddressLine1_Descriptor)
        _PropertyDescriptors.Add("AddressLine2", New Field_AddressLine2_Descriptor)
        _PropertyDescriptors.Add("City", New Field_City_Descriptor)
        _PropertyDescriptors.Add("ZipCode", New Field_ZipCode_Descriptor)
    End Sub

    ''' <summary>
    ''' Returns the flag's previous value and then sets it. The first read in the process returns
    ''' False, and every later read on any instance returns True.
    ''' </summary>
    Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
        Get
            Dim ret As Boolean = _AreCustomDescriptorsEvaluated
            _AreCustomDescriptorsEvaluated = True
            Return ret
        End Get
    End Property


    ''' <summary>
    ''' Returns the shared dictionary itself, so any change made through it is seen by every
    ''' instance.
    ''' </summary>
    Protected Overrides ReadOnly Property PropertyDescriptors() As PropertyDescriptorDictionary
        Get
            Return _PropertyDescriptors
        End Get
    End Property

#End Region

    Private Sub CompanyBO_CheckRulesOnCurrentRow(ByVal e As MicroFour.StrataFrame.Business.CheckRulesEventArgs) Handles MyBase.CheckRulesOnCurrentRow

    End Sub

    Private Sub CompanyBO_SetDefaultValues() Handles MyBase.SetDefaultValues

    End Sub

    ''' <summary>
    ''' Each CompanyBO owns its own StateBO, created along with it. WithEvents allows its events to
    ''' be handled in this class.
    ''' </summary>
    Private WithEvents _State As New StateBO

    Private Sub CompanyBO_CurrentDataTableRefilled() Handles MyBase.CurrentDataTableRefilled
        ' The State value goes in as a parameter rather than being joined into the SQL text.
        Dim cmd As New SqlCommand("SELECT * FROM State WHERE State.State = @State")
        ' Only the row current at refill time is used, so navigating to another row does not
        ' reload the state. With no current row, or a DBNull State, no state row matches.
        cmd.Parameters.AddWithValue("@State", If(CurrentRow Is Nothing, DBNull.Value, CurrentRow("State")))
        ' Loads the State rows that match into the child object, so State reflects this refill.
        _State.FillDataTable(cmd)
    End Sub

    ''' <summary>
    ''' Runs on every move between rows. It assumes a current row exists, because CurrentRow is
    ''' indexed without a Nothing check.
    ''' </summary>
    Private Sub CompanyBO_Navigated(ByVal e As MicroFour.StrataFrame.Business.NavigatedEventArgs) Handles MyBase.Navigated
        ' Filters the rows already loaded in _State and does not query the database. A single
        ' quote is doubled so that it stays inside the literal, so a value of AB'C gives State =
        ' 'AB''C'. A DBNull State becomes an empty string, which gives State = ''.
        _State.Filter = "State = '" & CurrentRow("State").ToString().Replace("'", "''") & "'"
    End Sub


End Class
