Namespace SolbeLia.ObveVik
''' <summary>
''' Defines the method in which the value is sourced.  The numeric value assigned to each setting of the enumerator should not be changed as it defines the setting in the settings/configuration files.
''' </summary>
Public Enum VariableValueSource As Integer
	''' <summary>
	''' The value is unknown and should be set by the user.
	''' </summary>
	Manual = 0
	''' <summary>
	''' The value is unknown but should be set using a global, user specified value.  The value includes environmental variables, obvevik variables and application variables
	''' </summary>
	[Global] = 1
	''' <summary>
	''' The value is set by the CAD model.  This can be either custom or user properties (drawing, part or assembly properties)
	''' </summary>
	Model = 2
	''' <summary>
	''' The value is set by the ObveVik variable in the configuration
	''' </summary>
	Configuration = 3
	''' <summary>
	''' The value is set by the ObveVik variable in the item data provided by the process.
	''' </summary>
	Item = 4
	''' <summary>
	''' The value is set by the ObveVik variable.
	''' </summary>
	ItemReference = 5
	''' <summary>
	''' The behavior of the variable is dependent on the ambient mode.
	''' </summary>
	Hybrid = 6

End Enum
End Namespace
