' Two read modes, numbered zero and one: Document and BodyFolder.
Namespace SolbeLia.ObveVik.Activities
    Public Enum CutListReadMode
        Document = 0
        BodyFolder = 1
    End Enum
End Namespace
