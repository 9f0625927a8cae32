' Uses reflection to map definition types to constructors of concrete implementation types. The
' search covers the assembly of the factory's runtime type. Each concrete TImplementation is keyed
' by the first type argument of its nearest closed generic base whose argument fits TDefinition.
' Create then calls the constructor that takes that definition type.
Imports System.Reflection

Namespace SolbeLia.ObveVik
	Public Class ImplementationFactory(Of TDefinition, TImplementation)
		Private _types As IDictionary(Of Type, ConstructorInfo)


		Public Sub New()
			_types = GetConstructors()
		End Sub

		Private Function GetConstructors() As IDictionary(Of Type, ConstructorInfo)
			Dim implementationType = GetType(TImplementation)
			Dim definitionType = GetType(TDefinition)
			' Example: ApplyChangesCustomActionStep inherits TypedCustomActionStep(Of
			' ApplyChangesActionStepSection). This gives the key ApplyChangesActionStepSection and
			' the constructor New(ApplyChangesActionStepSection).
			Return Me.GetType().Assembly.GetTypes.Where(
					Function(t) implementationType.IsAssignableFrom(t) AndAlso Not t.IsAbstract).Where(
					Function(t As Type) As Boolean
						While t IsNot Nothing
							If t.IsGenericType And Not t.IsGenericTypeDefinition Then
								Dim genericType As Type = t.GetGenericArguments.First
								If definitionType.IsAssignableFrom(genericType) Then
									Return True
								End If
							End If
							t = t.BaseType
						End While
						Return False
					End Function).Select(
					Function(t As Type) As KeyValuePair(Of Type, ConstructorInfo)
						Dim constructorType = t
						While t IsNot Nothing
							If t.IsGenericType And Not t.IsGenericTypeDefinition Then
								Dim genericType As Type = t.GetGenericArguments.First
								If definitionType.IsAssignableFrom(genericType) Then
									' GetConstructor with a type array finds only public instance
									' constructors. A type whose matching constructor is Friend
									' gets Nothing here and is dropped by the filter below.
									Dim constructorInfo As ConstructorInfo = constructorType.GetConstructor(New Type() {genericType})
									Return New KeyValuePair(Of Type, ConstructorInfo)(genericType, constructorInfo)
								End If
							End If
							t = t.BaseType
						End While
						' Returns a default pair whose Value is Nothing, so the Where below
						' removes it.
						Return Nothing
					End Function).Where(Function(kvp) kvp.Value IsNot Nothing).ToDictionary(Function(x) x.Key, Function(x) x.Value)
		End Function

		''' <summary>
		''' The Select is lazy. Each enumeration of the result creates new instances, and unmatched
		''' definitions yield Nothing entries.
		''' </summary>
		Public Function Create(ByVal definitions As IEnumerable(Of TDefinition)) As IEnumerable(Of TImplementation)
			Return definitions.Select(Function(d) Me.Create(d))
		End Function

		Public Function Create(ByVal definition As TDefinition) As TImplementation
			Dim definitionType As Type = definition.GetType
			' The lookup uses the exact runtime type. A subclass of a registered definition type
			' finds no entry and returns Nothing.
			If _types.ContainsKey(definitionType) Then
				Dim constructorInfo As ConstructorInfo = _types.Item(definitionType)
				If constructorInfo Is Nothing Then
					Return Nothing
				Else
					Return CType(constructorInfo.Invoke({definition}), TImplementation)
				End If
			Else
				Return Nothing
			End If
		End Function
	End Class
End Namespace
