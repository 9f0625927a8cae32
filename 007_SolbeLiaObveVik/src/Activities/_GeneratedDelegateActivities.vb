Namespace SolbeLia.ObveVik.Activities
''' <summary>
''' Handler that receives one FileInfo and returns nothing.
''' </summary>
Public Class FileInfoDelegate
    Inherits System.Activities.ActivityDelegate

    ''' <summary>
    ''' Parameters: <see cref="System.IO.FileInfo"/>
    ''' </summary>
    Public Property FileInfo As System.Activities.DelegateInArgument(Of System.IO.FileInfo)

End Class

''' <summary>
''' GetFiles reads the output under the key "ExitEnumerator", so this property
''' name must stay as is. Null or False continues the enumeration, and True stops it after the
''' current item.
''' </summary>
Public Class FileInfoEnumeratorDelegate
    Inherits System.Activities.ActivityDelegate

    ''' <summary>
    ''' Parameters: <see cref="System.IO.FileInfo"/>
    ''' </summary>
    Public Property FileInfo As System.Activities.DelegateInArgument(Of System.IO.FileInfo)

    ''' <summary>
    ''' Return value: Boolean? - Set the flag to True to exit enumeration
    ''' </summary>
    Public Property ExitEnumerator As System.Activities.DelegateOutArgument(Of Boolean?)

End Class


''' <summary>
''' UsingDirectory passes its argument under this property's name.
''' </summary>
Public Class DirectoryInfoDelegate
    Inherits System.Activities.ActivityDelegate

    ''' <summary>
    ''' Parameters: <see cref="System.IO.DirectoryInfo"/>
    ''' </summary>
    Public Property DirectoryInfo As System.Activities.DelegateInArgument(Of System.IO.DirectoryInfo)

End Class

Public Class DirectoryInfoEnumeratorDelegate
    Inherits System.Activities.ActivityDelegate

    ''' <summary>
    ''' Parameters: <see cref="System.IO.DirectoryInfo"/>
    ''' </summary>
    Public Property DirectoryInfo As System.Activities.DelegateInArgument(Of System.IO.DirectoryInfo)

    ''' <summary>
    ''' Return value: Boolean? - Set the flag to True to exit enumeration
    ''' </summary>
    Public Property ExitEnumerator As System.Activities.DelegateOutArgument(Of Boolean?)

End Class


End Namespace
