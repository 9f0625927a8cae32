Imports SolbeLia.Library
Namespace Global.SolbeLia.SolidWorks.Common

    ''' <summary>
    ''' A revision of SolidWorks as registered for COM: "SldWorks.Application.&lt;revision&gt;".
    ''' </summary>
    Public Class SolidWorksRevision
        Inherits ComObjectRevision

        Public Const BaseClassName As String = "SldWorks.Application"

        Public Sub New(revision As Integer)
            MyBase.New(BaseClassName, revision)
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return String.Format("SolidWorks {0}", Revision + 1992)
            End Get
        End Property

        ''' <summary>
        ''' The revision of the SolidWorks release of the given year: 2004 is revision 12.
        ''' </summary>
        Public Shared Function ByYear(year As Integer) As Integer
            Return year - 1992
        End Function

    End Class

    ''' <summary>
    ''' The SolidWorks revisions installed, from minRevision to maxRevision (0: up to this year's).
    ''' </summary>
    Public Class SolidWorksRevisionResolver
        Inherits ComObjectRevisionResolver

        Public Sub New(minRevision As Integer, maxRevision As Integer)
            MyBase.New(SolidWorksRevision.BaseClassName, minRevision, maxRevision)
        End Sub

        Protected Overrides Function CreateRevision(revision As Integer) As Interfaces.Application.IComObjectRevision
            Return New SolidWorksRevision(revision)
        End Function

    End Class

End Namespace
