' Stand-in for the business-object framework's BusinessLayer, which is not to be had. Written from what
' CompanyBO and StateBO call and override: a table built from CreateTableSchema, filled on PostgreSQL
' through DataFactory, a view over it with a current row, and the events the business objects handle.
Imports System.ComponentModel
Imports System.Data.Common
Imports MicroFour.StrataFrame.DataFactory

Namespace MicroFour.StrataFrame.Business

    Public Class BusinessLayer
        Inherits Component

        Public Event CheckRulesOnCurrentRow(ByVal e As CheckRulesEventArgs)
        Public Event SetDefaultValues()
        Public Event CurrentDataTableRefilled()
        Public Event Navigated(ByVal e As NavigatedEventArgs)
        Public Event CheckFieldSecurity(ByVal e As CheckFieldSecurityEventArgs)

        Protected FieldDbTypes As Dictionary(Of String, DbType)
        Protected FieldLengths As Dictionary(Of String, Integer)

        Private ReadOnly _Table As New DataTable()
        Private ReadOnly _View As New DataView(_Table)
        ' Held until the next move, so a current row that is deleted still reads its loaded values.
        Private _CurrentRow As DataRow

        Public Sub New()
            _Table.Columns.AddRange(CreateTableSchema())
            ' New rows take negative keys, so they never clash with the loaded ones.
            Dim key As DataColumn = _Table.Columns(PrimaryKeyField)
            key.AutoIncrement = True
            key.AutoIncrementSeed = -1
            key.AutoIncrementStep = -1
            _Table.PrimaryKey = {key}
            InitFieldTypesAndLengths()
            ' Only the first object of a type reads False: it hands the field descriptors to
            ' TypeDescriptor for the type that they belong to and its subclasses, so bound controls
            ' read and write through them.
            If Not AreCustomDescriptorsEvaluated Then
                Dim businessType As Type = PropertyDescriptors.Values.First().ComponentType
                TypeDescriptor.AddProvider(New FieldDescriptionProvider(businessType, PropertyDescriptors), businessType)
            End If
        End Sub

#Region " Overridden by the business objects "

        Public Overridable Property RequiredFields As RequiredFieldsCollection
        Public Overridable Property ParentRelationship As IBusinessParentRelationship
        Protected Overridable ReadOnly Property AllFieldNames As String
        Public Overridable ReadOnly Property Database As String
        Public Overridable ReadOnly Property PrimaryKeyField As String
        Public Overridable ReadOnly Property TableName As String
        Public Overridable ReadOnly Property TableSchema As String
        Protected Overridable ReadOnly Property AreCustomDescriptorsEvaluated As Boolean = True
        Protected Overridable ReadOnly Property PropertyDescriptors As PropertyDescriptorDictionary

        Protected Overridable Function CreateTableSchema() As DataColumn()
            Return {}
        End Function

        Protected Overridable Sub InitFieldTypesAndLengths()
        End Sub

        Public Overridable Function GetFieldEnumType() As Type
            Return Nothing
        End Function

        Public Overridable Function GetFieldSecurityEventArgsType() As Type
            Return GetType(CheckFieldSecurityEventArgs)
        End Function

        Protected Overridable Sub RaiseCheckFieldSecurityEvent(ByVal e As CheckFieldSecurityEventArgs)
            RaiseEvent CheckFieldSecurity(e)
        End Sub

#End Region

#Region " Data and navigation "

        ''' <summary>
        ''' Runs the command's SQL and parameters unchanged, replaces the rows with the result and makes
        ''' the first row current.
        ''' </summary>
        Public Sub FillDataTable(ByVal Command As DbCommand)
            DataSource.Fill(_Table, Database, TableSchema, Command)
            MoveToFirstRow()
            RaiseEvent CurrentDataTableRefilled()
        End Sub

        Public ReadOnly Property CurrentRow As DataRow
            Get
                Return _CurrentRow
            End Get
        End Property

        ''' <summary>
        ''' The number of rows in the view, which the filter limits.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return _View.Count
            End Get
        End Property

        ''' <summary>
        ''' The view's row filter. Setting it makes the first row of the filtered view current.
        ''' </summary>
        Public Property Filter As String
            Get
                Return _View.RowFilter
            End Get
            Set(ByVal Value As String)
                _View.RowFilter = Value
                MoveToFirstRow()
            End Set
        End Property

        ''' <summary>
        ''' Makes the row at Index in the view current and raises Navigated.
        ''' </summary>
        Public Sub Navigate(ByVal Index As Integer)
            _CurrentRow = _View(Index).Row
            RaiseEvent Navigated(New NavigatedEventArgs())
        End Sub

        Private Sub MoveToFirstRow()
            _CurrentRow = If(_View.Count > 0, _View(0).Row, Nothing)
        End Sub

        ''' <summary>
        ''' Adds a row, makes it current and raises SetDefaultValues.
        ''' </summary>
        Public Sub NewRow()
            _CurrentRow = _Table.NewRow()
            _Table.Rows.Add(_CurrentRow)
            RaiseEvent SetDefaultValues()
        End Sub

#End Region

#Region " Rules and field security "

        ''' <summary>
        ''' The broken rules of the last check: field name to message, or to message key.
        ''' </summary>
        Public ReadOnly Property BrokenRules As New Dictionary(Of String, String)

        ''' <summary>
        ''' Clears the broken rules and raises CheckRulesOnCurrentRow. True when no rule is broken.
        ''' </summary>
        Public Function CheckRules() As Boolean
            BrokenRules.Clear()
            RaiseEvent CheckRulesOnCurrentRow(New CheckRulesEventArgs())
            Return BrokenRules.Count = 0
        End Function

        Protected Sub AddBrokenRule(ByVal Field As System.Enum, ByVal ErrorMessage As String)
            AddBrokenRule(Field.ToString(), ErrorMessage)
        End Sub

        Protected Sub AddBrokenRule(ByVal FieldName As String, ByVal ErrorMessage As String)
            BrokenRules(FieldName) = ErrorMessage
        End Sub

        Protected Sub AddBrokenRuleByKey(ByVal Field As System.Enum, ByVal ErrorMessageKey As String)
            AddBrokenRule(Field.ToString(), ErrorMessageKey)
        End Sub

        Protected Sub AddBrokenRuleByKey(ByVal FieldName As String, ByVal ErrorMessageKey As String)
            AddBrokenRule(FieldName, ErrorMessageKey)
        End Sub

        ''' <summary>
        ''' Asks the object's field-security handlers whether the field may be edited. True unless a
        ''' handler denies it.
        ''' </summary>
        Public Function CanEditField(ByVal FieldName As String) As Boolean
            Dim e As CheckFieldSecurityEventArgs = CType(Activator.CreateInstance(GetFieldSecurityEventArgsType()), CheckFieldSecurityEventArgs)
            e.Field = CType(System.Enum.Parse(GetFieldEnumType(), FieldName), System.Enum)
            RaiseCheckFieldSecurityEvent(e)
            Return e.Allowed
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Puts a business object type's field descriptors in place of its reflected properties of the
    ''' same name.
    ''' </summary>
    Friend Class FieldDescriptionProvider
        Inherits TypeDescriptionProvider

        Private ReadOnly _Fields As PropertyDescriptorDictionary

        Public Sub New(ByVal BusinessType As Type, ByVal Fields As PropertyDescriptorDictionary)
            MyBase.New(TypeDescriptor.GetProvider(BusinessType))
            _Fields = Fields
        End Sub

        Public Overrides Function GetTypeDescriptor(ByVal objectType As Type, ByVal instance As Object) As ICustomTypeDescriptor
            Return New FieldTypeDescriptor(MyBase.GetTypeDescriptor(objectType, instance), _Fields)
        End Function

        Private Class FieldTypeDescriptor
            Inherits CustomTypeDescriptor

            Private ReadOnly _Fields As PropertyDescriptorDictionary

            Public Sub New(ByVal Parent As ICustomTypeDescriptor, ByVal Fields As PropertyDescriptorDictionary)
                MyBase.New(Parent)
                _Fields = Fields
            End Sub

            Public Overrides Function GetProperties() As PropertyDescriptorCollection
                Return GetProperties(Nothing)
            End Function

            Public Overrides Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection
                Dim result As New List(Of PropertyDescriptor)
                For Each reflected As PropertyDescriptor In MyBase.GetProperties(attributes)
                    Dim field As PropertyDescriptor = Nothing
                    result.Add(If(_Fields.TryGetValue(reflected.Name, field), field, reflected))
                Next
                Return New PropertyDescriptorCollection(result.ToArray())
            End Function
        End Class
    End Class

End Namespace
