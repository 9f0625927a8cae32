''' <summary>
''' Observable list of a document's configurations, searchable by name and refreshed from the
''' document's data adapter. DoFill adds configurations the adapter reports, keeps the existing
''' instances for names already present, removes ones no longer reported, and sets the document's
''' active configuration.
''' </summary>
Public Class ConfigurationCollection
    Inherits ThreadedObservableCollection(Of Configuration)

    Private _document As Document

    Friend Sub New(ByVal document As Document)
        MyBase.New()
        _document = document
    End Sub

    Public ReadOnly Property Document() As Document
        Get
            Return _document
        End Get
    End Property

    ''' <summary>
    ''' Linear search for the first exact, case-sensitive name match; a Nothing name matches only a
    ''' configuration whose Name is Nothing, and no match returns Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal name As String) As Configuration
        Get
            Dim result As Configuration = Nothing
            For Each config As Configuration In Me
                If config.Name Is Nothing Then
                    If name Is Nothing Then
                        result = config
                        Exit For
                    End If
                Else
                    If config.Name.Equals(name) Then
                        result = config
                        Exit For
                    End If
                End If
            Next
            Return result
        End Get
    End Property

    Protected Overrides Function DoFill() As Boolean
        Dim result As Boolean
        Dim da As Interfaces.IDocumentDataAdapter

        result = False

        da = Document.Documents.DataAdapter

        ' Without an adapter, or later without document info, the collection is left unchanged and
        ' False is returned.
        If da Is Nothing Then
            Return False
        End If

        Try
            Dim toRemove As List(Of Configuration)
            ' Snapshot of current items; each configuration the adapter still reports is taken
            ' out, so leftovers are stale. Example: holding A and B while the adapter reports B
            ' and C keeps B, adds C and removes A.
            toRemove = Me.ToList

            Dim docInfo As Interfaces.IDocumentInfo = da.GetDocumentInfo(Document.FullPath)
            If docInfo IsNot Nothing Then
                Dim configActive As String = docInfo.ActiveConfiguration
                Dim configs As Interfaces.ConfigurationInfoCollection = da.GetConfigurations(Document)

                For Each configInfo As Interfaces.IConfigurationInfo In configs
                    Dim config As Configuration
                    config = Me(configInfo.Name)
                    If config Is Nothing Then
                        config = New Configuration(Document, configInfo)
                        Add(config)
                    Else
                        toRemove.Remove(config)
                    End If
                    If String.Equals(config.Name, configActive) Then
                        Document.ActiveConfiguration = config
                    End If
                Next

                ' Delete configurations that are not in the DataAdapter
                For Each config As Configuration In toRemove
                    Remove(config)
                Next
                result = True
            End If


        Catch ex As Exception
            ' Any failure surfaces as CadException with the original as inner exception; items
            ' changed before it stay changed.
            Throw New CadException("Error while retrieving configurations from adapter.", ex)

        End Try


        Return result
    End Function


End Class
