''' <summary>
''' Both attributes name GeneralConcreteUserControl, a non-abstract subclass that can be created
''' where this abstract type cannot.
''' </summary>
<ConcreteClass(GetType(GeneralConcreteUserControl))> _
<System.ComponentModel.TypeDescriptionProvider(GetType(GeneralConcreteUserControl))> _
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
