' Records, for each configuration of a model, which components in its assembly tree are
' suppressed. SuppressionManager.ReadSuppressions takes each configuration's root component and
' walks the tree depth-first. Each visited component gets one SuppressionInfo in that
' configuration's ConfigurationSuppressionInfos entry. PurgeCommandImplementation then merges
' these entries by Key.
Imports System.Threading
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.SolidWorks.CadSession

<CLSCompliant(False)>
Public Class SuppressionInfo
    Public property Component As Global.SolidWorks.Interop.sldworks.Component2
    Public Property IsSuppressed As Boolean
    ''' <summary>
    ''' Component.Name2 is the identity that callers use to match the same component across
    ''' configurations.
    ''' </summary>
    Public ReadOnly Property Key As String
      Get
        return Component.Name2
      End Get
    End Property
  End Class

  <CLSCompliant(False)>
  Public Class ConfigurationSuppressionInfos
    Public Property Configuration As String
    Public Property IsActiveConfiguration As Boolean
    Public Property Infos As New List(Of SuppressionInfo)
  End Class

  <CLSCompliant(False)>
  Public Class SuppressionManager
    Private _model As Global.SolidWorks.Interop.sldworks.Modeldoc2
    Public Sub New(m As Global.SolidWorks.Interop.sldworks.Modeldoc2 )
      Me._model = m
    End Sub

    Public Function ReadSuppressions(resolveRootComponent As Boolean, token As CancellationToken) As IEnumerable(Of ConfigurationSuppressionInfos)
      Dim infos = New List(Of ConfigurationSuppressionInfos)
      Dim configurations = TryCast(_model.GetConfigurationNames, String())
      Dim activeConfiguration As String = CType(_model.GetActiveConfiguration, Global.SolidWorks.Interop.sldworks.Configuration).Name
      ' A Nothing name list returns the empty list, and cancellation returns only the
      ' configurations finished so far.
      If configurations Is Nothing Then
        Return infos
      End If
      For Each configuration As String In configurations
        If ((token.IsCancellationRequested)) Then
          return infos
        End If
        ' The active name is compared case-insensitively, so an active "default" marks the
        ' "Default" entry as active.
        Dim c = configuration.ToUpperInvariant() = activeConfiguration.ToUpperInvariant()
        Dim ci = new ConfigurationSuppressionInfos() With {.Configuration=configuration,.IsActiveConfiguration=c}
        ' The root component is fetched per configuration, so each entry reflects that
        ' configuration's own tree.
        Dim rootComponent As Global.SolidWorks.Interop.sldworks.Component2 = CType(_model.GetConfigurationByName(configuration), Global.SolidWorks.Interop.sldworks.Configuration).GetRootComponent3(True)
        Dim comps = New List(Of SuppressionInfo)
        GetSuppressedComponents(rootComponent, comps, token)
        ci.Infos.AddRange(comps)
        infos.Add(ci)
      Next
      Return infos
    End Function


    Private Sub GetSuppressedComponents(c As Global.SolidWorks.Interop.sldworks.Component2, infos As List(Of SuppressionInfo), token As CancellationToken)
      If  token.IsCancellationRequested  Then
        Exit Sub
      End If

      ' A suppressed component ends its branch here, so its descendants never appear in that
      ' configuration's list.
      If c.GetSuppression() = CInt(Global.SolidWorks.Interop.swconst.swComponentSuppressionState_e.swComponentSuppressed) Then
        Dim i = new SuppressionInfo With {.IsSuppressed=True, .Component = c}
        infos.Add(i)
        Exit Sub
      Else
        Dim i = new SuppressionInfo With {.IsSuppressed=false, .Component = c}
        infos.Add(i)
      End If

      ' GetChildren is cast to an Object array; Nothing means there are no children, and items
      ' that are not Component2 are skipped.
      Dim children = TryCast(c.GetChildren, Object())
      If children Is Nothing Then Exit Sub

      For Each child In children
        If token.IsCancellationRequested Then
          Exit For
        End If
        Dim component As Global.SolidWorks.Interop.sldworks.Component2 = TryCast(child, Global.SolidWorks.Interop.sldworks.Component2)
        If component IsNot Nothing Then
          GetSuppressedComponents(component,infos, token)
        End If
      Next
    End Sub


  End Class
End Namespace
