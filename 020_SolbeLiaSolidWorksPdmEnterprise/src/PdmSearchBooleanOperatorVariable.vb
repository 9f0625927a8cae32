' One search condition: variable name, comparison value and PDM comparison operator.
Imports System
Imports EPDM.Interop.epdm

Public Class PdmSearchBooleanOperatorVariable
    Inherits PdmSearchDefiniton

    Property Name As String

    Property Value As Object

    <CLSCompliant(False)>
    Property ComparisonType As EdmVarOp

End Class
