' Wraps PDM interop objects (workflows, states, transitions, variables, users, templates,
' configurations) in classes that keep the raw COM reference and, for most of them, the owning
' Vault. EpdmObject is the common base: it rejects a null reference and takes Id from that
' reference. Subclasses shadow Reference with a narrower interface type, which relies on the
' stored object supporting that interface. Lists of states, transitions and files are built by
' walking an IEdmPos5 with GetFirst…/GetNext… calls until IsNull, and fresh wrappers are created
' on every property read. PathEnumerator is a separate helper that yields the folder prefixes of a
' path.
Imports System.Runtime.InteropServices
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Pairs a raw interop object with the vault it came from, so wrappers can build further wrappers
''' for the same vault.
''' </summary>
Public Interface IEpdmObject
    ReadOnly Property Reference As EPDM.Interop.epdm.IEdmObject5
    ReadOnly Property Vault As Vault
End Interface

''' <summary>
''' Walks the folder prefixes of a path. Position is held in fields, not in the iterators, and is
''' reset to Nothing when an enumeration starts and when it runs to its end.
''' </summary>
Public Class PathEnumerator
    Private _path As String
    Private _currentValue As String
    Private _index As Integer

    Public Sub New(path As String)

        _path = path

    End Sub

    ''' <summary>
    ''' With separator "\", "C:\a\b\c.txt" yields "C:\a\b", then "C:\a", then "C:". Each step cuts
    ''' at the last separator of the previous value, and the loop stops when no separator remains.
    ''' It also stops when the only separator is at index 0, so "\a" yields nothing. Enumerate one
    ''' instance at a time, because the position lives in shared fields.
    ''' </summary>
    Public Iterator Function EnumerateBackwards() As IEnumerable(Of String)
        _currentValue = Nothing
        Do

            If _currentValue Is Nothing Then
                _currentValue = _path
            End If

            _index = _currentValue.LastIndexOf(System.IO.Path.DirectorySeparatorChar)

            If _index > 0 Then
                _currentValue = _currentValue.Substring(0, _index)
                Yield _currentValue
            Else
                _currentValue = Nothing
                Exit Do

            End If

        Loop
    End Function

    ''' <summary>
    ''' The first pass sets _index to the first separator and then searches again from _index + 1,
    ''' so the shortest prefix is skipped. "C:\a\b\c.txt" yields "C:\a" and then "C:\a\b". A path
    ''' with zero or one separator yields nothing. The search always runs on _path, not on
    ''' _currentValue.
    ''' </summary>
    Public Iterator Function EnumerateForward() As IEnumerable(Of String)
        _currentValue = Nothing
        Do
            If _currentValue Is Nothing Then
                _currentValue = _path
                _index = _currentValue.IndexOf(System.IO.Path.DirectorySeparatorChar)
            End If

            _index = _path.IndexOf(System.IO.Path.DirectorySeparatorChar, _index + 1)

            If _index > 0 Then
                _currentValue = _path.Substring(0, _index)
            Else
                _currentValue = Nothing
                Exit Do
            End If

            Yield _currentValue
        Loop
    End Function
End Class

<CLSCompliant(False)>
Public Class EpdmObject
    Implements IEpdmObject
    Implements IVaultObject
    Implements SolbeLia.ObveVik.Activities.Api.IEpdmObject

    Private _reference As EPDM.Interop.epdm.IEdmObject5
    Private _vault As Vault

    Public ReadOnly Property Reference As EPDM.Interop.epdm.IEdmObject5 Implements IEpdmObject.Reference
        Get
            Return _reference
        End Get
    End Property

    Public ReadOnly Property Vault As Vault Implements IEpdmObject.Vault
        Get
            Return _vault
        End Get
    End Property

    Public ReadOnly Property Id As Integer Implements IVaultObject.Id
        Get
            Return Reference.ID
        End Get
    End Property

    ''' <summary>
    ''' Only reference is checked for Nothing; vault is stored as given.
    ''' </summary>
    Public Sub New(reference As EPDM.Interop.epdm.IEdmObject5, vault As Vault)
        If reference Is Nothing Then Throw New ArgumentNullException("reference", "reference object cannot be null")
        Me._vault = vault
        Me._reference = reference
    End Sub


    ''' <summary>
    ''' Reading ObjectId returns Id. Setting it always throws NotImplementedException, naming the
    ''' runtime type of the reference.
    ''' </summary>
    <DispIdAttribute(-514)>
    Public Property ObjectId As Integer
        Get
            Return Me.Id
        End Get
        Set(value As Integer)
            Throw New NotImplementedException(String.Format("Object type {0} does not support settable ids", Me.Reference.GetType().Name.ToString()))
        End Set
    End Property

    ''' <summary>
    ''' Private explicit implementation, reachable only through the Activities IEpdmObject
    ''' interface; it returns the same Id as the public property.
    ''' </summary>
    Private ReadOnly Property IEpdmObjectId As Integer Implements ObveVik.Activities.Api.IEpdmObject.Id
        Get
            Return Me.Id
        End Get
    End Property
End Class

<CLSCompliant(False)>
Public Class Workflow
    Inherits EpdmObject

    Public Sub New(workflow As EPDM.Interop.epdm.IEdmWorkflow6, vault As Vault)
        MyBase.New(workflow, vault)
    End Sub

    ''' <summary>
    ''' The base IEdmObject5 is converted to IEdmWorkflow6 on every read. The conversion throws
    ''' InvalidCastException if the object lacks that interface.
    ''' </summary>
    Public Shadows ReadOnly Property Reference As EPDM.Interop.epdm.IEdmWorkflow6
        Get
            Return MyBase.Reference
        End Get
    End Property

    ''' <summary>
    ''' Walks the workflow's states anew on each read; GetNextState advances pos until IsNull. An
    ''' empty workflow gives an empty list. Each State constructor also looks up its workflow in the
    ''' vault.
    ''' </summary>
    Public ReadOnly Property States As IEnumerable(Of State)
        Get
            Dim result As New List(Of State)

            Dim pos As EPDM.Interop.epdm.IEdmPos5 = Me.Reference.GetFirstStatePosition()
            While Not pos.IsNull
                Dim state As EPDM.Interop.epdm.IEdmState6 = Me.Reference.GetNextState(pos)
                result.Add(New State(state, Me.Vault))
            End While

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Same position walk as States, wrapping each transition. The list is rebuilt on every read.
    ''' </summary>
    Public ReadOnly Property Transitions As IEnumerable(Of Transition)
        Get
            Dim result As New List(Of Transition)

            Dim pos As EPDM.Interop.epdm.IEdmPos5 = Me.Reference.GetFirstTransitionPosition()
            While Not pos.IsNull
                Dim transition As EPDM.Interop.epdm.IEdmTransition6 = Me.Reference.GetNextTransition(pos)
                result.Add(New Transition(transition, Me.Vault))
            End While

            Return result
        End Get
    End Property

End Class

<CLSCompliant(False)>
Public Class State
    Inherits EpdmObject
    Implements SolbeLia.ObveVik.Activities.Api.IEpdmState


    ''' <summary>
    ''' MyBase.New has already rejected a null reference, so Me.Reference is usable here. vault must
    ''' not be Nothing, because it is dereferenced to resolve the workflow once, at construction.
    ''' </summary>
    Public Sub New(state As EPDM.Interop.epdm.IEdmState7, vault As Vault)
        MyBase.New(state, vault)
        _workflow = vault.GetWorkflow(Me.Reference.WorkflowID)
    End Sub

    Public Shadows ReadOnly Property Reference As EPDM.Interop.epdm.IEdmState7
        Get
            Return MyBase.Reference
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ObveVik.Activities.Api.IEpdmState.Name
        Get
            Return Me.Reference.Name
        End Get
    End Property

    Private _workflow As Workflow
    Public ReadOnly Property Workflow As Workflow
        Get
            Return _workflow
        End Get
    End Property

    ''' <summary>
    ''' Passes True to GetFirstTransitionPosition and wraps each transition it returns. Each
    ''' Transition constructor does its own workflow lookup.
    ''' </summary>
    Public ReadOnly Property Transitions As IEnumerable(Of Transition)
        Get
            Dim result As New List(Of Transition)

            Dim pos As EPDM.Interop.epdm.IEdmPos5 = Me.Reference.GetFirstTransitionPosition(True)
            While Not pos.IsNull
                Dim transition As EPDM.Interop.epdm.IEdmTransition5 = Me.Reference.GetNextTransition(pos)
                result.Add(New Transition(transition, Me.Vault))
            End While

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Wraps every file reported in this state as a File bound to the same vault; the list is
    ''' rebuilt on each read.
    ''' </summary>
    Public ReadOnly Property Files As IEnumerable(Of File)
        Get
            Dim result As New List(Of File)

            Dim pos As EPDM.Interop.epdm.IEdmPos5 = Me.Reference.GetFirstFilePosition()
            While Not pos.IsNull
                Dim edmFile As EPDM.Interop.epdm.IEdmFile5 = Me.Reference.GetNextFile(pos)
                result.Add(New File(edmFile, Me.Vault))
            End While

            Return result
        End Get
    End Property

End Class

<CLSCompliant(False)>
Public Class Transition
    Inherits EpdmObject


    ''' <summary>
    ''' Like State, it resolves its workflow from the vault once at construction, so vault must not
    ''' be Nothing.
    ''' </summary>
    Public Sub New(transition As EPDM.Interop.epdm.IEdmTransition9, vault As Vault)
        MyBase.New(transition, vault)
        _workflow = vault.GetWorkflow(Me.Reference.WorkflowID)
    End Sub

    Public Shadows ReadOnly Property Reference As EPDM.Interop.epdm.IEdmTransition9
        Get
            Return MyBase.Reference
        End Get
    End Property

    Private _workflow As Workflow
    Public ReadOnly Property Workflow As Workflow
        Get
            Return Me._workflow
        End Get
    End Property


    ''' <summary>
    ''' A new State, with its own workflow lookup, is built on every read of FromState or ToState;
    ''' cache the result if you read it repeatedly.
    ''' </summary>
    Public ReadOnly Property FromState As State
        Get
            Return New State(Me.Reference.FromState, Me.Vault)
        End Get
    End Property

    Public ReadOnly Property ToState As State
        Get
            Return New State(Me.Reference.ToState, Me.Vault)
        End Get
    End Property

End Class

<CLSCompliant(False)>
Public Class Variable
    Inherits EpdmObject
    Implements SolbeLia.ObveVik.Activities.Api.IEpdmVariable

    Public Sub New(v As EPDM.Interop.epdm.IEdmVariable5, vault As Vault)
        MyBase.New(v, vault)
    End Sub

    Public Shadows ReadOnly Property Reference As EPDM.Interop.epdm.IEdmVariable5
        Get
            Return MyBase.Reference
        End Get
    End Property
    Public ReadOnly Property Name As String Implements ObveVik.Activities.Api.IEpdmVariable.Name
        Get
            Return Me.Reference.Name
        End Get
    End Property

    ''' <summary>
    ''' Two variables are equal when their Ids match and their names match ignoring case through
    ''' ToUpper. Because And does not short-circuit, both names are read even when the Ids differ.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim compareTo As Variable = TryCast(obj, Variable)
        If compareTo Is Nothing Then Return False
        Return ((compareTo.Id = Me.Id) And Me.Name.ToUpper().Equals(compareTo.Name.ToUpper()))
    End Function
    ''' <summary>
    ''' Equal variables share Id and upper-cased name, so they get the same hash, which keeps this
    ''' consistent with Equals.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.Id.GetHashCode() + Me.Name.ToUpper().GetHashCode()
    End Function

End Class


''' <summary>
''' Not derived from EpdmObject, so no null check is made on the reference and no Id is exposed.
''' </summary>
<CLSCompliant(False)>
Public Class [Template]
    Private _vault As Vault
    Private _reference As EPDM.Interop.epdm.IEdmTemplate6
    Public ReadOnly Property Vault As Vault
        Get
            Return Me._vault
        End Get
    End Property


    Public Sub New(reference As EPDM.Interop.epdm.IEdmTemplate6, vault As Vault)
        Me._vault = vault
        Me._reference = reference
    End Sub

    Public ReadOnly Property Reference As EPDM.Interop.epdm.IEdmTemplate6
        Get
            Return Me._reference
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Me.Reference.GetMenuString()
        End Get
    End Property

    ''' <summary>
    ''' Runs the template with 0 as the first argument and the folder's Id; folder must not be
    ''' Nothing.
    ''' </summary>
    Public Sub Execute(folder As Folder)
        Me.Reference.Run(0, folder.Id)
    End Sub

End Class

''' <summary>
''' Each interface property reads straight through to the IEdmUser10 reference on every call.
''' </summary>
<CLSCompliant(False)>
Public Class [User]
    Inherits EpdmObject
    Implements SolbeLia.ObveVik.Activities.Api.IEpdmUser


    Public Shadows ReadOnly Property Reference As EPDM.Interop.epdm.IEdmUser10
        Get
            Return MyBase.Reference
        End Get
    End Property

    Public Sub New(u As EPDM.Interop.epdm.IEdmUser10, vault As Vault)
        MyBase.New(u, vault)
    End Sub
    Public ReadOnly Property Name As String Implements ObveVik.Activities.Api.IEpdmUser.Name
        Get
            Return Reference.Name
        End Get
    End Property
    Public ReadOnly Property Initials As String Implements ObveVik.Activities.Api.IEpdmUser.Initials
        Get
            Return Reference.Initials
        End Get
    End Property
    Public ReadOnly Property Email As String Implements ObveVik.Activities.Api.IEpdmUser.Email
        Get
            Return Reference.Email
        End Get
    End Property
    Public ReadOnly Property FullName As String Implements ObveVik.Activities.Api.IEpdmUser.FullName
        Get
            Return Reference.FullName
        End Get
    End Property
    Public ReadOnly Property IsLoggedIn As Boolean Implements ObveVik.Activities.Api.IEpdmUser.IsLoggedIn
        Get
            Return Reference.IsLoggedIn
        End Get
    End Property
    Public ReadOnly Property UserData As String Implements ObveVik.Activities.Api.IEpdmUser.UserData
        Get
            Return Me.Reference.UserData
        End Get
    End Property

    ''' <summary>
    ''' The three LoggedIn properties are not filled from the reference in this class; they hold
    ''' whatever a caller assigns.
    ''' </summary>
    Public Property LoggedInComputerName As String
    Public Property LoggedInVaultName As String
    Public Property LoggedInTime As Object

End Class

''' <summary>
''' Holds only the name given at construction; nothing here ties it to an interop object or a vault.
''' </summary>
<CLSCompliant(False)>
Public Class Configuration
    Implements SolbeLia.ObveVik.Activities.Api.IEpdmConfiguration
    Private _name As String

    Public Sub New(name As String)
        _name = name
    End Sub

    Public ReadOnly Property Name As String Implements ObveVik.Activities.Api.IEpdmConfiguration.Name
        Get
            Return _name
        End Get
    End Property
End Class
