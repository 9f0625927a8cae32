' Exposes an object's child nodes as a list of the same interface, forming a tree.
Imports System.Collections.Generic
Public Interface ITreeConvertable
	ReadOnly Property Children() As List(Of ITreeConvertable)
End Interface
