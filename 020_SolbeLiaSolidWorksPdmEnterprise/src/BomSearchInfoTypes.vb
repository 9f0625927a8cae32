' Declares the enumerations shared by the vault code. Each member takes a numeric value from zero
' upward in declaration order, so reordering members changes any stored or compared numbers.
Imports EPDM.Interop.epdm

Public Enum PdmSearchBooleanOperatorType
	[And]
	[Or]
End Enum

Public Enum BomCompareResultType
	Found
	NotFound
	MultipleMatchingRows
	ExtraOnSlave
End Enum

Public Enum BomRowSourceType
    Unknown
    Assembly
    Part
    Drawing
    Item
End Enum

Public Enum EpdmVariableType
	FileId
	FolderId
	FileName
	FolderName
	ParentFolderId
	TransitionId
	UserId
	FilePath
	DestinationStateName
	SourceStateId
	DestinationstateId
	IsTopNode
	ChildFileId
	ParentFileId
End Enum

Public Enum BomType
    Unknown
	ComputedBom
	Indented
    Flattened
End Enum

Public Enum RowStatus
    Ok
    InvalidRowLevel
End Enum
