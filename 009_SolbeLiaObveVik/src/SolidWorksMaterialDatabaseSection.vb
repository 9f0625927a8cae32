' Holds one material database entry: its name, display name, two flags and a list of
' custom-property names. The XElement constructor reads a SolidWorksMaterialDatabase element and
' ToXml writes the same shape back, so the two must stay in step. Setters raise PropertyChanged
' only when a value actually changes, and Equals compares names without regard to case.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Namespace SolbeLia.ObveVik

    Public Class SolidWorksMaterialDatabaseSection
        Implements INotifyPropertyChanged

        Private _customPropertyNames As List(Of SolidWorksMaterialDatabaseCustomPropertySection)
        Private _name As String
        Private _displayName As String
        Private _isExpandedByDefault As Boolean
        Private _isIncluded As Boolean

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New(e As XElement)
            _name = e.@Name
            _displayName = e.@DisplayName
            ' Boolean.Parse accepts only "True" or "False" in any case, with surrounding spaces
            ' allowed, and throws on a missing attribute or any other text. ToXml writes the
            ' invariant "True" or "False", so its own output parses.
            _isExpandedByDefault = Boolean.Parse(e.@IsExpandedByDefault)
            _isIncluded = Boolean.Parse(e.@IsIncluded)
            ' Custom properties sit under a MaterialCustomProperties wrapper; with no wrapper or
            ' no entries the list simply stays empty.
            For Each c As XElement In e.<cw:MaterialCustomProperties>.<cw:MaterialCustomProperty>
                CustomProperties.Add(New SolidWorksMaterialDatabaseCustomPropertySection(c))
            Next
        End Sub

        ''' <summary>
        ''' Defaults for a new entry are empty names, expanded and included.
        ''' </summary>
        Public Sub New()
            _name = String.Empty
            _displayName = String.Empty
            _isExpandedByDefault = True
            _isIncluded = True
        End Sub

        ''' <summary>
        ''' The list is created on first read, and assigning Nothing makes the next read return a
        ''' fresh empty list, so this getter never returns Nothing.
        ''' </summary>
        Public Property CustomProperties As List(Of SolidWorksMaterialDatabaseCustomPropertySection)
            Get
                If _customPropertyNames Is Nothing Then
                    _customPropertyNames = New List(Of SolidWorksMaterialDatabaseCustomPropertySection)
                End If
                Return _customPropertyNames
            End Get
            Set(value As List(Of SolidWorksMaterialDatabaseCustomPropertySection))
                _customPropertyNames = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                ' As with the other setters, an unchanged value raises no event.
                If _name = value Then
                    Return
                End If
                _name = value
                OnPropertyChanged("Name")
            End Set
        End Property

        Public Property DisplayName As String
            Get
                Return _displayName
            End Get
            Set(value As String)
                If _displayName = value Then
                    Return
                End If
                _displayName = value
                OnPropertyChanged("DisplayName")
            End Set
        End Property

        Public Property IsExpandedByDefault As Boolean
            Get
                Return _isExpandedByDefault
            End Get
            Set(value As Boolean)
                If _isExpandedByDefault = value Then
                    Return
                End If
                _isExpandedByDefault = value
                OnPropertyChanged("IsExpandedByDefault")
            End Set
        End Property

        Public Property IsIncluded As Boolean
            Get
                Return _isIncluded
            End Get
            Set(value As Boolean)
                If _isIncluded = value Then
                    Return
                End If
                _isIncluded = value
                OnPropertyChanged("IsIncluded")
            End Set
        End Property

        ''' <summary>
        ''' The MaterialCustomProperties wrapper is always written, even when empty, which matches
        ''' the shape the constructor reads.
        ''' </summary>
        Friend Function ToXml() As XElement
            Dim propertiesElement As XElement = <cw:MaterialCustomProperties/>
            For Each p As SolidWorksMaterialDatabaseCustomPropertySection In CustomProperties
                propertiesElement.Add(p.ToXml())
            Next
            Dim e As XElement = <cw:SolidWorksMaterialDatabase Name=<%= _name %> DisplayName=<%= _displayName %> IsExpandedByDefault=<%= _isExpandedByDefault.ToString(CultureInfo.InvariantCulture) %> IsIncluded=<%= _isIncluded.ToString(CultureInfo.InvariantCulture) %>></cw:SolidWorksMaterialDatabase>
            e.Add(propertiesElement)
            Return e
        End Function

        ''' <summary>
        ''' Two entries are equal when their names match ignoring case, as "Steel" and "STEEL" do.
        ''' ToUpper uses the current culture, and both Names must be non-Nothing.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As SolidWorksMaterialDatabaseSection = TryCast(obj, SolidWorksMaterialDatabaseSection)
            If other Is Nothing Then
                Return False
            End If
            Return other.Name.ToUpper().Equals(Name.ToUpper())
        End Function

        Private Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
