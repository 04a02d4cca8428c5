' Maps a StrataFrame business object onto the six columns of a database table and gives typed read
' and write access to the current row. Base-class overrides supply the table identity, column
' list, schema columns, database types and lengths, and all of them name the same six fields in
' the same order. Each typed property reads and writes CurrentRow and switches to the original row
' version when the row is deleted. Nested property descriptors are built once in the shared
' constructor and shared by all instances; they route binding get and set calls through those
' typed properties. Field security checks are re-raised with an args type tied to the field enum.
Partial Public Class StateBO
    Inherits MicroFour.StrataFrame.Business.BusinessLayer

    ''' <summary>
    ''' Numbered from zero in declaration order, so StateMasterID is 0 and TrailerLength is 5,
    ''' matching the column order used by AllFieldNames and CreateTableSchema.
    ''' </summary>
    Public Enum StateBOFieldNames
        StateMasterID
        State
        StateName
        ZipCodeLowest
        ZipCodeHighest
        TrailerLength

        ''' <summary>
        ''' Takes value 6, one past the last column, and has no matching entry in AllFieldNames, the
        ''' schema or the descriptor dictionary.
        ''' </summary>
        CUSTOM_FIELD
    End Enum

    ''' <summary>
    ''' Narrows the base field-security args so handlers of this class's CheckFieldSecurity event
    ''' see the field as a StateBOFieldNames value instead of a plain value.
    ''' </summary>
    Public Class CheckStateBOFieldSecurityEventArgs
        Inherits MicroFour.StrataFrame.Business.CheckFieldSecurityEventArgs

        Public ReadOnly Property FieldToCheck() As StateBOFieldNames
            Get
                ' Converts the base field value to the enum; a base value of 2, for instance,
                ' reads back as StateName.
                Return CType(MyBase.Field, StateBOFieldNames)
            End Get
        End Property
    End Class

#Region " Component Designer generated code "

    'Required by the Component Designer 

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The base constructor runs before InitializeComponent, so base state exists before any
        ' designer setup.
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Adds this instance to the supplied container so that it is disposed along with it; a
        ' Nothing container makes that call throw.
        MyBase.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on an explicit Dispose, when disposing is True, and
        ' not from finalization; the base is told in both cases.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.  
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Hidden serialization and Browsable(False) keep this property out of the designer's property
    ''' grid and out of serialized designer code; reads and writes go straight to the base.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
    Public Overrides Property RequiredFields() As MicroFour.StrataFrame.Business.RequiredFieldsCollection
        Get
            Return MyBase.RequiredFields
        End Get
        Set(ByVal Value As MicroFour.StrataFrame.Business.RequiredFieldsCollection)
            MyBase.RequiredFields = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pass-through as RequiredFields: the base value is used unchanged and only designer
    ''' visibility differs.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
    Public Overrides Property ParentRelationship() As MicroFour.StrataFrame.Business.IBusinessParentRelationship
        Get
            Return MyBase.ParentRelationship
        End Get
        Set(ByVal Value As MicroFour.StrataFrame.Business.IBusinessParentRelationship)
            MyBase.ParentRelationship = Value
        End Set
    End Property

#Region " Table-specific Methods and Properties "

    ''' <summary>
    ''' Bracketed, comma-separated column list in the same order as the enum and the schema, so a
    ''' column added here must also be added in CreateTableSchema, InitFieldTypesAndLengths, the
    ''' enum and the descriptors.
    ''' </summary>
    Protected Overrides ReadOnly Property AllFieldNames() As String
        Get
            Return "[StateMasterID],[State],[StateName],[ZipCodeLowest],[ZipCodeHighest],[TrailerLength]"
        End Get
    End Property

    Public Overrides ReadOnly Property Database() As String
        Get
            Return "Sample"
        End Get
    End Property

    ''' <summary>
    ''' Must name the column held by StateMasterID, the Int32 column in the schema.
    ''' </summary>
    Public Overrides ReadOnly Property PrimaryKeyField() As String
        Get
            Return "StateMasterID"
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return "State"
        End Get
    End Property

    Public Overrides ReadOnly Property TableSchema() As String
        Get
            Return "dbo"
        End Get
    End Property

    ''' <summary>
    ''' Builds the in-memory column set the base uses for its table, one DataColumn per field, in
    ''' the same order as AllFieldNames.
    ''' </summary>
    Protected Overrides Function CreateTableSchema() As System.Data.DataColumn()
        ' The bound 5 is the upper index, so the array holds six columns, indices 0 through 5.
        Dim newColumns(5) As System.Data.DataColumn

        newColumns(0) = New System.Data.DataColumn("StateMasterID", GetType(Integer))
        newColumns(1) = New System.Data.DataColumn("State", GetType(String))
        newColumns(2) = New System.Data.DataColumn("StateName", GetType(String))
        newColumns(3) = New System.Data.DataColumn("ZipCodeLowest", GetType(String))
        newColumns(4) = New System.Data.DataColumn("ZipCodeHighest", GetType(String))
        newColumns(5) = New System.Data.DataColumn("TrailerLength", GetType(String))

        Return newColumns
    End Function

    ''' <summary>
    ''' Fills the type and length maps keyed by column name; a key repeated in either map would make
    ''' Add throw.
    ''' </summary>
    Protected Overrides Sub InitFieldTypesAndLengths()
        ' Initial capacity 6 matches the six fields added below.
        FieldDbTypes = New Dictionary(Of String, System.Data.DbType)(6)
        FieldDbTypes.Add("StateMasterID", System.Data.DbType.Int32)
        FieldDbTypes.Add("State", System.Data.DbType.String)
        FieldDbTypes.Add("StateName", System.Data.DbType.String)
        FieldDbTypes.Add("ZipCodeLowest", System.Data.DbType.String)
        FieldDbTypes.Add("ZipCodeHighest", System.Data.DbType.String)
        FieldDbTypes.Add("TrailerLength", System.Data.DbType.String)

        FieldLengths = New Dictionary(Of String, Integer)(6)
        ' 4 is the byte size of the Int32 key, while each string column is given a length of 50.
        FieldLengths.Add("StateMasterID", 4)
        FieldLengths.Add("State", 50)
        FieldLengths.Add("StateName", 50)
        FieldLengths.Add("ZipCodeLowest", 50)
        FieldLengths.Add("ZipCodeHighest", 50)
        FieldLengths.Add("TrailerLength", 50)
    End Sub

    'Provide strongly typed method for AddBrokenRule
    Protected Overloads Sub AddBrokenRule(ByVal Field As StateBO.StateBOFieldNames, ByVal ErrorMessage As String)
        ' Passes the enum value to the base so rule handlers can flag a field without typing its
        ' name as a string.
        MyBase.AddBrokenRule(Field, ErrorMessage)
    End Sub

    Protected Overloads Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
        ' Forwards the string form unchanged to the base.
        MyBase.AddBrokenRule(FieldName, ErrorMessage)
    End Sub

    'Provide strongly typed method for AddBrokenRuleByKey
    Protected Overloads Sub AddBrokenRuleByKey(ByVal Field As StateBO.StateBOFieldNames, ByVal ErrorMessageKey As String)
        ' Same as the enum form of AddBrokenRule, but the message is given as a key the base
        ' resolves.
        MyBase.AddBrokenRuleByKey(Field, ErrorMessageKey)
    End Sub

    Protected Overloads Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
        ' Forwards the string form unchanged to the base.
        MyBase.AddBrokenRuleByKey(FieldName, ErrorMessageKey)
    End Sub

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.Description(""), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute()> _
    Public Property StateMasterID() As Integer
        Get
            ' A deleted DataRow throws when its current version is read, so the original version
            ' is read instead; this lets code still read the key of a row marked for deletion.
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("StateMasterID", DataRowVersion.Original), Integer)
            Else
                ' A DBNull column value makes this conversion to Integer throw.
                Return CType(CurrentRow("StateMasterID"), Integer)
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Writes the current version; on a deleted row the DataRow rejects the write and
            ' throws.
            CurrentRow("StateMasterID") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.Description(""), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute()> _
    Public Property State() As String
        Get
            ' Deleted rows are read through the original version, as in StateMasterID; the same
            ' rule holds for each string property below.
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("State", DataRowVersion.Original), String)
            Else
                ' CType of DBNull to String throws, so a null State column surfaces here as an
                ' exception and not as Nothing.
                Return CType(CurrentRow("State"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("State") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.Description(""), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute()> _
    Public Property StateName() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("StateName", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("StateName"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("StateName") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.Description(""), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute()> _
    Public Property ZipCodeLowest() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("ZipCodeLowest", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("ZipCodeLowest"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("ZipCodeLowest") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.Description(""), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute()> _
    Public Property ZipCodeHighest() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("ZipCodeHighest", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("ZipCodeHighest"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("ZipCodeHighest") = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.Description(""), _
     MicroFour.StrataFrame.UI.Windows.Forms.BusinessFieldDisplayInEditorAttribute()> _
    Public Property TrailerLength() As String
        Get
            If CurrentRow.RowState = DataRowState.Deleted Then
                Return CType(CurrentRow("TrailerLength", DataRowVersion.Original), String)
            Else
                Return CType(CurrentRow("TrailerLength"), String)
            End If
        End Get
        Set(ByVal Value As String)
            CurrentRow("TrailerLength") = Value
        End Set
    End Property


    ''' <summary>
    ''' Tells the base which enum lists this class's fields, so the integer field values it handles
    ''' line up with StateBOFieldNames.
    ''' </summary>
    Public Overrides Function GetFieldEnumType() As System.Type
        Return GetType(StateBO.StateBOFieldNames)
    End Function

    ''' <summary>
    ''' Tells the base which args type belongs to this class; RaiseCheckFieldSecurityEvent relies on
    ''' the args being of that type.
    ''' </summary>
    Public Overrides Function GetFieldSecurityEventArgsType() As System.Type
        Return GetType(StateBO.CheckStateBOFieldSecurityEventArgs)
    End Function

    ''' <summary>
    ''' Shadows hides the base event, so handlers attached through a StateBO reference receive the
    ''' typed args.
    ''' </summary>
    Public Shadows Event CheckFieldSecurity(ByVal e As StateBO.CheckStateBOFieldSecurityEventArgs)

    Protected Overrides Sub RaiseCheckFieldSecurityEvent(ByVal e As MicroFour.StrataFrame.Business.CheckFieldSecurityEventArgs)
        ' The cast succeeds only when e is a CheckStateBOFieldSecurityEventArgs, the type reported
        ' by GetFieldSecurityEventArgsType; any other args type throws here.
        RaiseEvent CheckFieldSecurity(CType(e, CheckStateBOFieldSecurityEventArgs))
    End Sub

    ''' <summary>
    ''' Shared by every descriptor class below as its ComponentType, so all descriptors report
    ''' StateBO as the type they read from.
    ''' </summary>
    Private Shared _ComponentType As Type = GetType(StateBO)

#Region "Custom property descriptors"
    ''' <summary>
    ''' Descriptor for StateMasterID used by data binding; it reads and writes through the typed
    ''' property, so deleted-row and DBNull behaviour carry over unchanged.
    ''' </summary>
    Private Class Field_StateMasterID_Descriptor
        Inherits MicroFour.StrataFrame.Business.FieldPropertyDescriptor

        Private _PropertyType As Type = GetType(Integer)

        Public Sub New()
            MyBase.New("StateMasterID")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' The component must be a StateBO, or the cast throws.
            Return CType(component, StateBO).StateMasterID
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            ' CType turns Nothing into 0, so clearing a bound value stores zero as the key.
            CType(component, StateBO).StateMasterID = CType(Value, Integer)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
            Get
                ' Reported as Integer to match the Int32 column in the schema.
                Return _PropertyType
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return _ComponentType
            End Get
        End Property
    End Class

    Private Class Field_State_Descriptor
        Inherits MicroFour.StrataFrame.Business.FieldPropertyDescriptor

        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("State")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' Goes through State, so a deleted row yields the original value.
            Return CType(component, StateBO).State
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            ' A Nothing value passes through the cast unchanged and is handed to the State setter.
            CType(component, StateBO).State = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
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

    Private Class Field_StateName_Descriptor
        Inherits MicroFour.StrataFrame.Business.FieldPropertyDescriptor

        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("StateName")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' Goes through StateName, so its deleted-row and DBNull rules apply.
            Return CType(component, StateBO).StateName
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, StateBO).StateName = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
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

    Private Class Field_ZipCodeLowest_Descriptor
        Inherits MicroFour.StrataFrame.Business.FieldPropertyDescriptor

        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("ZipCodeLowest")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' Goes through ZipCodeLowest, which returns the original value when the row is
            ' deleted.
            Return CType(component, StateBO).ZipCodeLowest
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, StateBO).ZipCodeLowest = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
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
    Private Class Field_ZipCodeHighest_Descriptor
        Inherits MicroFour.StrataFrame.Business.FieldPropertyDescriptor

        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("ZipCodeHighest")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' Goes through ZipCodeHighest, which returns the original value when the row is
            ' deleted.
            Return CType(component, StateBO).ZipCodeHighest
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, StateBO).ZipCodeHighest = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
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

    Private Class Field_TrailerLength_Descriptor
        Inherits MicroFour.StrataFrame.Business.FieldPropertyDescriptor

        Private _PropertyType As Type = GetType(String)

        Public Sub New()
            MyBase.New("TrailerLength")
        End Sub

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' Goes through TrailerLength, so the column stays a string at the binding layer.
            Return CType(component, StateBO).TrailerLength
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal Value As Object)
            CType(component, StateBO).TrailerLength = CType(Value, String)
        End Sub

        Public Overrides ReadOnly Property PropertyType() As System.Type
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
    ''' Runs once, before the first use of StateBO, so every instance shares one descriptor set;
    ''' each key must equal the name passed to that descriptor's constructor.
    ''' </summary>
    Shared Sub New()
        ' The argument is the dictionary's starting size; six descriptors are added after it.
        _PropertyDescriptors = New MicroFour.StrataFrame.Business.PropertyDescriptorDictionary(11)
        _PropertyDescriptors.Add("StateMasterID", New Field_StateMasterID_Descriptor)
        _PropertyDescriptors.Add("State", New Field_State_Descriptor)
        _PropertyDescriptors.Add("StateName", New Field_StateName_Descriptor)
        _PropertyDescriptors.Add("ZipCodeLowest", New Field_ZipCodeLowest_Descriptor)
        _PropertyDescriptors.Add("ZipCodeHighest", New Field_ZipCodeHighest_Descriptor)
        _PropertyDescriptors.Add("TrailerLength", New Field_TrailerLength_Descriptor)

    End Sub

    ''' <summary>
    ''' Shared across all instances and never reset, so the False state is seen only once per
    ''' process.
    ''' </summary>
    Private Shared _AreCustomDescriptorsEvaluated As Boolean = False

    ''' <summary>
    ''' Returns the previous flag and then sets it, so the first read from any instance gives False
    ''' and every later read gives True.
    ''' </summary>
    Protected Overrides ReadOnly Property AreCustomDescriptorsEvaluated() As Boolean
        Get
            Dim HoldValue As Boolean = _AreCustomDescriptorsEvaluated
            _AreCustomDescriptorsEvaluated = True
            Return HoldValue
        End Get
    End Property

    Private Shared _PropertyDescriptors As MicroFour.StrataFrame.Business.PropertyDescriptorDictionary

    ''' <summary>
    ''' Every instance returns the same shared dictionary built in the shared constructor.
    ''' </summary>
    Protected Overrides ReadOnly Property PropertyDescriptors() As MicroFour.StrataFrame.Business.PropertyDescriptorDictionary
        Get
            Return _PropertyDescriptors
        End Get
    End Property

#End Region

End Class

''' <summary>
''' The rules and defaults handlers of ComplexBOSample.StateBO, the other part of the class above.
''' </summary>
Partial Public Class StateBO
    Inherits MicroFour.StrataFrame.Business.BusinessLayer

    ''' <summary>
    ''' Attached through Handles to the base rule-check event; the body calls no AddBrokenRule
    ''' overload, so this handler flags no field.
    ''' </summary>
    Private Sub StateBO_CheckRulesOnCurrentRow(ByVal e As MicroFour.StrataFrame.Business.CheckRulesEventArgs) Handles Me.CheckRulesOnCurrentRow

    End Sub

    ''' <summary>
    ''' Attached through Handles to the base default-values event; the body assigns no field, so new
    ''' rows keep the values the base gives them.
    ''' </summary>
    Private Sub StateBO_SetDefaultValues() Handles Me.SetDefaultValues

    End Sub

End Class
