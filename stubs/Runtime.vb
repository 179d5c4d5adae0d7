' Stand-in for the host, AutoCAD Civil 3D: the attributes by which the host finds a plug-in's commands.
Namespace Autodesk.AutoCAD.Runtime

    <Flags>
    Public Enum CommandFlags
        Modal = 0
        Session = 1
    End Enum

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub

        ''' <summary>
        ''' Drops group, localized id and flags, which AutoCAD's attribute keeps as properties.
        ''' </summary>
        Public Sub New(groupName As String, globalName As String, localizedNameId As String, flags As CommandFlags)
            Me.GlobalName = globalName
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Method)>
    Public Class LispFunctionAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String, localizedNameId As String)
            Me.GlobalName = globalName
        End Sub
    End Class

End Namespace
