Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik
Partial Public MustInherit Class Export
#Region "State"

    ''' <summary>
    ''' Stages of an export in the order declared, with values 0, 1 and 2.
    ''' </summary>
    Public Enum State

        ''' <summary>
        ''' Collecting information
        ''' </summary>
        Collecting

        ''' <summary>
        ''' Writing in file
        ''' </summary>
        Writing

        ''' <summary>
        ''' Ending process
        ''' </summary>
        Ending

    End Enum

#End Region

End Class
End Namespace
