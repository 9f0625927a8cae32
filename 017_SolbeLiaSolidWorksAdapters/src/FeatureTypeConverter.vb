' Maps feature type names, as strings, to a broader category from the FeatureType enumeration,
' using a fixed XML table held in a shared field. GetFeatureType is the only entry point: it looks
' the name up in that table, reads the category text from the matching entry and parses it into
' the enum. Names missing from the table fall back to the enum value zero instead of raising an
' error. The table is built once for the class and never changes, so calls need no setup or
' ordering.
Imports SolbeLia.Interfaces
Imports System.Xml.Linq
Imports SolbeLia.Library.AppLib
Imports SolbeLia.Exceptions
Imports SolbeLia.Library.XML

''' <summary>
''' Stateless lookup helper whose only state is the shared table; every member is Shared, so callers
''' use it without creating an instance.
''' </summary>
Public Class FeatureTypeConverter
    ''' <summary>
    ''' Each FeatureType element pairs a feature type name (Name) with a category (Type), and every
    ''' Type value must be the exact name of a FeatureType enum member, because GetFeatureType hands
    ''' it straight to Enum.Parse. Entries marked Unknown are recognised names with no specific
    ''' category. This differs from names absent from the table, which map to zero. Adding a row is
    ''' the only step needed to support another name.
    ''' </summary>
    Private Shared _featureTypeData As XElement = _
        <FeatureTypes>
                <FeatureType Name="Chamfer" Type="BodyFeature"/>
                <FeatureType Name="Fillet" Type="BodyFeature"/>
                <FeatureType Name="Cavity" Type="BodyFeature"/>
                <FeatureType Name="Draft" Type="BodyFeature"/>
                <FeatureType Name="MirrorSolid" Type="BodyFeature"/>
                <FeatureType Name="CirPattern" Type="BodyFeature"/>
                <FeatureType Name="LPattern" Type="BodyFeature"/>
                <FeatureType Name="MirrorPattern" Type="BodyFeature"/>
                <FeatureType Name="Shell" Type="BodyFeature"/>
                <FeatureType Name="Blend" Type="BodyFeature"/>
                <FeatureType Name="BlendCut" Type="BodyFeature"/>
                <FeatureType Name="Extrusion" Type="BodyFeature"/>
                <FeatureType Name="Boss" Type="BodyFeature"/>
                <FeatureType Name="Cut" Type="BodyFeature"/>
                <FeatureType Name="ICE" Type="Unknown"/>
                <FeatureType Name="RefCurve" Type="Unknown"/>
                <FeatureType Name="Revolution" Type="BodyFeature"/>
                <FeatureType Name="RevCut" Type="BodyFeature"/>
                <FeatureType Name="Sweep" Type="BodyFeature"/>
                <FeatureType Name="SweepCut" Type="BodyFeature"/>
                <FeatureType Name="Stock" Type="Unknown"/>
                <FeatureType Name="SurfCut" Type="BodyFeature"/>
                <FeatureType Name="Thicken" Type="BodyFeature"/>
                <FeatureType Name="ThickenCut" Type="BodyFeature"/>
                <FeatureType Name="VarFillet" Type="BodyFeature"/>
                <FeatureType Name="SketchHole" Type="BodyFeature"/>
                <FeatureType Name="HoleWzd" Type="BodyFeature"/>
                <FeatureType Name="Imported" Type="BodyFeature"/>
                <FeatureType Name="BaseBody" Type="BodyFeature"/>
                <FeatureType Name="DerivedLPattern" Type="BodyFeature"/>
                <FeatureType Name="CosmeticThread" Type="Unknown"/>
                <FeatureType Name="SheetMetal" Type="BodyFeature"/>
                <FeatureType Name="FlattenBends" Type="BodyFeature"/>
                <FeatureType Name="ProcessBends" Type="BodyFeature"/>
                <FeatureType Name="OneBend" Type="BodyFeature"/>
                <FeatureType Name="SMBaseFlange" Type="BodyFeature"/>
                <FeatureType Name="SketchBend" Type="BodyFeature"/>
                <FeatureType Name="SM3dBend" Type="BodyFeature"/>
                <FeatureType Name="EdgeFlange" Type="BodyFeature"/>
                <FeatureType Name="FlatPattern" Type="BodyFeature"/>
                <FeatureType Name="BreakCorner" Type="BodyFeature"/>
                <FeatureType Name="CornerTrim" Type="BodyFeature"/>
                <FeatureType Name="FormToolInstance" Type="BodyFeature"/>
                <FeatureType Name="CenterMark" Type="Unknown"/>
                <FeatureType Name="DrSheet" Type="Sheet"/>
                <FeatureType Name="AbsoluteView" Type="View"/>
                <FeatureType Name="DetailView" Type="View"/>
                <FeatureType Name="RelativeView" Type="View"/>
                <FeatureType Name="SectionPartView" Type="View"/>
                <FeatureType Name="SectionAssemView" Type="View"/>
                <FeatureType Name="UnfoldedView" Type="View"/>
                <FeatureType Name="AuxiliaryView" Type="View"/>
                <FeatureType Name="DetailCircle" Type="Unknown"/>
                <FeatureType Name="DrSectionLine" Type="Unknown"/>
                <FeatureType Name="BomFeat" Type="Unknown"/>
                <FeatureType Name="HoleTableFeat" Type="Unknown"/>
                <FeatureType Name="RevisionTableFeat" Type="Unknown"/>
                <FeatureType Name="WeldmentTableFeat" Type="Unknown"/>
                <FeatureType Name="GeneralTableAnchor" Type="Unknown"/>
                <FeatureType Name="HoleTableAnchor" Type="Unknown"/>
                <FeatureType Name="WeldmentTableAnchor" Type="Unknown"/>
                <FeatureType Name="RevisionTableAnchor" Type="Unknown"/>
                <FeatureType Name="BomTemplate" Type="Unknown"/>
                <FeatureType Name="MateCoincident" Type="Mate"/>
                <FeatureType Name="MateConcentric" Type="Mate"/>
                <FeatureType Name="MateDistanceDim" Type="Mate"/>
                <FeatureType Name="MateParallel" Type="Mate"/>
                <FeatureType Name="MateTangent" Type="Mate"/>
                <FeatureType Name="Reference" Type="Component"/>
                <FeatureType Name="SplitReference" Type="Component"/>
                <FeatureType Name="WeldMemberFeat" Type="Unknown"/>
                <FeatureType Name="RefPlane" Type="ReferenceGeometry"/>
                <FeatureType Name="RefAxis" Type="ReferenceGeometry"/>
                <FeatureType Name="ReferenceCurve" Type="ReferenceGeometry"/>
                <FeatureType Name="RefSurface" Type="ReferenceGeometry"/>
                <FeatureType Name="CoordSys" Type="ReferenceGeometry"/>
                <FeatureType Name="FtrFolder" Type="Unknown"/>
                <FeatureType Name="SurfaceBodyFolder" Type="Unknown"/>
                <FeatureType Name="SolidBodyFolder" Type="BodyFeature"/>
                <FeatureType Name="CutListFolder" Type="CutListItem"/>
                <FeatureType Name="SubWeldFolder" Type="CutListItem"/>
                <FeatureType Name="SubAtomFolder" Type="Unknown"/>
                <FeatureType Name="AEMSimFeature" Type="Unknown"/>
                <FeatureType Name="CommentsFolder" Type="Unknown"/>
                <FeatureType Name="BlockFolder" Type="Unknown"/>
                <FeatureType Name="DocsFolder" Type="Unknown"/>
                <FeatureType Name="Attribute" Type="Attribute"/>
                <FeatureType Name="ProfileFeature" Type="Unknown"/>
                <FeatureType Name="PartConfiguration" Type="Unknown"/>
                <FeatureType Name="Configuration" Type="Unknown"/>
                <FeatureType Name="SketchBlockDef" Type="Unknown"/>
                <FeatureType Name="LibraryFeature" Type="Unknown"/>
                <FeatureType Name="SketchBitmap" Type="Unknown"/>
            </FeatureTypes>

    ''' <summary>
    ''' Returns the category for a feature type name. For example, "Fillet" matches a row whose Type
    ''' is "BodyFeature" and yields FeatureType.BodyFeature, and "DrSheet" yields FeatureType.Sheet.
    ''' A name such as "Foo" that has no row yields the enum value zero.
    ''' </summary>
    Public Shared Function GetFeatureType(ByVal typeName As String) As FeatureType

        ' The query is deferred, so it runs against the shared table each time node is enumerated.
        ' The match compares the whole Name attribute with typeName, so partial names do not
        ' match. If the same name appeared twice, the row that comes first in document order would
        ' win.
        Dim node = _
            From n In _featureTypeData.<FeatureType>
            Where n.@Name = typeName
            Select n.@Type

        ' Both Count and the indexed read below enumerate the query, so each call scans the table
        ' up to twice. An empty result skips parsing altogether.
        If node.Count > 0 Then
            ' Enum.Parse turns the Type text into the enum member with that name and returns it as
            ' Object, which is then converted to FeatureType. A Type value that is not an enum
            ' member name makes Enum.Parse throw an ArgumentException instead of returning a
            ' value.
            Return [Enum].Parse(GetType(FeatureType), node(0))
        Else
            ' The literal zero is converted to FeatureType, so callers receive whichever enum
            ' member has the underlying value zero for any name the table does not list.
            Return 0
        End If

    End Function

End Class
