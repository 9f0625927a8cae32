' Lets WPF markup loading reach non-public types and members by wrapping single reflection calls.
' Each override handles one operation: creating objects, getting or setting properties with the
' given culture, building handler delegates, and attaching events. The methods share no state.
Namespace XamlGeneratedNamespace
''' <summary>
''' GeneratedInternalTypeHelper
''' </summary>
<System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
Public NotInheritable Class GeneratedInternalTypeHelper
    Inherits System.Windows.Markup.InternalTypeHelper
    
    
    #Region "Methods"
    
    ''' <summary>
    ''' NonPublic is included so internal or private constructors are usable; no arguments are
    ''' passed, so a parameterless constructor must exist or Activator throws.
    ''' </summary>
    Protected Overrides Function CreateInstance(ByVal type As System.Type, ByVal culture As System.Globalization.CultureInfo) As Object
        Return System.Activator.CreateInstance(type, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, culture)
    End Function
    
    Protected Overrides Function GetPropertyValue(ByVal propertyInfo As System.Reflection.PropertyInfo, ByVal target As Object, ByVal culture As System.Globalization.CultureInfo) As Object
        ' No index arguments are supplied, so only non-indexed properties can be read here; the
        ' same holds for setting below.
        Return propertyInfo.GetValue(target, System.Reflection.BindingFlags.Default, Nothing, Nothing, culture)
    End Function
    
    Protected Overrides Sub SetPropertyValue(ByVal propertyInfo As System.Reflection.PropertyInfo, ByVal target As Object, ByVal value As Object, ByVal culture As System.Globalization.CultureInfo)
        propertyInfo.SetValue(target, value, System.Reflection.BindingFlags.Default, Nothing, Nothing, culture)
    End Sub
    
    Protected Overrides Function CreateDelegate(ByVal delegateType As System.Type, ByVal target As Object, ByVal handler As String) As System.Delegate
        ' The target's type must declare a non-public instance method named _CreateDelegate taking
        ' the delegate type and handler name, otherwise InvokeMember throws
        ' MissingMethodException.
        Return CType(target.GetType.InvokeMember("_CreateDelegate", System.Reflection.BindingFlags.InvokeMethod Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance, Nothing, target, New Object() {delegateType, handler}, Nothing),System.Delegate)
    End Function
    
    Protected Overrides Sub AddEventHandler(ByVal eventInfo As System.Reflection.EventInfo, ByVal target As Object, ByVal handler As System.Delegate)
        eventInfo.AddEventHandler(target, handler)
    End Sub
    
    #End Region
End Class
End Namespace
