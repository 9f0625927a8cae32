' Runs a SolidWorks macro named by a command and reports failures through a dedicated exception.
' The macro path is resolved first, either as given or relative to the source's root directory. It
' is then checked on disk and passed with the module and method names to the SolidWorks instance
' held by the document context. When RunMacro2 reports failure, RunningMacroFailedException is
' raised with the SolidWorks error code, which it keeps across serialization.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports System.IO
Imports System.Collections.Generic

Namespace SolbeLia.SolidWorks.CadSession
    Public Class RunSolidWorksMacroCommandImplementation
        Inherits ModelingCommandImplementation(Of Interfaces.Cad.RunSolidWorksMacroCommand)

        Friend Sub New(info As Interfaces.Cad.RunSolidWorksMacroCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Rooted paths are used as given. Relative ones are joined under the source's root
        ''' directory and then made absolute.
        ''' </summary>
        Public ReadOnly Property EffectivePathToMacroFile As String
            Get
                Dim sPathTemp As String
                ' Only the relative branch uses this list, holding the root directory and then the
                ' macro path.
                Dim aPathSegments = New List(Of String)
                Dim sPathMacro = Command.PathToMacroFile

                If Path.IsPathRooted(sPathMacro) Then
                    sPathTemp = sPathMacro
                Else
                    aPathSegments.Add(Command.SourceInfo.RootDirectoryName)
                    aPathSegments.Add(Command.PathToMacroFile)

                    ' For example, root C:\proj and macros\a.swp join to C:\proj\macros\a.swp
                    ' before being made absolute.
                    sPathTemp = Interfaces.Cad.DocumentPrefixCommand.ToAbsolutePath(String.Join(Path.DirectorySeparatorChar, aPathSegments))
                End If

                Return sPathTemp
            End Get
        End Property

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            Dim sPathMacro = EffectivePathToMacroFile
            ' Checking first yields a FileNotFoundException that carries the resolved path, rather
            ' than only a RunMacro2 error code.
            If Not File.Exists(sPathMacro) Then
                Throw New FileNotFoundException("Failed to run macro, file not found: " & sPathMacro, sPathMacro)
            End If

            Dim iErr As Integer
            ' Option 0 requests no special run options. iErr is filled only through the ByRef
            ' argument.
            Dim bRet = Context.SolidWorks.RunMacro2(sPathMacro,
                                                    Command.ModuleName,
                                                    Command.MethodName,
                                                    0,
                                                    iErr)

            ' Only a False return counts as failure, so iErr is ignored whenever RunMacro2 reports
            ' success.
            If Not bRet Then
                ' The enum name goes into the message, while the raw integer is kept in ErrorCode.
                Dim eRunMacroError = CType(iErr, Global.SolidWorks.Interop.swconst.swRunMacroError_e)
                Throw New RunningMacroFailedException("Error occured when executing macro: " & eRunMacroError.ToString, iErr)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' The Serializable attribute, the protected constructor and GetObjectData together let
    ''' ErrorCode survive serialization.
    ''' </summary>
    <Serializable()>
    Public Class RunningMacroFailedException
        Inherits ModelingException

        ''' <summary>
        ''' Both constructors set this field and nothing changes it afterwards, so callers can
        ''' branch on the numeric swRunMacroError_e value.
        ''' </summary>
        Private _errorCode As Integer

        Public ReadOnly Property ErrorCode As Integer
            Get
                Return _errorCode
            End Get
        End Property

        ''' <summary>
        ''' Execute passes the raw iErr from RunMacro2 here.
        ''' </summary>
        Public Sub New(message As String, errorCode As Integer)
            MyBase.New(message)
            _errorCode = errorCode
        End Sub

        ''' <summary>
        ''' The "ErrorCode" key must match the one written in GetObjectData, or deserialization
        ''' fails.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
               context As System.Runtime.Serialization.StreamingContext)
            ' The base state is restored before the extra field is read back.
            MyBase.New(info, context)
            _errorCode = info.GetInt32("ErrorCode")
        End Sub

        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
              context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            ' The base data is written first, then the code under the key the deserializing
            ' constructor reads.
            info.AddValue("ErrorCode", _errorCode)
        End Sub
    End Class
End Namespace
