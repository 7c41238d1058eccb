' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Runtime): only the members the add-in and
' the stand-in host call.
Namespace Autodesk.AutoCAD.Runtime
    Public Class Exception
        Inherits System.Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Enum CommandFlags
        Modal = 0
    End Enum

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GroupName As String
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags

        Public Sub New(ByVal groupName As String, ByVal globalName As String, ByVal flags As CommandFlags)
            Me.GroupName = groupName
            Me.GlobalName = globalName
            Me.Flags = flags
        End Sub
    End Class

    ''' <summary>
    ''' The host calls Initialize on every type of a loaded add-in that implements this, and
    ''' Terminate when it exits.
    ''' </summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface
End Namespace
