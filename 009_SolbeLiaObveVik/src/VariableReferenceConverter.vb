' Defines two converters that share one base and differ only in the name they pass to it, var or
' varname, and in the string-to-VariableSection lookup they receive. Both wrap whatever section
' they are given in a VariableSectionPart.
Option Strict On
Option Explicit On
Option Infer Off

Namespace SolbeLia.ObveVik

    Public Class VariableReferenceConverter
        Inherits ExpressionPartConverter(Of VariableSection)

        Public Sub New(getObject As Func(Of String, VariableSection))
            MyBase.New("var", getObject)
        End Sub


        Protected Overrides Function CreatePart(ByVal o As VariableSection) As Library.ExpressionPart
            Return New VariableSectionPart(o)
        End Function

    End Class

    Public Class VariableNameReferenceConverter
        Inherits ExpressionPartConverter(Of VariableSection)

        Public Sub New(getObject As Func(Of String, VariableSection))
            MyBase.New("varname", getObject)
        End Sub


        Protected Overrides Function CreatePart(ByVal o As VariableSection) As Library.ExpressionPart
            Return New VariableSectionPart(o)
        End Function

    End Class

    ''' <summary>
    ''' Adds nothing to ProfileSectionPart; it gives variable references their own part type.
    ''' </summary>
    Public Class VariableSectionPart
        Inherits ProfileSectionPart

        Public Sub New(section As VariableSection)
            MyBase.New(section)
        End Sub

    End Class

End Namespace
