' Stand-ins for the business-object framework's smaller types, which are not to be had: only what
' CompanyBO and StateBO name, with the members that they and BusinessLayer use.
Imports System.ComponentModel

Namespace MicroFour.StrataFrame.Business

    Public Class RequiredFieldsCollection
    End Class

    Public Interface IBusinessParentRelationship
    End Interface

    Public Class CheckRulesEventArgs
        Inherits EventArgs
    End Class

    Public Class NavigatedEventArgs
        Inherits EventArgs
    End Class

    Public Class CheckFieldSecurityEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The field asked about, a member of the business object's field enum.
        ''' </summary>
        Public Property Field As System.Enum

        ''' <summary>
        ''' The handler's answer: False denies editing the field.
        ''' </summary>
        Public Property Allowed As Boolean = True
    End Class

    Public Class PropertyDescriptorDictionary
        Inherits Dictionary(Of String, PropertyDescriptor)

        Public Sub New(ByVal Capacity As Integer)
            MyBase.New(Capacity)
        End Sub
    End Class

    ''' <summary>
    ''' A binding descriptor for one field, named after it. Subclasses read and write the field.
    ''' </summary>
    Public MustInherit Class FieldPropertyDescriptor
        Inherits PropertyDescriptor

        Public Sub New(ByVal FieldName As String)
            MyBase.New(FieldName, Nothing)
        End Sub

        Public Overrides ReadOnly Property IsReadOnly As Boolean = False

        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function
    End Class

End Namespace
