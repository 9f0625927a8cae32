' Picks the first object in a sequence whose runtime type can be assigned to the requested class
' type.
Namespace SolbeLia.Library.Application

    Module ResourceExtensions

        <System.Runtime.CompilerServices.Extension()>
        Public Function SelectResource(Of T As Class)(objects As IEnumerable(Of Object)) As T
            For Each obj As Object In objects
                If GetType(T).IsAssignableFrom(obj.GetType()) Then
                    Return TryCast(obj, T)
                End If
            Next

            ' Reached when the sequence is empty or no element matches.
            Return Nothing
        End Function

    End Module

End Namespace
