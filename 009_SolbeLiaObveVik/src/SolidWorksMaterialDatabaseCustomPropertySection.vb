' Holds one custom-property name for a materials database. The name is loaded from and written
' back as the Name attribute of a MaterialCustomProperty element, and PropertyChanged is raised
' when it changes.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Namespace SolbeLia.ObveVik

    Public Class SolidWorksMaterialDatabaseCustomPropertySection
        Implements INotifyPropertyChanged

        Private _name As String

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                ' An unchanged value returns early, so assigning the same name raises no
                ' PropertyChanged.
                If _name = value Then
                    Return
                End If
                _name = value
                OnPropertyChanged("Name")
            End Set
        End Property

        Public Sub New(e As XElement)
            ' Reads the same Name attribute that ToXml writes, so the two round-trip.
            _name = e.@Name
        End Sub

        Public Sub New()
            _name = String.Empty
        End Sub

        Friend Function ToXml() As XElement
            Return <cw:MaterialCustomProperty Name=<%= _name %>/>
        End Function

        Private Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
