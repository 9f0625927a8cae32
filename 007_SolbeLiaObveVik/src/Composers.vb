Imports System.Activities
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Returns the path of the current document.
    ''' </summary>
    Public NotInheritable Class FullPath
        Inherits ActivityBase

        ''' <summary>
        ''' Appends to the builder on top of the stack. With no builder or no current reference,
        ''' nothing is appended and no error is raised.
        ''' </summary>
        Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
            Dim stacks As New ResourceStacks(context)
            Dim sb As IStringBuilder = stacks.StringBuilder.Peek
            If sb IsNot Nothing Then
                Dim ref As Api.DocumentReference = GetCurrentDocumentReference(context)
                If ref IsNot Nothing Then
                    sb.Append(ref.FullPath())
                End If
            End If

        End Sub
    End Class
    ''' <summary>
    ''' Returns the file name with extension.
    ''' </summary>
    Public NotInheritable Class FileName
        Inherits ActivityBase

        ''' <summary>
        ''' Includes the extension, for example "Bracket.sldprt".
        ''' </summary>
        Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
            Dim stacks As New ResourceStacks(context)
            Dim sb As IStringBuilder = stacks.StringBuilder.Peek
            If sb IsNot Nothing Then
                Dim ref As Api.DocumentReference = GetCurrentDocumentReference(context)
                If ref IsNot Nothing Then
                    sb.Append(ref.FileName())
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Returns the feature name. This is only applicable to components in the BOM.
    ''' </summary>
    Public NotInheritable Class FeatureName
        Inherits ActivityBase

        ''' <summary>
        ''' Appends the feature name the reference was created with, which is only set for component
        ''' references.
        ''' </summary>
        Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
            Dim stacks As New ResourceStacks(context)
            Dim sb As IStringBuilder = stacks.StringBuilder.Peek
            If sb IsNot Nothing Then
                Dim ref As Api.DocumentReference = GetCurrentDocumentReference(context)
                If ref IsNot Nothing Then
                    sb.Append(ref.ReferencedFeatureName)
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Returns the directory in which the current document resides. This function returns the same result as GetFilePath.
    ''' </summary>
    Public NotInheritable Class DirectoryName
        Inherits ActivityBase

        ''' <summary>
        ''' For example, "C:\p\Bracket.sldprt" gives "C:\p". For a root path such as "C:\",
        ''' Path.GetDirectoryName returns Nothing.
        ''' </summary>
        Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
            Dim stacks As New ResourceStacks(context)
            Dim sb As IStringBuilder = stacks.StringBuilder.Peek
            If sb IsNot Nothing Then
                Dim ref As Api.DocumentReference = GetCurrentDocumentReference(context)
                If ref IsNot Nothing Then
                    sb.Append(System.IO.Path.GetDirectoryName(ref.FullPath))
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Returns the file extension including the period.
    ''' </summary>
    Public NotInheritable Class FileExtension
        Inherits ActivityBase

        ''' <summary>
        ''' For example, "Bracket.sldprt" gives ".sldprt", and a name without an extension gives an
        ''' empty string.
        ''' </summary>
        Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
            Dim stacks As New ResourceStacks(context)
            Dim sb As IStringBuilder = stacks.StringBuilder.Peek
            If sb IsNot Nothing Then
                Dim ref As Api.DocumentReference = GetCurrentDocumentReference(context)
                If ref IsNot Nothing Then
                    sb.Append(System.IO.Path.GetExtension(ref.FileName))
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Returns the configuration name of the referenced document. This function is applicable to referenced documents and components in the BOM. It returns nothing for Header and footers and custom properties in drawing documents when applied to file names.
    ''' </summary>
    Public NotInheritable Class ReferencedConfigurationName
        Inherits ActivityBase

        ''' <summary>
        ''' Appends the configuration name the reference was created with, which is empty for
        ''' references made without one.
        ''' </summary>
        Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
            Dim stacks As New ResourceStacks(context)
            Dim sb As IStringBuilder = stacks.StringBuilder.Peek
            If sb IsNot Nothing Then
                Dim ref As Api.DocumentReference = GetCurrentDocumentReference(context)
                If ref IsNot Nothing Then
                    sb.Append(ref.ConfigurationName())
                End If
            End If
        End Sub
    End Class
End Namespace
