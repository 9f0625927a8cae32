Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

''' <summary>
''' Base class for all VariableSectionPresenters.
''' </summary>
''' <remarks>This class should not be inherited by user code.</remarks>
Public MustInherit Class VariableTargetTypePresenter
    Inherits ComboBoxItem

    Dim _id As Integer
    Dim _targetType As VariableTargetSection

    ''' <summary>
    ''' Shared across all subclasses, so each new presenter takes the next id, starting at 0.
    ''' Equality ignores this id.
    ''' </summary>
    Private Shared _nextId As Integer

    Friend MustOverride Function Clone() As VariableTargetTypePresenter

    ''' <summary>
    ''' Creates a new instance of the VariableTargetTypePresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    ''' <param name="localizationPath">Row localization path.</param>
    ''' <param name="targetType">Variable target type.</param>
    Protected Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, localizationPath As String, targetType As VariableTargetSection)
        ' The generic subclasses pass the section type name, giving keys such as
        ' "...VariableTargetTypes.AttributeVariableTargetSection".
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.VariableTargetTypes." & localizationPath)
        _targetType = targetType
        _id = _nextId
        _nextId += 1
    End Sub

    ''' <summary>
    ''' Gets the target type for this variable.
    ''' </summary>
    Public ReadOnly Property TargetType As VariableTargetSection
        Get
            Return _targetType
        End Get
    End Property

    Friend Overridable ReadOnly Property FeatureName As String
        Get
            Return String.Empty
        End Get
    End Property

    Friend Shared Function FromParameterPath(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, path As String) As VariableTargetTypePresenter
        ' A missing path, or one with no "@", is treated as a custom property.
        If String.IsNullOrEmpty(path) OrElse Not path.Contains("@") Then
            Return New CustomPropertyVariableTargetTypePresenter(serviceContainer)
        End If

        For Each obj In AllVariableTargetTypes(serviceContainer)
            ' Only the text after the first "@" is compared with FeatureName. For example,
            ' "Weight@Attributes" matches "Attributes", but "a@b@Attributes" gives "b@Attributes"
            ' and matches nothing.
            If obj.FeatureName = path.Substring(path.IndexOf("@") + 1) Then
                Return obj
            End If
        Next

        ' No feature name matched, so this falls back to the custom property presenter.
        Return New CustomPropertyVariableTargetTypePresenter(serviceContainer)
    End Function

    ''' <summary>
    ''' Each call builds new presenters and new default sections, and each one takes an id. The
    ''' order decides which entry FromParameterPath returns first. The Epdm presenter is not in this
    ''' list, so "x@EpdmVariables" resolves to a custom property.
    ''' </summary>
    Shared ReadOnly Property AllVariableTargetTypes(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer) As IEnumerable(Of VariableTargetTypePresenter)
        Get
            Return New VariableTargetTypePresenter() {New CustomPropertyVariableTargetTypePresenter(serviceContainer),
                                                      New SummaryInfoVariableTargetTypePresenter(serviceContainer),
                                                      New ReferencedVariableVariableTargetTypePresenter(serviceContainer),
                                                      New TemporaryVariableVariableTargetTypePresenter(serviceContainer),
                                                      New AttributeVariableTargetTypePresenter(serviceContainer),
                                                      New MaterialVariableVariableTargetTypePresenter(serviceContainer),
                                                      New SettingVariableVariableTargetTypePresenter(serviceContainer),
                                                      New ActivityVariableTargetTypePresenter(serviceContainer)}
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the specified object is equal to the current object.
    ''' </summary>
    ''' <param name="obj">The object to compare with the current object.</param>
    ''' <returns>True if the specified object is equal to the current object; otherwise, false.</returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As VariableTargetTypePresenter = TryCast(obj, VariableTargetTypePresenter)

        If other Is Nothing Then
            Return False
        End If

        ' Equal when both sections have the same runtime type; section contents and ids are not
        ' compared.
        Return other.TargetType.GetType() Is Me.TargetType.GetType()
    End Function

    ''' <summary>
    ''' Serves as a hash function for a particular type.
    ''' </summary>
    ''' <returns>A hash code for the current object.</returns>
    Public Overrides Function GetHashCode() As Integer
        ' Hashes the same section type that Equals compares, so equal presenters get equal hash
        ' codes.
        Return TargetType.GetType().GetHashCode()
    End Function

    Friend Shared Function FromTargetType(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, variableTargetType As VariableTargetSection) As VariableTargetTypePresenter
        ' Matches the exact runtime type only. A subclass of one of these sections goes to Case
        ' Else, and a null section throws at GetType.
        Select Case variableTargetType.GetType()
            Case GetType(TemporaryVariableTargetSection)
                Return New TemporaryVariableVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, TemporaryVariableTargetSection))
            Case GetType(ReferencedVariableTargetSection)
                Return New ReferencedVariableVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, ReferencedVariableTargetSection))
            Case GetType(CustomPropertyVariableTargetSection)
                Return New CustomPropertyVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, CustomPropertyVariableTargetSection))
            Case GetType(SummaryInfoVariableTargetSection)
                Return New SummaryInfoVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, SummaryInfoVariableTargetSection))
            Case GetType(AttributeVariableTargetSection)
                Return New AttributeVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, AttributeVariableTargetSection))
            Case GetType(SettingVariableTargetSection)
                Return New SettingVariableVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, SettingVariableTargetSection))
            Case GetType(SolidWorksMaterialDataVariableTargetSection)
                Return New MaterialVariableVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, SolidWorksMaterialDataVariableTargetSection))
            Case GetType(EpdmVariableTargetSection)
                Return New EpdmVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, EpdmVariableTargetSection))
            Case GetType(ActivityVariableTargetSection)
                Return New ActivityVariableTargetTypePresenter(serviceContainer, CType(variableTargetType, ActivityVariableTargetSection))
            Case Else
                ' Every section type without a matching case ends here, so a new section type
                ' needs a case added above.
                Throw New ArgumentException("Invalid variable target type: " & variableTargetType.GetType().Name)
        End Select
    End Function
End Class

''' <summary>
''' Base class for all VariableSectionPresenters.
''' </summary>
''' <remarks>This class should not be inherited by user code.</remarks>
Public MustInherit Class VariableTargetTypePresenter(Of T As VariableTargetSection)
    Inherits VariableTargetTypePresenter

    ''' <summary>
    ''' Creates a new instance of the VariableTargetTypePresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    ''' <param name="targetType">The VariableTargetSection for the variable.</param>
    Protected Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, targetType As T)
        ' The section type name becomes the localization path suffix.
        MyBase.New(serviceContainer, GetType(T).Name, targetType)
    End Sub

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        ' Used when no section is given; a default T is built by reflection.
        MyBase.New(serviceContainer, GetType(T).Name, CreateTaget())
    End Sub

    ''' <summary>
    ''' Gets the target type for this variable.
    ''' </summary>
    Shadows ReadOnly Property TargetType As T
        Get
            ' Shadows the base property, so a caller holding a base reference still gets
            ' VariableTargetSection. The cast holds because the constructors only accept a T.
            Return CType(MyBase.TargetType, T)
        End Get
    End Property

    Private Shared Function CreateTaget() As T
        ' T needs a public parameterless constructor. Without one, GetConstructor returns Nothing
        ' and this fails at run time, since no New constraint enforces it.
        Return CType(GetType(T).GetConstructor(Type.EmptyTypes).Invoke({}), T)
    End Function

    ''' <summary>
    ''' Determines whether the specified object is equal to the current object.
    ''' </summary>
    ''' <param name="obj">The object to compare with the current object.</param>
    ''' <returns>True if the specified object is equal to the current object; otherwise, false.</returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is VariableTargetTypePresenter Then
            ' Reads T from the other object's direct base type. This assumes the other presenter
            ' derives directly from VariableTargetTypePresenter(Of X); if not, First() throws on
            ' an empty sequence. Unlike the base Equals, this compares the declared T, not the
            ' section's runtime type.
            Return If(obj.GetType().BaseType.GetGenericArguments().First() Is GetType(T), True, False)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Serves as a hash function for a particular type.
    ''' </summary>
    ''' <returns>A hash code for the current object.</returns>
    Public Overrides Function GetHashCode() As Integer
        ' Matches Equals, which compares only T.
        Return GetType(T).GetHashCode()
    End Function
End Class

''' <summary>
''' Represents an AttributeVariableTarget at the profile level.
''' </summary>
Public Class AttributeVariableTargetTypePresenter
    Inherits VariableTargetTypePresenter(Of AttributeVariableTargetSection)

    ''' <summary>
    ''' Creates a new instance of the AttributeVariableTargetTypePresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the AttributeVariableTargetTypePresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    ''' <param name="targetType">An <c>AttributeVariableTargetSection</c> object.</param>
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, targetType As AttributeVariableTargetSection)
        MyBase.New(serviceContainer, targetType)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        ' The parent must be a VariableTargetPresenter, or DirectCast throws InvalidCastException.
        Return New AttributeEditorPresenter(DirectCast(parent, VariableTargetPresenter))
    End Function

    Friend Overrides ReadOnly Property FeatureName As String
        Get
            ' Matched against the text after "@" in FromParameterPath.
            Return "Attributes"
        End Get
    End Property

    Friend Overrides Function Clone() As VariableTargetTypePresenter
        ' With no section, the clone gets a fresh default one.
        If TargetType Is Nothing Then
            Return New AttributeVariableTargetTypePresenter(ServiceContainer)
        End If
        ' The result of the section's Clone is cast back to the section type. The new presenter
        ' takes a new id but still compares equal to this one.
        Return New AttributeVariableTargetTypePresenter(ServiceContainer, CType(TargetType.Clone(), AttributeVariableTargetSection))
    End Function
End Class

''' <summary>
''' Represents a custom property at the profile level.
''' </summary>
Public Class CustomPropertyVariableTargetTypePresenter
    Inherits VariableTargetTypePresenter(Of CustomPropertyVariableTargetSection)

    ''' <summary>
    ''' Creates a new instance of the CustomPropertyVariableTargetTypePresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the CustomPropertyVariableTargetTypePresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    ''' <param name="targetType">A <c>CustomPropertyVariableTargetSection</c> object.</param>
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, targetType As CustomPropertyVariableTargetSection)
        MyBase.New(serviceContainer, targetType)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        ' The parent must be a VariableTargetPresenter, or DirectCast throws InvalidCastException.
        Return New CustomPropertyEditorPresenter(DirectCast(parent, VariableTargetPresenter))
    End Function

    Friend Overrides ReadOnly Property FeatureName As String
        Get
            ' Also the fallback type when a parameter path has no "@" or no match.
            Return "CustomProperties"
        End Get
    End Property

    Friend Overrides Function Clone() As VariableTargetTypePresenter
        If TargetType Is Nothing Then
            Return New CustomPropertyVariableTargetTypePresenter(ServiceContainer)
        End If
        Return New CustomPropertyVariableTargetTypePresenter(ServiceContainer, CType(TargetType.Clone(), CustomPropertyVariableTargetSection))
    End Function
End Class

''' <summary>
''' Represents an EpdmVariableTarget variable at the profile level.
''' </summary>
Public Class EpdmVariableTargetTypePresenter
    Inherits VariableTargetTypePresenter(Of EpdmVariableTargetSection)

    ''' <summary>
    ''' Creates a new instance of the EpdmVariableTargetTypePresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the EpdmVariableTargetTypePresenter class.
    ''' </summary>
    ''' <param name="serviceContainer">An IServiceContainer object.</param>
    ''' <param name="targetType">A <c>EpdmVariableTargetSection</c> object.</param>
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, targetType As EpdmVariableTargetSection)
        MyBase.New(serviceContainer, targetType)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        ' The parent must be a VariableTargetPresenter, or DirectCast throws InvalidCastException.
        Return New EpdmVariableTypeEditorPresenter(DirectCast(parent, VariableTargetPresenter))
    End Function

    Friend Overrides ReadOnly Property FeatureName As String
        Get
            ' AllVariableTargetTypes does not list this presenter, so FromParameterPath never
            ' returns it; it is reached only through FromTargetType.
            Return "EpdmVariables"
        End Get
    End Property

    Friend Overrides Function Clone() As VariableTargetTypePresenter
        If TargetType Is Nothing Then
            Return New EpdmVariableTargetTypePresenter(ServiceContainer)
        End If
        Return New EpdmVariableTargetTypePresenter(ServiceContainer, CType(TargetType.Clone(), EpdmVariableTargetSection))
    End Function
End Class
