' Stand-in for the host system's object manager and graphics support, which can't be had here.
' It hands over an aspect's graphic as its GDL text and an element that shows that text plainly;
' it is no renderer.
Namespace ABB.xA.Core
    Public Class System800xA
        Public Shared Function GetCurrent() As System800xA
            Return New System800xA()
        End Function
    End Class
End Namespace

Namespace ABB.xA.Core.AspectObjects
    Public Interface IDisposableObjectManager
        Inherits IDisposable
        Function GetGraphic(oAspect As ABBAspect) As GdlGraphic
    End Interface
End Namespace

Namespace ABB.xA.ProcessGraphics.SystemAccess
    Public Class ObjectManagerFactory
        Public Shared Function CreateObjectManager(oSystem As System800xA) As IDisposableObjectManager
            Return New ObjectManager()
        End Function
    End Class
End Namespace

Namespace ABB.xA.ProcessGraphics.Adapter
    Public Class ObjectManager
        Implements IDisposableObjectManager

        Public Function GetGraphic(oAspect As ABBAspect) As GdlGraphic Implements IDisposableObjectManager.GetGraphic
            Return New GdlGraphic(oAspect.GdlText)
        End Function

        ' The stand-in holds nothing to release.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace ABB.xA.ProcessGraphics.GDLSupport
    Public Class GdlGraphic
        Public ReadOnly Property GdlText As String
        Public ReadOnly Property Element As FrameworkElement

        Friend Sub New(gdlText As String)
            Me.GdlText = gdlText
            Element = New TextBlock With {.Text = gdlText, .Background = Brushes.White, .Padding = New Thickness(10)}
        End Sub
    End Class
End Namespace
