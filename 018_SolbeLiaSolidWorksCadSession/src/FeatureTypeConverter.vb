' Maps SolidWorks feature type names to the program's FeatureType values through one dictionary
' held by a single private instance. The shared instance is built when the class is first used, so
' the table is filled once and every GetFeatureType call reads it without further setup. Several
' names share a result, such as the seven view names that all give FeatureType.View, so the
' mapping cannot be reversed.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.SolidWorks.CadSession

    Public Class FeatureTypeConverter

#Region "Fields"
        ''' <summary>
        ''' Filled only by the private constructor and only read afterwards.
        ''' </summary>
        Private _featureTypeData As Dictionary(Of String, FeatureType)
#End Region
#Region "Shared Methods"
        ''' <summary>
        ''' The lookup is case-sensitive because the dictionary uses the default comparer. Unknown
        ''' names give FeatureType.Unknown, and a Nothing name throws ArgumentNullException from
        ''' ContainsKey.
        ''' </summary>
        Public Shared Function GetFeatureType(ByVal typeName As String) As FeatureType

            Dim result As FeatureType

            If (_instance._featureTypeData.ContainsKey(typeName) = True) Then

                result = _instance._featureTypeData(typeName)

            Else

                result = FeatureType.Unknown

            End If
            Return result

        End Function
#End Region
#Region "Singleton Implementation"
        Private Sub New()
            ' Add throws on a repeated key, so a duplicate name here would make the type's
            ' initialization fail, and every later call would fail with it.
            _featureTypeData = New Dictionary(Of String, FeatureType)
            With _featureTypeData
                .Add("DrSheet", FeatureType.Sheet)
                .Add("AbsoluteView", FeatureType.View)
                .Add("DetailView", FeatureType.View)
                .Add("RelativeView", FeatureType.View)
                .Add("SectionPartView", FeatureType.View)
                .Add("SectionAssemView", FeatureType.View)
                .Add("UnfoldedView", FeatureType.View)
                .Add("AuxiliaryView", FeatureType.View)
                .Add("Reference", FeatureType.ReferenceGeometry)
                .Add("SplitReference", FeatureType.ReferenceGeometry)
                .Add("SolidBodyFolder", FeatureType.CutListItems)
                .Add("CutListFolder", FeatureType.CutListItem)
                .Add("SubWeldFolder", FeatureType.CutListItem)
                .Add("Stock", FeatureType.ImportedPart)
                .Add("MirrorStock", FeatureType.MirroredPart)
                .Add("SavedExtBody", FeatureType.ExternallySavedBody)

            End With

        End Sub

        ''' <summary>
        ''' Created by the shared initializer before the first GetFeatureType call can read it.
        ''' </summary>
        Private Shared _instance As New FeatureTypeConverter

#End Region

    End Class

End Namespace
