''' <summary>
''' ConcreteClass names GeneralConcreteUserControl, a non-abstract subclass that can be created
''' where this abstract type cannot; ConcreteClassProvider hands it to the designer.
''' </summary>
<ConcreteClass(GetType(GeneralConcreteUserControl))> _
<System.ComponentModel.TypeDescriptionProvider(GetType(ConcreteClassProvider))> _
Public MustInherit Class AbstractDesignerUserControl
    Inherits Windows.Forms.UserControl


    Public MustOverride Property AbstractProperty() As String

End Class

''' <summary>
''' This attribute is Friend, so only this assembly can apply or read it, and it is limited to
''' classes.
''' </summary>
<AttributeUsage(AttributeTargets.Class)> _
Friend Class ConcreteClassAttribute
    Inherits Attribute

    Private _concreteType As Type = Nothing

    Public Sub New(ByVal concreteType As Type)
        _concreteType = concreteType
    End Sub

    Public ReadOnly Property ConcreteType() As Type
        Get
            Return _concreteType
        End Get
    End Property
End Class


''' <summary>
''' The description provider of a type with a ConcreteClass attribute: where the abstract type
''' itself is asked for, its reflection type and the instance created are of the concrete class.
''' </summary>
Friend Class ConcreteClassProvider
    Inherits System.ComponentModel.TypeDescriptionProvider

    Public Sub New()
        MyBase.New(System.ComponentModel.TypeDescriptor.GetProvider(GetType(Windows.Forms.UserControl)))
    End Sub

    Public Overrides Function GetReflectionType(ByVal objectType As Type, ByVal instance As Object) As Type
        Dim oConcrete As ConcreteClassAttribute = CType(Attribute.GetCustomAttribute(objectType, GetType(ConcreteClassAttribute)), ConcreteClassAttribute)
        If objectType.IsAbstract AndAlso oConcrete IsNot Nothing Then Return oConcrete.ConcreteType
        Return MyBase.GetReflectionType(objectType, instance)
    End Function

    Public Overrides Function CreateInstance(ByVal provider As IServiceProvider, ByVal objectType As Type, ByVal argTypes() As Type, ByVal args() As Object) As Object
        Return MyBase.CreateInstance(provider, GetReflectionType(objectType, Nothing), argTypes, args)
    End Function
End Class


''' <summary>
''' With no access modifier, this class is Friend.
''' </summary>
Class GeneralConcreteUserControl
    Inherits AbstractDesignerUserControl

    Dim _abstractProperty As String


    Public Overrides Property AbstractProperty() As String
        Get
            Return _abstractProperty
        End Get
        Set(ByVal Value As String)
            _abstractProperty = Value
        End Set
    End Property

End Class
