' Lists the data store mapping kinds. TemplateMapper is the only member.
Namespace SolbeLia.ObveVik.DataStore.Converters.Mapping

    Public Enum MapEnumList
        TemplateMapper
    End Enum

End Namespace
