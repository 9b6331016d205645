Imports System.ComponentModel

''' <summary>
''' A property of a PropertyBag: its name, type, category and description as the grid shows them.
''' EditorTypeName is kept as given (frmEdit stores the value key in it).
''' </summary>
Public Class PropertySpec
    ''' <summary>
    ''' Name becomes the descriptor's name when the descriptor is built, so it is the row label the
    ''' grid shows; GetValue and SetValue handlers receive the whole spec, not just this name.
    ''' </summary>
    Public Name As String
    ''' <summary>
    ''' Returned as the descriptor's PropertyType, so the grid chooses how to edit and convert the
    ''' value by this type.
    ''' </summary>
    Public Type As Type
    Public Category As String
    Public Description As String
    Public EditorTypeName As String

    Public Sub New(ByVal sName As String, ByVal xType As Type, ByVal sCategory As String, ByVal sDescription As String)
        Name = sName
        Type = xType
        Category = sCategory
        Description = sDescription
    End Sub
End Class

Public Class PropertySpecEventArgs
    Inherits EventArgs
    Public ReadOnly [Property] As PropertySpec
    ''' <summary>
    ''' Value is writable so that a GetValue handler can fill it in; ReadValue returns whatever is
    ''' left here, and for SetValue it carries the new value.
    ''' </summary>
    Public Value As Object

    Public Sub New(ByVal xProperty As PropertySpec, ByVal xValue As Object)
        [Property] = xProperty
        Value = xValue
    End Sub
End Class

''' <summary>
''' An object whose properties are the PropertySpecs in Properties. A PropertyGrid given the bag lists
''' them; reading a value raises GetValue and writing one raises SetValue, so the owner holds the values.
''' </summary>
Public Class PropertyBag
    Implements ICustomTypeDescriptor

    ''' <summary>
    ''' Read again on every GetProperties call, so specs added or removed later change what the next
    ''' query lists.
    ''' </summary>
    Public ReadOnly Properties As New List(Of PropertySpec)
    Public Event GetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
    Public Event SetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)

    ''' <summary>
    ''' With no GetValue handler, or a handler that does not set Value, this returns Nothing; with
    ''' several handlers they share one argument object, so the last one to set Value wins.
    ''' </summary>
    Friend Function ReadValue(ByVal xProperty As PropertySpec) As Object
        Dim e As New PropertySpecEventArgs(xProperty, Nothing)
        RaiseEvent GetValue(Me, e)
        Return e.Value
    End Function

    ''' <summary>
    ''' The bag keeps no copy of the value; if no SetValue handler is attached, the write is simply
    ''' dropped.
    ''' </summary>
    Friend Sub WriteValue(ByVal xProperty As PropertySpec, ByVal xValue As Object)
        RaiseEvent SetValue(Me, New PropertySpecEventArgs(xProperty, xValue))
    End Sub

    ''' <summary>
    ''' Builds a new descriptor for each spec on every call and ignores the attribute filter, so
    ''' every spec is listed whatever the caller asks for.
    ''' </summary>
    Private Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Dim xList As New List(Of PropertyDescriptor)
        For Each xProperty As PropertySpec In Properties
            xList.Add(New PropertySpecDescriptor(xProperty, Me))
        Next
        Return New PropertyDescriptorCollection(xList.ToArray())
    End Function

    Private Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return GetProperties(Nothing)
    End Function

    ''' <summary>
    ''' These members pass noCustomTypeDesc as True, so TypeDescriptor reads the class's own
    ''' metadata instead of calling back into this descriptor, which would otherwise recurse.
    ''' </summary>
    Private Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Private Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Private Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Private Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Private Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    ''' <summary>
    ''' Returning Nothing marks no property as the default one.
    ''' </summary>
    Private Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return Nothing
    End Function

    Private Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Private Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Private Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    ''' <summary>
    ''' The bag owns every property, so it is the component handed to the descriptors, which use
    ''' their stored bag rather than that argument.
    ''' </summary>
    Private Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

    Private Class PropertySpecDescriptor
        Inherits PropertyDescriptor
        Private ReadOnly m_Property As PropertySpec
        Private ReadOnly m_Bag As PropertyBag

        Public Sub New(ByVal xProperty As PropertySpec, ByVal xBag As PropertyBag)
            ' Category and Description are turned into attributes here because that is how the
            ' grid groups rows and shows the help text.
            MyBase.New(xProperty.Name, New Attribute() {New CategoryAttribute(xProperty.Category), New DescriptionAttribute(xProperty.Description)})
            m_Property = xProperty
            m_Bag = xBag
        End Sub

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return GetType(PropertyBag)
            End Get
        End Property

        ''' <summary>
        ''' Every property is editable, and an edit goes out through WriteValue to the SetValue
        ''' event.
        ''' </summary>
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return m_Property.Type
            End Get
        End Property

        ''' <summary>
        ''' Together with the empty ResetValue, no property can be reset to a default.
        ''' </summary>
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Each read raises GetValue again, so the grid always shows the owner's current value and
        ''' nothing is cached.
        ''' </summary>
        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return m_Bag.ReadValue(m_Property)
        End Function

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            m_Bag.WriteValue(m_Property, value)
        End Sub

        ''' <summary>
        ''' Values are never reported as differing from a default, so the grid does not show any of
        ''' them in bold.
        ''' </summary>
        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function
    End Class
End Class
