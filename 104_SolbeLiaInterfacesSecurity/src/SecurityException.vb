Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
''' Represents errors that occur during license checkout.
''' </summary>
<Serializable()>
Public Class CheckoutFailedException
    Inherits SecurityException


#Region "Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CheckoutFailedException" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CheckoutFailedException" /> class.
    ''' </summary>
    ''' <param name="message">A string that describes the error.</param>
    Public Sub New(ByVal message As String)
        ' Uses the base message-only constructor. This class has no overload that takes only a
        ' SecurityResult, unlike ActivationFailedException and RoamingFailedException.
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CheckoutFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CheckoutFailedException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String)
        MyBase.New(result, message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CheckoutFailedException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Protected Sub New(ByVal result As SecurityResult, ByVal message As String, ByVal inner As Exception)
        ' Protected, unlike the matching public overloads of the sibling exception types. Only
        ' derived classes such as LicenseIsExpiredException can supply a result together with an
        ' inner exception.
        MyBase.New(result, message, inner)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="CheckoutFailedException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The formatter calls this (SerializationInfo, StreamingContext) constructor on the
        ' concrete type, so every serializable subclass needs its own, even when it adds no
        ' fields. Chaining to the base lets the base type restore its own data from the same info.
        MyBase.New(info, context)
    End Sub
#End Region

End Class

''' <summary>
''' Represents errors that occur during license activation.
''' </summary>
<Serializable()>
Public Class ActivationFailedException
    Inherits SecurityException


#Region "Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ActivationFailedException" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ActivationFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ActivationFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ActivationFailedException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    Public Sub New(ByVal result As SecurityResult)
        ' No message argument is given, so the text Message reports depends on the base type's
        ' result-only constructor.
        MyBase.New(result)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ActivationFailedException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String)
        MyBase.New(result, message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ActivationFailedException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String, ByVal inner As Exception)
        ' Public here, whereas CheckoutFailedException keeps the matching overload Protected.
        MyBase.New(result, message, inner)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="ActivationFailedException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Keeps the deserialization chain intact for this type and for InvalidVersionException and
        ' BadHostException, which derive from it.
        MyBase.New(info, context)
    End Sub

#End Region

End Class

''' <summary>
''' Represents errors that occur during release.
''' </summary>
<Serializable()>
Public Class ReleaseFailedException
    Inherits SecurityException

#Region "Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReleaseFailedException" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReleaseFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReleaseFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReleaseFailedException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Required for deserialization even though this type adds no fields of its own.
        MyBase.New(info, context)
    End Sub
#End Region

End Class


''' <summary>
''' Represents errors that occur during Refresh().
''' </summary>
<Serializable()>
Public Class RefreshFailedException
    Inherits SecurityException

#Region "Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RefreshFailedException" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RefreshFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RefreshFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RefreshFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="results">The results generated during Refresh().</param>
    Public Sub New(ByVal results As IEnumerable(Of RefreshResult), ByVal message As String)
        ' Results is kept by this class and not passed to the base, which only receives the
        ' message. Constructors without a results argument leave Results as Nothing.
        MyBase.New(message)
        ' Stores the caller's reference without copying, so later changes to that collection show
        ' through Results.
        _results = results
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RefreshFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal results As IEnumerable(Of RefreshResult), ByVal message As String, ByVal inner As Exception)
        ' Same as the overload above but also keeps the inner exception. results is stored as
        ' given and may be Nothing.
        MyBase.New(message, inner)
        _results = results
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RefreshFailedException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        ' Runs after the base constructor has restored its own data. Reads the same "Results" key
        ' that GetObjectData writes, so the two names must stay identical. A stored Nothing comes
        ' back as Nothing.
        _results = CType(info.GetValue("Results", GetType(List(Of RefreshResult))), List(Of RefreshResult))
    End Sub

    ''' <summary>
    ''' Sets the <see cref="SerializationInfo">SerializationInfo</see> object with 
    ''' the parameter name and additional custom data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data.</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Declared as List(Of RefreshResult) because the serialization constructor reads the value
        ' back as that type.
        info.AddValue("Results", _results, GetType(List(Of RefreshResult)))
        ' The base call adds the inherited data. Without it, a deserialized copy loses whatever
        ' the base type stores. The order relative to AddValue does not matter because entries are
        ' looked up by name.
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' ReadOnly, so it is set only in constructors, including the serialization one.
    ''' </summary>
    Private ReadOnly _results As IEnumerable(Of RefreshResult)

    ''' <summary>
    ''' Gets the results generated during Refresh().
    ''' </summary>
    <Category("Data")> _
     <Description("The RefreshResult that represents the cause of this exception.")> _
    Public ReadOnly Property Results() As IEnumerable(Of RefreshResult)
        Get
            Return _results
        End Get
    End Property


#End Region

End Class


''' <summary>
''' Represents the results generated during some operations, such as License.Checkout().
''' </summary>
<Serializable()>
Public Class SecurityResult
    Inherits Object


#Region "Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SecurityResult" /> class.
    ''' </summary>
    Public Sub New()
        ' The default result has status 0 and an empty message rather than Nothing, so reading
        ' Message is safe to concatenate here. The other constructor stores message as given.
        _status = 0
        _message = String.Empty
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SecurityResult" /> class.
    ''' </summary>
    ''' <param name="status">The schemaStatus code.</param>
    ''' <param name="message">The message.</param>
    Public Sub New(ByVal status As Integer, ByVal message As String)
        ' No validation: any Integer status and any message, including Nothing, is accepted.
        Me._status = status
        Me._message = message
    End Sub


#End Region


#Region "Properties"


    ''' <summary>
    ''' The fields are ReadOnly, so a result never changes after construction. Because the class is
    ''' &lt;Serializable()&gt;, the formatter stores these private fields by name, and renaming them
    ''' breaks reading data serialized earlier.
    ''' </summary>
    Private ReadOnly _status As Integer

    ''' <summary>
    ''' Gets the schemaStatus code.
    ''' </summary>
    <Category("Data")> _
     <Description("The status code.")> _
    Public ReadOnly Property Status() As Integer
        Get
            Return _status
        End Get
    End Property

    Private ReadOnly _message As String

    ''' <summary>
    ''' Gets the message.
    ''' </summary>
    <Category("Data")> _
     <Description("The text message.")> _
    Public ReadOnly Property Message() As String
        Get
            Return _message
        End Get
    End Property


#End Region

End Class


''' <summary>
''' Represents results generated when Refresh() is invoked.
''' </summary>
<Serializable()>
Public Class RefreshResult
    Inherits SecurityResult

#Region "Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SecurityResult" /> class.
    ''' </summary>
    ''' <param name="status">The schemaStatus code.</param>
    ''' <param name="message">The message.</param>
    ''' <param name="licenseFileFullName">The full path to the license file.</param>
    ''' <param name="productName">The name of the product.</param>
    Public Sub New(ByVal status As Integer, ByVal message As String, ByVal licenseFileFullName As String, ByVal productName As String)
        ' The path and product name are stored as given. Neither is checked for Nothing or empty.
        MyBase.New(status, message)
        _licenseFileFullName = licenseFileFullName
        _productName = productName
    End Sub

#End Region


#Region "Properties"

    Private ReadOnly _licenseFileFullName As String

    ''' <summary>
    ''' Gets the local name of the license file.
    ''' </summary>
    <Category("Data")> _
     <Description("The local file path of the license.")> _
    Public ReadOnly Property LicenseFileFullName() As String
        Get
            Return _licenseFileFullName
        End Get
    End Property

    Private ReadOnly _productName As String

    ''' <summary>
    ''' Gets the name of the product.
    ''' </summary>
    <Category("Data")> _
     <Description("The name of the product.")> _
    Public ReadOnly Property ProductName() As String
        Get
            Return _productName
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Represents errors that occur during Refresh().
''' </summary>
<Serializable()>
Public Class RehostCountExceededException
    Inherits RefreshFailedException

#Region "Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RehostCountExceededException" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RehostCountExceededException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal message As String)
        ' Derives from RefreshFailedException, so a Catch for RefreshFailedException also catches
        ' this type. A handler specific to this type has to come first.
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RehostCountExceededException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RehostCountExceededException" /> class.
    ''' </summary>
    ''' <param name="results">The results generated during Refresh().</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal results As IEnumerable(Of RefreshResult), ByVal message As String)
        ' Results is held and exposed by RefreshFailedException.
        MyBase.New(results, message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RehostCountExceededException" /> class.
    ''' </summary>
    ''' <param name="results">The results generated during Refresh().</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal results As IEnumerable(Of RefreshResult), ByVal message As String, ByVal inner As Exception)
        MyBase.New(results, message, inner)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="RehostCountExceededException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Needs no GetObjectData override: the inherited one writes Results and the base
        ' serialization constructor reads it back.
        MyBase.New(info, context)
    End Sub

#End Region

End Class

''' <summary>
''' Represents errors that occur during roaming.
''' </summary>
<Serializable()>
Public Class RoamingFailedException
    Inherits SecurityException


#Region "Methods"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RoamingFailedException" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RoamingFailedException" /> class.
    ''' </summary>
    ''' <param name="message">A string that describes the error.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RoamingFailedException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    Public Sub New(ByVal result As SecurityResult)
        MyBase.New(result)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="RoamingFailedException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">A string that describes the error.</param>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String)
        MyBase.New(result, message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RoamingFailedException" /> class.
    ''' </summary>
    ''' <param name="message">A string that describes the error.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RoamingFailedException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">A string that describes the error.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String, ByVal inner As Exception)
        MyBase.New(result, message, inner)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="RoamingFailedException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class


''' <summary>
''' Represents errors that occur during Checkout when the license server has a date that is
''' later than the expiration date of the license.
''' </summary>
<Serializable()>
Public Class LicenseIsExpiredException
    Inherits CheckoutFailedException


#Region "Methods"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="LicenseIsExpiredException" /> class.
    ''' </summary>
    Public Sub New()
        ' Derives from CheckoutFailedException, so catch this type first to handle it separately.
        ' ExpirationDate stays at the default DateTime value here and in every constructor except
        ' the one that takes expirationDate.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LicenseIsExpiredException" /> class.
    ''' </summary>
    ''' <param name="message">A string that describes the error.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LicenseIsExpiredException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LicenseIsExpiredException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String)
        MyBase.New(result, message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LicenseIsExpiredException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String, ByVal inner As Exception)
        ' Reaches the Protected base overload, which only derived classes can call.
        MyBase.New(result, message, inner)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="LicenseIsExpiredException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="expirationDate">License expiration date.</param>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String, ByVal expirationDate As DateTime)
        ' The only constructor that sets ExpirationDate. The overload with an inner exception does
        ' not set it.
        MyBase.New(result, message)
        _expirationDate = expirationDate
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LicenseIsExpiredException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        ' GetDateTime throws SerializationException if "ExpirationDate" is missing. GetObjectData
        ' below always writes it, and the key must match there.
        _expirationDate = info.GetDateTime("ExpirationDate")
    End Sub

    ''' <summary>
    ''' Sets the <see cref="SerializationInfo">SerializationInfo</see> object with 
    ''' the parameter name and additional custom data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data.</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Written even when no date was supplied, in which case the default DateTime value
        ' round-trips.
        info.AddValue("ExpirationDate", Me._expirationDate)
        MyBase.GetObjectData(info, context)
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Not nullable, so a missing date shows up as the default DateTime value and cannot be told
    ''' apart from a real date with that value.
    ''' </summary>
    Private ReadOnly _expirationDate As DateTime

    ''' <summary>
    ''' Gets the license expiration date.
    ''' </summary>
    <Category("Data")> _
     <Description("The license expiration date.")> _
    Public ReadOnly Property ExpirationDate() As DateTime
        Get
            Return _expirationDate
        End Get
    End Property

#End Region

End Class


''' <summary>
''' Represents errors that occur during License.Activate().
''' </summary>
<Serializable()>
Public Class InvalidVersionException
    Inherits ActivationFailedException

    ''' <summary>
    ''' Initializes a new instance of the <see cref="InvalidVersionException" /> class.
    ''' </summary>
    Public Sub New()
        ' Derives from ActivationFailedException, so a Catch for that type placed first also
        ' catches this one.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="InvalidVersionException" /> class.
    ''' </summary>
    ''' <param name="message">A string that describes the error.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="InvalidVersionException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="InvalidVersionException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String)
        MyBase.New(result, message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="InvalidVersionException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String, ByVal inner As Exception)
        MyBase.New(result, message, inner)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="InvalidVersionException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Without this constructor, deserializing this type fails even though it adds no fields.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' Represents errors that occur during License.Activate() whenever the host is incorrect.
''' </summary>
<Serializable()>
Public Class BadHostException
    Inherits ActivationFailedException

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BadHostException" /> class.
    ''' </summary>
    Public Sub New()
        ' Derives from ActivationFailedException, so catch this type before the base to handle a
        ' bad host separately.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BadHostException" /> class.
    ''' </summary>
    ''' <param name="message">A string that describes the error.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BadHostException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BadHostException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String)
        MyBase.New(result, message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BadHostException" /> class.
    ''' </summary>
    ''' <param name="result">The result that represents the cause of this exception.</param>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    ''' <param name="inner">The exception that is the cause of the current exception, or a <c>null</c> reference
    ''' (<c>Nothing</c> in Visual Basic) if no inner exception is specified.</param>
    ''' <remarks>
    ''' An exception that is thrown as a direct result of a previous exception should include a reference
    ''' to the previous exception in the inner exception property. The inner exception property returns the same
    ''' value that is passed to the constructor, or a <c>null</c> reference (<c>Nothing</c> in Visual Basic) if
    ''' the inner exception value is not supplied to the constructor. This property is read-only.
    ''' </remarks>
    Public Sub New(ByVal result As SecurityResult, ByVal message As String, ByVal inner As Exception)
        MyBase.New(result, message, inner)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="BadHostException" /> class with serialized data.
    ''' </summary>
    ''' <param name="info">The object that holds the serialized object data</param>
    ''' <param name="context">The contextual information about the source or destination.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Required so this type can be deserialized. The inherited GetObjectData writes everything
        ' it carries.
        MyBase.New(info, context)
    End Sub

End Class
