' Stand-in for the host system's automation interfaces, which can't be had here. The system is
' read from HostSystem.xml beside the program; without that file there is no connection.
Namespace Afw.Interop.ABBObjectAutomationInterfaces

    Public Class ABBSystems
        Public ReadOnly Property DefaultSystem As ABBSystem

        ''' <summary>
        ''' Throws when the data file is missing, as the host does when there is no system.
        ''' </summary>
        Public Sub New()
            DefaultSystem = New ABBSystem(XElement.Load(AppDomain.CurrentDomain.BaseDirectory & "HostSystem.xml"))
        End Sub
    End Class

    Public Class ABBSystem
        Private mCategories As New Dictionary(Of String, ABBAspectCategory)

        Friend Sub New(oSystem As XElement)
            For Each oCategory As XElement In oSystem.Elements("Category")
                mCategories.Add(oCategory.@Name, New ABBAspectCategory(oCategory))
            Next
        End Sub

        ''' <summary>
        ''' Throws KeyNotFoundException for a category that the system doesn't have.
        ''' </summary>
        Public Function AspectCategories(name As String) As ABBAspectCategory
            Return mCategories(name)
        End Function
    End Class

    Public Class ABBAspectCategory
        Public ReadOnly Property Name As String
        Private mAspects As New List(Of ABBAspect)

        Friend Sub New(oCategory As XElement)
            Name = oCategory.@Name
            For Each oAspect As XElement In oCategory.Elements("Aspect")
                mAspects.Add(New ABBAspect(oAspect, Me))
            Next
        End Sub

        Public ReadOnly Property Aspects As ABBAspects
            Get
                Return New ABBAspects(mAspects)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The aspects of one category. Inherited aspects count only after IncludeInheritedAspects(True).
    ''' </summary>
    Public Class ABBAspects
        Private mAll As List(Of ABBAspect)
        Private mIncluded As List(Of ABBAspect)

        Friend Sub New(aspects As List(Of ABBAspect))
            mAll = aspects
            IncludeInheritedAspects(False)
        End Sub

        Public Sub IncludeInheritedAspects(include As Boolean)
            mIncluded = mAll.FindAll(Function(oAspect) include Or Not oAspect.Inherited)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mIncluded.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ABBAspect
            Get
                Return mIncluded(index)
            End Get
        End Property
    End Class

    Public Class ABBAspect
        Public ReadOnly Property Name As String
        Public ReadOnly Property [Object] As ABBObject
        Public ReadOnly Property AspectCategory As ABBAspectCategory
        Friend ReadOnly Inherited As Boolean
        Friend ReadOnly GdlText As String

        Friend Sub New(oAspect As XElement, oCategory As ABBAspectCategory)
            Name = oAspect.@Name
            [Object] = New ABBObject(oAspect.@Object)
            AspectCategory = oCategory
            Inherited = (oAspect.@Inherited = "true")
            GdlText = oAspect.Value.Trim()
        End Sub
    End Class

    Public Class ABBObject
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class
End Namespace
