Namespace SolbeLia.ObveVik

    Partial Public Class VariableDefaultValueSection
        ''' <summary>
        ''' The kind of default value; setting it replaces the element's value element.
        ''' </summary>
        Public Property Type As DefaultValueType
            Get
                Return _defaultValueType
            End Get
            Set(value As DefaultValueType)
                Element.Elements().Remove()
                If value IsNot Nothing Then Element.Add(value.Element)
                _defaultValueType = value
            End Set
        End Property
    End Class

    Partial Public Class ClassificationDefaultValueSection
        ''' <summary>
        ''' The kind of default value; setting it replaces the element's value element.
        ''' </summary>
        Public Property Type As DefaultValueType
            Get
                Return _defaultValueType
            End Get
            Set(value As DefaultValueType)
                Element.Elements().Remove()
                If value IsNot Nothing Then Element.Add(value.Element)
                _defaultValueType = value
            End Set
        End Property
    End Class

End Namespace
